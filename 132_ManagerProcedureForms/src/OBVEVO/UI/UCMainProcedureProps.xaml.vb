' Top-panel procedure button. It opens the procedure form for the current procedure, owned by the
' main window. After the form closes, it updates the workspace state according to the dialog
' result and the action the form reports.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Public Partial Class UCMainProcedureProps
    Private Sub BtnProcedureProps_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim man_proc_id As Guid = Me.CurrentState.ManProcId
        ' Guid.Empty means no procedure is selected, so nothing is logged or opened.
        If man_proc_id <> Guid.Empty Then
            Dim AMABase As MainController = CType(AMABaseController.Instance, MainController)
            AMABase.DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.ManagerProcedureListResults_ProcedureGeneral, Nothing)

            Dim form As New ManagerProcedureForm(man_proc_id, Nothing)
            form.ShowDialog(CType(Me.CurrentState.MainForm, IWin32Window))

            RefreshControls(form)

            AMA.Analytics.GoogleAnalytics.Instance().SendAction("Процедура", "Click", "Верхняя панель")
        End If
    End Sub

    Private Sub RefreshControls(ByVal form As ManagerProcedureForm)
        Dim AMA_base As MainController = CType(AMABaseController.Instance, MainController)
        Dim man_proc_id As Guid = AMA_base.AMAState.ManProcId

        ' Proceeds on OK, or on a debtor change or deletion even without OK. Example: OK with
        ' MoveProcedure skips the manager reload, takes ProcedureID from the form and refreshes
        ' the list.
        If (form.DialogResult = System.Windows.Forms.DialogResult.OK) OrElse form.CurrentAction = ProcedureNotice.DeptorChanged OrElse form.CurrentAction = ProcedureNotice.ProcedureDelete Then
            If form.CurrentAction <> ProcedureNotice.ProcedureDelete AndAlso form.CurrentAction <> ProcedureNotice.MoveProcedure Then
                ' Re-reads manager_id from the first record returned for the procedure into the
                ' shared static WorkspaceState.CurrentManagerId.
                WorkspaceState.CurrentManagerId = Data.BO.ManagerProcedureBO.GetByManProcId(man_proc_id).ManagerProcedure(0).manager_id
            End If
            If form.CurrentAction = ProcedureNotice.MoveProcedure OrElse form.CurrentAction = ProcedureNotice.ActionReplacement Then
                AMA_base.AMAState.ProcedureID = form.ProcedureId
            End If
            ' PacketRequest is the only action here that does not reload the list.
            If form.CurrentAction <> ProcedureNotice.PacketRequest Then
                AMA_base.DoCommand("RefreshProcedureList")
            End If
        End If
    End Sub

    Private ReadOnly Property CurrentState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
End Class
End Namespace
