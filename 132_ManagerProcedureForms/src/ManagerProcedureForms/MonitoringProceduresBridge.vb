' Implements the monitoring-procedures bridge on top of host state: it prints the procedure and
' debtor lists, reports the edition and current manager, and keeps a per-user tab layout. The
' layouts of all users live in one settings string holding a JSON object that maps a user Guid to
' a position string. GetTabsPosition reads that object, and SaveTabsPosition rewrites it whole.
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
Public Class MonitoringProceduresBridge
    Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge

    ''' <summary>
    ''' Prints the procedures shown in the main form's list, then records the action both in Google
    ''' Analytics and in the datamart statistics.
    ''' </summary>
    Public Sub OpenManagerProcedureListDoc() Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.OpenManagerProcedureListDoc
        Dim MP As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        OBVEVO.Reports.BO.ReportBO.PrintManagerProcedureList(MP.AMAState.MainForm.ProceduresList)
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
        MP.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.UCProcedureSelectorPrintProcedures, Nothing)
    End Sub

    ''' <summary>
    ''' The same show-closed setting returned by GetShowClosedProceduresValue decides whether closed
    ''' debtors are printed too.
    ''' </summary>
    Public Sub OpenDebtorListDoc() Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.OpenDebtorListDoc
        If OBVEVO.Common.Settings.Instance.AManagerProcedureShowClosed Then
            OBVEVO.Reports.BO.ReportBO.PrintDeptorList(OBVEVO.Data.BO.DeptorBO.GetAll(True, Nothing))
        Else
            OBVEVO.Reports.BO.ReportBO.PrintDeptorList(OBVEVO.Data.BO.DeptorBO.GetOpened())
        End If
    End Sub

    Public Function GetAmaEdition() As String Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.GetGartaroEdition
        Return WorkspaceState.ProductEdition
    End Function

    Public Function GetUserManager() As Guid Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.GetUserManager
        Return WorkspaceState.CurrentManagerId
    End Function

    Public Function GetShowClosedProceduresValue() As Boolean Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.GetShowClosedProceduresValue
        Return OBVEVO.Common.Settings.Instance.AManagerProcedureShowClosed
    End Function

    ''' <summary>
    ''' Falls back to "vertical" when the setting is empty or has no entry for the current user; for
    ''' example, a stored map holding only user A's "horizontal" still gives user B "vertical".
    ''' </summary>
    Public Function GetTabsPosition() As String Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.GetTabsPosition
        Dim tabsPosition = "vertical"
        If Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView) Then
            Dim userTabs As Dictionary(Of Guid, String) = JsonConvert.DeserializeObject(Of Dictionary(Of Guid, String))(OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView)
            If userTabs.ContainsKey(WorkspaceState.CurrentUser.Id) Then
                tabsPosition = userTabs(WorkspaceState.CurrentUser.Id)
            End If
        End If
        Return tabsPosition
    End Function

    ''' <summary>
    ''' Inserts or replaces the current user's entry. An empty setting starts a new one-entry map;
    ''' otherwise the existing map is deserialized, the entry is replaced or added, and the whole
    ''' map is written back, so other users' choices are kept.
    ''' </summary>
    Public Sub SaveTabsPosition(tabsPosition As String) Implements GARTARO.MonitoringProcedures.Main.IMonitoringProceduresBridge.SaveTabsPosition
        Dim userid As Guid = WorkspaceState.CurrentUser.Id
        Dim post As Dictionary(Of Guid, String)
        If String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView) Then
            post = New Dictionary(Of Guid, String) From {{userid, tabsPosition}}
            OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView = JsonConvert.SerializeObject(post)
            Return
        End If

        Dim userTabs As Dictionary(Of Guid, String) = JsonConvert.DeserializeObject(Of Dictionary(Of Guid, String))(OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView)
        If userTabs.ContainsKey(userid) Then
            userTabs(userid) = tabsPosition
        Else
            userTabs.Add(userid, tabsPosition)
        End If
        OBVEVO.Common.Settings.Instance.AMonitoringProceduresTabsView = JsonConvert.SerializeObject(userTabs)
    End Sub
End Class
End Namespace
