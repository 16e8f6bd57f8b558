' Administration window that hosts a WPF AdminPanel through ElementHost1, bound to an
' AdminPanelViewModel built from this form's AdminController and AdminState. The constructor
' creates all three and sets license-related values on the instruction URL helper and the
' statistics sender. It then calls RefreshAll, which reloads database status and license and
' copies paths, backup date, size, user list, registration, credentials and command availability
' into the view model. The first timer tick may require license activation, then either opens the
' maintenance form or checks the maintenance date for an Access database. Closing the window may
' end the application.
Imports OBVEVO.ServiceAdmin
Imports Interop.Instruction
Imports Interop.Datamart
Imports OBVEVO.Common
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.DB
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.Maintenance.BO

Namespace ManagerProcedureForms
Public Class AdminForm
    Implements IView

    ''' <summary>
    ''' Состояние формы настройки параметров работы приложения
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AdminState As AdminState
        Get
            Return _adminState
        End Get
    End Property

#Region "Члены IView.Controller"

    Private _controler As AdminController = Nothing

    ''' <summary>
    ''' Контроллер формы настройки параметров работы приложения
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controler
        End Get
        Set(ByVal value As IController)
            ' DirectCast throws InvalidCastException if a controller of any other type is
            ' assigned.
            _controler = DirectCast(value, AdminController)
        End Set
    End Property

#End Region

