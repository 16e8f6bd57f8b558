' Toolbar control that opens the debtor dialog for the current procedure and reloads the procedure
' list after the dialog is confirmed. A click logs a datamart statistic, shows DebtorForm modally,
' refreshes and then sends an analytics action.
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Morpher.Russian
Imports CreditorClaims


Namespace OBVEVO.UI
''' <summary>
''' Interaction logic for UCMainDebtorProps.xaml
''' </summary>
Partial Public Class UCMainDebtorProps

    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub BtnDebtorProps_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        CType(UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart( _
            Global.Interop.Datamart.DMStatisticSections.MainToolbarDebtorProps, Nothing)

        ' Using disposes the form once it closes, so RefreshControls must read DialogResult inside
        ' this block.
        Using eDebtorProps As New DebtorForm(AMAState.ManProcId)
            eDebtorProps.ShowDialog()

            RefreshControls(eDebtorProps)
        End Using

        Analytics.GoogleAnalytics.Instance.SendAction("Должник", "Click", "Верхняя панель")
    End Sub

    Private Sub RefreshControls(ByVal dialog As DebtorForm)
        ' Only an OK result asks the main controller to reload the procedure list; any other close
        ' leaves the list as it is.
        If dialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
            CType(UIBase.AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
        End If
    End Sub

    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

End Class
End Namespace
