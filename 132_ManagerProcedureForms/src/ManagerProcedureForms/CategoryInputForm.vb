' Dialog that asks for a category name, exposed through Category. The text box turns the bad-value
' colour while it is empty; this is checked at construction and on every edit. OK is only returned
' once the text is non-empty.
Namespace ManagerProcedureForms
Public Class CategoryInputForm
    Private ReadOnly badValueColor As Color
    Private ReadOnly normalColor As Color

    Public Sub New()
        InitializeComponent()
        badValueColor = OBVEVO.Common.CS.ValidationContext.GetBadValueColor()
        ' normalColor is captured before the first ValidateCategory call, which may recolour the
        ' box.
        normalColor = txtBoxCategory.BackColor
        ValidateCategory()
    End Sub

    Public Property Category() As String
        Get
            Return txtBoxCategory.Text
        End Get
        Set(ByVal Value As String)
            txtBoxCategory.Text = Value
        End Set
    End Property

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter runs the same check as the OK button, so an empty category keeps the
                ' dialog open.
                btnOk_Click(Me, EventArgs.Empty)
            Case Keys.Escape
                DialogResult = DialogResult.Cancel
        End Select
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        If Not ValidateCategory() Then
            Exit Sub
        End If

        DialogResult = DialogResult.OK
    End Sub

    Private Function ValidateCategory() As Boolean
        If String.IsNullOrEmpty(Category) Then
            txtBoxCategory.BackColor = badValueColor
            Return False
        Else
            txtBoxCategory.BackColor = normalColor
            Return True
        End If
    End Function

    Private Sub txtBoxCategory_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBoxCategory.TextChanged
        ValidateCategory()
    End Sub
End Class
End Namespace
