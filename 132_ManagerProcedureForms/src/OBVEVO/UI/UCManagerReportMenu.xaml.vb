' Builds and handles the report menu for the current manager procedure. Refresh clears MenuItems
' and refills it according to the procedure type read from the database. Grid_Initialized makes
' the control its own data context, so the XAML can show that collection. A mouse-down on an item
' reads the UIAction behind it, matches its Command against ReportCommand, and opens the matching
' dialog or report form. Each of those receives the main form as owner or parent. Every path reads
' WorkspaceState through CurrentState, which casts the global controller to MainController on each
' access.
Imports System.ComponentModel
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports OBVEVO.Common
Imports OBVEVO.Data.RTable
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.CS
Imports OBVEVO.UI.CommonDocuments
Imports OBVEVO.UIBase
Imports GARTARO.BackgroundTasks
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DTO
Imports OBVEVO.Common.CS.Providers
Imports GARTARO.MassReport.Core
Imports GARTARO.MassReport.Forms
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.MassReport.Data
Imports GARTARO.MonitoringProcedures.Main.Reports.PersonalPreview
Imports AMA.Reports
Imports GARTARO.MonitoringProcedures.Main.Reports.FinancialAnalysis
Imports GARTARO.MonitoringProcedures.CreditorClaim
Imports GARTARO.NameDeclension.Core.Interfaces
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports Newtonsoft.Json
Imports ManagerProcedureForms
Imports App.Analytics.CardIndex.ManagerProcedureForms.Forms