#Region "Члены IView.State"

    Private _adminState As AdminState = Nothing


    ''' <summary>
    ''' Состояние формы настройки параметров работы приложения
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property State() As IState Implements IView.State
        Get
            Return _adminState
        End Get
        Set(ByVal value As IState)
            ' As with Controller, only an AdminState can be assigned; any other IState throws.
            _adminState = DirectCast(value, AdminState)
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Параметр определяет необходимость вывода формы о возможности проведения регламентных работ
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StartMaintenanceForm As Boolean


    ''' <summary>
    ''' The body is empty and MyBase.OnPaint is not called, so base painting and the form's Paint
    ''' event do not run.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Controller and state must exist before the view model that takes them. InitializeComponent
    ''' must run before the DataContext line, because it creates ElementHost1.
    ''' </summary>
    Sub New()
        _controler = New AdminController(Me)
        _adminState = New AdminState(Me)
        _adminViewModel = New AdminPanelViewModel(_controler, _adminState)

        InitializeComponent()

        ' This assumes the hosted child is an AdminPanel; any other child throws here.
        DirectCast(ElementHost1.Child, AdminPanel).DataContext = _adminViewModel

        Me.Text = Me.Text & " " & Settings.Instance.PRODUCT_VERSION_FULL

        ' Points the working directory at the application folder, so relative paths resolve from
        ' there.
        Environment.CurrentDirectory = System.AppDomain.CurrentDomain.BaseDirectory
        'Внесения изменений в раздел настроек для расчета окончания в соответствии с Лицензионным ключом
        Dim slicense_response As GARTARO.ServerLicense.Models.license_response = Nothing

        ' A license response is loaded only when LicenseManager2 reports no license. Otherwise
        ' slicense_response stays Nothing, and the two Init calls below set no token or contract
        ' number.
        If Not LicenseManager2.IsLicensed Then
            slicense_response = LicenseManager3.LoadLicense(Nothing, "", "", "")
        End If



        InitMaintDate(slicense_response)
        InitStatisticSender(slicense_response)

        RefreshAll()
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Edition and version are always set. The token is set only when both the response and its
    ''' unpacked license are present.
    ''' </summary>
    Private Sub InitMaintDate(ByVal slicense_response As GARTARO.ServerLicense.Models.license_response)


        InstructionUrlHelper.Edition = WorkspaceState.ProductEdition
        InstructionUrlHelper.Version = Settings.Instance.PRODUCT_VERSION_FULL

        If slicense_response IsNot Nothing AndAlso slicense_response.license_unpacked IsNot Nothing Then

            InstructionUrlHelper.Token = slicense_response.license_unpacked.license_id


        End If

    End Sub

    ''' <summary>
    ''' The contract number needs a response, and the token also needs the unpacked license. RamsUrl
    ''' is set in every case.
    ''' </summary>
    Private Sub InitStatisticSender(ByVal slicense_response As GARTARO.ServerLicense.Models.license_response)

        If slicense_response IsNot Nothing Then
            DMStatisticSender.Instance.ContractNumber = slicense_response.contract_number
            If slicense_response.license_unpacked IsNot Nothing Then
                DMStatisticSender.Instance.Token = slicense_response.license_unpacked.license_id
            End If
        End If

        DMStatisticSender.Instance.RamsUrl = Settings.Instance.RamsLink
    End Sub

    ''' <summary>
    ''' Событие возникает каждые 300 мс
    ''' Цель - своевременное открытие формы администратора при запуске локального LORDATEC
    ''' иначе открылась бы форма входа
    ''' Не самый очевидный способ, но...поскольку все остальное слишком сложно
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Disabling the timer first makes the body run once and stops new ticks while the modal
        ' license dialog is open.
        Timer1.Enabled = False
        ' The license dialog appears only for a reachable database (StatusDB.Ok) when no manager
        ' activates and no valid license exists. Plain And evaluates both license calls. If
        ' activation still fails after the dialog, the form closes.
        If WorkspaceState.GetStatusDB(True) = StatusDB.Ok AndAlso (Not LicenseManager2.ActivateAnyManager() And Not LicenseManager2.HasValidLicense()) Then
            Dim frm As New LicenceManagerForm
            frm.ShowDialog()
            If Not LicenseManager2.ActivateAnyManager() Then
                Me.Close()
                Return
            End If
        End If

        ' The view is refreshed again, because the license dialog may have changed license and
        ' database state.
        Me.RefreshAll()

        'открываем только что созданную форму администратора
        If Me.StartMaintenanceForm Then
            ' With StartMaintenanceForm set, the maintenance form opens and the maintenance-date
            ' check below is skipped.
            _controler.DoOpenMaintenanceForm()
            Return
        End If

        Dim validActual = HasValidLicense()
        Dim isMaintDataSynchronized As Boolean = New MaintenanceBO(g_Connection).IsReplicaBase

        ' The date is recalculated and the maintenance form offered only for a reachable Access
        ' database, with a valid license, not a replica base, and with the check not turned off in
        ' Settings.
        If WorkspaceState.GetStatusDB(True) = StatusDB.Ok AndAlso GConnectionType = DBConnectionType.MSAccess Then
            If validActual AndAlso Not isMaintDataSynchronized AndAlso Not Settings.Instance.IgnoreMaintenanceCheck Then
                _controler.RecalculateMaintenanceDate()
                _controler.ShowMaintenanceFormByMaintenanceDate()
            End If
            
        End If


    End Sub

    Private Function HasValidLicense() As Boolean
        ' Returns True only when the host exists and its support, trial and expiry flags are all
        ' clear.
        Return Launcher.Host IsNot Nothing AndAlso Not Launcher.Host.IsSupportExpired AndAlso Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsExpired
    End Function

    Private _adminViewModel As AdminPanelViewModel

    ''' <summary>
    ''' Database status and license are reloaded first, because the view refreshes below read them.
    ''' An exception stops the remaining steps and shows an error box. Steps already done keep their
    ''' new values.
    ''' </summary>
    Public Sub RefreshAll()
        
        Try
            WorkspaceState.LoadStatusDB()

            WorkspaceState.InitializeLicense()

            'Вызов затратных по времени операций
            RefreshDbView()
            RefreshDbAdviceView()
            RefreshStatuses()
            RefreshRsitState()
            RefreshEnabledState()
        Catch ex As Exception

            Alert.ShowErrorBox(ex, Nothing)
        End Try

    End Sub

    Private Sub RefreshDbView()

        If DB.GConnectionType = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
            ' For example, server db1, port 5432 and database main give "Postgres\db1:5432\main".
            _adminViewModel.DbInfo.DbPath = String.Format("Postgres\{0}:{1}\{2}", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
        Else
            _adminViewModel.DbInfo.DbPath = Settings.Instance.ADBPath
        End If

        ' Both paths are made absolute before an exact string comparison. For example, AFMRoot
        ' C:\Data with ADBPath C:\Data\base.mdb match, so the text says the files folder is the
        ' database path.
        If DB.GetConnectionType(DB.g_Connection) = DBConnectionType.MSAccess AndAlso IO.Path.GetFullPath(Settings.Instance.AFMRoot) =
                                               IO.Path.GetDirectoryName(IO.Path.GetFullPath(Settings.Instance.ADBPath)) Then
            _adminViewModel.DbInfo.DbFilePath = "совпадает с путем до базы данных"
        Else
            _adminViewModel.DbInfo.DbFilePath = Settings.Instance.AFMRoot
        End If
        _adminViewModel.DbInfo.IsLocal = Settings.Instance.IsLocalDB

    End Sub


    Private Sub RefreshDbAdviceView()

        Dim Status As StatusDB = WorkspaceState.GetStatusDB(True)

        _adminViewModel.DbInfo.DbType = Settings.Instance.DBConnectionType
        _adminViewModel.Statuses.StatusDB = Status
        _adminViewModel.IsMoveData = AdminState.IsMoveData
        _adminViewModel.MainFolderPath = "(" & IO.Path.GetDirectoryName(Settings.Instance.ADefaultDBPath) & ")"
        ' UserDB is reloaded before the count and the list are read from it.
        AdminState.RefreshUserDB()
        _adminViewModel.DbInfo.UsersCount = AdminState.UserDB.Keys.Count
        _adminViewModel.DbInfo.UsersInfo = GetUsersInfo()

        ' This text remains when no backup date can be read or parsed.
        _adminViewModel.DbInfo.BackUpPath = "Не производилось"

        Dim Date_backup As Date
        ' The backup date is read only when the status is none of NotExist, WrongCredentials,
        ' ConnectionError or NoAccess, and it is parsed with ru-RU rules; otherwise the text set above
        ' stays.
        If WorkspaceState.GetStatusDB(True) <> StatusDB.NotExist AndAlso WorkspaceState.GetStatusDB(True) <> StatusDB.WrongCredentials AndAlso WorkspaceState.GetStatusDB(True) <> StatusDB.ConnectionError AndAlso WorkspaceState.GetStatusDB(True) <> StatusDB.NoAccess AndAlso Date.TryParse(OBVEVO.Data.BO.SystemBO.GetSystemTableValue("DATEBACKUP", Nothing), Globalization.CultureInfo.CreateSpecificCulture("ru-RU"), Globalization.DateTimeStyles.None, Date_backup) Then
            _adminViewModel.DbInfo.BackUpPath = Util.GetDateTime(Date_backup)
        End If

        If IO.File.Exists(Settings.Instance.AConnectedDBPath) Then
            ' Bytes are divided twice by 1024 as a Double, and CInt rounds to even. For example,
            ' 3,670,016 bytes is 3.5 and shows as 4. A missing file shows 0.
            _adminViewModel.DbInfo.DbSize = CInt(New IO.FileInfo(Settings.Instance.AConnectedDBPath).Length / 1024 / 1024).ToString()
        Else
            _adminViewModel.DbInfo.DbSize = 0
        End If

    End Sub
    ''' <summary>
    '''   Обновляет состояние регистрации
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshStatuses()
        Dim Status As OBVEVO.WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred
        _adminViewModel.Statuses.StatusRegistred = Status
    End Sub

    ''' <summary>
    '''   Обновляет состояние рсит-авторизации
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshRsitState()
        ' True only when contract, login and password are all non-empty.
        _adminViewModel.RsitFilled = Not String.IsNullOrEmpty(Settings.Instance.ARsitContract) AndAlso
                      Not String.IsNullOrEmpty(Settings.Instance.ARsitLogin) AndAlso
                      Not String.IsNullOrEmpty(Settings.Instance.ARsitPassword)
    End Sub


    ''' <summary>
    '''   Обновляет статус активности команд
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshEnabledState()
        ' Each flag asks the controller by command name whether that command may run now.
        _adminViewModel.EnabledStates.UpdateDbEnabled = _controler.EnabledCommand("UpdatedDB")
        _adminViewModel.EnabledStates.RunAmaEnabled = _controler.EnabledCommand("RunAMA")
        _adminViewModel.EnabledStates.CompactDbEnabled = _controler.EnabledCommand("CompactDB")
        _adminViewModel.EnabledStates.BackupDBEnabled = _controler.EnabledCommand("BackupDB")
        _adminViewModel.EnabledStates.RestoreBackupDBEnabled = _controler.EnabledCommand("RestoreBackupDB")
        _adminViewModel.EnabledStates.RunManagerKeysEnabled = _controler.EnabledCommand("RunManagerKeys")
    End Sub

    Private Sub OnFormClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The form is disposed first, and then the application exits whenever
        ' AdminState.ExitAppOnClose is set, whatever the startup mode.
        MyBase.Dispose()
        If Settings.Instance.AStartUpMode = StartUpMode.С_Сервер AndAlso AdminState.ExitAppOnClose Then
            Application.Exit()
        End If
        If AdminState.ExitAppOnClose Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    '''   Возвращает сведения для отображения пользователям версии приложения
    '''   не поддерживающей работу с SQL
    ''' </summary>
    ''' <returns>
    '''   Сведения для отображения пользователям версии приложения
    '''   не поддерживающей работу с SQL
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetUsersInfo() As String
        Dim msgAnnounce As String = String.Empty


        ' Builds a header and then one UserDB key per line, in GetKeyList order. With no users,
        ' only the header is returned.
        msgAnnounce = "Ниже приведен список подключений: " & Environment.NewLine

        For i = 0 To AdminState.UserDB.Keys.Count - 1
            msgAnnounce += AdminState.UserDB.GetKeyList()(i) + Environment.NewLine
        Next

        Return msgAnnounce
    End Function

End Class
End Namespace
