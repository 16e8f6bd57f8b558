' Two user controls turn mouse-up clicks on procedure entries into calls on the shared
' MainController instance. Clicking an item that is not current looks up its manager-procedure
' record and may show a license warning. It then asks the controller to select that record's
' manager, deptor and procedure. Clicking the properties control resolves a manager-procedure Id
' and opens ManagerProcedureForm modally for the first matching record. Depending on the form's
' result and CurrentAction, it then updates workspace or controller state and refreshes the
' procedure list.
Imports System.Windows.Input
Imports ManagerProcedureForms
Imports OBVEVO.Common

Namespace OBVEVO.UI
    Partial Public Class UCProcedureItem
        Inherits System.Windows.Controls.UserControl

        Public Sub New()
            Me.InitializeComponent()
        End Sub

        Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
            If TypeOf sender Is UCProcedureItem AndAlso (TypeOf DirectCast(sender, UCProcedureItem).DataContext Is ProcedureItem) Then
                Dim Process = DirectCast(DirectCast(sender, UCProcedureItem).DataContext, ProcedureItem)

                ' Clicking the item that is already current does nothing, so no lookup or
                ' reselection happens.
                If Not DirectCast(DirectCast(sender, UCProcedureItem).DataContext, ProcedureItem).IsCurrent Then
                    Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

                    Dim ItemsDataTable = Data.BO.ManagerProcedureBO.GetByManProcId(Process.Id)
                    ' When no record matches the Id, the selection is cleared by passing
                    ' Guid.Empty for all three keys.
                    If ItemsDataTable.ManagerProcedure.Count = 0 Then
                        controller.SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, Nothing)

                        Return
                    End If
                    With ItemsDataTable.ManagerProcedure.Item(0)
                        ' The license check runs only when manproc_id is present. Both warning
                        ' states just show a message and never stop the selection below.
                        If Not .Ismanproc_idNull Then
                            Select Case LicenseManager3.GetProcedureState(.manproc_id)
                                Case ValidationState.ReadOnlyState
                                    Alert.Warning(Nothing, Settings.Instance.ProcedureChangeReadOnlyMessage)

                                Case ValidationState.WarningState
                                    Alert.Warning(Nothing, Settings.Instance.ProcedureWarningOnlyMessage)
                            End Select
                        End If
                        ' This runs after any warning, so read-only and warning-state procedures
                        ' are still selected.
                        controller.SelectManagerProcedure(.manager_id, .deptor_id, .procedure_id, Nothing)
                    End With
                End If
            End If
        End Sub

    End Class


    Partial Public Class UCProcedureProps
        Inherits System.Windows.Controls.UserControl

        Public Sub New()
            Me.InitializeComponent()
        End Sub

        Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp

            If TypeOf sender Is UCProcedureProps Then
                Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)

                ' ReSharper disable PossiblyMistakenUseOfParamsMethod

                Dim manProcId As Guid = Guid.Empty
                ' The DataContext decides where the Id comes from. Any other DataContext leaves
                ' Guid.Empty, which skips the dialog, though the analytics action is still sent.
                If TypeOf (DirectCast(sender, UCProcedureProps).DataContext) Is ProcedureItem Then
                    manProcId = DirectCast(DirectCast(sender, UCProcedureProps).DataContext, ProcedureItem).Id
                ElseIf TypeOf (DirectCast(sender, UCProcedureProps).DataContext) Is MainToolbarState Then
                    manProcId = controller.AMAState.ManProcId
                End If

                ' This is captured before the dialog opens, so the later comparison tells whether
                ' the edited procedure is the one currently selected.
                Dim CurMPId = controller.AMAState.ManProcId

                If manProcId <> Guid.Empty Then
                    Dim ItemsDataTable = Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)
                    If ItemsDataTable.ManagerProcedure.Count > 0 Then
                    With ItemsDataTable.ManagerProcedure.Item(0)
                        Dim F = New ManagerProcedureForm(.manager_id, .procedure_id, .deptor_id)

                        ' ShowDialog always runs first, and CurrentAction is read only when the
                        ' result is not OK. So DeptorChanged or ProcedureDelete count as changes
                        ' even after a non-OK close.
                        If (F.ShowDialog(controller.AMAState.MainForm) = System.Windows.Forms.DialogResult.OK) OrElse (F.CurrentAction = ProcedureNotice.DeptorChanged) OrElse (F.CurrentAction = ProcedureNotice.ProcedureDelete) Then
                            If manProcId = CurMPId Then
                                If Not (F.CurrentAction = ProcedureNotice.ProcedureDelete OrElse F.CurrentAction = ProcedureNotice.MoveProcedure) Then
                                    ' The record is read again after the dialog so the current
                                    ' manager reflects any change made in the form. This is
                                    ' skipped for delete and move actions.
                                    WorkspaceState.CurrentManagerId = Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.Item(0).manager_id
                                End If
                                If F.CurrentAction = ProcedureNotice.MoveProcedure OrElse F.CurrentAction = ProcedureNotice.ActionReplacement Then
                                    controller.AMAState.ProcedureID = F.ProcedureId
                                End If
                            End If

                            ' A PacketRequest result is the only accepted outcome that leaves the
                            ' procedure list unrefreshed.
                            If Not (F.CurrentAction = ProcedureNotice.PacketRequest) Then
                                controller.DoCommand("RefreshProcedureList")
                            End If
                        End If
                    End With
                    End If
                End If

                ' ReSharper restore PossiblyMistakenUseOfParamsMethod

                Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Click", "Список процедур")
            End If

            ' The event is marked handled for every click, whatever the sender, so the routed
            ' mouse-up stops here.
            e.Handled = True

        End Sub
    End Class
End Namespace
