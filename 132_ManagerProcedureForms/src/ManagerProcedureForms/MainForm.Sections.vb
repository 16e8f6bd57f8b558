' Switches the main window between the application's sections and launches several dialogs and
' external tools from the menu. Each top-level section method raises an entry flag, sets
' CurrentSection, re-dispatches through DoCommand to one of its subsections (usually the one whose
' key is remembered in AMAState), clears the flag and then issues "StateChanged". Each subsection
' method records its key, installs a new controller in m_Inst and a new view in
' AMAState.ContentView, then calls LoadContentView. LoadContentView shows that view and rebuilds
' the Action and Manager menus from its controller. AMAState is the state all of these read and
' write, so the order of the assignments before LoadContentView matters.
Option Strict Off
Imports System.Runtime.CompilerServices
Imports System.Reflection
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
Namespace ManagerProcedureForms
Partial Public Class MainController
    Inherits OBVEVO.UIBase.AMABaseController
    Implements Interop.Datamart.IDatamartSender


    ''' <summary>
    ''' Rebuilds the Action menu from the current content view's controller through
    ''' MenuDialogHelpers.PopulateMenu. It does nothing until a content view has been set.
    ''' </summary>
    Protected Sub RefreshActionMenu()
        With AMAState
            If Not .ContentView Is Nothing Then
                MenuDialogHelpers.PopulateMenu(
                    .MainForm.mnuAction,
                    .ContentView.ContentController
                )
            End If
        End With
    End Sub

    ''' <summary>
    ''' Passes the same menu and controller as RefreshActionMenu, but to UpdateMenuState instead of
    ''' PopulateMenu. OnSelectedRowsChanged runs it on every grid selection change.
    ''' </summary>
    Private Sub RefreshActionMenuEntries()
        With AMAState
            If Not .ContentView Is Nothing Then
                MenuDialogHelpers.UpdateMenuState(
                    .MainForm.mnuAction,
                    .ContentView.ContentController
                )
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks connectivity through the proxy off the UI thread, and only when the proxy setting is
    ''' on. The DoWork handler stores its answer in e.Result, and OnConnectivityChecked receives
    ''' that result when the worker completes.
    ''' </summary>
    Private Sub RunProxySettingsAsync()
        If OBVEVO.Common.Settings.Instance.AUseProxy Then
            Dim worker As New System.ComponentModel.BackgroundWorker()
            AddHandler worker.DoWork, AddressOf VerifyAccessLink
            ' Both handlers are attached before RunWorkerAsync, so the work and the completion are
            ' never raised without a listener.
            AddHandler worker.RunWorkerCompleted, AddressOf OnConnectivityChecked
            worker.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>Runs on the worker: whether the internet answers through the proxy settings.</summary>
    Private Sub VerifyAccessLink(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        e.Result = OBVEVO.Common.Settings.VerifyingAccessLink("")
    End Sub

    ''' <summary>
    ''' Fills the Manager menu from ManagerMenuActions for the current controller. It uses the same
    ''' no-view guard as RefreshActionMenu.
    ''' </summary>
    Private Sub RefreshManagerMenu()
        With AMAState
            If Not .ContentView Is Nothing Then
                MenuDialogHelpers.PopulateMenuItems(
                    .MainForm.mnuManager,
                    ManagerMenuActions,
                    .ContentView.ContentController
                )
            End If
        End With
    End Sub

    ''' <summary>
    ''' Handler for grid selection changes, so that menu entries depending on the selected rows are
    ''' re-evaluated.
    ''' </summary>
    Private Sub OnSelectedRowsChanged()
        RefreshActionMenuEntries()
    End Sub

    ''' <summary>
    ''' Common tail of every subsection method. It expects AMAState.ContentView and m_Inst to have
    ''' been replaced already. It shows the view, rebuilds both menus from the new controller, runs
    ''' the procedure-state update and reminders, applies edit settings, and logs the load time.
    ''' </summary>
    Private Sub LoadContentView()
        Dim d1 = DateTime.Now
        With AMAState
            If .ContentView IsNot Nothing Then
                ' The selection handler is attached only for grid-type views; other views never
                ' trigger RefreshActionMenuEntries on their own.
                If TypeOf .ContentView Is ExtGridControl Then
                    AddHandler .GridContentView.ChangedSelectedRows, AddressOf OnSelectedRowsChanged
                End If

                ShowSectionControl(.ContentView)
                ' The Action menu is rebuilt only after ShowSectionControl, so its entries come
                ' from the controller of the view now on screen.
                RefreshActionMenu()
                RefreshManagerMenu()
                RunProcedureStateUpdate()
                AddBackupReminder()
                AddSupportReminder()
                .MainForm.UpdateShowPacketRequestsState()

                WorkspaceState.SetEditSettings()
                ' Cleared after the first load. The root section methods treat IsFirstLoading as a
                ' forced entry, so after this they raise their entry flag only when SectionCatalog
                ' reports a different group.
                .IsFirstLoading = False

                ' Subtracting d1 from the current time gives a TimeSpan, so the debug log shows
                ' how long the whole load sequence above took.
                AppInfo.Log.DebugFormat("LoadView {0}", DateTime.Now - d1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Root entry for actions. The entry flag is raised when SectionCatalog.GetSectionName maps the
    ''' previous CurrentSection to another group, or on the first load. It stays set only while
    ''' DoCommand opens the remembered subsection.
    ''' </summary>
    Public Sub ShowActionSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "ActionSection" Or AMAState.IsFirstLoading Then
            AMAState.IsActionSectionEnter = True
        End If
        AMAState.CurrentSection = "ActionSection"
        ' ActionNameSectionKey holds the key written last by ShowActionNameSection or
        ' ShowActionGroupSection, so re-entering the group returns to that subsection.
        DoCommand(AMAState.ActionNameSectionKey)
        AMAState.IsActionSectionEnter = False
        ' StateChanged is sent after the entry flag is cleared, so whatever handles it sees the
        ' non-entry state.
        DoCommand("StateChanged")
    End Sub

    ''' <summary>
    ''' Subsection pattern shared by the methods below. It sets CurrentSection, builds a new
    ''' controller for View, remembers the key so the root can return here, assigns a freshly built
    ''' view, then calls LoadContentView. The view must be assigned before LoadContentView, which
    ''' reads it.
    ''' </summary>
    Public Sub ShowActionNameSection()
        AMAState.CurrentSection = "ActionNameSection"
        m_Inst = New ActionController(View)
        AMAState.ActionNameSectionKey = "ActionNameSection"
        AMAState.ContentView = New CreditorClaims.DocumentsGridView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Same sequence as ShowActionNameSection, using the document-group controller and view. Both
    ''' methods write ActionNameSectionKey, so the one shown last is the one reopened.
    ''' </summary>
    Public Sub ShowActionGroupSection()
        AMAState.CurrentSection = "ActionGroupSection"
        m_Inst = New ActionDocumentController(View)
        AMAState.ActionNameSectionKey = "ActionGroupSection"
        AMAState.ContentView = New DocumentGroupsView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Root entry for contacts. It follows the same entry-flag pattern as ShowActionSection and
    ''' dispatches on ContactSectionKey.
    ''' </summary>
    Public Sub ShowContactSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "ContactSection" Or AMAState.IsFirstLoading Then
            AMAState.IsContactSectionEnter = True
        End If
        AMAState.CurrentSection = "ContactSection"
        DoCommand(AMAState.ContactSectionKey)
        AMAState.IsContactSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowContactSectionByType()
        AMAState.CurrentSection = "ContactSectionByType"
        m_Inst = New ContactController(View)
        AMAState.ContactSectionKey = "ContactSectionByType"
        AMAState.ContentView = New ContactGridConfig()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' ByType and ByProcedure build the same controller and view types. They differ only in the
    ''' section name and the remembered key.
    ''' </summary>
    Public Sub ShowContactSectionByProcedure()
        AMAState.CurrentSection = "ContactSectionByProcedure"
        m_Inst = New ContactController(View)
        AMAState.ContactSectionKey = "ContactSectionByProcedure"
        AMAState.ContentView = New ContactGridConfig()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Root entry for assemblies. Unlike most roots, it does not simply reopen the remembered key.
    ''' Only AssemblyDevelopers is honoured, and only under the conditions below. Every other case,
    ''' including a remembered committee, worker or electronic-meeting key, lands on
    ''' AssemblyCreditorSection.
    ''' </summary>
    Public Sub ShowAssemblySection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "AssemblySection" Or AMAState.IsFirstLoading Then
            AMAState.IsAssemblySectionEnter = True
        End If
        AMAState.CurrentSection = "AssemblySection"
        ' AssemblyDevelopers needs a selected procedure for which ProcedureForPhysical is false
        ' and whose type is neither Observation nor ObservationNew. Example: the key is
        ' "AssemblyDevelopers" but ProcedureID is empty; the second test fails, and the key is
        ' reset to "AssemblyCreditorSection", so later entries open the creditor view as well.
        If AMAState.AssemblyCreditorSectionKey = "AssemblyDevelopers" AndAlso AMAState.ProcedureID <> Guid.Empty AndAlso Not DBCommon.ProcedureForPhysical(AMAState.ProcedureID) _
            AndAlso Not DBCommon.GetProcedureType(AMAState.ProcedureID).Equals(DBCommon.ManagerProcedureType.ObservationNew) _
            AndAlso Not DBCommon.GetProcedureType(AMAState.ProcedureID).Equals(DBCommon.ManagerProcedureType.Observation) Then
            AMAState.CurrentSection = "AssemblyDevelopers"
            AMAState.AssemblyCreditorSectionKey = "AssemblyDevelopers"
        Else
            AMAState.CurrentSection = "AssemblyCreditorSection"
            AMAState.AssemblyCreditorSectionKey = "AssemblyCreditorSection"
        End If
        ' This dispatches on CurrentSection, which the branch above has set equal to
        ' AssemblyCreditorSectionKey.
        DoCommand(AMAState.CurrentSection)
        AMAState.IsAssemblySectionEnter = False
        DoCommand("StateChanged")
    End Sub

    ''' <summary>
    ''' The creditor, committee, worker and developers subsections share AssemblyController and
    ''' AssemblyContentView. Only the section name and AssemblyCreditorSectionKey differ.
    ''' </summary>
    Public Sub ShowAssemblyCreditorSection()
        AMAState.CurrentSection = "AssemblyCreditorSection"
        AMAState.AssemblyCreditorSectionKey = "AssemblyCreditorSection"
        m_Inst = New AssemblyController(View)
        AMAState.ContentView = New Global.Assembly.Views.AssemblyContentView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Uses one string for both CurrentSection and AssemblyCreditorSectionKey, and passes Me to the
    ''' controller besides View. The Datamart statistic is sent before the view loads. The assembly
    ''' root never reopens this key; it falls back to the creditor section.
    ''' </summary>
    Public Sub ShowElectronicMeetingSection()
        AMAState.CurrentSection = "«Перейти в раздел электронных собраний кредиторов»"
        AMAState.AssemblyCreditorSectionKey = "«Перейти в раздел электронных собраний кредиторов»"
        m_Inst = New OBVEVO.ElectrSKController(View, Me)
        AMAState.ContentView = New OBVEVO.ElectroSKContentView()
        DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ReskOpenElectroSK, Nothing)
        LoadContentView()
    End Sub

    Public Sub ShowAssemblyCommitteeCreditorSection()
        AMAState.CurrentSection = "AssemblyCommitteeCreditorSection"
        AMAState.AssemblyCreditorSectionKey = "AssemblyCommitteeCreditorSection"
        m_Inst = New AssemblyController(View)
        AMAState.ContentView = New Global.Assembly.Views.AssemblyContentView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Opens the AssemblyWorkerSection subsection with the shared assembly controller and view.
    ''' </summary>
    Public Sub ActionGroupContentView()
        AMAState.CurrentSection = "AssemblyWorkerSection"
        AMAState.AssemblyCreditorSectionKey = "AssemblyWorkerSection"
        m_Inst = New AssemblyController(View)
        AMAState.ContentView = New Global.Assembly.Views.AssemblyContentView()
        LoadContentView()
    End Sub

    Public Sub ShowAssemblyDevelopersSection()
        AMAState.CurrentSection = "AssemblyDevelopers"
        AMAState.AssemblyCreditorSectionKey = "AssemblyDevelopers"
        m_Inst = New AssemblyController(View)
        AMAState.ContentView = New Global.Assembly.Views.AssemblyContentView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Writes MassaAllSectionKey rather than an assembly key. ShowMassaSection chooses this view
    ''' for procedures where ProcedureForPhysical is true.
    ''' </summary>
    Public Sub ShowPersonalItemList()
        AMAState.CurrentSection = "PersonalItemList"
        m_Inst = New PersonalItemController(View)
        AMAState.MassaAllSectionKey = "PersonalItemList"
        AMAState.ContentView = New Global.Assembly.Views.PersonalItemPage()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Chooses between the old auction section and Auction2. With BiddingOldDisable on, the choice
    ''' dialog appears only when the procedure in ManProcId has no biddings; with it off, the dialog
    ''' always appears. A True answer opens Auction2 and returns. Otherwise, or when the dialog is
    ''' skipped, the old Auction view loads.
    ''' </summary>
    Public Sub ShowAuctionSection()
        If CType(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).BiddingOldDisable Then
            If AuctionWorkflowController.IsBiddingsEmpty(AMAState.ManProcId) Then
                If AuctionWorkflowController.ShowOldSectionDialog() Then
                    ShowAuction2Section()
                    Exit Sub
                End If
            End If
        Else
            If AuctionWorkflowController.ShowOldSectionDialog() Then
                ShowAuction2Section()
                Exit Sub
            End If
        End If

        AMAState.CurrentSection = "Auction"
        m_Inst = New AuctionWorkflowController(View)
        AMAState.MassaAllSectionKey = "Auction"
        AMAState.ContentView = New AuctionView()
        LoadContentView()
    End Sub

    Public Sub ShowAuction2Section()
        ' The statistic is sent before the view is built, so it is recorded even if loading the
        ' view then throws.
        DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenAuction2Section, Nothing)

        AMAState.CurrentSection = "Auction2"
        m_Inst = New OBVEVO.Auction2Controller(View)
        AMAState.MassaAllSectionKey = "Auction2"
        AMAState.ContentView = New OBVEVO.Auction2ContentView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Writes no remembered key, so no root section dispatches back here; the same holds for
    ''' ShowFASection.
    ''' </summary>
    Public Sub ShowSchedulerSection()
        AMAState.CurrentSection = "Scheduller"
        m_Inst = New Global.App.Tuples.SchedullerController(View)
        AMAState.ContentView = New Global.BackgroundTasks.SchedulerView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Root for the claim registry. It dispatches on RegistryClaimSectionKey, which
    ''' ShowRegistryClaimSection and ShowRegistryCreditorSection write.
    ''' </summary>
    Public Sub ShowRegistrySection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "RegistrySection" Or AMAState.IsFirstLoading Then
            AMAState.IsRegistrySectionEnter = True
        End If
        AMAState.CurrentSection = "RegistrySection"
        DoCommand(AMAState.RegistryClaimSectionKey)
        AMAState.IsRegistrySectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowRegistryClaimSection()
        AMAState.CurrentSection = "RegistryClaimSection"
        m_Inst = New RegistryClaimController(View)
        AMAState.RegistryClaimSectionKey = "RegistryClaimSection"
        AMAState.ContentView = New RegistryClaimView()
        LoadContentView()
    End Sub

    Public Sub ShowRegistryCreditorSection()
        AMAState.CurrentSection = "RegistryCreditorSection"
        m_Inst = New RegistryCreditorController(View)
        AMAState.RegistryClaimSectionKey = "RegistryCreditorSection"
        AMAState.ContentView = New RegistryCreditorContentView()
        LoadContentView()
    End Sub

    Public Sub ShowRegistryCurSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "RegistryCurSection" Or AMAState.IsFirstLoading Then
            AMAState.IsRegistryCurSectionEnter = True
        End If
        AMAState.CurrentSection = "RegistryCurSection"
        ' This dispatches on RegistryClaimCurSectionKey, which only ShowRegistryClaimCurSection and
        ' ShowRegistryCreditorCurSection set.
        DoCommand(AMAState.RegistryClaimCurSectionKey)
        AMAState.IsRegistryCurSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    ''' <summary>
    ''' Also writes AccountingSummaryReportKey, so the cash-operations root reopens this view when
    ''' it was the last report-key writer shown; ShowRegistryCreditorCurSection does the same.
    ''' </summary>
    Public Sub ShowRegistryClaimCurSection()
        AMAState.CurrentSection = "RegistryClaimCurSection"
        m_Inst = New CreditorClaimController(View)
        AMAState.RegistryClaimCurSectionKey = "RegistryClaimCurSection"
        AMAState.AccountingSummaryReportKey = "RegistryClaimCurSection"
        AMAState.ContentView = New CreditorClaimView()
        LoadContentView()
    End Sub

    Public Sub ShowRegistryCreditorCurSection()
        AMAState.CurrentSection = "RegistryCreditorCurSection"
        m_Inst = New RegistryCreditorCurController(View)
        AMAState.RegistryClaimCurSectionKey = "RegistryCreditorCurSection"
        AMAState.AccountingSummaryReportKey = "RegistryCreditorCurSection"
        AMAState.ContentView = New RegistryCreditorCurView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Root for the buildings registry. It dispatches on RegistryClaimBuildingsSectionKey, which
    ''' the three buildings subsections below write.
    ''' </summary>
    Public Sub ShowRegistryBuildingsSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "RegistryBuildingsSection" Or AMAState.IsFirstLoading Then
            AMAState.IsRegistryBuildingsSectionEnter = True
        End If
        AMAState.CurrentSection = "RegistryBuildingsSection"
        DoCommand(AMAState.RegistryClaimBuildingsSectionKey)
        AMAState.IsRegistryBuildingsSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowRegistryObjectBuildingsSection()
        AMAState.CurrentSection = "RegistryObjectBuildingsSection"
        m_Inst = New BuildingsController(View)
        AMAState.RegistryClaimBuildingsSectionKey = "RegistryObjectBuildingsSection"
        AMAState.ContentView = New RegistryBuildingsGrid()
        LoadContentView()
    End Sub

    Public Sub ShowRegistryClaimBuildingsSection()
        AMAState.CurrentSection = "RegistryClaimBuildingsSection"
        m_Inst = New RegistryClaimsController(View)
        AMAState.RegistryClaimBuildingsSectionKey = "RegistryClaimBuildingsSection"
        AMAState.ContentView = New ClaimBuildingsView()
        LoadContentView()
    End Sub

    Public Sub ShowRegistryCreditorBuildingsSection()
        AMAState.CurrentSection = "RegistryCreditorBuildingsSection"
        m_Inst = New RegistryCreditorBuildingsController(View)
        AMAState.RegistryClaimBuildingsSectionKey = "RegistryCreditorBuildingsSection"
        AMAState.ContentView = New CreditorBuildingsView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Mail root. It dispatches on MailOutSectionKey, which all six mail subsections below write,
    ''' the incoming-mail one included.
    ''' </summary>
    Public Sub ShowMailSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "MailSection" Or AMAState.IsFirstLoading Then
            AMAState.IsMailSectionEnter = True
        End If
        AMAState.CurrentSection = "MailSection"
        DoCommand(AMAState.MailOutSectionKey)
        AMAState.IsMailSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowMailInSection()
        AMAState.CurrentSection = "MailInSection"
        m_Inst = New MailInController(View)
        AMAState.MailOutSectionKey = "MailInSection"
        AMAState.ContentView = New MailInView()
        LoadContentView()
    End Sub

    Public Sub ShowMailOutSection()
        AMAState.CurrentSection = "MailOutSection"
        m_Inst = New Global.Exchange.MailOutController(View)
        AMAState.MailOutSectionKey = "MailOutSection"
        AMAState.ContentView = New Global.MailViews.MailOutContentView()
        LoadContentView()
    End Sub

    Public Sub ShowMailRegistrySection()
        AMAState.CurrentSection = "MailRegistrySection"
        m_Inst = New Global.Collections.MailRegistryController(View)
        AMAState.MailOutSectionKey = "MailRegistrySection"
        AMAState.ContentView = New Global.MailViews.MailRegistryContentView()
        LoadContentView()
    End Sub

    Public Sub ShowMailAgreementSection()
        AMAState.CurrentSection = "MailAgreementSection"
        m_Inst = New MailAgreementController(View)
        AMAState.MailOutSectionKey = "MailAgreementSection"
        AMAState.ContentView = New Global.MailViews.MailAgreementContentView()
        LoadContentView()
    End Sub

    Public Sub ShowMailOrderSection()
        AMAState.CurrentSection = "MailOrderSection"
        m_Inst = New MailOrderController(View)
        AMAState.MailOutSectionKey = "MailOrderSection"
        AMAState.ContentView = New MailOrderGrid()
        LoadContentView()
    End Sub

    Public Sub ShowMailOtherSection()
        AMAState.CurrentSection = "MailOtherSection"
        m_Inst = New MailOtherController(View)
        AMAState.MailOutSectionKey = "MailOtherSection"
        AMAState.ContentView = New MailOtherGrid()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Massa root. It ignores MassaAllSectionKey and picks the view from the procedure:
    ''' PersonalItemList when ProcedureForPhysical is true, otherwise MassaAllSectionByList. An
    ''' empty ProcedureID also gives the list view.
    ''' </summary>
    Public Sub ShowMassaSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "MassaSection" Or AMAState.IsFirstLoading Then
            AMAState.IsMassaSectionEnter = True
        End If
        ' This value is overwritten just below before any dispatch. SectionCatalog was already
        ' consulted with the previous section above.
        AMAState.CurrentSection = "MassaSection"
        If AMAState.ProcedureID <> Guid.Empty AndAlso DBCommon.ProcedureForPhysical(AMAState.ProcedureID) Then
            AMAState.CurrentSection = "PersonalItemList"
        Else
            AMAState.CurrentSection = "MassaAllSectionByList"
        End If

        ' Dispatch reads CurrentSection, so the section name chosen above doubles as the command
        ' name.
        DoCommand(AMAState.CurrentSection)

        AMAState.IsMassaSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowMassaAllByGroupSection()
        AMAState.CurrentSection = "MassaAllSectionByGroup"
        m_Inst = New ItemsActionsView(View)
        AMAState.MassaAllSectionKey = "MassaAllSectionByGroup"
        AMAState.ContentView = New GroupMassaGrid()
        LoadContentView()
    End Sub

    Public Sub ShowMassaAllByListSection()
        AMAState.CurrentSection = "MassaAllSectionByList"
        m_Inst = New ItemsActionsCompactView(View)
        AMAState.MassaAllSectionKey = "MassaAllSectionByList"
        AMAState.ContentView = New ListMassaGrid()
        LoadContentView()
    End Sub

    Public Sub ShowMassaDeptorsPropertySection()
        AMAState.CurrentSection = "MassaDeptorsPropertySection"
        m_Inst = New DebtorsPropertyController(View)
        AMAState.MassaAllSectionKey = "MassaDeptorsPropertySection"
        AMAState.ContentView = New DebtorsPropertyGrid()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Like the scheduler, this section writes no remembered key.
    ''' </summary>
    Public Sub ShowFASection()
        AMAState.CurrentSection = "FASection"
        m_Inst = New FinancialAnalysisController(View)
        AMAState.ContentView = New Global.App.Payments.FinanalizWebBridge()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Accounting root. It dispatches on AccountingSummarySectionKey, which the four accounting
    ''' subsections below write.
    ''' </summary>
    Public Sub ShowAccountingSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "AccountingSection" Or AMAState.IsFirstLoading Then
            AMAState.IsAccountingSectionEnter = True
        End If
        AMAState.CurrentSection = "AccountingSection"
        DoCommand(AMAState.AccountingSummarySectionKey)
        AMAState.IsAccountingSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowCashOperationsSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "CashOperationsSection" Or AMAState.IsFirstLoading Then
            AMAState.IsCashOperationsSectionEnter = True
        End If
        AMAState.CurrentSection = "CashOperationsSection"
        ' AccountingSummaryReportKey is written by the accounting and current-registry subsections. This
        ' root therefore reopens whichever of them was shown last.
        DoCommand(AMAState.AccountingSummaryReportKey)
        AMAState.IsCashOperationsSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    ''' <summary>
    ''' Writes both accounting keys, so this view can be reopened from the accounting root and from
    ''' the cash-operations root.
    ''' </summary>
    Public Sub ShowAccountingAllSection()
        AMAState.CurrentSection = "AccountingAllSection"
        m_Inst = New AccountingAllController(View)
        AMAState.AccountingSummarySectionKey = "AccountingAllSection"
        AMAState.AccountingSummaryReportKey = "AccountingAllSection"
        AMAState.ContentView = New AccountingAllView()
        LoadContentView()
    End Sub

    Public Sub ShowAccountingSummarySection()
        AMAState.CurrentSection = "AccountingSummarySection"
        m_Inst = New AccountingAllController2(View)
        AMAState.AccountingSummarySectionKey = "AccountingSummarySection"
        AMAState.AccountingSummaryReportKey = "AccountingSummarySection"
        AMAState.ContentView = New AccountSummaryView()
        LoadContentView()
    End Sub

    Public Sub ShowAccountingIncomeSection()
        AMAState.CurrentSection = "AccountingIncomeSection"
        m_Inst = New AccountingIncomeController(View)
        AMAState.AccountingSummarySectionKey = "AccountingIncomeSection"
        AMAState.AccountingSummaryReportKey = "AccountingIncomeSection"
        AMAState.ContentView = New AccountingIncomeView()
        LoadContentView()
    End Sub

    Public Sub ShowAccountingOutcomeSection()
        AMAState.CurrentSection = "AccountingOutcomeSection"
        m_Inst = New AccountingOutcomeController(View)
        AMAState.AccountingSummarySectionKey = "AccountingOutcomeSection"
        AMAState.AccountingSummaryReportKey = "AccountingOutcomeSection"
        AMAState.ContentView = New AccountingOutcomeView()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Analytics root. It dispatches on AnalyticsProfileKey, which the profile, request-history and
    ''' card-index subsections write.
    ''' </summary>
    Public Sub ShowAnalyticsSection()
        If SectionCatalog.GetSectionName(AMAState.CurrentSection) <> "AnalyticsSection" Or AMAState.IsFirstLoading Then
            AMAState.IsAnalyticsSectionEnter = True
        End If

        AMAState.CurrentSection = "AnalyticsSection"
        DoCommand(AMAState.AnalyticsProfileKey)
        AMAState.IsAnalyticsSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub ShowAnalyticsProfile()
        AMAState.CurrentSection = "AnalyticsProfile"
        m_Inst = New Global.Hashing.ProfileController(View)
        AMAState.AnalyticsProfileKey = "AnalyticsProfile"
        AMAState.ContentView = New Global.App.Analytics.Requests.RequestSentBrowserPage()
        LoadContentView()
    End Sub

    Public Sub ShowAnalyticsRequestHistory()
        ' The section name carries a WEB suffix, and the same string is stored as the key the
        ' analytics root later dispatches on.
        AMAState.CurrentSection = "AnalyticsRequestHistoryWEB"
        m_Inst = New Global.Accounting.RequestHistoryController(View)
        AMAState.AnalyticsProfileKey = "AnalyticsRequestHistoryWEB"
        AMAState.ContentView = New Global.App.Analytics.History.RequestHistoryPage()
        LoadContentView()
    End Sub

    Public Sub ShowAnalyticsCardIndex()
        AMAState.CurrentSection = "AnalyticsCardIndex"
        m_Inst = New Global.Accounting.CardIndexController(View)
        AMAState.AnalyticsProfileKey = "AnalyticsCardIndex"
        AMAState.ContentView = New Global.App.Analytics.CardIndex.CardIndexPage()
        LoadContentView()
    End Sub

    ''' <summary>
    ''' Forwards a saved query row to the current controller, which is expected to be an
    ''' AnalyticsController. With no controller, nothing happens.
    ''' </summary>
    Public Sub ApplyAnalyticsQuery(ByVal queryRow As AnalyticsQueryDS.AnalyticsQueryRow)
        Dim analytics As AnalyticsController = CType(AMAState.View.Controller, AnalyticsController)
        If Not analytics Is Nothing Then
            analytics.OpenRequestResult(queryRow)
        End If
    End Sub

    Public Sub OpenContactView(ByVal commandName As String, ByVal contact As ContactDS.ContactRow, ByVal flag As Boolean)
        ' The command runs first, so that View.Controller is the controller it installed before
        ' being cast to AnalyticsController for ShowContactCard.
        DoCommand(commandName)

        CType(AMAState.View.Controller, AnalyticsController).ShowContactCard(contact, flag)
    End Sub

    ''' <summary>
    ''' Opens the physical-person bankruptcy petition dialog. The manager is the current one, or the
    ''' only manager when exactly one exists. A selected procedure in ManProcId is also required,
    ''' and each missing prerequisite ends with a warning.
    ''' </summary>
    Public Sub OpenBankruptcyPetition()
        Dim mngDS As ManagerDS = ManagerBO.GetAll(Nothing)
        Dim supportManagerID As Guid = CreditorClaims.WorkspaceState.CurrentManagerId
        ' Example: with no current manager and two rows in mngDS.Manager, supportManagerID stays
        ' empty, so the warning below fires and the dialog never opens.
        If supportManagerID = Guid.Empty AndAlso mngDS.Manager.Count = 1 Then
            supportManagerID = ManagerBO.GetAll(Nothing).Manager(0).manager_id
        End If

        If supportManagerID = Guid.Empty Then
            Alert.Warning(Nothing, "Для открытия формы заявления о банкротстве гражданина, требуется добавить управляющего")
            Exit Sub
        End If

        If AMAState.ManProcId = Guid.Empty Then
            Alert.Warning(Nothing, "Для открытия формы заявления о банкротстве гражданина, требуется, чтобы была создана как минимум одна процедура")
            Exit Sub
        End If
        ' True while MaxSupportDate is now or later. The value is passed to the dialog as its
        ' isExpired argument.
        Dim isExpired As Boolean = (CreditorClaims.WorkspaceState.MaxSupportDate >= DateTime.Now)
        Dim manProcID As Guid = AMAState.ManProcId
        ' The dialog gets its side work as callbacks: converting HTML to Word, opening a Word
        ' file, and the main form's support page. It also receives the result of NeedUseNewMethod
        ' for the host's contract number.
        Dim formBankruptcyPetitionPhysical As New FormBankruptcyPetitionPhysical(manProcID, Function(fileName) OBVEVO.Reports.BO.ComBO.HtmlToWord(fileName), Sub(fileName) OBVEVO.Reports.BO.ComBO.OpenWordDocument(fileName), isExpired, AddressOf AMAState.MainForm.CallSupportPage, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))

        ' Recorded before ShowDialog, so the statistic is sent whether the user confirms or
        ' cancels.
        DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormBankruptcyPettitionPhysical, Nothing)

        formBankruptcyPetitionPhysical.ShowDialog(AMAState.MainForm)
        ' On OK, a target procedure whose debtor differs from the current DebtorID switches the
        ' whole workspace to it. Any other OK result just refreshes the current section.
        If formBankruptcyPetitionPhysical.DialogResult = Windows.Forms.DialogResult.OK Then
            If Not formBankruptcyPetitionPhysical.TargetManProc Is Nothing AndAlso AMAState.DebtorID <> formBankruptcyPetitionPhysical.TargetManProc.deptor_id Then
                SelectManagerProcedure(formBankruptcyPetitionPhysical.TargetManProc.manager_id, formBankruptcyPetitionPhysical.TargetManProc.deptor_id, formBankruptcyPetitionPhysical.TargetManProc.procedure_id, Nothing)
            Else
                DoCommand("Refresh")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the signature utility located through its InstallRoot registry value, pointing it at
    ''' the current procedure's file-storage folder.
    ''' </summary>
    Public Sub OpenSignatureUtility()
        Try
            ' Registry.GetValue returns Nothing when the key itself is absent, so the Nothing test
            ' below is what catches a missing installation key.
            Dim DSInstallISPath As Object = Microsoft.Win32.Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\{0}\Утилита подписи документов ЭП\", "ООО_LORDATEC"), "InstallRoot", String.Empty)
            Dim SignerAppPath As String = Nothing
            Dim isInstalled As Boolean = False

            If DSInstallISPath IsNot Nothing Then
                SignerAppPath = IO.Path.Combine(DSInstallISPath.ToString(), "DigitalSignatureManager.exe")
                If IO.File.Exists(SignerAppPath) Then
                    Dim ProcedureFolderPath As String = FileStorageBO.GetProcedureFolderPath(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
                    ' CreateDirectory does nothing when the folder already exists, so the utility
                    ' is always given an existing folder.
                    IO.Directory.CreateDirectory(ProcedureFolderPath)

                    ' The folder path is quoted so that spaces inside it stay a single argument.
                    ' The literal false follows as a second argument.
                    Dim argument As String = String.Format("""{0}"" false", ProcedureFolderPath)

                    System.Diagnostics.Process.Start(SignerAppPath, argument)

                    DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenSignUtil, Nothing)

                    ' Set only after the process has been started; every other path falls through
                    ' to the not-installed message.
                    isInstalled = True
                End If
            End If

            If Not isInstalled Then
                Dim errMessage As New System.Text.StringBuilder()
                errMessage.AppendLine("Утилита подписания документов ЭП не установлена на этом компьютере.")
                errMessage.AppendLine()
                errMessage.AppendFormat("Попробуйте переустановить программу Помощник Арбитражного Управляющего или обратитесь в техническую поддержку {0}.", OBVEVO.Common.Settings.Instance.SupportEmail)
                Dim msg As String = errMessage.ToString()
                ' The link is located by IndexOf of the support email within the finished message,
                ' so the clickable span covers exactly the email text. The email must keep
                ' appearing in the message for this to work.
                Dim linkToFind As String = OBVEVO.Common.Settings.Instance.SupportEmail
                Dim href As String = String.Format("mailto:{0}", OBVEVO.Common.Settings.Instance.SupportEmail)
                GARTARO.Data.CS.CustomMessageBox.LinkMessageBox.Show(AMAState.MainForm, msg, msg.IndexOf(linkToFind), linkToFind.Length, href, Nothing, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
            End If
        Catch ex As BOException
            ' BOException gets its own message about the file-storage folder lookup. The general
            ' handler below covers everything else, such as a failing Process.Start.
            Alert.Error("Произошла ошибка при получении пути до папки файлового хранилища.", ex, Nothing)
        Catch ex As Exception
            Alert.Error($"Произошла ошибка при открытии утилиты подписи документов ЭП.{vbNewLine}{vbNewLine}{ex.Message}", ex, Nothing)
        End Try
    End Sub



    ''' <summary>
    ''' Starts the letters-preparation utility. The checks run in order: an installed executable,
    ''' not the Lite edition, then the licence state. Only when all pass is the process started and
    ''' a statistic sent.
    ''' </summary>
    Public Sub OpenPostalLettersUtility()
        Dim MIRENORAppPath As String = String.Empty
        Try
            ' IsNullOrEmpty below handles both a missing registry key and an empty InstallRoot
            ' value.
            Dim IsInstalPath As String = CStr(Microsoft.Win32.Registry.GetValue(String.Format("HKEY_LOCAL_MACHINE\SOFTWARE\{0}\Утилита подготовки писем для Почты России\", "ООО_LORDATEC"), "InstallRoot", String.Empty))
            If Not String.IsNullOrEmpty(IsInstalPath) Then
                ' Дополняем путь до файла значением из реестра
                IsInstalPath = IO.Path.Combine(IsInstalPath, "MIRENOR.App.exe")
                MIRENORAppPath = IsInstalPath
            End If
        Catch ex As Exception
            ' A registry failure is only logged. The path stays empty, and the missing-utility
            ' warning below is what the user sees.
            _logger.Error("Ошибка при получении пути до утилиты подготовки писем для сервиса ""Отправка"" Почты России", ex)
        End Try

        If Not MIRENORAppPath Is Nothing Then
            Dim mainForm As Form = AMAState.MainForm
            ' ToLower makes the extension check case-insensitive, so a path ending in ".EXE" also
            ' passes.
            Dim fileExists As Boolean = IO.File.Exists(MIRENORAppPath) AndAlso MIRENORAppPath.ToLower().EndsWith(".exe")
            If fileExists = False Then
                Alert.Warning(mainForm, String.Format("На вашем компьютере не установлена «Утилита подготовки писем для Почты России».{0}{1}Переустановите программу Помощник Арбитражного Управляющего и попробуйте запустить утилиту снова.", vbNewLine, vbNewLine))
                Exit Sub
            End If
            If Common.g_IsLite = True Then
                Alert.Info(mainForm, "Данный функционал не доступен для редакции ЛАЙТ.")
                Exit Sub
            End If
            ' Any of the three licence states opens the support activation form modally instead of
            ' the utility.
            If Launcher.Host.IsSupportExpired OrElse Launcher.Host.IsTrial OrElse Launcher.Host.IsExpired Then
                Dim supportForm As New SupportActivationForm()
                supportForm.ShowDialog(mainForm)
                Exit Sub
            End If
            Try
                System.Diagnostics.Process.Start(MIRENORAppPath)
                ' The statistic is sent only after Process.Start returned without throwing.
                SendDatamartStatistic("", "", "", Interop.Datamart.DMStatisticSections.OpenMIRENORUtilFromAMAMenu)
            Catch ex As Exception
                Alert.Error("Произошла ошибка при запуске утилиты подготовки писем для Почты России", ex, Nothing)
                Exit Sub
            End Try
        End If
    End Sub

End Class
End Namespace
