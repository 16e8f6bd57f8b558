' Hosts a WPF admin panel inside this Windows form and fills it with database, license and status
' information. The constructor ties an AdminController and an AdminState to this view, binds both
' to the hosted panel through an AdminPanelViewModel, and prepares the instruction and statistics
' helpers from an optional license response. RefreshAllData then pulls every displayed value in a
' fixed order. A single Timer1 tick runs the startup checks: the license activation dialog, the
' forced maintenance form, and automatic maintenance scheduling for Access databases.
Namespace CreditorClaims
Public Class AdminForm
    Implements OBVEVO.UIBase.IView

    Public Property Controller As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return Controller_
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            ' CType accepts only an AdminController, so assigning any other IController throws
            ' InvalidCastException.
            Controller_ = CType(value, OBVEVO.ServiceAdmin.AdminController)
        End Set
    End Property

    Public Property State As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return State_
        End Get
        Set(ByVal value As OBVEVO.UIBase.IState)
            ' As with Controller, only an AdminState is accepted here.
            State_ = CType(value, OBVEVO.ServiceAdmin.AdminState)
        End Set
    End Property

    Public ReadOnly Property AdminState As OBVEVO.ServiceAdmin.AdminState
        Get
            Return State_
        End Get
    End Property
    ''' <summary>
    ''' When True, the timer startup opens the maintenance form and skips the automatic maintenance
    ''' check.
    ''' </summary>
    Public Property StartMaintenanceForm As Boolean

#Region "Fields"
    Private Controller_ As OBVEVO.ServiceAdmin.AdminController = Nothing
    Private State_ As OBVEVO.ServiceAdmin.AdminState = Nothing
    Private AdminPanelViewModel As OBVEVO.ServiceAdmin.AdminPanelViewModel
