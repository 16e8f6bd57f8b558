' Fills a modal message form with the debtor's details, the case number and the manager's inn,
' then loads the debtor's stored messages into it. Handlers attached before the dialog opens save
' new messages and deletions under the same debtor id.
Imports OBVEVO.Data.BO
Imports OBVEVO.SharpUtils.ElrolorMessage

Namespace OBVEVO.Interop
Public Module ShowEfrsbMessages
    Public Sub ShowMessages(manProcRow As Data.ManagerProcedureDS.ManagerProcedureRow, debtorRow As Data.DeptorDS.DeptorRow, token As String)

        Dim ElrolorForm As New FormElrolorMessages(token)
        ElrolorForm.textBoxDebtorName.Text = debtorRow.name
        ElrolorForm.txtInn.Text = debtorRow.inn
        ElrolorForm.txtJudgeName.Text = manProcRow.judge_name
        ' Reading a null column of a typed row throws, so these optional fields are set only when
        ' present.
        If Not debtorRow.IsogrnNull Then ElrolorForm.txtOgrn.Text = debtorRow.ogrn
        If Not debtorRow.IssnilsNull Then ElrolorForm.txtSnils.Text = debtorRow.snils
        ElrolorForm.txtCaseNumber.Text = manProcRow.verdict_def_id

        Dim ds = ManagerBO.GetById(manProcRow.manager_id)
        ' With no matching manager row, ManagerInn stays unset.
        If ds.Manager.Count > 0 Then
            Dim manRow As Data.ManagerDS.ManagerRow = ds.Manager(0)
            If Not manRow.IsinnNull Then
                ElrolorForm.ManagerInn = manRow.inn
            End If
        End If

        ElrolorForm.DataLoad(ElrolorMessagesBO.GetAllElrolorMessagesByDebtorId(debtorRow.deptor_id))
        ' New messages are saved without reloading the list, unlike deletions below.
        AddHandler ElrolorForm.OnNewMessages, Sub(msList)
                                               For Each message In msList
                                                   ElrolorMessagesBO.AddMessage(debtorRow.deptor_id, message)
                                               Next
                                           End Sub
        AddHandler ElrolorForm.OnDeleteMessage, Sub(elem)
                                                 ElrolorMessagesBO.DeleteMessage(elem.MessageId)
                                                 ElrolorForm.DataLoad(ElrolorMessagesBO.GetAllElrolorMessagesByDebtorId(debtorRow.deptor_id))
                                             End Sub
        ' Blocks until the form closes, so the handlers must already be attached.
        ElrolorForm.ShowDialog()
        ' A form shown with ShowDialog is not disposed on close, so it is released here.
        ElrolorForm.Dispose()
    End Sub

End Module
End Namespace
