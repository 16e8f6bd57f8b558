' Dialog that collects a transaction date, document number and document type, and keeps the
' confirm button enabled only while the date validates.
Imports OBVEVO.Common.Validation
Namespace CreditorClaims
Public Class ConfirmOutcomesForm
    Public TransactionDate As String
    Public DocumentNumber As String
    Public DocumentType As String

    ''' <summary>
    ''' The public fields are set only on this click, so they stay Nothing if the dialog is closed
    ''' any other way.
    ''' </summary>
    Private Sub btnConfirmOutcomes_Click(sender As Object, e As EventArgs) Handles btnConfirmOutcomes.Click
        TransactionDate = txtTransactionDate.Text
        DocumentNumber = txtDocNumber.Text
        DocumentType = txtDocType.Text
    End Sub

    Private Sub Input_TextChanged(sender As Object, e As EventArgs) Handles _
        txtTransactionDate.TextChanged, txtDocNumber.TextChanged, txtDocType.TextChanged
        ' Any edit re-runs validation, but only the date is checked, so number and type may stay
        ' empty.
        btnConfirmOutcomes.Enabled = ValidateInput()
    End Sub

    Private Function ValidateInput() As Boolean
        Dim validator As New ValidationContext(tipValidation)
        validator.ValidateDate(txtTransactionDate, False)
        validator.ValidateRequired(txtTransactionDate, -1, False)

        Return validator.Validated
    End Function

    Private Sub ConfirmOutcomesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtTransactionDate.Text = DateTime.Now.ToShortDateString()
        btnConfirmOutcomes.Enabled = ValidateInput()
    End Sub
End Class
End Namespace
