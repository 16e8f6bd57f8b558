' Builds the application's top-level navigation sections, each with a display title, a command
' key, an icon file, an image set and its sub-actions. Each GetSections call builds a new shared
' catalog for the given procedure id and returns eleven sections in a fixed menu order. The
' procedure id only changes the order of the property ("Massa") section's actions. String-keyed
' lookups map a section title to its controller or panel actions, and map a sub-section command
' key back to its parent section key. SectionActions turns the visible sections into menu actions
' with Ctrl+digit shortcuts.
Imports OBVEVO.UI

Namespace CreditorClaims
Public Class SectionCatalog
    ''' <summary>
    ''' The section fields are filled by the private constructor. GetSections exposes them in its
    ''' own order, not in the order they are declared here.
    ''' </summary>
    Public PrintSection As AMASection
    Public ContactsSection As AMASection
    Public RegistrySection As AMASection
    Public SpareSection As AMASection
    Public RegistryBuildingsSection As AMASection
    Public MailSection As AMASection
    Public MassaSection As AMASection
    Public AnalysisSection As AMASection
    Public ReservedCashSection As AMASection
    Public CashOperationsSection As AMASection
    Public AssemblySection As AMASection
    Public AnalyticsSection As AMASection
    Public SchedulerSection As AMASection

    ''' <summary>
    ''' Holds the most recently built catalog. Every GetSections call replaces it, so section
    ''' objects returned by an earlier call are not the ones a later call returns.
    ''' </summary>
    Private Shared _instance As SectionCatalog

    ''' <summary>
    ''' The caller passes a boxed Guid or nothing at all. The result is always a new array of
    ''' section objects built during this call.
    ''' </summary>
    Public Shared Function GetSections(Optional procedureId As Object = Nothing) As AMASection()
        InitializeInstance(procedureId)
        ' This order is the menu order. SectionActions also uses each section's position in this
        ' array to pick its Ctrl+digit shortcut, so reordering the array changes the shortcuts.
        Return New AMASection() {_instance.PrintSection, _
                                 _instance.AssemblySection, _
                                 _instance.RegistrySection, _
                                 _instance.CashOperationsSection, _
                                 _instance.RegistryBuildingsSection, _
                                 _instance.MailSection, _
                                 _instance.MassaSection, _
                                 _instance.AnalysisSection, _
                                 _instance.ContactsSection, _
                                 _instance.AnalyticsSection, _
                                 _instance.SchedulerSection}
    End Function

    Private Shared Sub InitializeInstance(Optional procedureId As Object = Nothing)
        Dim id As Guid
        If procedureId Is Nothing Then
            ' With no procedure id, a default Guid is used, and IsMassaProcedure decides the
            ' action order from that value.
            id = New Guid
        Else
            ' DirectCast only unboxes a Guid. Any other object type, such as a string holding a
            ' Guid, throws an InvalidCastException here.
            id = DirectCast(procedureId, Guid)
        End If

        _instance = New SectionCatalog(id)
    End Sub

    ''' <summary>
    ''' Creates every section as a title, a command key and an icon file. GetControllerInstance
    ''' matches the title strings, and GetSectionName returns the command keys, so renaming one
    ''' means changing those Select Case labels as well.
    ''' </summary>
    Private Sub New(ByVal procedureId As Guid)
        Me.PrintSection = New AMASection("Печать документов", "ActionSection", "p_action.png")
        Me.PrintSection.Images = New SectionImages("Doc")
        Me.PrintSection.Actions = New ActionSimple() {New ActionSimple(ActionController.ActionCommands.ActionNameSectionCommand),
                                           New ActionSimple(ActionController.ActionCommands.ActionGroupSectionCommand)}
        ' The order of the two contact actions is the order in which they appear under the
        ' section.
        Me.ContactsSection = New AMASection("Контрагенты", "ContactSection", "p_contact.png")
        Me.ContactsSection.Images = New SectionImages("Contact")
        Me.ContactsSection.Actions = New ActionSimple() {New ActionSimple(ContactController.ContactMenuActions.SectionByTypeAction),
                                           New ActionSimple(ContactController.ContactMenuActions.SectionByProcedureAction)}
        Me.RegistrySection = New AMASection("Реестр кредиторов", "RegistrySection", "p_registry.png")
        Me.RegistrySection.Images = New SectionImages("Registry")
        Me.RegistrySection.Actions = New ActionSimple() {New ActionSimple(ManagerProcedureForms.RegistryController.RegistryActions.ClaimSectionAction),
                                           New ActionSimple(ManagerProcedureForms.RegistryController.RegistryActions.CreditorSectionAction)}
        ' This section is built with the AMASectionBuilder type, unlike its neighbours. It has
        ' three sub-actions, which GetSectionName maps back to "RegistryBuildingsSection".
        Me.RegistryBuildingsSection = New AMASectionBuilder("Реестр жилых помещений", "RegistryBuildingsSection", "p_registry.png")
        Me.RegistryBuildingsSection.Images = New SectionImages("RegBuildings")
        Me.RegistryBuildingsSection.Actions = New ActionSimple() {New ActionSimple(RegistryBuildingsController.RegistryActions.ClaimBuildingsSection),
                                           New ActionSimple(RegistryBuildingsController.RegistryActions.CreditorBuildingsSection),
                                           New ActionSimple(RegistryBuildingsController.RegistryActions.ObjectBuildingsSection)}

        ' Six mail actions. Each of their section keys is listed in GetSectionName under
        ' "MailSection".
        Me.MailSection = New AMASection("Делопроизводство", "MailSection", "p_docflow.png")
        Me.MailSection.Images = New SectionImages("Mail")
        Me.MailSection.Actions = New ActionSimple() {New ActionSimple(MailController.MailActions.MailInSectionAction), New ActionSimple(MailController.MailActions.MailOutSectionAction),
                                           New ActionSimple(MailController.MailActions.MailRegistrySectionAction),
                                           New ActionSimple(MailController.MailActions.MailAgreementSectionAction), New ActionSimple(MailController.MailActions.MailOrderSectionAction),
                                           New ActionSimple(MailController.MailActions.MailOtherSectionAction)}

        ' Passes the Guids of three procedure types together with the current procedure id. A True
        ' result puts the personal item list first among the property actions.
        If IsMassaProcedure(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
         OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtorNew), OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization), _
         procedureId) = True Then
            ' Both branches build the same title, key, icon and images. They differ only in the
            ' flag passed to BuildMassaActions.
            Me.MassaSection = New AMASection("Конкурсная масса", "MassaSection", "p_massa.png")
            Me.MassaSection.Images = New SectionImages("Massa")
            Me.MassaSection.Actions = BuildMassaActions(True)
        Else
            Me.MassaSection = New AMASection("Конкурсная масса", "MassaSection", "p_massa.png")
            Me.MassaSection.Images = New SectionImages("Massa")
            Me.MassaSection.Actions = BuildMassaActions(False)
        End If

        ' The analysis section is created through AMASectionNotPhysical and is given no Actions
        ' array here.
        Me.AnalysisSection = New AMASectionNotPhysical("Анализ", "FASection", "p_finanaliz.png")
        Me.AnalysisSection.Images = New SectionImages("Analize")

        Me.CashOperationsSection = New AMASection("Денежные операции", "CashOperationsSection", "p_accounting.png")
        Me.CashOperationsSection.Images = New SectionImages("Accounting")
        ' The accounting actions come first, then EmptyAction, then the two current-claims
        ' registry actions. GetSectionName maps all of these section keys to
        ' "CashOperationsSection".
        Me.CashOperationsSection.Actions = New ActionSimple() {
            New ActionSimple(AccountingController.ActionCatalog.SummarySectionAction),
            New ActionSimple(AccountingController.ActionCatalog.AllSectionAction),
            New ActionSimple(AccountingController.ActionCatalog.OutcomeSectionAction),
            New ActionSimple(AccountingController.ActionCatalog.IncomeSectionAction),
            New ActionSimple(ActionCatalog.ActionDefinitions.EmptyAction),
            New ActionSimple(RegistryController.Actions2.RegistryClaimSection),
            New ActionSimple(RegistryController.Actions2.RegistryCreditorSection)}

        ' The assembly actions are gathered in a list because the electronic meeting action is
        ' optional and, when present, must come first.
        Dim actions As List(Of ActionSimple) = New List(Of ActionSimple)
        'Проверяем, что включена настройка show_resk_force или что в настройках указано отображать
        Dim success As Boolean
        ' The electronic meeting action is shown when the "show_resk_force" app setting parses as
        ' True, or else when the AMA settings enable IsShowResk. A missing or unparsable setting
        ' makes TryParse return False, so the decision then falls to IsShowResk alone.
        If (Boolean.TryParse(gartaro.ConfigurationManager.AppSettings("show_resk_force"), success) AndAlso success) OrElse
            DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).IsShowResk Then
            actions.Add(New ActionSimple(AssemblyController.SectionActions.ElectronicMeeting))
        End If
        ' These four assembly actions are always added, after the optional electronic meeting
        ' entry.
        actions.AddRange(New ActionSimple() {
                         New ActionSimple(AssemblyController.SectionActions.Creditors),
                         New ActionSimple(AssemblyController.SectionActions.CommitteeCreditors),
                         New ActionSimple(AssemblyController.SectionActions.Workers),
                         New ActionSimple(AssemblyController.SectionActions.Developers)})
        Me.AssemblySection = New AMASection("Собрания", "AssemblySection", "p_accounting.png")
        Me.AssemblySection.Images = New SectionImages("Assembly")
        ' ToArray fixes the action order at build time. A settings change only takes effect on the
        ' next GetSections call.
        Me.AssemblySection.Actions = actions.ToArray()

        Me.AnalyticsSection = New AMASection("Аналитикс", "AnalyticsSection", "p_analytics.png")
        Me.AnalyticsSection.Images = New SectionImages("Analytics")
        Me.AnalyticsSection.Actions = New ActionSimple() {New ActionSimple(AnalyticsController.BrowserActions.HistoryAction)}
        ' Besides its single history action, the analytics section gets a separate
        ' ActionSubdivision array holding the profile and card index entries.
        Me.AnalyticsSection.ActionSubdivision = New ActionSubdivisionSimple() {
            New ActionSubdivisionSimple(AnalyticsController.BrowserActions.ProfileAction),
            New ActionSubdivisionSimple(AnalyticsController.BrowserActions.CardIndexAction)}

        ' The command key "Scheduller" is kept exactly as spelled. GetControllerInstance and
        ' GetSectionName both match on this same spelling. No actions are assigned to this
        ' section.
        Me.SchedulerSection = New AMASection("Планирование", "Scheduller", "p_analytics.png")
        Me.SchedulerSection.Images = New SectionImages("Scheduller")

    End Sub


    ''' <summary>
    ''' Both branches add the same five actions, plus the old auction action when IsShowOldAuction
    ''' allows it; only the position of PersonalItemListAction differs. For example, False gives
    ''' ByGroup, ByList, DeptorsProperty, PersonalItemList, Auction, then optionally OldAuction.
    ''' True moves PersonalItemList to the front.
    ''' </summary>
    Private Shared Function BuildMassaActions(personalItemListFirst As Boolean) As ActionSimple()
        Dim actions As List(Of ActionSimple) = New List(Of ActionSimple)

        If personalItemListFirst Then
            actions.Add(New ActionSimple(MassaActions.MassaActionList.PersonalItemListAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaAllByGroupAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaAllByListAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaDeptorsPropertyAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.AuctionAction))
            If IsShowOldAuction() Then
                actions.Add(New ActionSimple(MassaActions.MassaActionList.OldAuctionAction))
            End If
        Else
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaAllByGroupAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaAllByListAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.MassaDeptorsPropertyAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.PersonalItemListAction))
            actions.Add(New ActionSimple(MassaActions.MassaActionList.AuctionAction))
            If IsShowOldAuction() Then
                actions.Add(New ActionSimple(MassaActions.MassaActionList.OldAuctionAction))
            End If
        End If

        Return actions.ToArray()
    End Function

    ''' <summary>
    ''' Either setting source alone is enough to show the old auction action. The check is made
    ''' fresh on every build.
    ''' </summary>
    Private Shared Function IsShowOldAuction() As Boolean
        Return DirectCast(GARTARO.Settings.CommonSettings.AMASettings, GARTARO.Settings.Interfaces.IAMAPSettings).IsShowOldAuctionSection OrElse OBVEVO.Common.Settings.Instance.ShowOldAuctionSection
    End Function

    ''' <summary>
    ''' Returns True when the id equals one of the three given procedure type Guids. Otherwise it
    ''' asks DBCommon.ProcedureForPhysical, but only for ids other than ConvertLongToGuid(0L); for
    ''' that value it returns False without the database check. The method reads no instance state.
    ''' </summary>
    Private Function IsMassaProcedure(managerBankruptGuid As Guid, _
                        managerDebtorGuid As Guid, managerCrisisGuid As Guid, procedureId As Guid) As Boolean
        If procedureId = managerBankruptGuid _
            Or procedureId = managerDebtorGuid Or procedureId = managerCrisisGuid Then
            Return True
        ElseIf Not procedureId = OBVEVO.Common.Util.ConvertLongToGuid(0L) Then
            If OBVEVO.Data.DBCommon.ProcedureForPhysical(procedureId) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only the two template sections have panel actions. Every other name gets an empty array,
    ''' because New MenuItem2(-1) {} has zero length, so callers never receive Nothing from this
    ''' method.
    ''' </summary>
    Public Shared Function GetPanelActions(ByVal sectionName As String) As MenuItem2()
        Select Case sectionName
            Case "Шаблоны процедур"
                Return ProcedureTemplateController2.PanelActions
            Case "Шаблоны мероприятий"
                Return ActionTemplateController.PanelActions
            Case Else
                Return New MenuItem2(-1) {}
        End Select
    End Function

    ''' <summary>
    ''' Matches the exact string, and returns Nothing for any name not listed. The keys are mostly
    ''' Russian section titles, but some are command keys such as "PersonalItemList", "Auction",
    ''' "Auction2" and "Scheduller", so callers must pass whichever form the matching case expects.
    ''' </summary>
    Public Shared Function GetControllerInstance(ByVal sectionName As String) As GridViewBase
        Select Case sectionName
            Case "Печать документов"
                Return ActionController.ActionControllerInstance
            Case "Контрагенты"
                Return ContactController.ContactControllerInstance
            Case "Реестр кредиторов"
                Return ManagerProcedureForms.RegistryController.RegistryControllerInstance
            Case "Текущие требования"
                Return RegistryController.RegistryCurControllerInstance
            Case "Реестр жилых помещений"
                Return RegistryBuildingsController.RegistryBuildingsControllerInstance
            Case "Делопроизводство"
                Return MailController.MailControllerInstance
            Case "Конкурсная масса"
                Return EstateController.MassaAllControllerInstance
            Case "Анализ"
                Return FinancialAnalysisController.FAControllerInstance
            Case "Доходы/Расходы"
                Return AccountingController.AccountingControllerInstance
            Case "Собрания"
                Return AssemblyController.AssemblyControllerInstance
            Case "Шаблоны процедур"
                Return ProcedureTemplateController2.ProcedureTplControllerInstance
            Case "Шаблоны мероприятий"
                Return ActionTemplateController.ActionTplControllerInstance
            Case "Аналитикс"
                Return AnalyticsController.AnalyticsControllerInstance
            Case "PersonalItemList"
                Return PersonalItemController.PersonalItemControllerInstance
            Case "Auction"
                Return AuctionController.AuctionControllerInstance
            Case "Auction2"
                Return OBVEVO.Auction2Controller.Auction2ControllerInstance
            Case "Scheduller"
                Return Global.App.Tuples.SchedullerController.SchedullerControllerInstance
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Maps a sub-section command key to its parent section's command key. For example,
    ''' "MailOutSection" becomes "MailSection" and "AccountingIncomeSection" becomes
    ''' "CashOperationsSection". Any name not listed comes back unchanged, so parent keys such as
    ''' "FASection" map to themselves.
    ''' </summary>
    Public Shared Function GetSectionName(ByVal sectionName As String) As String
        Select Case sectionName
            Case "ActionNameSection"
                Return "ActionSection"
            Case "ActionGroupSection"
                Return "ActionSection"
            Case "MailAgreementSection"
                Return "MailSection"
            Case "MailInSection"
                Return "MailSection"
            Case "MailOutSection"
                Return "MailSection"
            Case "MailRegistrySection"
                Return "MailSection"
            Case "MailOrderSection"
                Return "MailSection"
            Case "MailOtherSection"
                Return "MailSection"
            Case "MassaDeptorsPropertySection"
                Return "MassaSection"
            Case "MassaAllSectionByGroup"
                Return "MassaSection"
            Case "MassaAllSectionByList"
                Return "MassaSection"
            Case "PersonalItemList"
                Return "MassaSection"
            Case "Auction"
                Return "MassaSection"
            Case "Auction2"
                Return "MassaSection"
            Case "RegistryClaimSection"
                Return "RegistrySection"
            Case "RegistryCreditorSection"
                Return "RegistrySection"
            Case "RegistryObjectBuildingsSection", "RegistryClaimBuildingsSection", "RegistryCreditorBuildingsSection"
                Return "RegistryBuildingsSection"
            Case "ContactSectionByType"
                Return "ContactSection"
            Case "ContactSectionByProcedure"
                Return "ContactSection"
            Case "AnalyticsSection"
                Return "AnalyticsSection"
            Case "AnalyticsCardIndex"
                Return "AnalyticsSection"
            Case "AnalyticsProfile"
                Return "AnalyticsSection"
            Case "AnalyticsRequestHistoryWEB"
                Return "AnalyticsSection"
            Case "Scheduller"
                Return "Scheduller"
            Case "FASection"
                Return "FASection"
            Case "AssemblyCreditorSection"
                Return "AssemblySection"
            ' This case matches a Russian display phrase, including its guillemet quotes, rather
            ' than a command key. Only that exact text maps to "AssemblySection".
            Case "«Перейти в раздел электронных собраний кредиторов»"
                Return "AssemblySection"
            Case "AssemblyCommitteeCreditorSection"
                Return "AssemblySection"
            Case "AssemblyWorkerSection"
                Return "AssemblySection"
            Case "AssemblyDevelopers"
                Return "AssemblySection"
            Case "RegistryClaimCurSection", "RegistryCreditorCurSection", "AccountingAllSection", "AccountingIncomeSection", "AccountingOutcomeSection", "AccountingSummarySection"
                Return "CashOperationsSection"
            Case Else
                Return sectionName
        End Select
    End Function


    ''' <summary>
    ''' Builds one menu action per visible section, using GetSections with no procedure id, so the
    ''' property actions follow the default-id ordering.
    ''' </summary>
    Public Shared ReadOnly Property SectionActions() As OBVEVO.UIBase.Action()
        Get
            Dim actions = New List(Of OBVEVO.UIBase.Action)
            ' GetSections is called both for the loop bound and for every item, and each call
            ' rebuilds the whole catalog. The section at index i therefore comes from a fresh
            ' build.
            For i = 0 To GetSections().Length - 1
                Dim section = GetSections()(i)
                ' Hidden sections are skipped, but i still counts them. A hidden section at index
                ' 3, for example, leaves Ctrl+3 unassigned rather than shifting the later
                ' shortcuts down.
                If section.IsVisible = False Then Continue For

                Dim sectionShortcut = Shortcut.None
                ' The Shortcut values Ctrl0 to Ctrl9 are consecutive, so index 0 gets Ctrl+0 and
                ' index 9 gets Ctrl+9. With eleven sections, the section at index 10 gets
                ' Shortcut.None.
                If i < 10 Then sectionShortcut = CType(Shortcut.Ctrl0 + i, Shortcut)
                ' The action runs the section's Command and is labelled with its Name, with an
                ' empty string for the third argument.
                actions.Add(New OBVEVO.UIBase.Action(section.Command, section.Name, String.Empty, sectionShortcut))
            Next
            Return actions.ToArray()
        End Get
    End Property

End Class
End Namespace
