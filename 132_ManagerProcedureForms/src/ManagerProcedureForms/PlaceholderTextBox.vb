' Text box that shows a label over itself while it is empty and has no focus. The label is hidden
' on enter and shown again on leave or on text changes when the box is empty.
#Region " PlaceholderTextBox "

Namespace ManagerProcedureForms
Public Class PlaceholderTextBox

#Region " Public Properties "

    ''' <summary>
    ''' The text to be displayed when the textbox is empty.
    ''' </summary>
    Public Property PlaceHolder As String
        Set(ByVal value As String)
            m_placeHolderText = value
            ' Keeps the label text in step with the stored value at every assignment.
            PlaceHolderLabel.Text = m_placeHolderText
        End Set
        Get
            Return m_placeHolderText
        End Get
    End Property

#End Region


#Region " Constructors "

    ''' <summary>
    ''' Instantiates a new instance of PlaceholderTextBox.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' An empty box starts with its placeholder visible.
        If String.IsNullOrEmpty(Me.Text) Then
            showPlaceHolder()
        End If
    End Sub

#End Region

#Region " Private members "

    Private m_placeHolderText As String

    Private m_hasFocus As Boolean = False

#End Region

#Region " Private Methods "

    Private Sub showPlaceHolder()
        PlaceHolderLabel.Visible = True
    End Sub

    Private Sub hidePlaceHolder()
        PlaceHolderLabel.Visible = False
    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnEnter(e As EventArgs)
        hidePlaceHolder()
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        MyBase.OnLeave(e)
        If String.IsNullOrEmpty(Me.Text) Then
            showPlaceHolder()
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        ' While focused, the label stays hidden even if the text is cleared. Changes to Text made
        ' while the box has no focus update the label at once.
        If Me.Focused = False Then
            If String.IsNullOrEmpty(Me.Text) Then
                showPlaceHolder()
            Else
                hidePlaceHolder()
            End If
        End If

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Clicking the label moves focus into the box, and OnEnter then hides the label.
    ''' </summary>
    Private Sub PlaceHolderLabel_Click(ByVal sender As Object, e As MouseEventArgs)
        Me.Focus()
    End Sub

#End Region

End Class
End Namespace
#End Region
