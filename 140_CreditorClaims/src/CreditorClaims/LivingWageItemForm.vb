' Modal dialog that shows a preformatted amount and a default description, and closes with OK or
' Cancel so the caller can read DialogResult.
Imports OBVEVO.Data.DBCommon

Namespace CreditorClaims
Public Class LivingWageItemForm

    Private Const DefaultText As String = "Выплата прожиточного минимума"

    Public Sub New(ByVal amount As String)
        MyBase.New()
        InitializeComponent()
        txtAmount.Text = FormatCurrency(amount)
        txtDescription.Text = DefaultText
    End Sub

    Private Function FormatCurrency(str As String) As String
        Dim value = 0D
        ' Parsing uses the current culture, so 1234567.5 becomes 1,234,567.50 with that culture's
        ' separators, and text that cannot be parsed is shown unchanged.
        If Decimal.TryParse(str, value) Then
            Return Format(value, "#,###,###,###,##0.00")
        End If
        Return str
    End Function

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
