' Builds a menu of report actions that depends on the type of the current procedure, and opens the
' matching report window when an entry is clicked. Refresh rebuilds MenuItems through
' UpdateMenuItems, which picks one SetMenuItemsFor routine by procedure type. Each entry is a
' UIAction whose Command is a ReportCommand value turned into a string. OnRegisterMenuMouseDown
' reads that Command back and dispatches to a preview launcher or to a Show routine. All of them
' read the procedure, debtor, user and owner window from the main controller's shared AMAState,
' and several pass a license or permission check before opening a modal dialog.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports GARTARO.Common.CS
Imports GARTARO.MassReport.Core
Imports GARTARO.MassReport.Data
Imports GARTARO.MassReport.Forms
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.UserPermission
Imports CreditorClaims
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase


Namespace OBVEVO.UI
Public Class UCManagerReportMenu
    ''' <summary>
    ''' Values are stored in each UIAction as CStr of the enum, which gives the numeric text, so
    ''' RegisterCreditors becomes "5". The click handler compares against the same conversion, so
    ''' renumbering a member changes both sides together.
    ''' </summary>
    Private Enum ReportCommand
        PreviewReportAU = 0
        PersonalPreviewReportAU = 1
        MassPersonalPreviewAU = 2
        UsageReportDS = 3
        AnalysisFinancialCondition = 4
        RegisterCreditors = 5
    End Enum

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(UCManagerReportMenu))

    Private _menuItems As ObservableCollection(Of UIActionBase)

    ''' <summary>
    ''' Casts the controller singleton to MainController on every access, so the state always
    ''' reflects the controller's current procedure rather than a copy taken at construction.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Created lazily and then kept as the same instance, so anything bound to it sees the Clear
    ''' and Add calls instead of losing track of a replaced collection.
    ''' </summary>
    Public ReadOnly Property MenuItems() As ObservableCollection(Of UIActionBase)
        Get
            If _menuItems Is Nothing Then _menuItems = New ObservableCollection(Of UIActionBase)
            Return _menuItems
        End Get
    End Property

    Public Sub Refresh()
        UpdateMenuItems()
    End Sub
    ''' <summary>
    ''' Clears first so repeated refreshes never duplicate entries. A procedure type with no Case
    ''' branch, including the older ExternalManagement value that ShowUsageReportDS tests, leaves
    ''' the menu empty.
    ''' </summary>
    Private Sub UpdateMenuItems()
        MenuItems.Clear()
        Dim procType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing)
        Select Case procType
            Case DBCommon.ManagerProcedureType.PropertyRealization
                SetMenuItemsForRI()
            Case DBCommon.ManagerProcedureType.DebtRestructuring
                SetMenuItemsForRD()
            Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew
                SetMenuItemsForKP()
            Case DBCommon.ManagerProcedureType.ObservationNew
                SetMenuItemsForN()
            Case DBCommon.ManagerProcedureType.AbsentDebtorNew
                SetMenuItemsForODN()
            Case DBCommon.ManagerProcedureType.DeceasedDebtor
                SetMenuItemsForUD()
            Case DBCommon.ManagerProcedureType.ExternalManagementNew
                SetMenuItemsForVU()
        End Select
    End Sub
    ''' <summary>
    ''' Adds three entries in a fixed order, and the order of Add calls is the order shown in the
    ''' menu.
    ''' </summary>
    Public Sub SetMenuItemsForVU()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' The older preview entry appears only when the settings flag is on, and the mass-report entry
    ''' is left out when g_IsLite is set. The old entry uses PreviewReportAU, while the main entry
    ''' uses PersonalPreviewReportAU.
    ''' </summary>
    Public Sub SetMenuItemsForRI()
        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", CStr(ReportCommand.PreviewReportAU)))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PersonalPreviewReportAU)))
        If Not g_IsLite Then MenuItems.Add(New UIAction("Массовые отчеты АУ", CStr(ReportCommand.MassPersonalPreviewAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Анализ финансового состояния", CStr(ReportCommand.AnalysisFinancialCondition)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Same layout as SetMenuItemsForRI, but with no usage report entry.
    ''' </summary>
    Public Sub SetMenuItemsForRD()
        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", CStr(ReportCommand.PreviewReportAU)))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PersonalPreviewReportAU)))
        If Not g_IsLite Then MenuItems.Add(New UIAction("Массовые отчеты АУ", CStr(ReportCommand.MassPersonalPreviewAU)))
        MenuItems.Add(New UIAction("Анализ финансового состояния", CStr(ReportCommand.AnalysisFinancialCondition)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    Public Sub SetMenuItemsForKP()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    Public Sub SetMenuItemsForODN()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    Public Sub SetMenuItemsForN()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Same layout as SetMenuItemsForRI, but with no financial analysis entry.
    ''' </summary>
    Public Sub SetMenuItemsForUD()
        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", CStr(ReportCommand.PreviewReportAU)))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PersonalPreviewReportAU)))
        If Not g_IsLite Then MenuItems.Add(New UIAction("Массовые отчеты АУ", CStr(ReportCommand.MassPersonalPreviewAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    Private Sub Grid_Initialized(ByVal sender As Object, ByVal e As EventArgs)
        ' Makes this control the binding source for its own properties, such as MenuItems.
        DataContext = Me
    End Sub
    ''' <summary>
    ''' Clicks are ignored unless the sender is a UCMenuItem whose DataContext is a UIAction. A
    ''' Command that matches no ReportCommand string does nothing.
    ''' </summary>
    Private Sub OnRegisterMenuMouseDown(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)
        Dim item = TryCast(sender, UCMenuItem)
        If item Is Nothing OrElse item.DataContext Is Nothing Then Exit Sub
        Dim i = TryCast(item.DataContext, UIAction)
        If i Is Nothing Then Exit Sub
        Dim Str As String
        Str = i.Command
        Select Case Str
            Case CStr(ReportCommand.PreviewReportAU)
                ReportPreviewLauncher.PreviewReport(AMAState.ManProcId,
                                                    AMAState.ProcedureID,
                                                    AMAState.MainForm)
            ' The personal preview goes through PreviewMassReport with False as its last argument,
            ' unlike PreviewReportAU, which uses PreviewReport.
            Case CStr(ReportCommand.PersonalPreviewReportAU)
                ReportPreviewLauncher.PreviewMassReport(AMAState.ManProcId,
                                                        AMAState.ProcedureID,
                                                        AMAState.MainForm,
                                                        False)
            Case CStr(ReportCommand.MassPersonalPreviewAU)
                ShowMassReportAU()
            Case CStr(ReportCommand.UsageReportDS)
                ShowUsageReportDS()
            Case CStr(ReportCommand.AnalysisFinancialCondition)
                ShowAnalysisFinancialCondition()
            Case CStr(ReportCommand.RegisterCreditors)
                ShowRegisterCreditors()
        End Select
    End Sub

    ''' <summary>
    ''' Records a usage statistic, then wires a MassReportController to a DAO on the shared
    ''' connection, the enterprise flag, the current user and manager ids, and a preview bridge. The
    ''' factory-made form is cast to FormMassReport so it can be shown modally over the main window.
    ''' </summary>
    Private Sub ShowMassReportAU()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(
            Global.Interop.Datamart.DMStatisticSections._390, Nothing)
        Dim bridge = New ReportPreviewBridge()
        Dim controller = New MassReportController(New MassReportDAO(DB.g_Connection),
                                                  Common.g_IsEnterprise,
                                                  WorkspaceState.CurrentUser.Id,
                                                  WorkspaceState.CurrentManagerId,
                                                  bridge)
        Dim massReportFactoty = New FormMassReportFactory(controller)
        DirectCast(massReportFactoty.Create(), FormMassReport).ShowDialog(AMAState.MainForm)
    End Sub

    ''' <summary>
    ''' Both integer ids are turned into Guids with Util.ConvertLongToGuid before the action
    ''' document form is opened for the current procedure.
    ''' </summary>
    Private Sub ShowFormActionProps(ByVal dificationId As Integer, i As Integer)
        Dim frm = New ActionDocumentForm(AMAState.ManProcId, Util.ConvertLongToGuid(dificationId), Util.ConvertLongToGuid(i), AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        frm.ShowDialog(AMAState.MainForm)
    End Sub

    ''' <summary>
    ''' The statistic is sent before the license check, so it is recorded even when the check blocks
    ''' the report.
    ''' </summary>
    Private Sub ShowUsageReportDS()
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(
            Global.Interop.Datamart.DMStatisticSections._164, Nothing)
        If Not CanContinueWithProcedureLicenseStatus Then Exit Sub

        Dim procType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing)
        ' The option to collect a master document is offered only for the two external management
        ' procedure types.
        Dim showCollectMasterDoc As Boolean = (procType.Equals(DBCommon.ManagerProcedureType.ExternalManagement) OrElse
                                               procType.Equals(
                                                   DBCommon.ManagerProcedureType.ExternalManagementNew))

        Using form = New FinReportDocGenForm(AMAState.ManProcId, WorkspaceState.CurrentUser.Id, showCollectMasterDoc)

            If form.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                ' The workspace is refreshed only when the dialog closed with OK and a mail-out
                ' was added.
                If form.IsAddMailOut Then AMABaseController.Instance.DoCommand("Refresh")
            End If
        End Using

    End Sub

    ''' <summary>
    ''' A read-only license shows a message and stops the caller. A warning state shows an alert but
    ''' still returns True, and any other state continues silently.
    ''' </summary>
    Private Function CanContinueWithProcedureLicenseStatus() As Boolean
        Dim licenseStatus = LicenseManager.GetProcedureState(AMAState.ManProcId)
        If licenseStatus = ItemState.ReadOnlyState Then
            FormProcedureReadonlyMessage.Show(AMAState.MainForm)
            Return False
        ElseIf licenseStatus = ItemState.WarningState Then
            Alert.Warning(AMAState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
        End If
        Return True
    End Function

    Private Sub ShowAnalysisFinancialCondition()
        If Not CanContinueWithProcedureLicenseStatus() Then
            Exit Sub
        End If
        '- 2013-11-29 18:12:36 Окно выбора финансового года
        Dim frmPeriod As New PersonFinancialParamsForm(AMAState.DebtorID, AMAState.ManProcId, AMAState.ProcedureID)
        Dim ManProcRow = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0)
        If frmPeriod.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            ' The period form's parameter JSON is parsed only to read the optional
            ' notIncludedInReport flag, which stays False when the key is absent. The unparsed
            ' JSON is then passed on to the report.
            Dim ReportParamsBpj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(frmPeriod._paramsModelJson)

            Dim notIncludedInReport = False
            If ReportParamsBpj.ContainsKey("notIncludedInReport") Then
                notIncludedInReport = CBool(ReportParamsBpj("notIncludedInReport"))
            End If
            Dim frm = New PhysBankruptcyReport(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.DebtorID, WorkspaceState.CurrentUser.Id, True, frmPeriod._paramsModelJson, AMAState.MainForm)
            ' The progress form is given frm.RunGeneration as its work delegate. StartGeneration
            ' receives the flag before that form is shown modally.
            Dim frmAFC = New FormProgress("Генерация документа", AddressOf frm.RunGeneration)
            frmAFC.StartPosition = FormStartPosition.CenterParent
            frm.StartGeneration(notIncludedInReport)
            _log.DebugFormat("Начинаю процесс сбора данных для документа Анализ финансового состояния")
            frmAFC.ShowDialog(AMAState.MainForm)
        End If
    End Sub

    Private Sub ShowRegisterCreditors()
        ' The permission check runs only in enterprise mode. If the check throws, the error is
        ' logged and the registry form still opens.
        Try
            If Common.g_IsEnterprise AndAlso Not _
                PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup,
                                                       AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        Dim frm = New RegistryParamsForm(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, WorkspaceState.CurrentUser.Id)
        frm.ShowDialog(AMAState.MainForm)
    End Sub
    ''' <summary>
    ''' Maps a command name to a navigation call on the main controller, and unknown names are
    ''' ignored. Both "OpenDebtorDebtsSection" and "OpenBankruptEstateSection" open the bankrupt
    ''' estate section.
    ''' </summary>
    Private Sub DoExternalCommand(ByVal dificationId As String)
        Dim st As MainController = DirectCast(AMABaseController.Instance, MainController)
        Select Case dificationId
            Case "OpenManagerProps" : st.OpenManagerProps()
            Case "OpenCreditorRegistrySection" : st.OpenCreditorRegistrySection()
            Case "OpenAccountingSummarySection" : st.OpenAccountingSummarySection()
            Case "OpenBankruptEstateSection" : st.OpenBankruptEstateSection()
            Case "OpenBankruptEstatePersonalSection" : st.OpenBankruptEstatePersonalSection()
            Case "OpenCurrentClaimsSection" : st.OpenCurrentClaimsSection()
            Case "OpenCreditorMeetingSection" : st.OpenCreditorMeetingSection()
            Case "OpenDebtorDebtsSection" : st.OpenBankruptEstateSection()
            Case "OpenDebtorPropsAccountsTab" : st.OpenDebtorPropsTab("DebtorAccountsTab")
            Case "OpenSubsidiaryForm" : st.OpenSubsidiaryForm()
            Case "OpenRegistryDataForm" : st.OpenRegistryDataForm()
            Case "OpenActionsSection" : st.OpenActionsSection()
            Case "OpenMailsSection" : st.OpenMailsSection()
        End Select
    End Sub
End Class
End Namespace
