' A modal dialog that collects a reason for moving a claim and an inclusion date. The constructor
' shows a queue description built from the queue and kind codes, pre-fills today's date and an
' optional reason, and starts with OK disabled. Every edit to either text box re-runs validation
' to toggle OK. OK copies both texts into the public fields and closes with DialogResult.OK, so
' callers read the fields only after that result.
Imports OBVEVO.Common.Validation
Imports log4net

Namespace ManagerProcedureForms
Public Class MoveClaimForm
    ''' <summary>
    ''' Set only in btnOk_Click; they stay Nothing if the dialog is cancelled.
    ''' </summary>
    Public ReasonMove As String
    Public ReasonIncludeDate As String

#Region "Private member"
    Private Shared Log As ILog = LogManager.GetLogger(GetType(MoveClaimForm))

#End Region
    Public Sub New(claimQueue As Byte, claimKind As Byte, fourthQueue As Boolean, Optional reasonText As String = "")
        InitializeComponent()
        txtReasonIncludeDate.Text = DateTime.Now.ToShortDateString
        lblQueue.Text = BuildQueueText(claimQueue, claimKind, fourthQueue)
        ' The assignment below can raise TextChanged and re-enable OK, but only if it changes the
        ' text.
        btnOk.Enabled = False
        txtReasonMove.Text = reasonText
    End Sub

    Private Function BuildQueueText(claimQueue As Byte, claimKind As Byte, fourthQueue As Boolean) As String
        Dim s As String = String.Empty

        ' Queue 50 takes its own branch, so it never gets the " за реестром" suffix even with a
        ' kind phrase.
        If claimQueue = 50 Then
            s = "В очередь предшествующую выплате ликвидационной квоты, "
            Select Case claimKind
                Case 1
                    s &= "обеспеченное залогом"
                Case 2
                    s &= "не обеспеченное залогом"
                Case 4
                    s &= "штрафные санкции"
                Case Else
            End Select
        Else

            ' Any other queue code leaves s empty, and an unlisted kind adds nothing after the
            ' prefix.
            Select Case claimQueue
                Case 3, 10, 43, 44 : Select Case claimQueue
                        ' Queue 3 uses fourthQueue to choose between the fourth and third wording.
                        Case 3 : s = $"В {IIf(fourthQueue, "четвёртую", "третью")} очередь, "
                        Case 10, 43 : s = "В третью очередь, "
                        Case 44 : s = "В четвёртую очередь, "
                    End Select
                    Select Case claimKind
                        Case 1
                            s &= "обеспеченное залогом"
                        Case 2
                            s &= "не обеспеченное залогом"
                        Case 4
                            s &= "штрафные санкции"
                        Case Else
                    End Select
                Case 1, 41
                    s = "В первую очередь"
                Case 2, 42
                    s = "Во вторую очередь"
            End Select
            ' For example, queue 43 with kind 2 gives the third-queue prefix, the "not secured by
            ' pledge" phrase, then this suffix.
            If claimQueue >= 41 AndAlso claimQueue <= 44 Then
                s &= " за реестром"
            End If
        End If


        Return s
    End Function


    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ReasonMove = txtReasonMove.Text
        ReasonIncludeDate = txtReasonIncludeDate.Text
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Both boxes share this handler. On an exception the error is logged and OK keeps its previous
    ''' state.
    ''' </summary>
    Private Sub txtReasonMove_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReasonIncludeDate.TextChanged, txtReasonMove.TextChanged
        Try
            btnOk.Enabled = ValidateAdd()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Function ValidateAdd() As Boolean

        Dim validationContext As ValidationContext =
                New ValidationContext(tipValidation)

        validationContext.ValidateRequired(txtReasonMove, -1, False)
        validationContext.ValidateRequired(txtReasonIncludeDate, -1, False)
        validationContext.ValidateDate(txtReasonIncludeDate, False)

        ' True only if all three checks above passed.
        Return validationContext.Validated

    End Function

End Class
End Namespace