Namespace OBVEVO.UI
Partial Public Class UCManagerReportMenu
    Inherits System.Windows.Controls.UserControl

    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCManagerReportMenu))
    ''' <summary>
    ''' Backing list, created lazily by MenuItems and never reassigned afterwards, so bound views
    ''' keep the same instance while Clear and Add raise change notifications on it.
    ''' </summary>
    Private _menuItems As ObservableCollection(Of UIActionBase)

    Public ReadOnly Property MenuItems As ObservableCollection(Of UIActionBase)
        Get
            If _menuItems Is Nothing Then
                _menuItems = New ObservableCollection(Of UIActionBase)()
            End If

            Return _menuItems
        End Get
    End Property

    ''' <summary>
    ''' Re-reads the state from the controller singleton on every call, so values such as ManProcId
    ''' reflect whatever procedure is current at that moment; CType throws InvalidCastException if
    ''' the singleton is not a MainController.
    ''' </summary>
    Private ReadOnly Property CurrentState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Public entry for rebuilding the menu; within this class UpdateMenuItems is reached only from
    ''' here, so callers must invoke Refresh after the current procedure changes.
    ''' </summary>
    Public Sub Refresh()
        UpdateMenuItems()
    End Sub

    Private Sub UpdateMenuItems()
        MenuItems.Clear()

        ' Procedure types without a Case below, such as the older ExternalManagement value checked
        ' in ShowUsageReportDS, leave the menu empty after Clear.
        Dim procType = DBCommon.GetProcedureType(CurrentState.ProcedureID, Nothing)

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
    ''' External management: the report item uses the older PreviewReportAU command, followed by the
    ''' usage and creditor register items.
    ''' </summary>
    Public Sub SetMenuItemsForVU()

        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PreviewReportAU))

        MenuItems.Add(New UIAction("Отчет об использовании ДС", ReportCommand.UsageReportDS))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))

    End Sub

    ''' <summary>
    ''' Property realization: the old-style report item appears only when the setting enables it,
    ''' and the mass report item is hidden in the lite edition. For example, a lite build with the
    ''' setting off shows four items.
    ''' </summary>
    Public Sub SetMenuItemsForRI()

        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", ReportCommand.PreviewReportAU))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PersonalPreviewReportAU))
        If Not Common.g_IsLite Then
            MenuItems.Add(New UIAction("Массовые отчеты АУ", ReportCommand.MassPersonalPreviewAU))
        End If

        MenuItems.Add(New UIAction("Отчет об использовании ДС", ReportCommand.UsageReportDS))

        MenuItems.Add(New UIAction("Анализ финансового состояния", ReportCommand.AnalysisFinancialCondition))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))

    End Sub

    ''' <summary>
    ''' Debt restructuring follows the SetMenuItemsForRI pattern without the usage report item, so a
    ''' lite build with the setting off shows three items.
    ''' </summary>
    Public Sub SetMenuItemsForRD()
        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", ReportCommand.PreviewReportAU))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PersonalPreviewReportAU))
        If Not Common.g_IsLite Then
            MenuItems.Add(New UIAction("Массовые отчеты АУ", ReportCommand.MassPersonalPreviewAU))
        End If

        MenuItems.Add(New UIAction("Анализ финансового состояния", ReportCommand.AnalysisFinancialCondition))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))

    End Sub

    ''' <summary>
    ''' Competitive proceedings, and likewise SetMenuItemsForODN, offer the same three items as
    ''' external management.
    ''' </summary>
    Public Sub SetMenuItemsForKP()
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PreviewReportAU))

        MenuItems.Add(New UIAction("Отчет об использовании ДС", ReportCommand.UsageReportDS))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))
    End Sub

    Public Sub SetMenuItemsForODN()
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PreviewReportAU))

        MenuItems.Add(New UIAction("Отчет об использовании ДС", ReportCommand.UsageReportDS))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))
    End Sub

    ''' <summary>
    ''' Observation gets only the report and creditor register items, with no usage report.
    ''' </summary>
    Public Sub SetMenuItemsForN()
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PreviewReportAU))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))
    End Sub

    ''' <summary>
    ''' Deceased debtor mirrors SetMenuItemsForRI without the financial analysis item.
    ''' </summary>
    Public Sub SetMenuItemsForUD()
        If Settings.Instance.ShowButtonForOldPreviewReportAU Then
            MenuItems.Add(New UIAction("Отчет АУ (старый)", ReportCommand.PreviewReportAU))
        End If
        MenuItems.Add(New UIAction("Отчет АУ", ReportCommand.PersonalPreviewReportAU))
        If Not Common.g_IsLite Then
            MenuItems.Add(New UIAction("Массовые отчеты АУ", ReportCommand.MassPersonalPreviewAU))
        End If

        MenuItems.Add(New UIAction("Отчет об использовании ДС", ReportCommand.UsageReportDS))

        MenuItems.Add(New UIAction("Реестр кредиторов", ReportCommand.RegisterCreditors))
    End Sub

    ''' <summary>
    ''' Makes the control its own DataContext so XAML bindings resolve against this instance's
    ''' properties, including MenuItems.
    ''' </summary>
    Private Sub Grid_Initialized(ByVal sender As Object, ByVal e As EventArgs)
        Me.DataContext = Me
    End Sub

    Private Sub OnRegisterMenuMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Handled, so the item's MouseUp (UCActionBase) does not also send its report number to DoCommand.
        e.Handled = True

        ' Each guard below returns silently, so a click on anything that is not a UCMenuItem bound
        ' to a UIAction does nothing.
        Dim menuItemControl As UCMenuItem = TryCast(sender, UCMenuItem)

        If menuItemControl Is Nothing Then Return

        If menuItemControl.DataContext Is Nothing Then Return

        Dim menuItem As UIAction = TryCast(menuItemControl.DataContext, UIAction)

        If menuItem Is Nothing Then Return

        Dim command As String = menuItem.Command

        ' CStr of an enum yields its numeric text, so an item whose Command is "3" matches
        ' UsageReportDS; a command matching no branch is ignored.
        If command = CStr(ReportCommand.PreviewReportAU) Then

            ReportLauncher.ShowSectionDialog(CurrentState.ManProcId,
                                             CurrentState.ProcedureID, CurrentState.MainForm)
        ElseIf command = CStr(ReportCommand.PersonalPreviewReportAU) Then
            ShowPersonalPreviewReportAU()
        ElseIf command = CStr(ReportCommand.MassPersonalPreviewAU) Then
            ShowMassReportAU()
        ElseIf command = CStr(ReportCommand.UsageReportDS) Then
            ShowUsageReportDS()
        ElseIf command = CStr(ReportCommand.AnalysisFinancialCondition) Then
            ShowAnalysisFinancialCondition()
        ElseIf command = CStr(ReportCommand.RegisterCreditors) Then
            ShowRegisterCreditors()
        End If
    End Sub

    ''' <summary>
    ''' The four progress helpers share one pattern. Off the UI thread they re-enter themselves
    ''' through the main form's Invoke, which waits until the UI thread runs the call; there
    ''' InvokeRequired is false, so Progress is called directly.
    ''' </summary>
    Private Sub StartProgressForm(ByVal owner As Form, ByVal caption As String, ByVal title As String)
        If CurrentState.MainForm.InvokeRequired Then
            CurrentState.MainForm.Invoke(Sub() StartProgressForm(owner, caption, title))
        Else
            Progress.Start(owner, caption, title, True, False)
        End If
    End Sub

    Private Sub ShowMessageProgressForm(ByVal message As String)
        If CurrentState.MainForm.InvokeRequired Then
            CurrentState.MainForm.Invoke(Sub()
                                             ShowMessageProgressForm(message)
                                         End Sub)
        Else
            Progress.ShowMessage(message)
        End If
    End Sub

    Private Sub ShowErrorProgressForm(ByVal owner As Form, ByVal title As String, ByVal ex As Exception)
        If CurrentState.MainForm.InvokeRequired Then
            CurrentState.MainForm.Invoke(Sub()
                                             ShowErrorProgressForm(owner, title, ex)
                                         End Sub)
        Else
            Progress.ShowError(owner, ex.Message, ex)
        End If
    End Sub

    Private Sub CloseProgressForm()
        If CurrentState.MainForm.InvokeRequired Then
            CurrentState.MainForm.Invoke(Sub() Progress.CloseP())
        Else
            Progress.CloseP()
        End If
    End Sub

    Private Sub ShowPersonalPreviewReportAU()
        ReportLauncher.ShowMassReportDialog(CurrentState.ManProcId, CurrentState.ProcedureID, CurrentState.MainForm, False)
    End Sub

    Private Sub ShowMassReportAU()
        ' The usage statistic is sent before anything is built, so it is recorded even if building
        ' or showing the form fails later.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(390, Nothing)

        ' Builds the chain bottom-up: the configured report date feeds the time provider, which
        ' feeds the preview bridge. The controller then combines the bridge with a DAO on the
        ' shared connection, and the factory turns the controller into the form.
        Dim timeProvider = New AMATimeProvider(Settings.Instance.ManagerReportDateTime)

        Dim previewBridge As IReportPreviewBridge = New ReportPreviewBridge(timeProvider)

        Dim DAO = New MassReportDAO(DB.g_Connection)

        Dim controller = New MassReportController(DAO, Common.g_IsProPlus, WorkspaceState.CurrentUser.Id, WorkspaceState.CurrentManagerId, previewBridge)

        Dim massReportFormFactory = New FormMassReportFactory(controller)

        ' The factory result is cast to FormMassReport, which throws if it yields another type;
        ' Using disposes the form once the modal dialog closes.
        Using showReportablesForm As FormMassReport = CType(massReportFormFactory.Create(), FormMassReport)
            showReportablesForm.ShowDialog(CurrentState.MainForm)
        End Using
    End Sub

    ''' <summary>
    ''' Integer action and procedure ids become Guids through Util.ConvertLongToGuid to fit
    ''' ActionEditForm's Guid keys; the main form serves as both the form's parent argument and its
    ''' dialog owner.
    ''' </summary>
    Private Sub ShowFormActionProps(ByVal action As Integer, ByVal procedureId As Integer)
        Dim managerProcedureId As Guid = CurrentState.ManProcId
        Dim actionId As Guid = Util.ConvertLongToGuid(action)
        Dim procId As Guid = Util.ConvertLongToGuid(procedureId)
        Dim formProps As New ActionEditForm(managerProcedureId, actionId, procId, _
                                        CurrentState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")
        formProps.ShowDialog(CurrentState.MainForm)
    End Sub

#Region "Методы создания отчетов"
    Private Sub ShowUsageReportDS()

        ' The statistic is sent before the license check, so it is recorded even when a read-only
        ' procedure stops here.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(164, Nothing)

        If Not CanContinueWithProcedureLicenseStatus() Then Return

        Dim managerProcedureType = DBCommon.GetProcedureType(CurrentState.ProcedureID, Nothing)

        ' Both the old and the new external-management types set the flag, although
        ' UpdateMenuItems only builds a menu for the new one.
        Dim externalManagement As Boolean = managerProcedureType.Equals(DBCommon.ManagerProcedureType.ExternalManagement) _
                                            OrElse managerProcedureType.Equals(DBCommon.ManagerProcedureType.ExternalManagementNew)

        Using dialog As New FinReportDocGenForm(CurrentState.ManProcId, WorkspaceState.CurrentUser.Id, externalManagement)
            If dialog.ShowDialog(CurrentState.MainForm) = DialogResult.OK Then
                ' The workspace refresh runs only when the dialog closed with OK and reports
                ' IsAddMailOut; any other outcome leaves the view unchanged.
                If dialog.IsAddMailOut Then
                    AMABaseController.Instance.DoCommand("Refresh")
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns False only for a read-only procedure, after showing the read-only dialog. A warning
    ''' state shows the configured message but still lets the caller continue, and any other state
    ''' passes silently.
    ''' </summary>
    Private Function CanContinueWithProcedureLicenseStatus() As Boolean
        Dim licenseStatus = LicenseManager3.GetProcedureState(CurrentState.ManProcId)
        Select Case licenseStatus
            Case ValidationState.ReadOnlyState
                Call New ProcedureReadOnlyDialog().Show(CurrentState.MainForm)
                Return False
            Case ValidationState.WarningState
                Alert.Warning(CurrentState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
        End Select
        Return True
    End Function

    Private Sub ShowAnalysisFinancialCondition()
        If (Not CanContinueWithProcedureLicenseStatus()) Then Return

        Dim formAnalysisFinancialCondition = New PersonFinancialAnalysisForm(CurrentState.DebtorID, CurrentState.ManProcId, CurrentState.ProcedureID)

        Dim procType = BO.ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId).ManagerProcedure(0)

        If formAnalysisFinancialCondition.ShowDialog(CurrentState.MainForm) = DialogResult.OK Then

            Dim dataResult = formAnalysisFinancialCondition._modelJson

            ' The model JSON is parsed only to read the optional notIncludedInReport flag, which
            ' stays False when the key is absent; the generator still receives the raw JSON
            ' itself.
            Dim dicResult As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(dataResult)

            Dim notIncludedInReport As Boolean = False

            If dicResult.ContainsKey("notIncludedInReport") Then
                ' CBool converts the deserialized value, so a JSON true gives True; a value CBool
                ' cannot convert throws here, before any generation starts.
                notIncludedInReport = CBool(dicResult.Item("notIncludedInReport"))
            End If


            Dim prc = New FinancialReportGenerator(CurrentState.ManProcId, WorkspaceState.CurrentManagerId, CurrentState.DebtorID, WorkspaceState.CurrentUser.Id, True, formAnalysisFinancialCondition._modelJson, CurrentState.MainForm)
            ' The generator is handed to the progress form, then started with the flag, and only
            ' afterwards is the progress dialog shown modally, so this method returns only when
            ' that dialog closes.
            Dim frmProgress = New FormProgress("Генерация документа", prc)
            frmProgress.StartPosition = FormStartPosition.CenterParent
            prc.Start(notIncludedInReport)

            _log.DebugFormat("Начинаю процесс сбора данных для документа Анализ финансового состояния")
            frmProgress.ShowDialog(CurrentState.MainForm)

        End If
    End Sub

    Private Sub ShowRegisterCreditors()

        Try
            ' The permission check applies only in the ProPlus edition; other editions go straight
            ' to the registry form.
            If Common.g_IsProPlus Then

                If (Not (Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, CurrentState.ProjectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Create))) Then
                    Alert.Warning(CurrentState.MainForm, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If

            End If
        Catch ex As Exception
            ' An exception during the check is logged and the form is not opened, so a failed
            ' check acts like a denial but shows the user no message.
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim frmTable = New RegistryParamsForm(CurrentState.ManProcId, WorkspaceState.CurrentManagerId, CurrentState.ProcedureID, CurrentState.DebtorID, WorkspaceState.CurrentUser.Id)
        Dim dr = frmTable.ShowDialog(CurrentState.MainForm)

    End Sub
#End Region
    ''' <summary>
    ''' Members are compared as numeric text in OnRegisterMenuMouseDown, so renumbering one changes
    ''' which command strings open which report.
    ''' </summary>
    Private Enum ReportCommand
        PreviewReportAU = 0
        PersonalPreviewReportAU = 1
        MassPersonalPreviewAU = 2
        UsageReportDS = 3
        AnalysisFinancialCondition = 4
        RegisterCreditors = 5
    End Enum

    ''' <summary>
    ''' Maps string command names to MainController navigation calls. Names not listed are ignored,
    ''' and both OpenBankruptEstateSection and OpenDebtorDebtsSection open the same section.
    ''' </summary>
    Private Sub DoExternalCommand(ByVal command As String)
        Dim ca As MainController = CType(AMABaseController.Instance, MainController)

        Select Case command
            Case "OpenManagerProps"
                ca.ConfirmManagerChange()
            Case "OpenCreditorRegistrySection"
                ca.ShowRegistryClaimSection()
            Case "OpenAccountingSummarySection"
                ca.ShowAccountingSummarySection()
            Case "OpenBankruptEstateSection"
                ca.ShowMassaAllByListSection()
            Case "OpenBankruptEstatePersonalSection"
                ca.ShowPersonalItemList()
            Case "OpenCurrentClaimsSection"
                ca.ShowRegistryClaimCurSection()
            Case "OpenCreditorMeetingSection"
                ca.ShowAssemblySection()
            Case "OpenDebtorDebtsSection"
                ca.ShowMassaAllByListSection()
            Case "OpenDebtorPropsAccountsTab"
                ca.OpenProcedureEditor("DebtorAccountsTab")
            Case "OpenSubsidiaryForm"
                ca.OpenSubsidiaryMain()
            Case "OpenRegistryDataForm"
                ca.OpenRegistryReport()
            Case "OpenActionsSection"
                ca.ShowActionSection()
            Case "OpenMailsSection"
                ca.ShowMailSection()
        End Select
    End Sub

End Class

End Namespace
