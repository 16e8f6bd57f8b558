' Runs host-application actions for IMonitoringProceduresBridge. Printing the procedure list uses
' the main form's current list and then records the action in Google Analytics and in the Datamart
' statistics. Printing the debtor list includes closed debtors or only open ones, according to the
' same setting that GetShowClosedProceduresValue reports. The remaining members read the edition
' and current manager from WorkspaceState.
Imports GARTARO.MonitoringProcedures.Main
Imports Interop.Datamart
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims

    Public Class MonitoringProceduresBridge
        Implements IMonitoringProceduresBridge


        Public Sub OpenManagerProcedureListDoc() Implements IMonitoringProceduresBridge.OpenManagerProcedureListDoc
            ' DirectCast throws InvalidCastException if the controller instance is not a
            ' MainController.
            Dim controller = DirectCast(AMABaseController.Instance, MainController)
            ReportBO.PrintManagerProcedureList(controller.AMAState.MainForm.ProceduresList)
            GoogleAnalytics.Instance().SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
            controller.DoSendStatisticToDatamart(DMStatisticSections.dmssPrintList, Nothing)
        End Sub


        Public Sub OpenDebtorListDoc() Implements IMonitoringProceduresBridge.OpenDebtorListDoc
            ' With the show-closed setting off, only open debtors are printed.
            If Settings.Instance.AManagerProcedureShowClosed Then
                ReportBO.PrintDeptorList(BO.DeptorBO.GetAll(True, Nothing))
            Else
                ReportBO.PrintDeptorList(BO.DeptorBO.GetOpened)

            End If
        End Sub

        Public Function GetAmaEdition() As String Implements IMonitoringProceduresBridge.GetGartaroEdition
            Return WorkspaceState.ProductEdition
        End Function

        Public Function GetUserManager() As Guid Implements IMonitoringProceduresBridge.GetUserManager
            Return WorkspaceState.CurrentManagerId
        End Function

        Public Function GetShowClosedProceduresValue() As Boolean Implements IMonitoringProceduresBridge.GetShowClosedProceduresValue
            Return Settings.Instance.AManagerProcedureShowClosed
        End Function
    End Class
End Namespace
