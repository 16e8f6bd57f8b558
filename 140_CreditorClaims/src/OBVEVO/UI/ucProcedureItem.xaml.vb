' When this control is clicked, it makes the procedure bound to it the main controller's current
' one. It loads that procedure's record by id and shows a warning if the license reports a
' read-only or warning state. It then passes the record's manager, deptor and procedure ids to the
' controller.
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class UCProcedureItem
    Inherits System.Windows.Controls.UserControl

    Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp

        If TypeOf sender Is UCProcedureItem Then

            Dim context = CType(sender, UCProcedureItem).DataContext

            If TypeOf context Is ProcedureItem Then
                Dim proc = CType(context, ProcedureItem)
                ' Clicking the item that is already current does nothing, so the lookup and the
                ' warnings only happen on a real switch.
                If Not proc.IsCurrent Then
                    Dim ctrl As ManagerProcedureForms.MainController = Nothing
                    ctrl = CType(AMABaseController.Instance, ManagerProcedureForms.MainController)

                    Dim ds As ManagerProcedureDS = Nothing
                    ds = BO.ManagerProcedureBO.GetByManProcId(proc.Id)

                    ' If no record matches the id, the controller state is reset to three empty
                    ' Guids, and the method returns before row 0 is read.
                    If ds.ManagerProcedure.Count = 0 Then
                        ctrl.SetState(Guid.Empty, Guid.Empty, Guid.Empty)
                        Return
                    End If

                    Dim row = ds.ManagerProcedure.Item(0)

                    ' The warnings are informational only: whatever the license state, the
                    ' controller is still switched to this procedure below.
                    If Not row.Ismanproc_idNull() Then

                        Dim state = CreditorClaims.LicenseManager.GetProcedureState(row.manproc_id)
                        If state = CreditorClaims.ItemState.ReadOnlyState Then
                            OBVEVO.Common.Alert.Warning(Nothing, OBVEVO.Common.Settings.Instance.ProcedureChangeReadOnlyMessage)
                        ElseIf state = CreditorClaims.ItemState.WarningState Then
                            OBVEVO.Common.Alert.Warning(Nothing, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
                        End If
                    End If

                    ' This is reached both when manproc_id is null and after any warning.
                    ctrl.SetState(row.manager_id, row.deptor_id, row.procedure_id)

                End If
            End If
        End If
    End Sub
    
End Class
End Namespace
