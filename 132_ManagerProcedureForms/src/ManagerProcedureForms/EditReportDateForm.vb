' A modal dialog for choosing a report date. The masked box starts at today's date, and every text
' change reruns validation. OK is blocked for dates before the procedure date, while dates before
' the approval date only show a warning. On a confirmed OK the entered text is returned through
' ReportDateText, with DialogResult.OK.
Imports OBVEVO.Common.Validation

Namespace ManagerProcedureForms
Public Class EditReportDateForm

#Region "Поля"

    Public ReportDateText As String
    ''' <summary>
    ''' A report date earlier than this is still allowed, but it shows the label warning and needs a
    ''' Yes/No confirmation on OK.
    ''' </summary>
    Private m_approval_FU_Date As Date
    Private m_int_Procedure_Date As Date
    Private Const m_date_Message As String = "Указанная дата ранее даты утверждения ФУ"

#End Region

#Region "Конструкторы"

    Public Sub New(ByVal approvalDate As Date, ByVal procedureDate As Date)

        Me.InitializeComponent()

        Me.mtbDateReport.Text = Date.Now.ToShortDateString

        Me.m_approval_FU_Date = approvalDate

        Me.m_int_Procedure_Date = procedureDate

        validateEnabledBtnOk()

    End Sub

#End Region

#Region "Методы"

    Private Sub validateEnabledBtnOk()

        Dim DateValidationContext = New ValidationContext(Me.tltValidation)
        DateValidationContext.ValidateRequired(mtbDateReport)
        DateValidationContext.ValidateDate(mtbDateReport, False)
        ' Whether OK is enabled depends only on these three checks; the approval-date test below
        ' only sets the label text.
        DateValidationContext.ValidateDateMin(mtbDateReport, Me.m_int_Procedure_Date, "Дата отчета должна быть больше даты введения процедуры")

        Me.lblErrorText.Text = String.Empty

        Dim tmp As Date

        If (Date.TryParse(mtbDateReport.Text, tmp)) Then
            ' Only the date parts are compared. With an approval date of 10 March, a report date
            ' of 9 March shows the message, while 10 March does not.
            If (Date.Compare(tmp.Date, Me.m_approval_FU_Date.Date) < 0) Then
                Me.lblErrorText.Text = m_date_Message
            End If

        End If

        Me.btnOk.Enabled = DateValidationContext.Validated
    End Sub

    Public Sub SetReportDate(ByVal reportDate As Date)

        Me.mtbDateReport.Text = reportDate.ToShortDateString

    End Sub

    Private Sub UpdateValidation()
        validateEnabledBtnOk()
    End Sub

#End Region

#Region "Обработчики событий"

    Private Sub mtbDateReport_TextChanged(sender As Object, e As EventArgs) Handles mtbDateReport.TextChanged
        UpdateValidation()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Answering No returns without storing the text or closing the dialog, so the user can
        ' still change the date.
        If Date.Compare(Date.Parse(Me.mtbDateReport.Text).Date, Me.m_approval_FU_Date.Date) < 0 Then

            If (Not OBVEVO.Common.Alert.YesNo(Me, "Выбранная вами дата ранее даты назначения АУ." & vbNewLine & "Продолжить с выбранной датой?")) Then
                Exit Sub
            End If
        End If

        validateEnabledBtnOk()

        ReportDateText = mtbDateReport.Text

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

#End Region

End Class
End Namespace
