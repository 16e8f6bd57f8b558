Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DB
Imports OBVEVO.Reports
Imports OBVEVO.WorkContext
Imports CreditorClaims

Namespace OBVEVO.ServiceAdmin
''' <summary>
''' Converts a StatusRegistred into the licence status text shown on the panel. It works one way
''' only.
''' </summary>
Public Class StatusRegistredConverter
	Implements IValueConverter
	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
		' A value that cannot be cast to StatusRegistred fails in CType before this check is
		' reached. An integer that is not a declared member is rejected here with
		' ArgumentException.
		If Not GetType(StatusRegistred).IsEnumDefined(CType(value, StatusRegistred)) Then
			Throw New ArgumentException("Значение должно быть типа ""OBVEVO.WorkContext.StatusRegistred""", NameOf(value))
		End If

		Return GetTextByStatus(CType(value, StatusRegistred))
	End Function


	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
		' ConvertBack always throws, so any binding that uses this converter must be one-way.
		Throw New NotImplementedException
	End Function

	REM <summary>Получение текстового представления статуса лицензии</summary>
	REM <param name="status">Статус лицензии</param>
	REM <returns>Текстовое представление статуса лицензии</returns>
	REM <remarks></remarks>
	Public Shared Function GetTextByStatus(status As StatusRegistred) As String
		' A MaxSupportDate equal to LicenseInfo.UnsetDate means no update date is known. In that
		' case the texts below leave out the date part. textDate is still computed, in the current
		' culture's short date format, but only used when hasUpdate is True.
		Dim hasUpdate As Boolean = (WorkspaceState.MaxSupportDate <> LicenseInfo.UnsetDate)
		Dim textDate As String = WorkspaceState.MaxSupportDate.ToShortDateString()
		Dim textStatus As String

		Select Case status
			Case StatusRegistred.NotRegistred
				textStatus = "Требуется регистрация"
			Case StatusRegistred.IsSupported
				' IIf evaluates both branches and returns Object, hence the CType to String.
				textStatus = CType(IIf(hasUpdate, $"Зарегистрирован, обновления до {textDate}", "Зарегистрирован"), String)
			Case StatusRegistred.IsSupportedExpired
				textStatus = CType(IIf(hasUpdate, $"Зарегистрирован, поддержка ЗАКОНЧЕНА, обновления до {textDate}", "Зарегистрирован, поддержка ЗАКОНЧЕНА"), String)
			Case StatusRegistred.NotSupported
				textStatus = "Зарегистрирован, поддержка не активирована"
			Case StatusRegistred.PureTrial
				textStatus = "Триальный ключ"
			Case StatusRegistred.PureTrialExpired
				textStatus = "Триальный ключ истек"
			Case Else
				' Any StatusRegistred member added later must get a case here, or the converter
				' throws for it.
				Throw New ArgumentException("Обработчик для данного статуса не реализован", NameOf(status))
		End Select

		Return textStatus
	End Function
End Class

