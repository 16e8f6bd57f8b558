' Builds the list of actions for the service menu and rebuilds it on request. MenuItems creates
' the list lazily through InitMenuItems. Refresh drops the list, rebuilds it, refreshes each
' action and raises a change notice for MenuItems. Which items appear depends on the current
' procedure type, connection settings, registration status, ProPlus edition, a reported update
' installer and whether OfficeConnection reports an installed add-in. The update notice arrives
' through IUpdateNotifier.ShowNotifyUpdate, which stores the installer path and version and then
' calls Refresh.
Imports System.ComponentModel
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports GARTARO.Common.CS
Imports ManagerProcedureForms

Namespace OBVEVO.UI
Public Class UCMenuState
        Inherits NotifyPropertyChanged
        Implements IUpdateNotifier

        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(UCMenuState))

        Public Sub New()
            ' Passes itself to UpdateManager; ShowNotifyUpdate is private, so it can be reached
            ' only through the IUpdateNotifier interface.
            UpdateManager.GetInstance().OnProcedureSelected(Me)
        End Sub

        Private ReadOnly Property Controller As MainController
            Get
                ' CType throws InvalidCastException if the shared controller instance is not a
                ' MainController.
                Return CType(AMABaseController.Instance, MainController)
            End Get
        End Property

        Public ReadOnly Property MenuItems As List(Of UIActionBase)
            Get
                ' The first read, or the first read after Refresh clears the field, builds the
                ' list.
                If _menuItems Is Nothing Then
                    InitMenuItems()
                End If
                Return _menuItems
            End Get
        End Property

        Private _PathToUpdateInstaller As String
        Private _LastAvailableVersion As String


        ''' <summary>
        ''' The version is the second hyphen-separated part of the installer file name without
        ''' extension, so "Setup-X-Y" gives "X"; a name with no hyphen makes va(1) throw. Refresh
        ''' then rebuilds the menu so the update item appears.
        ''' </summary>
        Private Sub ShowNotifyUpdate(ByVal PathToUpdateInstaller As String) Implements IUpdateNotifier.ShowNotifyUpdate
            _PathToUpdateInstaller = PathToUpdateInstaller
            Dim va As String() = IO.Path.GetFileNameWithoutExtension(_PathToUpdateInstaller).Split(New Char() {CChar("-")})
            _LastAvailableVersion = va(1)
            Refresh()
        End Sub

        Private _menuItems As List(Of UIActionBase)

        Public Sub Refresh()
            ' Clearing the field makes the MenuItems getter rebuild the whole list, so every
            ' condition in InitMenuItems is evaluated again. Each new action is then refreshed,
            ' and bindings are told the list changed.
            _menuItems = Nothing
            For Each One In MenuItems
                One.Refresh()
            Next

            OnPropertyChanged("MenuItems")
        End Sub

        ''' <summary>
        ''' Each call creates new action objects in a fixed order. EmptyUIAction entries sit between
        ''' groups, and ParentAction puts a list of actions under one title. Some actions get a
        ''' Boolean enabled flag, fixed when the list is built. Others get a function that UIAction
        ''' evaluates, which can reflect state that changes after the build.
        ''' </summary>
        Private Sub InitMenuItems()
            _menuItems = New List(Of UIActionBase)()

            _menuItems.Add(New UIAction("Показать список задач", "ServiceShowTaskListPanel"))
            _menuItems.Add(New EmptyUIAction)

            Dim hasFullAccess As Boolean = False

            Dim i As Integer = 0

            ' The current procedure's type; it decides only whether the special account
            ' application group is added.
            Dim type As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(Controller.AMAState.ProcedureID, Nothing)

            ' Assigned True before any check, so every block and lambda guarded by hasFullAccess
            ' sees True.
            hasFullAccess = True


            If hasFullAccess Then
                Dim templates As New List(Of UIActionBase)
                templates.Add(New UIAction("Шаблоны документов", AppCommands.Service.FormTemplate, Function() Controller.EnabledCommand(AppCommands.Service.FormTemplate)))
                templates.Add(New UIAction("Шаблоны мероприятий", AppCommands.Service.ActionTemplate, Function() Controller.EnabledCommand(AppCommands.Service.ActionTemplate)))
                _menuItems.Add(New ParentAction("Шаблоны", templates))

                _menuItems.Add(New EmptyUIAction)
            End If

            _menuItems.Add(New UIAction("Запросы выписок по счетам", "BankExtractsOrders"))

            ' i is not changed after being set to 0, so only the type test decides.
            If i = 0 Then
                ' Added only for the PropertyRealization and DeceasedDebtor procedure types.
                If type = DBCommon.ManagerProcedureType.PropertyRealization OrElse type = DBCommon.ManagerProcedureType.DeceasedDebtor Then

                    Dim packetRequest As New List(Of UIActionBase)
                    packetRequest.Add(New UIAction("Сформировать заявку", "CreateSpecialAccountApplication"))
                    packetRequest.Add(New UIAction("Выбрать сохраненную заявку и отправить в банк", "SelectSpecialAccountApplication"))
                    _menuItems.Add(New ParentAction("Заявка на открытие счетов в ПАО ""Совкомбанк""", packetRequest))

                End If
            End If

            _menuItems.Add(New UIAction("Подписать электронной подписью", "SignDigitalSignature"))

            If hasFullAccess Then
                _menuItems.Add(New UIAction("Подготовка писем для Почты России", "OpenMIRENORUtil"))
            End If

            _menuItems.Add(New EmptyUIAction())

            ' Replica commands appear only for connection type "MA". The item for switching to
            ' offline mode is added when not on a local database, and the two return commands when
            ' on one.
            If Settings.Instance.DBConnectionType = "MA" Then
                If Settings.Instance.IsLocalDB = False Then
                    _menuItems.Add(New UIAction("Переход в автономный режим…", "ServiceReplica"))
                Else
                    _menuItems.Add(New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"))
                    _menuItems.Add(New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica"))
                End If

                _menuItems.Add(New EmptyUIAction())
            End If

            ' False for pure trial and expired pure trial registrations; the same flag enables the
            ' data mart item and the living wage lookup.
            Dim isAccessToDatamart As Boolean = WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial AndAlso WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrialExpired

            _menuItems.Add(New UIAction("Перейти на Витрину данных", "OpenDatamart", isAccessToDatamart))
            _menuItems.Add(New EmptyUIAction)

            Dim analysis As New List(Of UIActionBase)
            analysis.Add(New UIAction("Анализ сделок", "OpenDeals"))
            analysis.Add(New UIAction("Анализ завершенных процедур (депозит)", "OpenDepositCourt"))
            _menuItems.Add(New ParentAction("Анализ", analysis))

            _menuItems.Add(New EmptyUIAction)


            _menuItems.Add(New UIAction("Настройки пакетной генерации", "OpenPacketRequestSettings"))
            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Параметры", "ServiceParams"))
            _menuItems.Add(New UIAction("Настройка приложения…", "FileDbAdmin"))

            Dim reference As New List(Of UIActionBase)()
            reference.Add(New UIAction("Справка", "HelpDocumentation"))
            reference.Add(New UIAction("Письмо в сервисный центр", "HelpMailFeedback"))
            reference.Add(New UIAction("Протокол работы программы", "HelpShowLog"))

            _menuItems.Add(New ParentAction("Поддержка", reference))

            _menuItems.Add(New EmptyUIAction())

            Dim users As New List(Of UIActionBase)()

            ' ProPlus checks permission with IsCommandPermitted, and other editions use
            ' EnabledCommand.
            If Common.g_IsProPlus Then
                users.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.IsCommandPermitted(AppCommands.User.ShowAll)))
            Else
                users.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.EnabledCommand(AppCommands.User.ShowAll)))
            End If
            users.Add(New UIAction("Журнал регистрации действий пользователей", "ActionLog", Function() Controller.EnabledCommand("ActionLog")))

            ' And evaluates both sides; the item is added when the registration is not pure trial
            ' and the edition is not ProPlus.
            If WorkspaceState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial And g_IsProPlus = False Then
                users.Add(New UIAction("Активация дополнительного АУ", "AdditionManager"))
            End If

            _menuItems.Add(New ParentAction("Управление пользователями", users))

            ' VB string comparison treats Nothing as empty, so the update item is not added until
            ' ShowNotifyUpdate has stored a path and version.
            If _PathToUpdateInstaller <> String.Empty And _LastAvailableVersion <> String.Empty Then
                _menuItems.Add(New UIAction("Обновить программу до версии " + _LastAvailableVersion, "RunLastAvailableUpdate"))
            End If

            _menuItems.Add(New EmptyUIAction)

            Dim export As New List(Of UIActionBase)
            ' IIf evaluates both branches, so EnabledCommand runs each time the lambda does. The
            ' result is False for a guest workspace or without full access.
            export.Add(New UIAction("Экспорт данных по контрагентам", AppMenuCommands.Export.Contacts, Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Contacts), False))))

            export.Add(New UIAction("Экспорт процедуры", AppMenuCommands.Export.Procedure, Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Procedure), False))))

            export.Add(New UIAction("Отчет по процедуре в xml", AppMenuCommands.Export.ReportXml, Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.ReportXml), False))))
            ' The title ends in "ФНС" or "N", depending on IsShowExportProcedureFormatFNS in the
            ' shared settings.
            export.Add(New UIAction("Отчет по процедуре в формате " & If(CType(Global.GARTARO.Settings.CommonSettings.AMASettings, Global.GARTARO.Settings.Interfaces.IAMAPSettings).IsShowExportProcedureFormatFNS, "ФНС", "N"), AppMenuCommands.Export.ReportXmlN, Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.ReportXmlN), False))))

            _menuItems.Add(New ParentAction("Экспорт", export))


            Dim Import As New List(Of UIActionBase)

            ' Computed once per build from the standard-forms MassaObject command and shared by
            ' every Excel import item, so those items change state only after Refresh.
            Dim EnabledImportExcel As Boolean = hasFullAccess AndAlso Not WorkspaceState.IsGuest AndAlso Controller.EnabledCommand(AppMenuCommands.Import.StandartForms.MassaObject)

            Dim universal As New List(Of UIActionBase)()
            universal.Add(New UIAction("Объекты КМ", AppMenuCommands.Import.UniversalFromExcel.MassaObject, EnabledImportExcel))
            universal.Add(New UIAction("НДС", AppMenuCommands.Import.UniversalFromExcel.MassaNDS, EnabledImportExcel))
            universal.Add(New UIAction("Денежные средства", AppMenuCommands.Import.UniversalFromExcel.MassaCash, EnabledImportExcel))
            universal.Add(New UIAction("Дебиторские задолженности", AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, EnabledImportExcel))
            universal.Add(New EmptyUIAction)
            universal.Add(New UIAction("Контрагенты", AppMenuCommands.Import.UniversalFromExcel.Contacts, EnabledImportExcel))
            universal.Add(New EmptyUIAction)
            universal.Add(New UIAction("Доходы/Расходы", AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome, EnabledImportExcel))

            Dim importStandart As New List(Of UIActionBase)()
            importStandart.Add(New UIAction("Конкурсная масса", AppMenuCommands.Import.StandartForms.MassaObject, EnabledImportExcel))
            importStandart.Add(New UIAction("Кредиторы", AppMenuCommands.Import.StandartForms.Creditors, EnabledImportExcel))

            Dim one77 As New List(Of UIActionBase)()
            one77.Add(New UIAction("Доходы/Расходы", "AccountTransaction1CImport", Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("AccountTransaction1CImport"), False))))
            one77.Add(New UIAction("Контрагенты", "Contact1CImport", Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("Contact1CImport"), False))))
            one77.Add(New UIAction("Конкурсная масса", "Km1CImport", Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest, Controller.EnabledCommand("Km1CImport"), False))))

            Import.Add(New ParentAction("Импорт данных из Excel (универсальный)", universal))
            Import.Add(New ParentAction("Импорт данных из Excel (стандартные формы)", importStandart))
            Import.Add(New ParentAction("Импорт данных из 1С 7.7", one77))

            ' Procedure import also needs LicenseManager3.IsTrialManager to return False.
            Import.Add(New UIAction("Импорт процедуры", AppMenuCommands.Import.Procedure, Function() CBool(IIf(hasFullAccess AndAlso Not WorkspaceState.IsGuest AndAlso Not LicenseManager3.IsTrialManager(), Controller.EnabledCommand(AppMenuCommands.Import.Procedure), False))))

            _menuItems.Add(New ParentAction("Импорт", Import))

            _menuItems.Add(New UIAction("Заявление о банкротстве гражданина", "ServiceBankruptcyPetitionPhysical"))

            _menuItems.Add(New EmptyUIAction)

            Dim lookups As New List(Of UIActionBase)()
            ' Uses the same registration flag as the data mart item.
            lookups.Add(New UIAction("Справочник прожиточных минимумов", "ServiceLivingWage", isAccessToDatamart))
            lookups.Add(New UIAction("Справочники", "ServiceLookups"))

            _menuItems.Add(New ParentAction("Справочники", lookups))

            _menuItems.Add(New EmptyUIAction())

            _menuItems.Add(New UIAction("Фоновые задачи", "BackgroundProces"))

            _menuItems.Add(New EmptyUIAction)

            Dim conn As New Reports.Addin.OfficeConnection
            ' Offers removal when OfficeConnection reports the add-in installed, and installation
            ' otherwise; this is checked on each rebuild.
            If conn.IsInstalled() Then
                _menuItems.Add(New UIAction("Удалить надстройку LORDATEC для MS Word", "UninstallWordAddin"))
            Else
                _menuItems.Add(New UIAction("Установить надстройку LORDATEC для MS Word", "InstallWordAddin"))
            End If
            _menuItems.Add(New EmptyUIAction)
            _menuItems.Add(New UIAction("О программе", "HelpAbout"))
            _menuItems.Add(New UIAction("Выход", "FileExit"))

        End Sub

    End Class
End Namespace
