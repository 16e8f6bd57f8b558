' Supplies the WPF binding layer for the service admin panel. AdminPanelViewModel is the binding
' root: it holds change-notifying sub-objects for status (Statuses), database details (DbInfo) and
' button enabled flags (ControlsViewModel), and every panel action it exposes is forwarded to
' AdminController, with some first guarded by a trial-key check. User-list refreshes go through
' AdminState instead and are copied back into DbInfo. StatusRegistredConverter turns a
' registration status into Russian display text, and StatusDBSelector picks a DataTemplate for
' each database status. All notifying classes share BaseNotifyPropertyChanged, and the view
' model's constructor requires both a controller and a state.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ManagerProcedureForms
Imports OBVEVO.WorkContext
Imports OBVEVO.Data.DB

Namespace OBVEVO.ServiceAdmin

    ''' <summary>
    ''' One-way converter: Convert checks the value and then delegates to the shared
    ''' GetTextByStatus, so binding text and code-built text come from one place.
    ''' </summary>
    Public Class StatusRegistredConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' An integer cast to StatusRegistred that matches no enum member is rejected here.
            ' Members that are defined but that GetTextByStatus does not list pass this check and
            ' throw in its Case Else instead.
            If Not GetType(StatusRegistred).IsEnumDefined(CType(value, StatusRegistred)) Then
                Throw New ArgumentException("Значение должно быть типа ""OBVEVO.WorkContext.StatusRegistred""", "value")
            End If

            Return GetTextByStatus(CType(value, StatusRegistred))
        End Function

        ''' <summary>
        ''' Always throws, so any binding that tries to write back through this converter fails.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New System.NotImplementedException
        End Function

        ''' <summary>
        ''' This is shared, so code outside bindings gets the same text. The date suffix comes from
        ''' WorkspaceState.MaxSupportDate, not from the status argument.
        ''' </summary>
        Public Shared Function GetTextByStatus(status As StatusRegistred) As String
            Dim statusText As String
            ' The date suffix appears only when MaxSupportDate differs from LicenseInfo.EmptyDate.
            ' dateString is computed either way but is used only when isShowDate is true, and
            ' ToShortDateString formats it in the current culture.
            Dim isShowDate As Boolean = (WorkspaceState.MaxSupportDate <> LicenseInfo.EmptyDate)
            Dim dateString As String = WorkspaceState.MaxSupportDate.ToShortDateString
            Select Case status
                Case WorkContext.StatusRegistred.NotRegistred
                    statusText = "Требуется регистрация"
                Case WorkContext.StatusRegistred.IsSupported
                    ' Example: IsSupported with a real support date gives "Зарегистрирован,
                    ' обновления до " followed by the short date. With the empty date it gives
                    ' plain "Зарегистрирован".
                    statusText = IIf(isShowDate, String.Format("Зарегистрирован, обновления до {0}", dateString), "Зарегистрирован")
                Case WorkContext.StatusRegistred.IsSupportedExpired
                    statusText = IIf(isShowDate, String.Format("Зарегистрирован, поддержка ЗАКОНЧЕНА, обновления до {0}", dateString), "Зарегистрирован, поддержка ЗАКОНЧЕНА")
                Case WorkContext.StatusRegistred.NotSupported
                    statusText = "Зарегистрирован, поддержка не активирована"
                Case WorkContext.StatusRegistred.PureTrial
                    statusText = "Триальный ключ"
                Case WorkContext.StatusRegistred.PureTrialExpired
                    statusText = "Триальный ключ истек"
                ' Any StatusRegistred value not listed above throws here rather than returning
                ' empty text.
                Case Else
                    Throw New ArgumentException("Обработчик для данного статуса не реализован", "status")
            End Select
            Return statusText
        End Function
    End Class

    ''' <summary>
    ''' Display data about the current database. Each setter stores its value and raises
    ''' PropertyChanged under its own property name; UsersCountString can only be changed from
    ''' inside the class, through the UsersCount setter.
    ''' </summary>
    Public Class DbInfo
        Inherits BaseNotifyPropertyChanged
        Dim _dbPath As String
        Dim _dbType As String
        ''' <summary>
        ''' Initial text shown until UsersCount is first assigned. It uses a different noun and a
        ''' trailing extra character, and the UsersCount setter replaces it completely.
        ''' </summary>
        Dim _usersCountString As String = "0 пользователей " & ChrW(9662)
        Dim _usersCount As Int32
        Dim _dbSize As Int32
        Dim _backUpPath As String
        Dim _dbFilePath As String
        Dim _usersInfo As String
        Dim _isLocal As Boolean

        Public Property DbPath As String
            Get
                Return _dbPath
            End Get
            Set(ByVal value As String)
                _dbPath = value
                OnPropertyChanged("DbPath")
            End Set
        End Property
        Public Property DbType As String
            Get
                Return _dbType
            End Get
            Set(ByVal value As String)
                _dbType = value
                OnPropertyChanged("DbType")
            End Set
        End Property

        Public Property UsersCountString As String
            Get
                Return _usersCountString
            End Get
            Private Set(ByVal value As String)
                _usersCountString = value
                OnPropertyChanged("UsersCountString")
            End Set
        End Property

        Public Property UsersCount As Int32
            Get
                Return _usersCount
            End Get
            Set(ByVal value As Int32)
                _usersCount = value
                ' The text is rebuilt from the new count and three noun forms passed to
                ' Common.StringUtils.GetNumEnding, with the result placed after the number and a
                ' space. Observers receive the UsersCountString change before the UsersCount
                ' change.
                UsersCountString = String.Format("{0} {1}", value, Common.StringUtils.GetNumEnding(value, {"подключение", "подключения", "подключений"}))
                OnPropertyChanged("UsersCount")
            End Set
        End Property
        Public Property UsersInfo As String
            Get
                Return _usersInfo
            End Get
            Set(ByVal value As String)
                _usersInfo = value
                OnPropertyChanged("UsersInfo")
            End Set
        End Property

        Public Property DbSize As Int32
            Get
                Return _dbSize
            End Get
            Set(ByVal value As Int32)
                _dbSize = value
                OnPropertyChanged("DbSize")
            End Set
        End Property

        Public Property BackUpPath As String
            Get
                Return _backUpPath
            End Get
            Set(ByVal value As String)
                _backUpPath = value
                OnPropertyChanged("BackUpPath")
            End Set
        End Property

        Public Property DbFilePath As String
            Get
                Return _dbFilePath
            End Get
            Set(ByVal value As String)
                _dbFilePath = value
                OnPropertyChanged("DbFilePath")
            End Set
        End Property

        Public Property IsLocal As Boolean
            Get
                Return _isLocal
            End Get
            Set(ByVal value As Boolean)
                _isLocal = value
                OnPropertyChanged("IsLocal")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs the registration status with the database status for binding. Until assigned, they
    ''' default to NotRegistred and Ok.
    ''' </summary>
    Public Class Statuses
        Inherits BaseNotifyPropertyChanged

        Dim _statusRegistred As StatusRegistred = StatusRegistred.NotRegistred
        Dim _statusDB As StatusDB = StatusDB.Ok

        Public Property StatusRegistred As StatusRegistred
            Get
                Return _statusRegistred
            End Get
            Set(ByVal value As StatusRegistred)
                _statusRegistred = value
                OnPropertyChanged("StatusRegistred")
            End Set
        End Property

        Public Property StatusDB As StatusDB
            Get
                Return _statusDB
            End Get
            Set(ByVal value As StatusDB)
                _statusDB = value
                OnPropertyChanged("StatusDB")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Chooses a template per StatusDB value; the seven template properties are filled in by
    ''' whoever declares the selector.
    ''' </summary>
    Public Class StatusDBSelector
        Inherits DataTemplateSelector

        Public Property ErrorOpenTemplate As System.Windows.DataTemplate
        Public Property NewTemplate As System.Windows.DataTemplate
        Public Property OkTemplate As System.Windows.DataTemplate
        Public Property PGWrongPasswordTemplate As System.Windows.DataTemplate
        Public Property PGCannotAccessTemplate As System.Windows.DataTemplate
        Public Property OldTemplate As System.Windows.DataTemplate
        Public Property NotExistTemplate As System.Windows.DataTemplate

        Public Overrides Function SelectTemplate(item As Object, container As System.Windows.DependencyObject) As System.Windows.DataTemplate
            ' A null item yields no template, so nothing is rendered for it.
            If item Is Nothing Then
                Return Nothing
            End If

            ' Each known status maps to exactly one template property; a property left unset
            ' returns Nothing for its status. Unlisted values throw.
            Select Case CType(item, StatusDB)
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
                    Throw New ArgumentException("Обработчик для данного статуса не реализован", "item")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Binding root for the admin panel. The properties below hold display state, and the Subs are
    ''' entry points for AdminPanelCommands: most call one AdminController method, while MoreUserDB
    ''' and RefreshUserDB work through AdminState.
    ''' </summary>
    Public Class AdminPanelViewModel
        Inherits BaseNotifyPropertyChanged

        Dim _statuses As New Statuses
        Dim _commands As AdminPanelCommands
        Dim _dbInfo As New DbInfo
        Dim _rsitFilled As Boolean
        Dim _controller As AdminController
        Dim _state As AdminState
        Dim _enabledStates As New ControlsViewModel

        ''' <summary>
        ''' Read from settings once, when the view model is created; later changes to the setting do
        ''' not reach this field.
        ''' </summary>
        Dim _emailSupport As String = Common.Settings.Instance.SupportEmail
        Dim _phonesSupport As String = "+7 (555) 010 00 01, +7 (555) 010 00 02"

        Public Sub New(ByVal controller As AdminController, ByVal state As AdminState)
            If controller Is Nothing Then
                Throw New ArgumentNullException("controller")
            End If
            If state Is Nothing Then
                Throw New ArgumentNullException("state")
            End If
            _controller = controller
            _state = state
            ' Created last, after both checks and assignments, because it receives this instance;
            ' anything it reads from the view model at that point is already set.
            _commands = New AdminPanelCommands(Me)
        End Sub


        ''' <summary>
        ''' The contact properties have private setters and raise no change notification, so the
        ''' view shows the values present when it binds.
        ''' </summary>
        Public Property EmailSupport() As String
            Get
                Return _emailSupport
            End Get
            Private Set(ByVal value As String)
                _emailSupport = value
            End Set
        End Property

        Public Property PhonesSupport() As String
            Get
                Return _phonesSupport
            End Get
            Private Set(ByVal value As String)
                _phonesSupport = value
            End Set
        End Property

        Public Property Statuses As Statuses
            Get
                Return _statuses
            End Get
            Set(ByVal value As Statuses)
                _statuses = value
                OnPropertyChanged("Statuses")
            End Set
        End Property

        Public Property Commands As AdminPanelCommands
            Get
                Return _commands
            End Get
            Set(ByVal value As AdminPanelCommands)
                _commands = value
                OnPropertyChanged("Commands")
            End Set
        End Property

        Public Property DbInfo As DbInfo
            Get
                Return _dbInfo
            End Get
            Set(ByVal value As DbInfo)
                _dbInfo = value
                OnPropertyChanged("DbInfo")
            End Set
        End Property

        ''' <summary>
        ''' Individual flags notify through ControlsViewModel itself; assigning a new instance here
        ''' raises no notification.
        ''' </summary>
        Public Property EnabledStates As ControlsViewModel
            Get
                Return _enabledStates
            End Get
            Set(ByVal value As ControlsViewModel)
                _enabledStates = value
            End Set
        End Property

        Public Property RsitFilled As Boolean
            Get
                Return _rsitFilled
            End Get
            Set(ByVal value As Boolean)
                _rsitFilled = value
                OnPropertyChanged("RsitFilled")
            End Set
        End Property
        ''' <summary>
        ''' No backing field: reads and writes go straight to the shared settings instance. Within
        ''' this class, only RunAMA calls Settings.Save.
        ''' </summary>
        Public Property IsDownloadEnabled As Boolean
            Get
                Return Common.Settings.Instance.ABackgroundDownloadUpdate
            End Get
            Set(ByVal value As Boolean)
                Common.Settings.Instance.ABackgroundDownloadUpdate = value
                OnPropertyChanged("IsDownloadEnabled")
            End Set
        End Property

        Dim _isMoveData As Boolean
        Public Property IsMoveData As Boolean
            Get
                Return _isMoveData
            End Get
            Set(ByVal value As Boolean)
                _isMoveData = value
                OnPropertyChanged("IsMoveData")
            End Set
        End Property

        Dim _mainFolderPath As String
        Public Property MainFolderPath As String
            Get
                Return _mainFolderPath
            End Get
            Set(ByVal value As String)
                _mainFolderPath = value
                OnPropertyChanged("MainFolderPath")
            End Set
        End Property

        Public Sub RunAMA()
            ' Settings are saved before the controller gets the RunAMA command name, so in-memory
            ' changes such as IsDownloadEnabled go through Save first.
            OBVEVO.Common.Settings.Instance.Save()
            _controller.DoCommand(AdminCommands.RunAMA)
        End Sub
        Public Sub OpenFormDbSettings()
            ' The guard reads WorkspaceState.GetStatusRegistred, not Statuses.StatusRegistred.
            ' Only PureTrial is blocked; PureTrialExpired and every other status reach the
            ' controller. The alert is shown over _state.View.
            If WorkspaceState.GetStatusRegistred = StatusRegistred.PureTrial Then
                Common.Alert.Info(_state.View, "Изменение пути до базы данных недоступно в триальной версии")
                Exit Sub
            End If
            _controller.DoOpenFormDbSettings()
        End Sub
        Public Sub OpenFMFolder()
            _controller.DialogFMFolder()
        End Sub
        Public Sub ResetDefault()
            _controller.DoResetDefault()
        End Sub
        Public Sub RunWizardDB()
            ' Same trial-only guard as OpenFormDbSettings, with its own message.
            If WorkspaceState.GetStatusRegistred = StatusRegistred.PureTrial Then
                Common.Alert.Info(_state.View, "Мастер настройки базы данных недоступен в триальной версии")
                Exit Sub
            End If
            _controller.RunWizardDB()
        End Sub
        Public Sub ResetMasterDB()
            _controller.DoResetMasterDB()
        End Sub
        Public Sub MoreUserDB()
            ' Only toggles the flag on the shared state; no controller call is made here.
            _state.IsMoreUserDB = Not _state.IsMoreUserDB
        End Sub
        Public Sub UpdateDb()
            _controller.DoUpdateDB()
        End Sub
        Public Sub MoveData()
            _controller.DoMoveData()
        End Sub
        Public Sub ServiceUpdate()
            _controller.DoServiceUpdate()
        End Sub
        ''' <summary>
        ''' The state must re-read its user list first, so that the count and the name list below
        ''' both come from the refreshed data. Setting UsersCount also rebuilds UsersCountString.
        ''' </summary>
        Public Sub RefreshUserDB()
            _state.RefreshUserDB()
            Me.DbInfo.UsersCount = _state.UserDB.Keys.Count
            Me.DbInfo.UsersInfo = getNamesUserDBList()
        End Sub
        Public Sub OpenServceCenter()
            _controller.DoServiceCenter()
        End Sub
        Public Sub RestoreBackupDB()
            _controller.DoRestoreBackupDB()
        End Sub
        Public Sub BackupDB()
            _controller.DoBackupDB()
        End Sub
        Public Sub CompactDB()
            _controller.DoCompactDB()
        End Sub
        Public Sub RunManagerKeys()
            _controller.RunManagerKeys()
        End Sub
        Public Sub MailToSupport()
            _controller.DoMailToSupport()
        End Sub
        Public Sub FillDataRsitRu()
            _controller.RunFillDataRsitRu()
        End Sub

        Public Sub OpenMaintenanceForm()
            _controller.DoOpenMaintenanceForm()
        End Sub

        ''' <summary>
        ''' Builds a header line followed by one line per key, in the order GetKeyList returns them,
        ''' each ending with Environment.NewLine. An empty UserDB yields the header line alone.
        ''' Example: keys "A" and "B" give the header, "A" and "B" on three lines.
        ''' </summary>
        Private Function getNamesUserDBList() As String
            Dim result As String = String.Empty
            result = "Ниже приведен список подключений: " & Environment.NewLine

            For i = 0 To _state.UserDB.Keys.Count - 1
                result += _state.UserDB.GetKeyList.Item(i) + Environment.NewLine
            Next

            Return result
        End Function
    End Class

    ''' <summary>
    ''' Shared change-notification base for every notifying class here. A Nothing property name
    ''' raises no event.
    ''' </summary>
    Public MustInherit Class BaseNotifyPropertyChanged
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler _
          Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub OnPropertyChanged(ByVal propertyName As String)
            If propertyName IsNot Nothing Then
                RaiseEvent PropertyChanged(Me, _
                    New PropertyChangedEventArgs(propertyName))
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Enabled flags for the panel's action buttons. All start False until someone sets them.
    ''' </summary>
    Public Class ControlsViewModel
        Inherits BaseNotifyPropertyChanged


        Dim _updateDbEnabled As Boolean
        Dim _runAmaEnabled As Boolean
        Dim _compactDbEnabled As Boolean
        Dim _backupDBEnabled As Boolean
        Dim _restoreBackupDBEnabled As Boolean
        Dim _runManagerKeysEnabled As Boolean

        Public Property UpdateDbEnabled As Boolean
            Get
                Return _updateDbEnabled
            End Get
            Set(ByVal value As Boolean)
                _updateDbEnabled = value
                OnPropertyChanged("UpdateDbEnabled")
            End Set
        End Property

        Public Property RunAmaEnabled As Boolean
            Get
                Return _runAmaEnabled
            End Get
            Set(ByVal value As Boolean)
                _runAmaEnabled = value
                OnPropertyChanged("RunAmaEnabled")
            End Set
        End Property

        Public Property CompactDbEnabled As Boolean
            Get
                Return _compactDbEnabled
            End Get
            Set(ByVal value As Boolean)
                _compactDbEnabled = value
                OnPropertyChanged("CompactDbEnabled")
            End Set
        End Property

        Public Property BackupDBEnabled As Boolean
            Get
                Return _backupDBEnabled
            End Get
            Set(ByVal value As Boolean)
                _backupDBEnabled = value
                OnPropertyChanged("BackupDBEnabled")
            End Set
        End Property
        Public Property RestoreBackupDBEnabled As Boolean
            Get
                Return _restoreBackupDBEnabled
            End Get
            Set(ByVal value As Boolean)
                _restoreBackupDBEnabled = value
                OnPropertyChanged("RestoreBackupDBEnabled")
            End Set
        End Property

        Public Property RunManagerKeysEnabled As Boolean
            Get
                Return _runManagerKeysEnabled
            End Get
            Set(ByVal value As Boolean)
                _runManagerKeysEnabled = value
                OnPropertyChanged("RunManagerKeysEnabled")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' String names for admin actions; each constant's value equals its own name. In this class,
    ''' only RunAMA is passed on, through AdminController.DoCommand.
    ''' </summary>
    Public NotInheritable Class AdminCommands
        Public Const RunWizardDB As String = "RunWizardDB"
        Public Const UpdatedDB As String = "UpdatedDB"
        Public Const BackupDB As String = "BackupDB"
        Public Const RestoreBackupDB As String = "RestoreBackupDB"
        Public Const CompactDB As String = "CompactDB"
        Public Const RunManagerKeys As String = "RunManagerKeys"
        Public Const RunAMA As String = "RunAMA"
        Public Const UserListDB As String = "UserListDB"
        Public Const DialogDBFile As String = "DialogDBFile"
        Public Const DialogFMFolder As String = "DialogFMFolder"
        Public Const ResetDefault As String = "ResetDefault"
        Public Const Refresh As String = "Refresh"
        Public Const MoreUserDB As String = "MoreUserDB"
        Public Const ServiceCenter As String = "ServiceCenter"
        Public Const ServiceUpdate As String = "ServiceUpdate"
        Public Const MoveData As String = "MoveData"
        Public Const ResetMasterDB As String = "ResetMasterDB"
        Public Const RunFillDataRsitRu As String = "RunFillDataRsitRu"
        Public Const MailToSupport As String = "MailToSupport"
        Public Const OpenFormDBSettings As String = "OpenFormDBSettings"
    End Class

End Namespace
