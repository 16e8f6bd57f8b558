' Dialog for entering one category text, which callers read through Category after an OK result.
' While the text box is empty it is tinted with the shared bad-value color, and this is rechecked
' on every edit. OK or Enter closes the dialog only once text is present, and Escape cancels it.
Imports OBVEVO.Common.CS

Namespace CreditorClaims
Public Class CategoryInputForm
    Private ReadOnly badValueColor As Color
    Private ReadOnly defaultColor As Color

    Public Property Category() As String
        Get
            Return txtBoxCategory.Text
        End Get
        Set(ByVal value As String)
            txtBoxCategory.Text = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()

        badValueColor = ValidationContext.GetBadValueColor()
        'will not changed ever
        defaultColor = txtBoxCategory.BackColor

        ' Runs after the default color has been captured, so an empty starting category is tinted
        ' at once. Swapping the two steps would store the bad color as the default.
        CheckFieldsFilling()
    End Sub

    Private Sub FormAccountCategoryInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter goes through the same check as the OK button, so an empty category keeps
                ' the dialog open.
                btnOk_Click(Me, EventArgs.Empty)
                Exit Sub
            Case Keys.Escape
                Me.DialogResult = DialogResult.Cancel
                Exit Sub
        End Select

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If CheckFieldsFilling() Then
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns true if every field is filling, false otherwise
    ''' </summary>
    Private Function CheckFieldsFilling() As Boolean
        If String.IsNullOrEmpty(Category) Then
            txtBoxCategory.BackColor = badValueColor
            Return False
        End If
        txtBoxCategory.BackColor = defaultColor
        Return True
    End Function

    Private Sub txtBoxCategory_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBoxCategory.TextChanged
        CheckFieldsFilling()
    End Sub
End Class
End Namespace