REM <summary>Информация о базе данных</summary>
REM <remarks></remarks>
Public Class DbInfo
	Inherits BaseNotifyPropertyChanged

    Private _dbPath As String

	REM <summary>Путь доступа к базе данных</summary>
	REM <remarks></remarks>
	Public Property DbPath As String
		Get
			Return _dbPath
		End Get
		Set(ByVal value As String)
			_dbPath = value
			OnPropertyChanged()
		End Set
	End Property

	Private _dbType As String

    REM <summary>Тип базы данных</summary>
    REM <remarks></remarks>
    Public Property DbType As String
        Get
            Return _dbType
        End Get
        Set(ByVal value As String)
            _dbType = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Shown only until UsersCount is first assigned. After that the UsersCount setter rewrites
    ''' this text.
    ''' </summary>
    Private _usersCountString As String = "0 пользователей &#9662;"

    REM <summary>Количество подключенных пользователей в текстовом виде</summary>
    REM <remarks></remarks>
    Public Property UsersCountString As String
        Get
            Return _usersCountString
        End Get
        Private Set(ByVal value As String)
            _usersCountString = value
            OnPropertyChanged()
        End Set
    End Property


    Private _usersCount As Integer

    REM <summary>Количество подключенных пользователей</summary>
    REM <remarks></remarks>
    Public Property UsersCount As Integer
        Get
            Return _usersCount
        End Get
        Set(ByVal value As Integer)
            _usersCount = value
            ' The string is updated before UsersCount, so PropertyChanged fires for
            ' UsersCountString first and then for UsersCount. The array gives the Russian forms
            ' used after 1, 2 and 5, in that order. Keep that order.
            UsersCountString = $"{value} {StringUtils.GetNumEnding(value, {"пользователь", "пользователя", "пользователей"})}"
            OnPropertyChanged()
        End Set
    End Property


    Private _usersInfo As String

    REM <summary>Информация о подключенных пользователях</summary>
    REM <remarks></remarks>
    Public Property UsersInfo As String
        Get
            Return _usersInfo
        End Get
        Set(ByVal value As String)
            _usersInfo = value
            OnPropertyChanged()
        End Set
    End Property

    Private _dbSize As Integer

    REM <summary>Размер базы данных в МБ</summary>
    REM <remarks></remarks>
    Public Property DbSize As Integer
        Get
            Return _dbSize
        End Get
        Set(ByVal value As Integer)
            _dbSize = value
            OnPropertyChanged()
        End Set
    End Property

    Private _backUpPath As String

    REM <summary>Path для резервного копирования базы данных</summary>
    REM <remarks></remarks>
    Public Property BackUpPath As String
        Get
            Return _backUpPath
        End Get
        Set(ByVal value As String)
            _backUpPath = value
            OnPropertyChanged()
        End Set
    End Property

    Private _dbFilePath As String

    REM <summary>Путь доступа к файлам базы данных</summary>
    REM <remarks></remarks>
    Public Property DbFilePath As String
        Get
            Return _dbFilePath
        End Get
        Set(ByVal value As String)
            _dbFilePath = value
            OnPropertyChanged()
        End Set
    End Property

    Private _isLocal As Boolean
    REM <summary>Локальный пользователь или общий доступ к Базе Данных</summary>
    REM <remarks></remarks>
    Public Property IsLocal As Boolean
        Get
            Return _isLocal
        End Get
        Set(ByVal value As Boolean)
            _isLocal = value
            OnPropertyChanged()
        End Set
    End Property
End Class

