' Builds and hosts the application's service menu as a WPF user control. UCMenu creates a
' UCMenuState in Init and binds to it, so Init must run before Refresh. UCMenuState assembles the
' menu lazily from controller permissions, licence status, connection settings and update notices.
' It rebuilds the whole menu on every Refresh, including when the update manager reports an
' installer. Items are UIAction entries, ParentAction groups and EmptyUIAction spacers, and
' clicking an entry runs its command through the shared controller.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports OBVEVO.UIBase
Imports GARTARO.Common.CS
Imports OBVEVO.Common
Imports GARTARO.Domain
Imports OBVEVO.Reports.Addin
Imports CreditorClaims

Namespace OBVEVO.UI


    Public Partial Class UCMenu
        Inherits System.Windows.Controls.UserControl

        Public ReadOnly Property State() As UCMenuState
            Get
                Return _state
            End Get
        End Property

        Private _state As UCMenuState

        ''' <summary>
        ''' Creates the state and makes it the DataContext, so menu bindings resolve against
        ''' UCMenuState. Until this runs, _state is Nothing.
        ''' </summary>
        Public Sub Init()
            _state = New UCMenuState
            DataContext = _state
        End Sub

        Public Sub Refresh()
            _state.Refresh()
        End Sub

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub


        ''' <summary>
        ''' Marks the event handled so the click goes no further, then runs the ChooseCommand of the
        ''' clicked item's action. The clicked item's DataContext must be a UIAction.
        ''' </summary>
        Private Sub UCMenuItem_PreviewMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            e.Handled = True
            CType(CType(sender, UCMenuItem).DataContext, UIAction).ChooseCommand.Execute(Nothing)
        End Sub
    End Class

    Public Class UCMenuState
        Inherits NotifyPropertyChanged
        Implements IUpdateNotifier

        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCMenuState))

        Public Sub New()
            ' Registers with the update manager so this instance can receive ShowNotifyUpdate
            ' calls, which add the update entry to the menu.
            UpdateManager.GetInstance().ApplyNotifier(Me)
        End Sub

        Private ReadOnly Property Controller As MainController
            Get
                ' Casts the shared controller singleton. The enablement lambdas below go through
                ' this property every time they are called.
                Return CType(AMABaseController.Instance, MainController)
            End Get
        End Property

        ''' <summary>
        ''' Built on first read and cached until Refresh discards it.
        ''' </summary>
        Public ReadOnly Property MenuItems() As List(Of UIActionBase)

            Get
                If _menuItems Is Nothing Then InitMenuItems()
                Return _menuItems
            End Get
        End Property

        ''' <summary>
        ''' Dropping the list and then reading MenuItems forces a full rebuild. This re-checks
        ''' everything decided at build time, such as licence status, connection mode, update
        ''' availability and add-in state. Each new top-level item is then refreshed, and the
        ''' binding is told to reload the list.
        ''' </summary>
        Public Sub Refresh()
            _menuItems = Nothing
            For Each item As UIActionBase In MenuItems
                item.Refresh()
            Next
            OnPropertyChanged("MenuItems")
        End Sub

        Private Sub InitMenuItems()
            _menuItems = New List(Of UIActionBase)
            _menuItems.Add(New UIAction("Показать список задач", "ServiceShowTaskListPanel"))
            _menuItems.Add(New EmptyUIAction)

            Dim HasFullAccess As Boolean = False
            HasFullAccess = True

            If HasFullAccess Then

                ' Lambda enablement puts off the controller check until the action calls it,
                ' unlike the Boolean flags passed to other items, which are fixed when the menu is
                ' built.
                Dim patternMenuGroup As New List(Of UIActionBase) From {
                                New UIAction("Шаблоны документов", AppCommands.Service.FormTemplate, Function() Controller.EnabledCommand(AppCommands.Service.FormTemplate)),
                                New UIAction("Шаблоны мероприятий", AppCommands.Service.ActionTemplate, Function() Controller.EnabledCommand(AppCommands.Service.ActionTemplate))
                                }
                _menuItems.Add(New ParentAction("Шаблоны", patternMenuGroup))
                _menuItems.Add(New EmptyUIAction)
            End If

            _menuItems.Add(New UIAction("Запросы выписок по счетам", "BankExtractsOrders"))

            _menuItems.Add(New UIAction("Подписать электронной подписью", "SignDigitalSignature"))

            If HasFullAccess Then
                _menuItems.Add(New UIAction("Подготовка писем для Почты России", "OpenMIRENORUtil"))
            End If

            _menuItems.Add(New EmptyUIAction)

            ' Replica commands appear only for the "MA" connection type. A non-local database
            ' offers a switch to standalone mode; a local one offers a return to the main mode,
            ' with or without synchronisation.
            If Common.Settings.Instance.DBConnectionType = "MA" Then
                If Not Common.Settings.Instance.IsLocalDB Then
                    _menuItems.Add(New UIAction("Переход в автономный режим…", "ServiceReplica"))
                Else
                    _menuItems.Add(New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"))
                    _menuItems.Add(New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica"))
                End If
                _menuItems.Add(New EmptyUIAction)
            End If

            ' True when the registration status is neither PureTrial nor PureTrialExpired. It is
            ' passed as the enabled flag of the data-mart and living-wage entries.
            Dim bIsTrial As Boolean = (WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial AndAlso
                        WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrialExpired)

            _menuItems.Add(New UIAction("Перейти на Витрину данных", "OpenDatamart",
                                         bIsTrial))
            _menuItems.Add(New EmptyUIAction)

            Dim analisysMenuGroup As New List(Of UIActionBase) From {
                            New UIAction("Анализ сделок", "OpenDeals"),
                            New UIAction("Анализ завершенных процедур (депозит)", "OpenDepositCourt")
            }
            _menuItems.Add(New ParentAction("Анализ", analisysMenuGroup))
            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Настройки пакетной генерации", "OpenPacketRequestSettings"))
            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Параметры", "ServiceParams"))
            _menuItems.Add(New UIAction("Настройка приложения…", "FileDbAdmin"))

            Dim helpMenuGroup As New List(Of UIActionBase)
            helpMenuGroup.Add(New UIAction("Справка", "HelpDocumentation"))
            helpMenuGroup.Add(New UIAction("Письмо в сервисный центр", "HelpMailFeedback"))
            helpMenuGroup.Add(New UIAction("Форум", "HelpForumVisit"))
            helpMenuGroup.Add(New UIAction("Протокол работы программы", "HelpShowLog"))
            _menuItems.Add(New ParentAction("Поддержка", helpMenuGroup))
            _menuItems.Add(New EmptyUIAction)

            'Добавляем опции предприятия для серийной лицензии
            Dim serverLicenceMenuGroup As New List(Of UIActionBase)
            ' Under g_IsEnterprise, the user list is enabled by the serial-key check instead of
            ' the general command check.
            If g_IsEnterprise Then
                ' В серийную версию добавляем управление пользователями
                serverLicenceMenuGroup.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.IsLimitedBySerialKey(AppCommands.User.ShowAll)))
            Else
                serverLicenceMenuGroup.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.EnabledCommand(AppCommands.User.ShowAll)))
            End If
            serverLicenceMenuGroup.Add(New UIAction("Журнал регистрации действий пользователей", "ActionLog", Function() Controller.EnabledCommand("ActionLog")))
            ' Evaluated once at build time. The entry is shown for any status except PureTrial,
            ' including an expired trial, and only outside the Enterprise edition.
            If (WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial) And WorkspaceState.ProductEdition <> "Enterprise" Then
                serverLicenceMenuGroup.Add(New UIAction("Активация дополнительного АУ", "AdditionManager"))
            End If
            _menuItems.Add(New ParentAction("Управление пользователями", serverLicenceMenuGroup))

            ' Both fields stay Nothing until an update notice arrives. VB string comparison treats
            ' Nothing as equal to String.Empty, so the update entry is left out until
            ' ShowNotifyUpdate fills them.
            If _PathToUpdateInstaller <> String.Empty And _LastAvailableVersion <> String.Empty Then
                _menuItems.Add(New UIAction($"Обновить программу до версии {_LastAvailableVersion}", "RunLastAvailableUpdate"))
            End If
            _menuItems.Add(New EmptyUIAction)

            Dim exportMenuCommands = New List(Of UIActionBase)
            ' IIf evaluates all its arguments, so EnabledCommand is called even when access or
            ' guest status already forces False. CBool turns the Object result back into a
            ' Boolean.
            exportMenuCommands.Add(New UIAction("Экспорт данных по контрагентам", AppMenuCommands.Export.Contacts, Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Contacts), False))))
            exportMenuCommands.Add(New UIAction("Экспорт процедуры", AppMenuCommands.Export.Procedure, Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Procedure), False))))
            exportMenuCommands.Add(New UIAction("Отчет по процедуре в xml", AppMenuCommands.Export.ReportXml, Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.ReportXml), False))))
            ' Stays False when the setting is missing or unparsable, or when reading it throws;
            ' False selects the "N" caption and True selects "ФНС".
            Dim doNotShowExportProcedureFormatFns As Boolean = False
            Try
                ' TryParse writes False on failure, so an unreadable value never leaves a True
                ' behind.
                Boolean.TryParse(Global.AMA.ConfigurationManager.AppSettings.Get("show_export_procedure_format_fns"), doNotShowExportProcedureFormatFns)
            Catch ex As Exception
                _log.Error("Ошибка при получении настроек pauProfile.txt!", ex)
            End Try
            exportMenuCommands.Add(New UIAction($"Отчет по процедуре в формате {If(doNotShowExportProcedureFormatFns, "ФНС", "N")}", AppMenuCommands.Export.ReportXmlN, Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.ReportXmlN), False))))
            _menuItems.Add(New ParentAction("Экспорт", exportMenuCommands))

            Dim importMenuCommands As New List(Of UIActionBase)
            ' Computed once while building the menu rather than as a lambda, so every Excel import
            ' item keeps this value until the next Refresh.
            Dim IsEnabledImportStandart As Boolean = (HasFullAccess AndAlso Not WorkspaceState.IsGuest AndAlso Controller.EnabledCommand(AppMenuCommands.Import.StandartForms.MassaObject))

            ' Both Excel submenus, the universal one included, are gated by the standard-forms
            ' MassaObject permission computed above.
            Dim importFromExcelUniversalSubMenuCommands As New List(Of UIActionBase) From
            {
                New UIAction("Объекты КМ", AppMenuCommands.Import.UniversalFromExcel.MassaObject, IsEnabledImportStandart),
                New UIAction("НДС", AppMenuCommands.Import.UniversalFromExcel.MassaNDS, IsEnabledImportStandart),
                New UIAction("Денежные средства", AppMenuCommands.Import.UniversalFromExcel.MassaCash, IsEnabledImportStandart),
                New UIAction("Дебиторские задолженности", AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, IsEnabledImportStandart),
                New EmptyUIAction(),
                New UIAction("Контрагенты", AppMenuCommands.Import.UniversalFromExcel.Contacts, IsEnabledImportStandart),
                New EmptyUIAction(),
                New UIAction("Доходы/Расходы", AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome, IsEnabledImportStandart)
            }
            Dim importFromExcelStandartSubMenuCommands As New List(Of UIActionBase) From
            {
                New UIAction("Конкурсная масса", AppMenuCommands.Import.StandartForms.MassaObject, IsEnabledImportStandart),
                New UIAction("Кредиторы", AppMenuCommands.Import.StandartForms.Creditors, IsEnabledImportStandart)
            }

            Dim import1CSubMenuCommands As New List(Of UIActionBase)
            import1CSubMenuCommands.Add(New UIAction("Доходы/Расходы", "AccountTransaction1CImport", Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("AccountTransaction1CImport"), False))))
            import1CSubMenuCommands.Add(New UIAction("Контрагенты", "Contact1CImport", Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("Contact1CImport"), False))))
            import1CSubMenuCommands.Add(New UIAction("Конкурсная масса", "Km1CImport", Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("Km1CImport"), False))))

            importMenuCommands.Add(New ParentAction("Импорт данных из Excel (универсальный)", importFromExcelUniversalSubMenuCommands))
            importMenuCommands.Add(New ParentAction("Импорт данных из Excel (стандартные формы)", importFromExcelStandartSubMenuCommands))
            importMenuCommands.Add(New ParentAction("Импорт данных из 1С 7.7", import1CSubMenuCommands))
            ' Procedure import also requires that LicenseManager.IsTrialManager() returns False.
            importMenuCommands.Add(New UIAction("Импорт процедуры", AppMenuCommands.Import.Procedure, Function() CBool(IIf(HasFullAccess AndAlso Not WorkspaceState.IsGuest AndAlso Not LicenseManager.IsTrialManager(), Controller.EnabledCommand(AppMenuCommands.Import.Procedure), False))))

            _menuItems.Add(New ParentAction("Импорт", importMenuCommands))


            _menuItems.Add(New UIAction("Заявление о банкротстве гражданина", "ServiceBankruptcyPetitionPhysical"))

            _menuItems.Add(New EmptyUIAction)

            Dim helpDirectoriesMenuGroup As New List(Of UIActionBase)
            helpDirectoriesMenuGroup.Add(New UIAction("Справочник прожиточных минимумов", "ServiceLivingWage", bIsTrial))
            helpDirectoriesMenuGroup.Add(New UIAction("Справочники", "ServiceLookups"))
            _menuItems.Add(New ParentAction("Справочники", helpDirectoriesMenuGroup))

            _menuItems.Add(New EmptyUIAction)

            ' The install or remove entry is chosen once at build time from whether the add-in is
            ' installed. After installing or removing it, the menu keeps showing the old choice
            ' until the next Refresh.
            If (New OfficeConnection().IsInstalled()) Then
                _menuItems.Add(New UIAction("Удалить надстройку LORDATEC для MS Word", "UninstallWordAddin"))
            Else
                _menuItems.Add(New UIAction("Установить надстройку LORDATEC для MS Word", "InstallWordAddin"))
            End If
            _menuItems.Add(New EmptyUIAction)
            _menuItems.Add(New UIAction("О программе", "HelpAbout"))
            _menuItems.Add(New UIAction("Выход", "FileExit"))
        End Sub

        ''' <summary>
        ''' Stores the installer path and takes the version from the installer's file name, as the
        ''' text between the first and second hyphen; for example, "a-b-c.exe" yields "b". The file
        ''' name must contain a hyphen. The menu is then rebuilt so the update entry appears.
        ''' </summary>
        Private Sub IUpdateNotifier_ShowNotifyUpdate(ByVal pathInstaller As String) Implements IUpdateNotifier.ShowNotifyUpdate
            _PathToUpdateInstaller = pathInstaller
            Dim updateName As String() = IO.Path.GetFileNameWithoutExtension(_PathToUpdateInstaller).Split("-"c)
            _LastAvailableVersion = updateName(1)
            Refresh()
        End Sub

        ''' <summary>
        ''' Set only by ShowNotifyUpdate and read by InitMenuItems when it decides whether to show
        ''' the update entry.
        ''' </summary>
        Dim _PathToUpdateInstaller As String
        Dim _LastAvailableVersion As String

        Dim _menuItems As List(Of UIActionBase)

    End Class

    ''' <summary>
    ''' Base class for menu entry views. Its DataContext is expected to be a UIActionBase, and a
    ''' mouse-up sends that action's Command to the shared controller.
    ''' </summary>
    Public Class UCActionBase
        Inherits System.Windows.Controls.UserControl
        Public Sub New()
            MyBase.New()
        End Sub


        Private ReadOnly Property State() As UIActionBase
            Get
                Return CType(DataContext, UIActionBase)
            End Get
        End Property


        ''' <summary>
        ''' A Handles clause gets only unhandled events, so this does not run when the paired
        ''' preview event was already marked handled, as UCMenuItem does for disabled actions.
        ''' </summary>
        Private Sub Me_MouseUp() Handles Me.MouseUp
            AMABaseController.Instance.DoCommand(State.Command)
        End Sub
    End Class

    Public Class EmptyUIAction
        Inherits UIActionBase

        Public Sub New()
            ' Empty caption and command; placed between groups as a spacer entry.
            MyBase.New(String.Empty, String.Empty, True)
        End Sub
    End Class

End Namespace
