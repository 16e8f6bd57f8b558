' Runs registration of a new procedure from the top panel button through ProcedureRegistrar. When
' registration finishes, it refreshes the procedure list, shows a finish dialog for the new debtor
' and procedure, switches to that procedure, and then carries out the follow-up action the dialog
' reports. When the registrar asks for the old form, the ManagerProcedureForm dialog opens
' instead. Every path past the manager check ends with another list refresh.
Imports System.Windows
Imports System.Windows.Controls
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports ManagerProcedureForms

Namespace OBVEVO.UI
Partial Public Class UCTopProcedureItem

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim manager_id As Guid = Guid.Empty
        manager_id = WorkspaceState.CurrentManagerId

        RegisterNewProcedure(manager_id)
        ' Marks the click handled so it does not travel further up the element tree.
        e.Handled = True
    End Sub

    Private Sub RegisterNewProcedure(managerId As Guid)
        ' Registration stops with a message when no manager record exists at all.
        If BO.ManagerBO.GetAll(Nothing).Manager.Count = 0 Then
            OBVEVO.Common.Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
            Exit Sub
        End If

        'Если Manager.Id не указан получим его у текущего управляющего
        If (managerId = Guid.Empty) Then
            ' Falls back to the current user's manager id only when that id is set; otherwise
            ' managerId stays empty.
            If (WorkspaceState.CurrentUser.ManagerId <> Guid.Empty) Then managerId = WorkspaceState.CurrentUser.ManagerId
        End If

        Dim proProcessor As New ProcedureRegistrar(managerId, WorkspaceState.CurrentUser.Id)
        Dim tempRec As Global.GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer = proProcessor.RunRegistration()

        If tempRec.IsRegisterFinished Then
            DirectCast(AMABaseController.Instance, MainController).ShowActionSection()
            DirectCast(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")

            ' Debtor and procedure records are read by the ids the registrar returned, and their
            ' first rows are used.
            Dim debtorDS As DeptorDS = BO.DeptorBO.GetById(tempRec.DebtorId)
            Dim managerProcedureDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(tempRec.ManProcId)

            Dim regres As New ProcedureFinishForm(debtorDS.Deptor(0).name, managerProcedureDS.ManagerProcedure.Item(0).procedure_id)
            regres.ShowDialog()

            ' Both dialog outcomes switch to the new procedure; only OK goes on to run the pending
            ' action.
            If regres.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                DirectCast(AMABaseController.Instance, MainController).SwitchToProcedure(managerProcedureDS.ManagerProcedure.Item(0).manproc_id)
            Else
                DirectCast(AMABaseController.Instance, MainController).SwitchToProcedure(managerProcedureDS.ManagerProcedure.Item(0).manproc_id)

                'Таким же образом, как при выделении процедуры на панельке, переакриваем нужную нам форму
                Select Case regres.PendingAction

                    Case "ShowDebtorProperty"
                        Dim f As New DebtorForm(managerProcedureDS.ManagerProcedure.Item(0).manproc_id)
                        f.ShowDialog()

                    Case "ShowPacketGenerate"
                        Dim docs As String()
                        Dim activeForm As System.Windows.Forms.Form = Nothing
                        ' The packet dialog is owned by the main view when that view is a Windows
                        ' Forms form, and has no owner otherwise.
                        If AMABaseController.Instance.View IsNot Nothing Then
                            activeForm = TryCast(AMABaseController.Instance.View, System.Windows.Forms.Form)
                        End If
                        Dim frm As New PacketRequestForm(managerProcedureDS.ManagerProcedure.Item(0).manproc_id, PartyKind.Debtor, Nothing)
                        If frm.ShowDialog(activeForm) = System.Windows.Forms.DialogResult.OK Then
                            docs = frm.SelectedDocuments
                            ' With no documents chosen, Exit Select leaves the Select Case without
                            ' touching the grid.
                            If docs Is Nothing OrElse docs.Length <= 0 Then
                                Exit Select
                            End If
                            SelectMailOut(docs)

                        End If

                    Case "ShowProcedureProperty"
                        'Диалог свойств процедуры
                        Dim x As New ManagerProcedureForm(managerProcedureDS.ManagerProcedure.Item(0).manproc_id, CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                        x.ShowDialog(DirectCast(AMABaseController.Instance.View, System.Windows.Forms.IWin32Window))

                    Case "PrepareFedresursMessage"
                        Dim ci = DirectCast(AMABaseController.Instance, MainController)
                        ci.PrepareFedresursMessage("Завершение регистрации процедуры", Nothing, Nothing, Nothing)
                        ci.DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.RegisterProcedureElrolorMessageFromRegisterProcedure, Nothing)
                End Select
            End If
        Else
            ' Registration that did not finish opens the old registration form only when the
            ' registrar asks for it.
            If tempRec.IsUseOldForm Then
                Dim prop As New ManagerProcedureForm(WorkspaceState.CurrentManagerId, Guid.Empty, Guid.Empty)
                prop.ShowDialog(DirectCast(AMABaseController.Instance.View, System.Windows.Forms.IWin32Window))
            End If
        End If

        ' Runs on every path past the manager check, including cancelled registration and the old
        ' form.
        DirectCast(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
    End Sub

    ''' <summary>
    ''' Clears the content grid's selection, then for each number selects the first data row whose
    ''' "_mail_no" cell text equals it. Numbers with no matching row are skipped. Each number scans
    ''' the rows from the start.
    ''' </summary>
    Private Sub SelectMailOut(mailNumbers As Object())
        Dim contentgrid As Xceed.Grid.GridControl = DirectCast(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid
        contentgrid.SelectedRows.Clear()

        Dim card_nums As Object() = mailNumbers

        For Each Doc As Object In card_nums
            Dim cn As String = CStr(Doc)
            Dim _AddressedRows As Xceed.Grid.DataRow = Enumerable.FirstOrDefault(Enumerable.Cast(Of Xceed.Grid.DataRow)(CType(contentgrid.DataRows, IEnumerable)), Function(row) row.Cells("_mail_no").Value.ToString() = cn)
            If _AddressedRows IsNot Nothing Then contentgrid.SelectedRows.Add(_AddressedRows)
        Next
    End Sub
End Class
End Namespace