REM <summary>Статусы</summary>
REM <remarks></remarks>
Public Class Statuses
	Inherits BaseNotifyPropertyChanged

	''' <summary>
	''' Until set, the status reads NotRegistred and StatusDB.Ok.
	''' </summary>
	Private _statusRegistred As StatusRegistred = StatusRegistred.NotRegistred

    REM <summary>Статус лицензии</summary>
    REM <remarks></remarks>
    Public Property StatusRegistred As StatusRegistred
        Get
            Return _statusRegistred
        End Get
        Set(ByVal value As StatusRegistred)
            _statusRegistred = value
            OnPropertyChanged()
        End Set
    End Property

	Private _statusDB As StatusDB = StatusDB.Ok

    REM <summary>Статус базы данных</summary>
    REM <remarks></remarks>
    Public Property StatusDB As StatusDB
        Get
            Return _statusDB
        End Get
        Set(ByVal value As StatusDB)
            _statusDB = value
            OnPropertyChanged()
        End Set
    End Property
End Class

REM <summary>Селекторы</summary>
REM <remarks></remarks>
Public Class StatusDBSelector
	Inherits DataTemplateSelector

	REM <summary>Статус базы данных: ошибка открытия</summary>
	REM <remarks></remarks>
	Public Property ErrorOpenTemplate As DataTemplate

    REM <summary>Статус базы данных: База не создана</summary>
    REM <remarks></remarks>
    Public Property NewTemplate As DataTemplate

    REM <summary>Статус базы данных: База данных в порядке</summary>
    REM <remarks></remarks>
    Public Property OkTemplate As DataTemplate

    REM <summary>Статус базы данных: Неправильный пароль к базе данных PostgreSQL</summary>
    REM <remarks></remarks>
    Public Property PGWrongPasswordTemplate As DataTemplate

    REM <summary>Статус базы данных: У базы данных PostgreSQL нет прав на доступ</summary>
    REM <remarks></remarks>
    Public Property PGCannotAccessTemplate As DataTemplate

    REM <summary>Статус базы данных: Требуется Обновление</summary>
    REM <remarks></remarks>
    Public Property OldTemplate As DataTemplate

    REM <summary>Статус базы данных: Не найдена</summary>
    REM <remarks></remarks>
    Public Property NotExistTemplate As DataTemplate

	REM <summary>Определение текстового представления статуса базы данных</summary>
	REM <param name="item">Статус базы данных</param>
	REM <returns>Текстовое представление статуса базы данных</returns>
	REM <remarks></remarks>
	Public Overrides Function SelectTemplate(item As Object, container As System.Windows.DependencyObject) As DataTemplate
		' A null item gets no template, so the presenter shows nothing.
		If item Is Nothing Then Return Nothing

		' Any item that is not a StatusDB value throws on this cast.
		Dim userDBStatus = CType(item, StatusDB)

        Select Case userDBStatus
            Case StatusDB.ConnectionError
                Return ErrorOpenTemplate
            Case StatusDB.NewDatabase
                Return NewTemplate
            Case StatusDB.Ok
                Return OkTemplate
            Case StatusDB.WrongCredentials
                Return PGWrongPasswordTemplate
            Case StatusDB.NoAccess
                Return PGCannotAccessTemplate
            Case StatusDB.UpdateNeeded
                Return OldTemplate
            Case StatusDB.NotExist
                Return NotExistTemplate
            Case Else
                ' A StatusDB member added later needs its own template property and a case here,
                ' or this throws.
                Throw New ArgumentException("Обработчик для данного статуса не реализован", NameOf(item))
        End Select
	End Function
End Class

REM <summary>Состояние диалоговой формы</summary>
REM <remarks></remarks>
Public Class AdminPanelViewModel

	Inherits BaseNotifyPropertyChanged


	Private _controller As AdminController
	Private _state As AdminState

	Public Property EmailSupport() As String
		Get
			Return _emailSupport
		End Get
		Private Set(ByVal value As String)
			_emailSupport = value
		End Set
	End Property
	''' <summary>
	''' Read once, when the view model is created. Later changes to Settings.Instance.SupportEmail
	''' do not reach this property, and no notification is raised.
	''' </summary>
	Private _emailSupport As String = Common.Settings.Instance.SupportEmail

	Public Property PhonesSupport() As String
		Get
			Return _phonesSupport
		End Get
		Private Set(ByVal value As String)
			_phonesSupport = value
		End Set
	End Property
	Private _phonesSupport As String = "+7 (000) 000 00 01, +7 (000) 000 00 02"

	REM <summary>Состояние</summary>
	REM <remarks></remarks>
	Public Property Statuses As Statuses
		Get
			Return _statuses
		End Get
		Set(ByVal value As Statuses)
			_statuses = value
			OnPropertyChanged()
		End Set
	End Property
	''' <summary>
	''' Statuses, DbInfo and Commands are non-null from construction, so bindings have an object to
	''' attach to before anything is loaded.
	''' </summary>
	Private _statuses As New Statuses

	REM <summary>Команды</summary>
	REM <remarks></remarks>
	Public Property Commands As AdminPanelCommands
		Get
			Return _commands
		End Get
		Set(ByVal value As AdminPanelCommands)
			_commands = value
			OnPropertyChanged()
		End Set
	End Property
	Private _commands As AdminPanelCommands

	REM <summary>Информация о базе данных</summary>
	REM <remarks></remarks>
	Public Property DbInfo As DbInfo
		Get
			Return _dbInfo
		End Get
		Set(ByVal value As DbInfo)
			_dbInfo = value
			OnPropertyChanged()
		End Set
	End Property
	Private _dbInfo As New DbInfo

	REM <summary>Включены кнопки обновления Базы Данных и запуска программы (только в локальном режиме)</summary>
	REM <remarks></remarks>
	Public Property EnabledStates As New ControlsViewModel

	Private _rsitFilled As Boolean
	REM <summary>Выполнена ли обработка RSIT.RU?</summary>
	REM <remarks></remarks>
    Public Property RsitFilled As Boolean
        Get
            Return _rsitFilled
        End Get
        Set(ByVal value As Boolean)
            _rsitFilled = value
            OnPropertyChanged()
        End Set
    End Property


    ''' <summary>
    ''' There is no backing field. The value lives in Settings.Instance, so changes made there
    ''' elsewhere raise no notification here. RunAMA calls Settings.Instance.Save, which writes this
    ''' value along with the rest.
    ''' </summary>
    Public Property IsDownloadEnabled As Boolean
        Get
            Return Settings.Instance.ABackgroundDownloadUpdate
        End Get
        Set(value As Boolean)
            Settings.Instance.ABackgroundDownloadUpdate = value
            OnPropertyChanged()
        End Set
    End Property

    Private _isMoveData As Boolean
    REM <summary>Готовность запуска функционала обновления БД для переноса данных</summary>
    REM <remarks></remarks>
    Public Property IsMoveData As Boolean
        Get
            Return _isMoveData
        End Get
        Set(ByVal value As Boolean)
            _isMoveData = value
            OnPropertyChanged()
        End Set
    End Property

    Private _mainFolderPath As String
    REM <summary>Путь доступа к главной папке с данными</summary>
    REM <remarks></remarks>
    Public Property MainFolderPath As String
        Get
            Return _mainFolderPath
        End Get
        Set(ByVal value As String)
            _mainFolderPath = value
            OnPropertyChanged()
        End Set
    End Property

    REM <summary>Конструктор класса</summary>
    REM <param name="controller">Контроллер диалоговой формы</param>
    REM <param name="state">Состояние диалоговой формы</param>
    REM <remarks></remarks>
    Public Sub New(controller As AdminController, state As AdminState)
        ' Both arguments are required. A null for either throws before any field is set.
        If controller Is Nothing Then Throw New ArgumentNullException(NameOf(controller))
        If state Is Nothing Then Throw New ArgumentNullException(NameOf(state))

        _controller = controller
		_state = state
		' The commands are created last, once _controller and _state are set, and bound to this
		' instance. The field is assigned directly, so no PropertyChanged fires during
		' construction.
		_commands = New AdminPanelCommands(Me)
    End Sub

    REM <summary>Запуск ЗС</summary>
    REM <remarks></remarks>
    Public Sub RunAMA()
        ' Settings are saved before the controller runs the command, so changes made on the panel
        ' are written first.
        Common.Settings.Instance.Save()
        _controller.DoCommand(AdminCommands.RunAMA)
    End Sub

    REM <summary>Открытие формы обслуживания базы данных</summary>
    REM <remarks></remarks>
    Public Sub OpenFormDbSettings()

		' The status is read fresh from WorkspaceState, not from Statuses. Only PureTrial is
		' blocked. PureTrialExpired and every other status reach the controller.
		If WorkspaceState.GetStatusRegistred = StatusRegistred.PureTrial Then
			Alert.Info(_state.View, "Изменение пути до базы данных недоступно в триальной версии")
			Return
		End If
		_controller.DoOpenFormDbSettings()
    End Sub

    REM <summary>Изменение месторасположения папки "Папка обмена сообщениями</summary>
    REM <remarks></remarks>
    Public Sub OpenFMFolder()
        _controller.DialogFMFolder()
    End Sub

    REM <summary>Сброс настроек</summary>
    REM <remarks></remarks>
    Public Sub ResetDefault()
        _controller.DoResetDefault()
    End Sub

    REM <summary>Запуск мастера настройки базы данных</summary>
    REM <remarks></remarks>
    Public Sub RunWizardDB()
		' This is the same guard as OpenFormDbSettings: only PureTrial is stopped.
		If WorkspaceState.GetStatusRegistred = StatusRegistred.PureTrial Then
			Alert.Info(_state.View, "Мастер настройки базы данных недоступен в триальной версии")
			Return
		End If
		_controller.RunWizardDB()
	End Sub

    REM <summary>Восстановление Мастер-БД</summary>
    REM <remarks></remarks>
    Public Sub ResetMasterDB()
        _controller.DoResetMasterDB()
    End Sub

    REM <summary>Показать или скрыть список пользователей при подключении к общей базе данных</summary>
    REM <remarks></remarks>
    Public Sub MoreUserDB()
        ' This only flips the flag on the state. The user list is not reloaded here.
        _state.IsMoreUserDB = Not _state.IsMoreUserDB
	End Sub

	REM <summary>Обновление базы данных</summary>
	REM <remarks></remarks>
	Public Sub UpdateDb()
        _controller.DoUpdateDB()
    End Sub

    REM <summary>Перенос данных</summary>
    REM <remarks></remarks>
    Public Sub MoveData()
        _controller.DoMoveData()
    End Sub

    REM <summary>Запуск обновления сервиса</summary>
    REM <remarks></remarks>
    Public Sub ServiceUpdate()
        _controller.DoServiceUpdate()
    End Sub

    REM <summary>Обновление списка пользователей в текстбоксе</summary>
    REM <remarks></remarks>
    Public Sub RefreshUserDB()
        ' The state must be refreshed first, since the count and the list below are read from the
        ' refreshed UserDB.
        _state.RefreshUserDB()
        ' Setting UsersCount also rewrites UsersCountString.
        Me.DbInfo.UsersCount = _state.UserDB.Keys.Count
        Me.DbInfo.UsersInfo = getNamesUserDBList()
    End Sub

	REM <summary>Открытие сервисного центра</summary>
	REM <remarks></remarks>
	Public Sub OpenServceCenter()
		_controller.DoServiceCenter()
	End Sub

    REM <summary>Восстановление базы данных из резерва</summary>
    REM <remarks></remarks>
    Public Sub RestoreBackupDB()
        _controller.DoRestoreBackupDB()
    End Sub

    REM <summary>Резервное сохранение базы данных</summary>
    REM <remarks></remarks>
    Public Sub BackupDB()
        _controller.DoBackupDB()
    End Sub

    REM <summary>Упаковка базы данных</summary>
    REM <remarks></remarks>
    Public Sub CompactDB()
        _controller.DoCompactDB()
    End Sub

    REM <summary>Запуск менеджера лицезий и ключей</summary>
    REM <remarks></remarks>
    Public Sub RunManagerKeys()
        _controller.RunManagerKeys()
    End Sub

    REM <summary>Отправить письмо в службу поддержки для добавления в список ФИО новой юрист компании</summary>
    REM <remarks></remarks>
    Public Sub MailToSupport()
        _controller.DoMailToSupport()
    End Sub

    REM <summary>Заполнение ФИО собственной компании</summary>
    REM <remarks></remarks>
    Public Sub FillDataRsitRu()
        _controller.RunFillDataDordadorRu()
    End Sub

    REM <summary>Открыть форму обслуживания баз данных</summary>
    REM <remarks></remarks>
    Public Sub OpenMaintenanceForm()
        _controller.DoOpenMaintenanceForm()
    End Sub

    ''' <summary>
    ''' Builds a header line followed by one line per key of UserDB, taken in the order GetKeyList
    ''' returns them. Every line ends with a new line. An empty UserDB yields only the header.
    ''' </summary>
    Private Function getNamesUserDBList() As String
        Dim usersInfo As String = String.Empty
        usersInfo = "Ниже приведен список подключенных к БД компьютеров: " + Environment.NewLine
        For i = 0 To _state.UserDB.Keys.Count - 1
            usersInfo += _state.UserDB.GetKeyList(i) + Environment.NewLine
        Next
        Return usersInfo
    End Function
