' Top-panel debtor button. It logs a datamart statistic and opens the debtor form modally for the
' current procedure. When the form closes with OK, it asks the controller to reload the procedure
' list, and it then sends an analytics event.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Public Partial Class UCMainDebtorProps
    Private Sub BtnDebtorProps_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim Total As MainController = CType(AMABaseController.Instance, MainController)
        Total.DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.ManagerProcedureListResults_DebtorGeneral, Nothing)
        Dim form = New DebtorForm(Me.CurrentState.ManProcId)
        form.ShowDialog()

        RefreshControls(form)

        AMA.Analytics.GoogleAnalytics.Instance().SendAction("Должник", "Click", "Верхняя панель")
    End Sub

    Private Sub RefreshControls(ByVal form As DebtorForm)
        ' Any other dialog result, such as Cancel, leaves the procedure list unchanged.
        If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
            CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
        End If
    End Sub

    Private ReadOnly Property CurrentState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
End Class
End Namespace
