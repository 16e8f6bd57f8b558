' Shows a dialog for moving a creditor claim to another queue and collecting the reason and the
' inclusion date. The constructor builds the target-queue caption from the queue code, the part
' and the procedure flag. It also prefills today's date and an optional reason. Every edit to
' either text box revalidates both and toggles OK. OK copies both texts into the public fields and
' closes with DialogResult.OK, so callers read the fields only after that result.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class MoveClaimToQueueForm

    Private Shared ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MoveClaimToQueueForm))

    ''' <summary>
    ''' Both fields are set only in btnOk_Click, so they stay Nothing if the dialog is cancelled.
    ''' </summary>
    Public MoveReason As String
    Public IncludeDateReason As String
    ''' <summary>
    ''' Форма Перенос требования в другую очередь
    ''' </summary>
    Public Sub New(ByVal queue As Byte, ByVal part As Byte, ByVal IsOpenProcedure As Boolean, Optional ByVal ReasonMoveText As String = "")
        InitializeComponent()

        txtReasonIncludeDate.Text = DateTime.Now.ToShortDateString
        lblQueue.Text = CreateStringWitchQueu(queue, part, IsOpenProcedure)
        ' This must run after the date is set, because that assignment already fired validation.
        ' With a non-empty prefilled reason, the TextChanged from the next line can re-enable OK.
        btnOk.Enabled = False
        txtReasonMove.Text = ReasonMoveText
    End Sub

    ''' <summary>
    ''' For example, queue 3 with an open procedure and part 1 gives "В четвёртую очередь,
    ''' обеспеченное залогом". Parts other than 1, 2 and 4 leave a trailing ", ". Codes not listed,
    ''' other than 50, return an empty string.
    ''' </summary>
    Private Function CreateStringWitchQueu(ByVal queue As Byte, ByVal part As Byte, ByVal IsOpenProcedure As Boolean) As String
        Dim Result As String = String.Empty
        If (queue <> 50) Then
            Select Case queue
                Case 3, 10, 43, 44
                    Select Case queue
                        Case 3
                            Result = String.Format("В {0} очередь, ", IIf(IsOpenProcedure = True, "четвёртую", "третью"))
                        Case 10, 43
                            Result = "В третью очередь, "
                        Case 44
                            Result = "В четвёртую очередь, "
                    End Select
                    Select Case part
                        Case 1
                            Result += "обеспеченное залогом"
                        Case 2
                            Result += "не обеспеченное залогом"
                        Case 4
                            Result += "штрафные санкции"
                    End Select
                Case 1, 41
                    Result = "В первую очередь"
                Case 2, 42
                    Result = "Во вторую очередь"
            End Select
            ' Codes 41 to 44 get a suffix after any collateral text, e.g. queue 43, part 2 gives "В
            ' третью очередь, не обеспеченное залогом за реестром".
            If (queue >= 41 AndAlso queue <= 44) Then Result += " за реестром"
        Else
            ' Code 50 skips the " за реестром" suffix but appends the same part texts.
            Result = "В очередь предшествующую выплате ликвидационной квоты, "
            Select Case part
                Case 1
                    Result += "обеспеченное залогом"
                Case 2
                    Result += "не обеспеченное залогом"
                Case 4
                    Result += "штрафные санкции"
            End Select
        End If

        Return Result
    End Function

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        MoveReason = Me.txtReasonMove.Text
        IncludeDateReason = Me.txtReasonIncludeDate.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both text boxes share this handler. If validation throws, the error is logged and OK keeps
    ''' its previous state.
    ''' </summary>
    Private Sub txtReasonMove_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReasonMove.TextChanged, txtReasonIncludeDate.TextChanged
        Try
            btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both boxes are required, and the date box must also hold a valid date. OK is enabled only
    ''' when every check passes.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim context As New ValidationContext(Me.tipValidation)

        ' обязательные поля
        context.ValidateRequired(Me.txtReasonMove, -1, False)
        context.ValidateRequired(Me.txtReasonIncludeDate, -1, False)
        context.ValidateDate(Me.txtReasonIncludeDate, False)

        Return context.Validated
    End Function

End Class
End Namespace
