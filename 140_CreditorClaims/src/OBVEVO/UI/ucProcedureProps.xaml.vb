' On a click, this control opens the procedure edit dialog for a procedure id. A bound
' ProcedureItem supplies its own Id, and a bound MainToolbarState supplies the controller's
' current ManProcId. After the dialog closes, its LastAction decides what happens next: whether
' the workspace manager id and controller procedure id are updated, and whether the procedure list
' is refreshed. Every click also sends an analytics action and marks the event handled.
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class UCProcedureProps
    Inherits System.Windows.Controls.UserControl


    Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp

        If TypeOf sender Is UCProcedureProps Then

            Dim context = CType(sender, UCProcedureProps).DataContext
            Dim ctrl As ManagerProcedureForms.MainController = Nothing
            ctrl = CType(AMABaseController.Instance, ManagerProcedureForms.MainController)
            ' For any other kind of data context, procId stays Guid.Empty, so no dialog opens, but
            ' the analytics action below is still sent.
            Dim procId = Guid.Empty

            If TypeOf context Is ProcedureItem Then

                Dim proc = CType(context, ProcedureItem)
                procId = proc.Id

            ElseIf TypeOf context Is MainToolbarState Then
                procId = ctrl.AMAState.ManProcId
            End If

            ' This is read before the dialog opens, so the comparison below uses the procedure
            ' that was current at click time.
            Dim currentProcId = ctrl.AMAState.ManProcId
            If procId <> Guid.Empty Then
                Dim manProcRow = BO.ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure(0)
                ' The constructor takes the ids in the order manager, procedure, deptor, which
                ' differs from the deptor-before-procedure order used by SetState.
                Dim dlg As New ManagerProcedureForms.ManagerProcedureForm(manProcRow.manager_id, manProcRow.procedure_id, manProcRow.deptor_id)
                ' The follow-up work runs when the dialog returns OK, and also when LastAction is
                ' DeptorChanged or ProcedureDelete whatever the dialog result.
                If dlg.ShowDialog(ctrl.AMAState.MainForm) = System.Windows.Forms.DialogResult.OK OrElse dlg.LastAction = CreditorClaims.ProcedureChange.DeptorChanged _
                    OrElse dlg.LastAction = CreditorClaims.ProcedureChange.ProcedureDelete Then
                    ' Shared workspace and controller state is only touched when the edited
                    ' procedure is the current one.
                    If procId = currentProcId Then
                        ' After a delete or a move, the manager id is not re-read; otherwise it is
                        ' fetched again from storage to pick up edits made in the dialog.
                        If Not dlg.LastAction = CreditorClaims.ProcedureChange.ProcedureDelete AndAlso Not dlg.LastAction = CreditorClaims.ProcedureChange.MoveProcedure Then
                            CreditorClaims.WorkspaceState.CurrentManagerId = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure(0).manager_id
                        End If
                        ' After a move or an action replacement, the controller takes the
                        ' procedure id that the dialog reports.
                        If dlg.LastAction = CreditorClaims.ProcedureChange.MoveProcedure OrElse dlg.LastAction = CreditorClaims.ProcedureChange.ActionReplacement Then
                            ctrl.AMAState.ProcedureID = dlg.ProcedureId
                        End If
                    End If
                    ' The list is refreshed for any LastAction outside this exclusion list. For
                    ' example, DeptorChanged or ProcedureDelete triggers RefreshProcedureList,
                    ' while MoveProcedure or ScoringDone does not.
                    If dlg.LastAction <> CreditorClaims.ProcedureChange.PacketRequest AndAlso dlg.LastAction <> CreditorClaims.ProcedureChange.TaskWorkPerformed AndAlso
                           dlg.LastAction <> CreditorClaims.ProcedureChange.TaskWorkDone AndAlso dlg.LastAction <> CreditorClaims.ProcedureChange.TaskExecutiveDisciplineDone AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.TaskSendLetterSent AndAlso dlg.LastAction <> CreditorClaims.ProcedureChange.ScoringDone AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.ProcedureInsolvent AndAlso dlg.LastAction <> CreditorClaims.ProcedureChange.NeedApproveFBM AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.TaskActonReplacementDone AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.TaskCreditorMeetingDateSet AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.TaskCreditorMeetingcanceled AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.MoveProcedure AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.TaskManagerApproved AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.LastExportToEFRSBDeleted AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.CompleteActiveTask AndAlso
                            dlg.LastAction <> CreditorClaims.ProcedureChange.CreditorTaskFromMeetingTemplateCreate Then
                        ctrl.DoCommand("RefreshProcedureList")
                    End If
                End If
            End If
            ' This is sent on every mouse-up that reaches this branch, whether or not a dialog was
            ' shown.
            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Процедура", "Click", "Список процедур")
        End If

        ' Marking the routed MouseUp as handled keeps enclosing elements from treating this click
        ' as their own.
        e.Handled = True

    End Sub
End Class
End Namespace
