Imports System.Windows.Controls
Imports Morpher.Russian
Imports System.Windows.Forms
Imports CreditorClaims

Namespace OBVEVO.UI
''' <summary>
''' Interaction logic for UCMainProcedureProps.xaml
''' </summary>
Partial Public Class UCMainProcedureProps

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub BtnProcedureProps_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim eManProcId As Guid = AMAState.ManProcId
        ' With no procedure selected, the button does nothing, and no statistics are sent.
        If eManProcId <> Guid.Empty Then
            CType(UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart( _
                Global.Interop.Datamart.DMStatisticSections.MainToolbarManagerProcedureProps, Nothing)
            Dim eCustody As New ManagerProcedureForm(eManProcId, Nothing)
            eCustody.ShowDialog(AMAState.MainForm)
            RefreshControls(eCustody)

            Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Click", "Верхняя панель")
        End If
    End Sub

    Private Sub RefreshControls(ByVal dialog As ManagerProcedureForm)
        Dim Controller As MainController = CType(UIBase.AMABaseController.Instance, MainController)
        Dim eManProcId As Guid = Controller.AMAState.ManProcId
        ' A debtor change or a deletion refreshes the list even when the dialog was not closed
        ' with OK.
        If dialog.DialogResult = System.Windows.Forms.DialogResult.OK OrElse _
            dialog.LastAction = ProcedureChange.DeptorChanged OrElse _
            dialog.LastAction = ProcedureChange.ProcedureDelete Then
            ' This takes the first row found for the current ManProcId. It is skipped after a
            ' delete or a move.
            If dialog.LastAction <> ProcedureChange.ProcedureDelete AndAlso _
                dialog.LastAction <> ProcedureChange.MoveProcedure Then
                WorkspaceState.CurrentManagerId = Data.BO.ManagerProcedureBO.GetByManProcId(eManProcId).ManagerProcedure(0).manager_id
            End If
            ' After a move or a replacement, the dialog's ProcedureId becomes the current
            ' procedure.
            If dialog.LastAction = ProcedureChange.MoveProcedure OrElse _
                dialog.LastAction = ProcedureChange.ActionReplacement Then
                Controller.AMAState.ProcedureID = dialog.ProcedureId
            End If
            ' PacketRequest skips the reload. Every other action that reaches this point refreshes
            ' the list.
            If dialog.LastAction <> ProcedureChange.PacketRequest Then
                Controller.DoCommand("RefreshProcedureList")
            End If
        End If
    End Sub

    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

End Class
End Namespace
