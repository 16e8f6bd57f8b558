' Registers a new procedure from the top button. At least one manager record must exist, or a
' message is shown and nothing else happens. When the ProcedureRegistrar wizard finishes, the work
' is saved, the list is refreshed, a finish dialog is shown and the new procedure is selected; OK
' in that dialog also runs the follow-up action chosen there. If the wizard asks for the old form,
' ManagerProcedureForm opens instead. The list is refreshed again at the end.
Imports System.Windows
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports CreditorClaims

Namespace OBVEVO.UI
Public Class UCTopProcedureItem

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim managerId As Guid = Guid.Empty


        managerId = WorkspaceState.CurrentManagerId
        RegisterNewProcedure(managerId)
        ' Marking the event handled stops the click from bubbling to parent elements.
        e.Handled = True
    End Sub

    Private Sub RegisterNewProcedure(managerId As Guid)
        Dim managerDs = ManagerBO.GetAll(Nothing)

        If managerDs.Manager.Count = 0 Then
            Common.Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
            Return
        End If

        ' When the workspace has no manager id, the current user's own manager id is used if
        ' present.
        If managerId = Guid.Empty AndAlso WorkspaceState.CurrentUser.ManagerId <> Guid.Empty Then
            managerId = WorkspaceState.CurrentUser.ManagerId
        End If
        Dim regWiz = New ProcedureRegistrar(managerId, WorkspaceState.CurrentUser.Id)
        Dim result = regWiz.RunRegistration()
        If result.IsRegisterFinished Then
            ' Saving before the refresh lets the reloaded list include the new procedure.
            CType(AMABaseController.Instance, MainController).Save()
            'обновляем
            CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")

            ' The result ids load the debtor name and procedure id that the finish dialog
            ' displays.
            Dim newDeptor = DeptorBO.GetById(result.DebtorId)
            Dim newManProc = ManagerProcedureBO.GetByManProcId(result.ManProcId)
            Dim frmShowDetailInfoProcedureRegister = New ProcedureFinishForm(newDeptor.Deptor(0).name, newManProc.ManagerProcedure(0).procedure_id)
            frmShowDetailInfoProcedureRegister.ShowDialog()
            ' Both branches select the new procedure; only OK goes on to run the chosen action.
            If (frmShowDetailInfoProcedureRegister.DialogResult <> DialogResult.OK) Then
                CType(AMABaseController.Instance, MainController).SelectManagerProcedure(newManProc.ManagerProcedure(0).manproc_id)

            Else
                CType(AMABaseController.Instance, MainController).SelectManagerProcedure(newManProc.ManagerProcedure(0).manproc_id)
                Select Case frmShowDetailInfoProcedureRegister.ResultAction
                    Case "ShowDebtorProperty"
                        Dim formOI As New DebtorForm(newManProc.ManagerProcedure(0).manproc_id)
                        formOI.ShowDialog()
                    Case "ShowPacketGenerate"
                        'генерация пакета документов
                        Dim mailNumbers As String() = Nothing
                        Dim ownerForm As Form = Nothing
                        If AMABaseController.Instance.View IsNot Nothing Then
                            ' TryCast gives Nothing when the view is not a Form, so the dialog
                            ' then opens without an owner.
                            ownerForm = TryCast(AMABaseController.Instance.View, Form)
                        End If
                        Dim packetForm = New PacketRequestForm(newManProc.ManagerProcedure(0).manproc_id, PartyKind.Debtor, Nothing)
                        If packetForm.ShowDialog(ownerForm) = DialogResult.OK Then
                            mailNumbers = packetForm._supplementaryFiles
                            ' Only when the packet form returned mail numbers are the matching
                            ' outgoing mail rows selected.
                            If mailNumbers IsNot Nothing AndAlso mailNumbers.Length > 0 Then
                                SelectMailOut(mailNumbers)
                            End If
                        End If

                    Case "ShowProcedureProperty" 'Просмотр свойств процедуры
                        Dim procPropertyForm = New ManagerProcedureForm(newManProc.ManagerProcedure(0).manproc_id, Nothing)
                        procPropertyForm.ShowDialog(AMABaseController.Instance.View)

                    Case "PrepareFedresursMessage"
                        Dim amaController = CType(AMABaseController.Instance, MainController)
                        amaController.PrepareFedresursMessage("Завершение регистрации процедуры", Nothing)
                        amaController.DoSendStatisticToDatamart(CType(77, Global.Interop.Datamart.DMStatisticSections), Nothing)
                End Select

            End If
        Else
            If result.IsUseOldForm Then
                ' The old form is opened with the workspace manager id and empty ids for the other
                ' two arguments.
                Dim manprocForm = New ManagerProcedureForm(WorkspaceState.CurrentManagerId, Guid.Empty, Guid.Empty)
                manprocForm.ShowDialog(AMABaseController.Instance.View)
            End If
        End If

        ' Runs in every path past the manager check, including a cancelled wizard.
        CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
    End Sub
    ''' <summary>
    ''' Clears the grid selection, then selects the first row whose "_mail_no" cell text equals each
    ''' number. Numbers with no matching row are skipped, so the selection may hold fewer rows than
    ''' numbers.
    ''' </summary>
    Private Sub SelectMailOut(mailNumbers As Object())
        Dim grid = CType(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()

        For Each mailNo As String In mailNumbers

            Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(dataRow) dataRow.Cells("_mail_no").Value.ToString() = mailNo)
            If row Is Nothing = False Then
                grid.SelectedRows.Add(row)
            End If
        Next
    End Sub
End Class

End Namespace
