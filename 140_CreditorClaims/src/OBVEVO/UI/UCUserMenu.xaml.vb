' Builds and swaps the action list of a menu control that uses itself as its own DataContext and
' exposes MenuTitle and MenuItems. Each public Init method fills MenuItems through one of the
' private Set…MenuItems builders, sets the title, then rebinds by clearing and reassigning
' DataContext, because neither property raises a change notification. Most register and court
' entries carry a lambda that asks the MainController singleton whether the entry's command is
' enabled. The register menu nests two submenus, built by PrepElrolorMenu and PrepOldElrolorMenu,
' inside ParentAction entries. Refresh calls Refresh on each top-level action in the current list.
Imports CreditorClaims
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace OBVEVO.UI

Public Class UCUserMenu

    ''' <summary>
    ''' Backing field for MenuTitle; it stays Nothing until Init or one of the other Init methods
    ''' assigns a title.
    ''' </summary>
    Private _menuTitle As String

    ''' <summary>
    ''' Holds the list the menu shows. Each Set…MenuItems builder replaces it with a new list
    ''' instead of mutating it. It stays Nothing until one of them runs, which Refresh depends on.
    ''' </summary>
    Private _menuItems As List(Of UIActionBase)

    ''' <summary>
    ''' Default entry point, used for the user menu. Unlike the other Init methods it sets the title
    ''' before the items, which is harmless because neither is shown until the rebind below.
    ''' </summary>
    Public Sub Init()
        ' The cached workspace title is read once here, so a later change to
        ' WorkspaceState.CachedTitle appears only after Init runs again.
        Me.MenuTitle = WorkspaceState.CachedTitle
        SetUserMenuItems()
        ' Assigning the same object to DataContext again would not change the dependency property,
        ' so bindings would keep the old title and list. Clearing it first forces every binding on
        ' MenuTitle and MenuItems to re-read the new values.
        Me.DataContext = Nothing
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' Plain property with no change notification, so setting it alone does not update the control;
    ''' callers rebind through DataContext afterwards.
    ''' </summary>
    Public Property MenuTitle As String
        Get
            Return _menuTitle
        End Get
        Set(ByVal value As String)
            _menuTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the user menu with the ServiceUserPasswd and FileLogout commands. It is public, but
    ''' calling it alone changes only MenuItems and leaves the bound control on the old list until
    ''' DataContext is reset.
    ''' </summary>
    Public Sub SetUserMenuItems()
        Dim menueActions = New List(Of UIActionBase)
        ' Neither user entry passes an enable function, unlike the register and court actions.
        menueActions.Add(New UIAction("Профиль", "ServiceUserPasswd"))

        menueActions.Add(New UIAction("Войти под другим именем…", "FileLogout"))
        ' Replaces the whole list, so this control no longer references the previous menu's
        ' actions.
        MenuItems = menueActions
    End Sub

    ''' <summary>
    ''' The singleton is cast on every access. Inside the enable lambdas this happens when an item
    ''' is checked, not when the list is built. If the instance does not implement MainController,
    ''' CType throws InvalidCastException at that point.
    ''' </summary>
    Private ReadOnly Property Controller() As MainController
        Get
            Return CType(AMABaseController.Instance, MainController)
        End Get
    End Property

    Public Property MenuItems As List(Of UIActionBase)
        Get
            Return _menuItems
        End Get
        Set(ByVal value As List(Of UIActionBase))
            ' No copy is made: the caller's list instance becomes MenuItems, so later changes the
            ' caller makes to that list are seen by Refresh.
            _menuItems = value
        End Set
    End Property

    ''' <summary>
    ''' This is the flat list of register notices. It also carries the login, disk list and
    ''' new-debtor commands, which PrepElrolorMenu leaves out because SetElrolorMenuItems shows them at
    ''' the top level.
    ''' </summary>
    Private Function PrepOldElrolorMenu() As List(Of UIActionBase)
        ' Every enable lambda passes the same string as its own entry's command name, so renaming
        ' a command means changing both literals. Only the login and disk-list entries have no
        ' enable function.
        Return New List(Of UIActionBase)() From {
            New UIAction("Открыть личный кабинет", "ServiceElrolorLogin"),
            New UIAction("Открыть объявления на диске", "ServiceElrolorList"),
            New UIAction("Создать нового должника", "ServiceElrolorNewDeptor",
                         Function() Controller.EnabledCommand("ServiceElrolorNewDeptor")),
            New UIAction("Подача сообщения о введении", "ServiceFedresursArbitralDecree",
                         Function() Controller.EnabledCommand("ServiceFedresursArbitralDecree")),
            New UIAction("Сообщение о введении процедуры", "ServiceElrolorNewMessage",
                         Function() Controller.EnabledCommand("ServiceElrolorNewMessage")),
            New UIAction("Сообщение о проведении торгов", "ServiceElrolorNewTradeMessage",
                         Function() Controller.EnabledCommand("ServiceElrolorNewTradeMessage")),
            New UIAction("Сообщение о собрании кредиторов", "ServiceElrolorAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorAssembly")),
            New UIAction("Cообщение о результате проведения СК", "ServiceElrolorAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorAssemblyResult")),
            New UIAction("Уведомление о заседании комитета", "ServiceElrolorCommAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorCommAssembly")),
            New UIAction("Сообщение о результате заседания комитета", "ServiceElrolorCommAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorCommAssemblyResult")),
            New UIAction("Уведомление о получении требования", "ServiceElrolorReceivingDemand",
                         Function() Controller.EnabledCommand("ServiceElrolorReceivingDemand")),
            New UIAction("Уведомление о собрании работников", "ServiceElrolorWorkerAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorWorkerAssembly")),
            New UIAction("Сообщение о результате проведения собрания работников", "ServiceElrolorWorkerAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorWorkerAssemblyResult")),
            New UIAction("Уведомление о собрании участников строительства", "ServiceElrolorBuilderAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorBuilderAssembly")),
            New UIAction("Сообщение о результатах собрания участников строительства", "ServiceElrolorBuilderAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorBuilderAssemblyResult")),
            New UIAction("Сообщение о продлении процедуры", "ServiceElrolorProcedureExtension",
                         Function() Controller.EnabledCommand("ServiceElrolorProcedureExtension")),
            New UIAction("Сообщение об утверждении АУ", "ServiceElrolorStatementAU",
                         Function() Controller.EnabledCommand("ServiceElrolorStatementAU")),
            New UIAction("Отчет оценщика об оценке имущества должника", "ServiceElrolorAppraiserReport",
                         Function() Controller.EnabledCommand("ServiceElrolorAppraiserReport")),
            New UIAction("Сообщение о преднамеренном и фиктивном банкротстве", "ServiceElrolorDeliberateBankruptcy",
                         Function() Controller.EnabledCommand("ServiceElrolorDeliberateBankruptcy")),
            New UIAction("Сообщение о неприменении правил об освобождении", "ServiceElrolorFailureToApplyRulesOnExemption",
                         Function() Controller.EnabledCommand("ServiceElrolorFailureToApplyRulesOnExemption")),
            New UIAction("Заявление о привлечении к субсидиарной ответственности",
                         "ServiceElrolorDeclarationPersonSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorDeclarationPersonSubsidiary")),
            New UIAction("Судебный акт по субсидиарной ответственности", "ServiceElrolorActPersonSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorActPersonSubsidiary")),
            New UIAction("Сообщение о распоряжении субсидиарной ответственностью",
                         "ServiceElrolorCreditorChoiceRightSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorCreditorChoiceRightSubsidiary")),
            New UIAction("Сведения о результатах инвентаризации имущества должника",
                         "ServiceElrolorPropertyInventoryResult",
                         Function() Controller.EnabledCommand("ServiceElrolorPropertyInventoryResult")),
            New UIAction("Сообщение о завершении процедуры", "ServiceElrolorCompletionOfProcedures",
                         Function() Controller.EnabledCommand("ServiceElrolorCompletionOfProcedures")),
            New UIAction("Сообщение об удовлетворении заявления о намерении погасить", "ServiceSatisfactionApplications",
                         Function() Controller.EnabledCommand("ServiceSatisfactionApplications")),
            New UIAction("Сообщение о прекращении производства по делу", "ServiceElrolorOnTerminationOfProceedings",
                         Function() Controller.EnabledCommand("ServiceElrolorOnTerminationOfProceedings")),
            New UIAction("Сообщение о взыскании убытков с АУ", "NoticeOfCollectionFromArbitrManager",
                         Function() Controller.EnabledCommand("NoticeOfCollectionFromArbitrManager")),
            New UIAction("Сообщение о признании действий АУ незаконными", "ServiceIllegalActions",
                         Function() Controller.EnabledCommand("ServiceIllegalActions")),
            New UIAction("Сообщение об освобождении/отстранении арбитражного управляющего", "ServiceElrolorAboutLiberationAU",
                         Function() Controller.EnabledCommand("ServiceElrolorAboutLiberationAU")),
            New UIAction("Сведения для финального отчета на ЕФРСБ", "ServiceEFRSBFinalReport",
                         Function() Controller.EnabledCommand("ServiceEFRSBFinalReport"))
        }
    End Function

    ''' <summary>
    ''' Holds the same notices as PrepOldElrolorMenu, minus login, disk list and new debtor, reordered
    ''' into groups. The groups are split by EmptyUIAction entries.
    ''' </summary>
    Private Function PrepElrolorMenu() As List(Of UIActionBase)
        ' The six groups hold 7, 8, 4, 3, 3 and 3 commands, separated by five EmptyUIAction
        ' entries. They start with ServiceFedresursArbitralDecree, ServiceElrolorAssembly,
        ' ServiceElrolorDeliberateBankruptcy, ServiceElrolorPropertyInventoryResult,
        ' ServiceElrolorDeclarationPersonSubsidiary and ServiceElrolorCompletionOfProcedures.
        Return New List(Of UIActionBase)() From {
            New UIAction("Подача сообщения о введении", "ServiceFedresursArbitralDecree",
                         Function() Controller.EnabledCommand("ServiceFedresursArbitralDecree")),
            New UIAction("Сообщение о введении процедуры", "ServiceElrolorNewMessage",
                             Function() Controller.EnabledCommand("ServiceElrolorNewMessage")),
            New UIAction("Сообщение о продлении процедуры", "ServiceElrolorProcedureExtension",
                         Function() Controller.EnabledCommand("ServiceElrolorProcedureExtension")),
            New UIAction("Сообщение об утверждении АУ", "ServiceElrolorStatementAU",
                         Function() Controller.EnabledCommand("ServiceElrolorStatementAU")),
            New UIAction("Сообщение об освобождении/отстранении арбитражного управляющего", "ServiceElrolorAboutLiberationAU",
                         Function() Controller.EnabledCommand("ServiceElrolorAboutLiberationAU")),
            New UIAction("Сообщение о признании действий АУ незаконными", "ServiceIllegalActions",
                         Function() Controller.EnabledCommand("ServiceIllegalActions")),
            New UIAction("Сообщение о взыскании убытков с АУ", "NoticeOfCollectionFromArbitrManager",
                         Function() Controller.EnabledCommand("NoticeOfCollectionFromArbitrManager")),
            New EmptyUIAction(),
            New UIAction("Сообщение о собрании кредиторов", "ServiceElrolorAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorAssembly")),
            New UIAction("Cообщение о результате проведения СК", "ServiceElrolorAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorAssemblyResult")),
            New UIAction("Уведомление о заседании комитета", "ServiceElrolorCommAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorCommAssembly")),
            New UIAction("Сообщение о результате заседания комитета", "ServiceElrolorCommAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorCommAssemblyResult")),
            New UIAction("Уведомление о собрании работников", "ServiceElrolorWorkerAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorWorkerAssembly")),
            New UIAction("Сообщение о результате проведения собрания работников", "ServiceElrolorWorkerAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorWorkerAssemblyResult")),
            New UIAction("Уведомление о собрании участников строительства", "ServiceElrolorBuilderAssembly",
                         Function() Controller.EnabledCommand("ServiceElrolorBuilderAssembly")),
            New UIAction("Сообщение о результатах собрания участников строительства", "ServiceElrolorBuilderAssemblyResult",
                         Function() Controller.EnabledCommand("ServiceElrolorBuilderAssemblyResult")),
            New EmptyUIAction(),
            New UIAction("Сообщение о преднамеренном и фиктивном банкротстве", "ServiceElrolorDeliberateBankruptcy",
                         Function() Controller.EnabledCommand("ServiceElrolorDeliberateBankruptcy")),
            New UIAction("Сообщение о неприменении правил об освобождении", "ServiceElrolorFailureToApplyRulesOnExemption",
                         Function() Controller.EnabledCommand("ServiceElrolorFailureToApplyRulesOnExemption")),
            New UIAction("Уведомление о получении требования", "ServiceElrolorReceivingDemand",
                         Function() Controller.EnabledCommand("ServiceElrolorReceivingDemand")),
            New UIAction("Сообщение об удовлетворении заявления о намерении погасить", "ServiceSatisfactionApplications",
                         Function() Controller.EnabledCommand("ServiceSatisfactionApplications")),
            New EmptyUIAction(),
            New UIAction("Сведения о результатах инвентаризации имущества должника", "ServiceElrolorPropertyInventoryResult",
                         Function() Controller.EnabledCommand("ServiceElrolorPropertyInventoryResult")),
            New UIAction("Отчет оценщика об оценке имущества должника", "ServiceElrolorAppraiserReport",
                         Function() Controller.EnabledCommand("ServiceElrolorAppraiserReport")),
            New UIAction("Сообщение о проведении торгов", "ServiceElrolorNewTradeMessage",
                         Function() Controller.EnabledCommand("ServiceElrolorNewTradeMessage")),
            New EmptyUIAction(),
            New UIAction("Заявление о привлечении к субсидиарной ответственности",
                         "ServiceElrolorDeclarationPersonSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorDeclarationPersonSubsidiary")),
            New UIAction("Судебный акт по субсидиарной ответственности", "ServiceElrolorActPersonSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorActPersonSubsidiary")),
            New UIAction("Сообщение о распоряжении субсидиарной ответственностью",
                         "ServiceElrolorCreditorChoiceRightSubsidiary",
                         Function() Controller.EnabledCommand("ServiceElrolorCreditorChoiceRightSubsidiary")),
            New EmptyUIAction(),
            New UIAction("Сообщение о завершении процедуры", "ServiceElrolorCompletionOfProcedures",
                         Function() Controller.EnabledCommand("ServiceElrolorCompletionOfProcedures")),
            New UIAction("Сообщение о прекращении производства по делу", "ServiceElrolorOnTerminationOfProceedings",
                         Function() Controller.EnabledCommand("ServiceElrolorOnTerminationOfProceedings")),
            New UIAction("Сведения для финального отчета на ЕФРСБ", "ServiceEFRSBFinalReport",
                         Function() Controller.EnabledCommand("ServiceEFRSBFinalReport"))
        }
    End Function

    ''' <summary>
    ''' Both submenus are rebuilt on each call, so every InitElrolor produces new action instances
    ''' rather than reusing earlier ones.
    ''' </summary>
    Private Sub SetElrolorMenuItems()
        ' Builds the three-part register menu: the submit entry, then the login, disk-list,
        ' new-debtor and final-report commands, then the grouped and flat submenus, with
        ' EmptyUIAction entries between the parts.
        Dim menueActions = New List(Of UIActionBase)
        ' This entry, and the login and disk-list entries after it, pass no enable function,
        ' unlike the new-debtor and final-report entries below.
        menueActions.Add(New UIAction("Подать сообщение ЕФРСБ", "ServiceElrolorNewMessageBySearch"))
        menueActions.Add(New EmptyUIAction())
        menueActions.Add(New UIAction("Открыть личный кабинет", "ServiceElrolorLogin"))
        menueActions.Add(New UIAction("Открыть объявления на диске", "ServiceElrolorList"))
        menueActions.Add(New UIAction("Создать нового должника", "ServiceElrolorNewDeptor",
                         Function() Controller.EnabledCommand("ServiceElrolorNewDeptor")))
        ' ServiceEFRSBFinalReport is listed here and again inside both submenus. Each copy has its
        ' own lambda, so EnabledCommand is called once per copy whenever they are checked.
        menueActions.Add(New UIAction("Сведения для финального отчета", "ServiceEFRSBFinalReport",
                         Function() Controller.EnabledCommand("ServiceEFRSBFinalReport")))
        menueActions.Add(New EmptyUIAction())
        menueActions.Add(New ParentAction("Подать сообщение ЕФРСБ из меню", PrepElrolorMenu()))
        menueActions.Add(New ParentAction("Подать сообщение ЕФРСБ из старого меню", PrepOldElrolorMenu()))

        ' The list is assigned only after it is complete, so MenuItems never holds a half-built
        ' list.
        MenuItems = menueActions
    End Sub

    ''' <summary>
    ''' Court menu with two commands, each gated by EnabledCommand on its own name.
    ''' </summary>
    Private Sub SetArbitrMenuItmes()
        Dim menueActions = New List(Of UIActionBase)
        menueActions.Add(New UIAction("Открыть судебные акты на диске", "ServiceCourtDocuments",
                                      Function() Controller.EnabledCommand("ServiceCourtDocuments")))
        menueActions.Add(New UIAction("Открыть страницу дела", "ServiceArbitrActOfWebsite",
                                      Function() Controller.EnabledCommand("ServiceArbitrActOfWebsite")))
        MenuItems = menueActions
    End Sub

    ''' <summary>
    ''' Switches the control to the register menu. The earlier menu's actions are dropped from
    ''' MenuItems, and the title is fixed text rather than the workspace title used by Init.
    ''' </summary>
    Public Sub InitElrolor()
        SetElrolorMenuItems()
        MenuTitle = "ЕФРСБ"
        ' Forces rebinding as in Init; skipping it would leave the previous title and list on
        ' screen.
        Me.DataContext = Nothing
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' Same sequence as InitElrolor, applied to the court menu: build, set title, rebind.
    ''' </summary>
    Public Sub InitArbitr()
        SetArbitrMenuItmes()
        MenuTitle = "Арбитр"
        Me.DataContext = Nothing
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' Community menu setup; neither of its possible entries carries an enable function.
    ''' </summary>
    Public Sub InitAUCommunity()
        SetAUCommunityMenuItems()
        MenuTitle = "Сообщество"
        ' Rebinds so the new list, possibly without the voting entry, replaces the previous one on
        ' screen.
        Me.DataContext = Nothing
        Me.DataContext = Me
    End Sub

    Private Sub SetAUCommunityMenuItems()
        Dim menuActions = New List(Of UIActionBase)
        menuActions.Add(New UIAction("Перейти на форум о банкротстве", "CommunityOpenAMAForum"))
        ' The voting entry is added only if NewsBO.ExistActiveVoting returns True at build time.
        ' Refresh does not add or remove it later, so a voting that opens or closes afterwards
        ' shows only after InitAUCommunity runs again.
        If NewsBO.ExistActiveVoting() Then menuActions.Add(New UIAction("Голосовать за номинанта премии ""АУ года""", "GoToVote"))
        MenuItems = menuActions
    End Sub

    ''' <summary>
    ''' Requires one of the Init methods to have run first: MenuItems starts as Nothing, and For
    ''' Each over Nothing throws NullReferenceException.
    ''' </summary>
    Public Sub Refresh()
        ' Iterates the list held at call time, which is the one set by the last Init method or
        ' assigned through MenuItems.
        For Each m As UIActionBase In MenuItems
            ' Only top-level actions are visited here; what happens to the children of a
            ' ParentAction is left to that class's own Refresh.
            m.Refresh()
        Next
    End Sub

End Class

End Namespace