End Class

''' <summary>
''' Base for the notifying classes here. CallerMemberName fills in the name of the calling property,
''' so a setter calls OnPropertyChanged with no argument. An explicit Nothing raises no event.
''' </summary>
Public MustInherit Class BaseNotifyPropertyChanged
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        If propertyName IsNot Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Enable flags for the panel's buttons. Every flag defaults to False until set.
''' </summary>
Public Class ControlsViewModel
    Inherits BaseNotifyPropertyChanged

    Public Property UpdateDbEnabled As Boolean
        Get
            Return _updateDbEnabled
        End Get
        Set(value As Boolean)
            _updateDbEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _updateDbEnabled As Boolean

    Public Property RunAmaEnabled As Boolean
        Get
            Return _runAmaEnabled
        End Get
        Set(value As Boolean)
            _runAmaEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _runAmaEnabled As Boolean

    Public Property CompactDbEnabled As Boolean
        Get
            Return _compactDbEnabled
        End Get
        Set(value As Boolean)
            _compactDbEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _compactDbEnabled As Boolean

    Public Property BackupDBEnabled As Boolean
        Get
            Return _backupDBEnabled
        End Get
        Set(value As Boolean)
            _backupDBEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _backupDBEnabled As Boolean

    Public Property RestoreBackupDBEnabled As Boolean
        Get
            Return _restoreBackupDBEnabled
        End Get
        Set(value As Boolean)
            _restoreBackupDBEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _restoreBackupDBEnabled As Boolean

    Public Property RunManagerKeysEnabled As Boolean
        Get
            Return _runManagerKeysEnabled
        End Get
        Set(value As Boolean)
            _runManagerKeysEnabled = value
            OnPropertyChanged()
        End Set
    End Property
    Private _runManagerKeysEnabled As Boolean
End Class


End Namespace
