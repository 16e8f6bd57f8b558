' Dialog for picking a report date: it opens with today's date, and RefreshState re-runs the
' checks on every edit. btnOk is enabled only when the validation context passes the required,
' date-format and minimum-date checks. A date earlier than the appointment date only shows label
' text at first, then asks for confirmation on OK. The chosen value is returned as text in
' ResultDate.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Public Class EditReportDateForm
    Public ResultDate As String
    Private _appointmentDate As Date
    Private _procedureStartDate As Date
    Const DateBeforeApprovalMessage As String = "Указанная дата ранее даты утверждения ФУ"
    Public Sub New(ByVal appointmentDate As Date, ByVal startDate As Date)
        InitializeComponent()
        ' Добавьте код конструктора после вызова InitializeComponent().
        mtbDateReport.Text = Date.Now.ToShortDateString()
        _appointmentDate = appointmentDate
        _procedureStartDate = startDate
        ' Runs once here so btnOk's state already matches the prefilled date before any edit.
        RefreshState()
    End Sub
    Private Sub RefreshState()
        Dim validation As New ValidationContext(tltValidation)

        validation.ValidateRequired(mtbDateReport)
        validation.ValidateDate(mtbDateReport, False)
        validation.ValidateDateMin(mtbDateReport, _procedureStartDate, "Дата отчета должна быть больше даты введения процедуры")

        lblErrorText.Text = String.Empty
        Dim reportDate As Date
        If Date.TryParse(mtbDateReport.Text, reportDate) Then
            ' Only calendar days are compared. This warning does not touch btnOk.Enabled, which
            ' depends only on the validation context.
            If Date.Compare(reportDate.Date, _appointmentDate.Date) < 0 Then
                lblErrorText.Text = DateBeforeApprovalMessage
            End If
        End If

        btnOk.Enabled = validation.Validated
    End Sub
    Public Sub SetReportDate(ByVal value As Date)
        mtbDateReport.Text = value.ToShortDateString
    End Sub
    Private Sub mtbDateReport_TextChanged() Handles mtbDateReport.TextChanged
        RefreshState()
    End Sub
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' With a date on or after the appointment date, OrElse skips the Yes/No prompt. Otherwise
        ' the dialog closes only if the user answers Yes, and a No leaves it open.
        If Date.Compare(Date.Parse(mtbDateReport.Text).Date, _appointmentDate.Date) >= 0 OrElse
            Alert.YesNo(Me, "Выбранная вами дата ранее даты назначения АУ." & vbCrLf & "Продолжить с выбранной датой?") Then
            RefreshState()
            ' The text box contents are stored, not a Date value.
            ResultDate = mtbDateReport.Text
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
End Namespace