#End Region

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' 
        ' Do not call base functionality
        ' 
    End Sub

    Public Sub New()
        MyBase.New()
        ' Controller and state are built before InitializeComponent so the view model exists when
        ' the designer controls are created.
        Controller_ = New OBVEVO.ServiceAdmin.AdminController(Me)
        State_ = New OBVEVO.ServiceAdmin.AdminState(Me)
        AdminPanelViewModel = New OBVEVO.ServiceAdmin.AdminPanelViewModel(Controller_, State_)
        InitializeComponent()
        ' ElementHost1.Child exists only after InitializeComponent, so the panel is bound here.
        DirectCast(ElementHost1.Child, OBVEVO.ServiceAdmin.AdminPanel).DataContext = AdminPanelViewModel

        Text += " " & OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL

        ' Points relative paths at the application folder instead of whatever folder the process
        ' was started from.
        System.Environment.CurrentDirectory = System.AppDomain.CurrentDomain.BaseDirectory

        Dim license As GARTARO.ServerLicense.Models.license_response = Nothing
        ' A license response is requested only when LicenseManager2 reports no license. Otherwise
        ' license stays Nothing, and the helpers below leave their token and contract values
        ' unset.
        If (Not LicenseManager2.IsLicensed) Then
            license = LicenseManager.GetLicense(Nothing, "", "", "")
        End If

        InitializeInstructionProvider(license)
        InitializeDMStatistic(license)
        RefreshAllData()
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Private Sub InitializeInstructionProvider(ByVal licenseResponse As GARTARO.ServerLicense.Models.license_response)
        Interop.Instruction.InstructionUrlHelper.Edition = WorkspaceState.ProductEdition
        Interop.Instruction.InstructionUrlHelper.Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL

        ' Both the response and its license_unpacked part must be present before the license_id is
        ' used as the token.
        If Not licenseResponse Is Nothing AndAlso Not licenseResponse.license_unpacked Is Nothing Then
            Interop.Instruction.InstructionUrlHelper.Token = licenseResponse.license_unpacked.license_id
        End If
    End Sub

    Private Sub InitializeDMStatistic(ByVal licenseResponse As GARTARO.ServerLicense.Models.license_response)
        If Not licenseResponse Is Nothing Then
            Interop.Datamart.DMStatisticSender.Instance.ContractNumber = licenseResponse.contract_number

            If Not licenseResponse.license_unpacked Is Nothing Then
                Interop.Datamart.DMStatisticSender.Instance.Token = licenseResponse.license_unpacked.license_id
            End If
        End If

        ' RamsUrl is set whether or not a license response exists.
        Interop.Datamart.DMStatisticSender.Instance.RamsUrl = OBVEVO.Common.Settings.Instance.RamsLink
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes this handler run only once.
        Timer1.Enabled = False
        ' The dialog appears only when the database is reachable and neither activation nor a
        ' valid license succeeds. If activation still fails after the dialog, the form closes and
        ' skips the remaining checks.
        If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.Ok AndAlso (Not LicenseManager2.ActivateAnyManager() And Not LicenseManager2.HasValidLicense()) Then
            Dim t As LicenceManagerForm = New LicenceManagerForm
            t.ShowDialog()
            If Not LicenseManager2.ActivateAnyManager() Then
                Me.Close()
                Exit Sub
            End If
        End If
        RefreshAllData()
        ' A forced maintenance request takes priority and returns before the automatic date-based
        ' check.
        If StartMaintenanceForm Then
            Controller_.DoOpenMaintenanceForm()
            Exit Sub
        End If

        Dim registredLicense As Boolean = HasRegistredLicense()
        Dim isReplicaDb As Boolean = New GARTARO.Data.CS.Maintenance.BO.MaintenanceBO(OBVEVO.Data.DB.g_Connection).IsReplicaBase()

        If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.Ok Then
            If OBVEVO.Data.DB.GConnectionType = OBVEVO.Data.DB.DBConnectionType.MSAccess Then
                ' Automatic maintenance runs only for an Access database with status Ok, a
                ' registered license and a non-replica base, and only when the
                ' IgnoreMaintenanceCheck setting is off.
                If registredLicense AndAlso Not isReplicaDb AndAlso Not OBVEVO.Common.Settings.Instance.IgnoreMaintenanceCheck Then
                    Controller_.RecalculateMaintenanceDate()
                    Controller_.ShowMaintenanceFormByMaintenanceDate()
                End If
            End If
        End If
    End Sub

    Private Function HasRegistredLicense() As Boolean
        ' A Nothing host counts as unregistered. Support expiry, trial or expiry each make the
        ' result False.
        Return Launcher.Host IsNot Nothing AndAlso Not Launcher.Host.IsSupportExpired AndAlso Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsExpired
    End Function

    Public Sub RefreshAllData()
        ' The license and database status are loaded first because later steps read them. Any
        ' exception shows an error box and skips the remaining steps.
        Try
            WorkspaceState.InitializeLicense()

            WorkspaceState.LoadStatusDB()

            RefreshDbInfo()

            RefreshStatuses()

            RefreshRegistrationStatus()

            RefreshRsitForm()

            RefreshEnabledStates()
        Catch ex As Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub

    Private Sub RefreshDbInfo()
        ' For PostgreSQL, settings server db1, port 5432 and name claims give the path
        ' Postgres\db1:5432\claims.
        If OBVEVO.Data.DB.GConnectionType = OBVEVO.Data.DB.DBConnectionType.PostgreSQL Then
            AdminPanelViewModel.DbInfo.DbPath = String.Format("Postgres\{0}:{1}\{2}", OBVEVO.Common.Settings.Instance.PGDBServer, OBVEVO.Common.Settings.Instance.PGDBPort, OBVEVO.Common.Settings.Instance.PGDBName)
        Else
            AdminPanelViewModel.DbInfo.DbPath = OBVEVO.Common.Settings.Instance.ADBPath
        End If

        ' This check uses the live connection's type rather than the configured one. For Access,
        ' an AFMRoot of C:\Data with ADBPath C:\Data\base.mdb counts as the same folder, so a
        ' fixed phrase is shown instead of the path.
        If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.MSAccess Then
            If IO.Path.GetFullPath(OBVEVO.Common.Settings.Instance.AFMRoot) = IO.Path.GetDirectoryName(IO.Path.GetFullPath(OBVEVO.Common.Settings.Instance.ADBPath)) Then
                AdminPanelViewModel.DbInfo.DbFilePath = "совпадает с путем до базы данных"
            Else
                AdminPanelViewModel.DbInfo.DbFilePath = OBVEVO.Common.Settings.Instance.AFMRoot
            End If
        Else
            AdminPanelViewModel.DbInfo.DbFilePath = OBVEVO.Common.Settings.Instance.AFMRoot
        End If

        AdminPanelViewModel.DbInfo.IsLocal = OBVEVO.Common.Settings.Instance.IsLocalDB
    End Sub

    Private Sub RefreshStatuses()
        Dim dbStatus As OBVEVO.Data.DB.StatusDB = WorkspaceState.GetStatusDB(True)
        AdminPanelViewModel.DbInfo.DbType = OBVEVO.Common.Settings.Instance.DBConnectionType
        AdminPanelViewModel.Statuses.StatusDB = dbStatus
        AdminPanelViewModel.IsMoveData = OBVEVO.ServiceAdmin.AdminState.IsMoveData
        AdminPanelViewModel.MainFolderPath = "(" & IO.Path.GetDirectoryName(OBVEVO.Common.Settings.Instance.ADefaultDBPath) & ")"

        State_.RefreshUserDB()
        ' RefreshUserDB must run first so the count and the text below reflect the current
        ' connections.
        AdminPanelViewModel.DbInfo.UsersCount = State_.UserDB.Keys.Count
        AdminPanelViewModel.DbInfo.UsersInfo = GetUsersInfo()

        AdminPanelViewModel.DbInfo.BackUpPath = "Не производилось"
        ' The backup date is read only when the database is reachable. Otherwise, or when the
        ' stored value fails to parse, the "not performed" text stays.
        If WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.NotExist AndAlso WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.ConnectionError AndAlso WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.WrongCredentials AndAlso WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.NoAccess Then
            Dim DdDateBackupStr As String = OBVEVO.Data.BO.SystemBO.GetSystemTableValue("DATEBACKUP")
            Dim DdDateBackup As DateTime
            ' The stored date is parsed with ru-RU culture rules.
            If (DateTime.TryParse(DdDateBackupStr, System.Globalization.CultureInfo.CreateSpecificCulture("ru-RU"), Globalization.DateTimeStyles.None, DdDateBackup)) Then
                AdminPanelViewModel.DbInfo.BackUpPath = OBVEVO.Common.Util.GetDateTime(DdDateBackup)
            End If
        End If

        If System.IO.File.Exists(OBVEVO.Common.Settings.Instance.AConnectedDBPath) Then
            ' The size is shown in whole megabytes, and CType rounds half to even. A file of
            ' 5,767,168 bytes is 5.5 MB and shows as 6, while 2.5 MB shows as 2.
            AdminPanelViewModel.DbInfo.DbSize = (CType(New System.IO.FileInfo(OBVEVO.Common.Settings.Instance.AConnectedDBPath).Length / 1024 / 1024, Integer)).ToString
        Else
            AdminPanelViewModel.DbInfo.DbSize = 0
        End If
    End Sub

    Private Sub RefreshRegistrationStatus()
        Dim registredStatus As OBVEVO.WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred
        AdminPanelViewModel.Statuses.StatusRegistred = registredStatus
    End Sub

    Private Sub RefreshRsitForm()
        ' Counts as filled only when the contract, login and password settings are all non-empty.
        AdminPanelViewModel.RsitFilled = Not (String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ARsitContract) OrElse String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ARsitLogin) OrElse String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ARsitPassword))
    End Sub

    Private Sub RefreshEnabledStates()
        ' Each string key is passed to Controller_.EnabledCommand, so it must match a command name
        ' the controller recognizes.
        AdminPanelViewModel.EnabledStates.UpdateDbEnabled = Controller_.EnabledCommand("UpdatedDB")
        AdminPanelViewModel.EnabledStates.RunAmaEnabled = Controller_.EnabledCommand("RunAMA")

        AdminPanelViewModel.EnabledStates.CompactDbEnabled = Controller_.EnabledCommand("CompactDB")
        AdminPanelViewModel.EnabledStates.BackupDBEnabled = Controller_.EnabledCommand("BackupDB")

        AdminPanelViewModel.EnabledStates.RestoreBackupDBEnabled = Controller_.EnabledCommand("RestoreBackupDB")
        AdminPanelViewModel.EnabledStates.RunManagerKeysEnabled = Controller_.EnabledCommand("RunManagerKeys")
    End Sub

    Private Sub Form_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        MyBase.Dispose()

        ' The application exits whenever AdminState.ExitAppOnClose is set. Otherwise only this
        ' form closes.
        If OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.Repair AndAlso AdminState.ExitAppOnClose Then
            Application.Exit()
        End If

        If AdminState.ExitAppOnClose Then
            Application.Exit()
        End If
    End Sub

    Private Function GetUsersInfo() As String
        Dim userinfo As String = String.Empty
        ' Starts with a header line and then adds one line per UserDB key, so with no connected
        ' users the text holds only the header.
        userinfo = "Ниже приведен список подключенных к БД компьютеров: " & Environment.NewLine
        For i As Integer = 0 To State_.UserDB.Keys.Count - 1
            userinfo += State_.UserDB.GetKeyList(i) + Environment.NewLine
        Next
        Return userinfo
    End Function

End Class
End Namespace
