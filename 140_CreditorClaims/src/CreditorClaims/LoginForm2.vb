' Runs the sign-in sequence in front of the main window. On Load, the form hosts a WPF login
' control and centres itself. PrepareFile then checks database status, licensing and registration
' and settles on one LoginResult, which Timer1 acts on once: Close ends the program, RunFormAdmin
' opens the admin form, and Open waits for credentials. Accept runs when the hosted control
' submits a login or when auto-login fires. It checks the password, resolves the manager's
' LicenseInfo into Launcher.Host, applies debtor and running-copy limits, and fills
' WorkspaceState. Then ShowMain or ShowMaintenanceForm takes over. Both clear ExitOnClose before
' closing this form so the Closed handler does not end the application.
Imports System.Threading
Imports System.Windows.Forms.Integration
Imports System.Management
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
    Partial Public Class LoginForm2

        ''' <summary>
        ''' Per-class logger. WriteStartupLogMessages writes most startup details here and repeats a
        ''' subset to _logOptimization.
        ''' </summary>
        Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LoginForm2))
        Private Shared _logOptimization As log4net.ILog = OBVEVO.Common.OptimizationLog.Log

        ''' <summary>
        ''' Substring matched against process names when counting running copies, so this program's
        ''' own process is included in the count.
        ''' </summary>
        Private ReadOnly Property AsseblyName() As String
            Get
                Return "AM Assistant"
            End Get
        End Property

        Private ReadOnly Property IsCanWorkOnTerminal(ByVal t As LicenseInfo) As [Boolean]
            Get
                ' Outside a terminal session the copy limit is not checked and the property always
                ' returns True.
                If Not AppInfo.IsTerminal Then
                    Return True
                Else
                    ' Queries WMI for every process visible to it and counts those whose Name
                    ' contains AsseblyName. Entries with a null Name are skipped before ToString
                    ' is called.
                    Dim count As Integer = New ManagementObjectSearcher("SELECT * FROM Win32_Process").[Get]().Cast(Of ManagementObject)().Count(Function(obj) obj("Name") IsNot Nothing AndAlso obj("Name").ToString().Contains(AsseblyName))
                    ' TerminalCount is the allowed number of copies. With 3, three running copies
                    ' pass and a fourth fails. With 0, any running copy fails, which is the case
                    ' singled out in Accept.
                    Return count <= t.TerminalCount
                End If
            End Get
        End Property

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Passing True makes CheckLicense skip the server license request and the LicenseChecked
        ''' event, leaving only the local manager/licence check.
        ''' </summary>
        Public Sub New(ByVal resultSecLic As Boolean)
            InitializeComponent()
            _resultSecLic = resultSecLic
        End Sub

        ''' <summary>
        ''' The arguments are kept until ShowMain, which passes them to MainForm2.
        ''' </summary>
        Public Sub New(ByVal Troller() As String)
            Me.New()

            _args = Troller
        End Sub

        ''' <summary>
        ''' Must run before PrepareFile so that _form exists and LoadData is called on it. The three
        ''' handlers route the control's buttons to Close, Accept and ShowSettings.
        ''' </summary>
        Private Sub InitLoginUI()

            _form = New OBVEVO.UI.FormLoginUI
            AddHandler _form.Close, New OBVEVO.UI.FormLoginUI.CloseEventHandler(AddressOf Close)
            AddHandler _form.Accept, New OBVEVO.UI.FormLoginUI.AcceptEventHandler(AddressOf Accept)
            AddHandler _form.ShowSettings, New OBVEVO.UI.FormLoginUI.ShowSettingsEventHandler(AddressOf ShowSettings)

            Me._elementHost.Child = _form
            Me._elementHost.Dock = System.Windows.Forms.DockStyle.Fill

            ' Clearing first removes any controls added by the designer, so the host is the only
            ' child filling the form.
            Me.Controls.Clear()
            Me.Controls.Add(Me._elementHost)
        End Sub

        ''' <summary>
        ''' The order is fixed: UI, then centring, then PrepareFile. Auto-login is attempted only
        ''' when PrepareFile returned Open.
        ''' </summary>
        Private Sub FormLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Cursor = Cursors.WaitCursor

            InitLoginUI()
            Dim currentScreen As Screen = Screen.FromHandle(Handle)

            ' Centres on the screen bounds with integer division, for example a width of 1920 and
            ' a form width of 600 gives Left = 660.
            Left = (currentScreen.Bounds.Width - Width) \ 2
            Top = (currentScreen.Bounds.Height - Height) \ 2

            ' Storing the result means Timer1_Tick does not repeat the preparation; it only acts
            ' on the value.
            _result = Me.PrepareFile()
            If _result = LoginResult.Open Then
                If OBVEVO.Common.Settings.Instance.AIsAutoLogin Then
                    ' The saved hash is passed as the password, because Accept compares that
                    ' argument directly with the password column.
                    If OBVEVO.Data.BO.UserBO.IsValidLoginPassword(OBVEVO.Common.Settings.Instance.ALastLogin, OBVEVO.Common.Settings.Instance.APasswdHash) Then
                        Accept(OBVEVO.Common.Settings.Instance.ALastLogin, OBVEVO.Common.Settings.Instance.APasswdHash)
                    Else
                        ' Clearing the hash stops auto-login from retrying the same failing value
                        ' on the next start.
                        OBVEVO.Common.Settings.Instance.APasswdHash = String.Empty
                    End If
                End If
            End If

            ' Handing Close or the admin form to the timer lets them happen after Load has
            ' finished rather than inside it.
            Timer1.Enabled = True

        End Sub

        ''' <summary>
        ''' None means not yet prepared, Open means credentials may be accepted, Close ends the
        ''' program, and RunFormAdmin opens AdminForm.
        ''' </summary>
        Private Enum LoginResult
            None
            Open
            Close
            RunFormAdmin
        End Enum

        ''' <summary>
        ''' Database state is checked before licensing, and any update runs only after
        ''' InitializeLicense, because the registration status chooses the update path. Whatever
        ''' happens, the database must end in status Ok or the admin form is opened.
        ''' </summary>
        Private Function PrepareFile() As LoginResult
            Cursor = Cursors.WaitCursor
            Try
                ' 22.06.11 - открытие нужной тамы
                Dim currentScreen As Screen = Screen.FromHandle(Handle)
                ' The two flags overlap: width 800 sets both, width 1024 sets only IsMediumScreen,
                ' and width 1920 sets neither.
                Launcher.IsSmallScreen = currentScreen.Bounds.Width <= 800
                Launcher.IsMediumScreen = currentScreen.Bounds.Width <= 1280

                OBVEVO.Data.DB.GetStatusDB()
                If OBVEVO.Data.DB.CheckDatabase() = False Then
                    ' 21.07.11 - Если обновление базы не закончилось удачей, показываем результат обновления базы
                    If WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.UpdateNeeded Then
                        Return LoginResult.RunFormAdmin
                    End If
                End If

                If Not CheckLicense() Then
                    Return LoginResult.Close
                End If

                ' While a data move is in progress, sign-in goes straight to the admin form.
                If OBVEVO.ServiceAdmin.AdminState.IsMoveData Then
                    Return LoginResult.RunFormAdmin
                End If

                WorkspaceState.InitializeLicense()

                ' Every branch calls DoUpdateDB when an update is needed, except pure trials past
                ' MaxTrialDate. For example, with PureTrialExpired and MaxTrialDate yesterday, no
                ' update runs, the status stays UpdateNeeded, and the check after the Select
                ' returns RunFormAdmin.
                Select Case WorkspaceState.GetStatusRegistred
                    Case OBVEVO.WorkContext.StatusRegistred.IsSupported
                        'если регистрация поддерживается
                        If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded Then
                            If Not DoUpdateDB() Then
                                Return LoginResult.Close
                            End If
                        End If
                    Case OBVEVO.WorkContext.StatusRegistred.PureTrial, _
                    OBVEVO.WorkContext.StatusRegistred.PureTrialExpired
                        'если регистрация ознакомительная и дата тоже ознакомительная
                        If DateTime.Compare(WorkspaceState.MaxTrialDate, Date.Now) >= 0 Then
                            If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded Then
                                If Not DoUpdateDB() Then
                                    Return LoginResult.Close
                                End If
                            End If
                        End If
                    Case OBVEVO.WorkContext.StatusRegistred.IsSupportedExpired, _
                    OBVEVO.WorkContext.StatusRegistred.NotSupported
                        If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded Then
                            If Not DoUpdateDB() Then
                                Return LoginResult.Close
                            End If
                        End If
                End Select


                ' 21.07.11 - Если обновление базы не закончилось удачей, показываем результат обновления базы
                If WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.Ok Then
                    Return LoginResult.RunFormAdmin
                End If

                ' _form can be Nothing if PrepareFile runs before InitLoginUI has created the
                ' control.
                If Me._form IsNot Nothing Then
                    Me._form.LoadData()
                End If

            Finally
                ' Restores the cursor on every early Return as well as on exceptions.
                Cursor = Cursors.Default
            End Try

            Return LoginResult.Open
        End Function

        ''' <summary>
        ''' A currentCount of 0 disables the limit. With a limit of 5, six debtors produce the
        ''' warning and False, while five debtors pass.
        ''' </summary>
        Private Function CheckLawCompanyEnterprises(ByVal currentCount As Integer, ByVal dificationId As Guid) As Boolean
            Dim deptors As DeptorDS = DeptorBO.GetByManagerId(dificationId, True)
            If (currentCount > 0 And deptors.Deptor.Count > currentCount) Then
                Alert.Warning(Nothing, "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." & vbNewLine & _
                                    "Обратитесь в сервисный центр.")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Disabling the timer first makes this a one-shot handler. With Open nothing happens here
        ''' and the form waits for Accept.
        ''' </summary>
        Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
            Timer1.Enabled = False
            If _result = LoginResult.None Then
                _result = PrepareFile()
            End If

            Select Case _result
                Case LoginResult.Close
                    Close()
                    Exit Select
                Case LoginResult.RunFormAdmin
                    ShowMaintenanceForm()
                    Exit Select
            End Select
        End Sub

        ''' <summary>
        ''' проверки и отрисовки этапа обновления БД
        ''' </summary>
        Private Function DoUpdateDB() As Boolean

            ' And is not short-circuiting, so GetStatusRegistred is evaluated even when
            ' IsLegalUpdate is False. True is returned only when the update is permitted and
            ' AdminController.DoUpdateDB succeeds.
            If WorkspaceState.IsLegalUpdate And WorkspaceState.GetStatusRegistred <> OBVEVO.WorkContext.StatusRegistred.PureTrial Then
                If Not OBVEVO.ServiceAdmin.AdminController.DoUpdateDB(Me) Then
                    ' ShowMaintenanceForm closes this form, and the False return makes PrepareFile
                    ' return Close.
                    ShowMaintenanceForm() ' здесь происходит обновление базы
                    Return False
                End If

                Return True
            End If

            ' 06.07.11 - вывод на форму предложения оплатить абонентское обслуживание
            Dim frmAbonent As New SupportExpiredDialog
            frmAbonent.ShowDialog()

            ShowMaintenanceForm() ' здесь происходит обновление базы

            Return False
        End Function


        ''' <summary>
        ''' The result reflects LicenseManager2.IsLicensed after the dialog closes, not the dialog's
        ''' own result.
        ''' </summary>
        Public Function ShowLicenseDialog() As Boolean
            Dim dlg As New LicenceManagerForm
            dlg.ShowDialog()
            Return LicenseManager2.IsLicensed
        End Function

        Private _resultSecLic As Boolean = False

        Private _args() As String = New String() {}

        Private _managerList As ArrayList

        ''' <summary>
        ''' Raised from the Finally block, so subscribers hear of every pass through the server
        ''' check, whether it returned False, threw, or succeeded. It is not raised when
        ''' _resultSecLic is True.
        ''' </summary>
        Public Event LicenseChecked As Action(Of Object, EventArgs)

        ''' <summary>
        ''' Exceptions inside the server check are logged and swallowed, so execution continues to
        ''' the local check below. That local check runs on every call, and it offers the licence
        ''' manager dialog once before failing.
        ''' </summary>
        Public Function CheckLicense() As Boolean
            If Not Me._resultSecLic Then
                Dim license = New GARTARO.ServerLicense.Models.license_response
                Try
                    _log.Debug("Start GetLicense")

                    license = LicenseManager.GetLicense(Nothing, "", "", "")
                    If license Is Nothing Then
                        If Not ShowLicenseDialog() Then
                            Return False
                        End If
                    End If
                    If license Is Nothing OrElse license.license_unpacked Is Nothing Then
                        _log.Warn("Код ошибки: 00FE, запись невозможна")
                    End If

                    ' Both helpers accept a null license and set whatever fields are available.
                    SetDmStatisticSender(license)
                    SetInstructionUrlHelper(license)

                    'Делаем попытку отправить информацию всегда. 
                    'Проверка на успешность добавления записи в базу ведется в самой функции
                    Try
                        ' A diagnostics record is started only when one has not already been sent,
                        ' and the backup date is handed to the sending thread.
                        If Not GARTARO.ServerLicense.SLFunctions.diagnosticInfoIsSend Then
                            Dim backupDate As String = BO.SystemBO.GetSystemTableValue("DATEBACKUP", Nothing)
                            ' The thread is not awaited and, as a default Thread, runs in the
                            ' foreground, so it can keep the process alive until sending finishes.
                            Dim senderThread As New Thread(New ParameterizedThreadStart(Sub(obj) LicenseManager.SendDiagnosticInfo2(CStr(obj)))) With {.Name = "SendDiagnosticInfo"}
                            senderThread.Start(backupDate)
                        End If
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при сборе информации для диагностики: {0}", ex.Message)
                    End Try

                    If license.[error] IsNot Nothing Then
                        If Not ShowLicenseDialog() Then
                            Return False
                        End If
                    End If

                    ' And evaluates all three operands, so ManagerExistsOnServer is called even
                    ' when IsLicensed is False. Editions other than "Enterprise" fail if the
                    ' manager is missing on the server.
                    If LicenseManager2.IsLicensed And Not LicenseManager.ManagerExistsOnServer() And WorkspaceState.ProductEdition <> "Enterprise" Then
                        Return False
                    End If
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка на шаге проверки лицензии: {0}", ex.Message)
                Finally
                    RaiseEvent LicenseChecked(Me, EventArgs.Empty)
                End Try
            End If

            ' Either condition is enough to pass. After the dialog both are evaluated again, and
            ' False is returned only if both still fail.
            If (Not LicenseManager2.ActivateAnyManager()) And (Not LicenseManager2.HasValidLicense()) Then
                Dim lC As New LicenceManagerForm
                lC.ShowDialog()
                If (Not LicenseManager2.ActivateAnyManager()) And (Not LicenseManager2.HasValidLicense()) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Edition and version are always set, while the token is set only when an unpacked license
        ''' is present.
        ''' </summary>
        Private Sub SetInstructionUrlHelper(ByVal license As GARTARO.ServerLicense.Models.license_response)
            Interop.Instruction.InstructionUrlHelper.Edition = WorkspaceState.ProductEdition
            Interop.Instruction.InstructionUrlHelper.Version = Settings.Instance.PRODUCT_VERSION_FULL
            If license IsNot Nothing Then
                If license.license_unpacked IsNot Nothing Then
                    Interop.Instruction.InstructionUrlHelper.Token = license.license_unpacked.license_id
                End If
            End If
        End Sub

        Private Sub SetDmStatisticSender(ByVal license As GARTARO.ServerLicense.Models.license_response)
            If license IsNot Nothing Then
                Interop.Datamart.DMStatisticSender.Instance.ContractNumber = license.contract_number
                If license.license_unpacked IsNot Nothing Then
                    Interop.Datamart.DMStatisticSender.Instance.Token = license.license_unpacked.license_id
                End If
            End If
            ' RamsUrl is set from Settings even when license is Nothing.
            Interop.Datamart.DMStatisticSender.Instance.RamsUrl = Settings.Instance.RamsLink
        End Sub

        ''' <summary>
        ''' Each failed check warns, resets DialogResult to None so the form stays open for another
        ''' attempt, and returns. Success ends in ShowMain, or in the maintenance form when
        ''' optimisation is due.
        ''' </summary>
        Private Sub Accept(ByVal login As String, ByVal passwd As String)
            Try
                If Settings.Instance.AIsAutoLogin Then
                    ' This is stored before validation, and Load clears it on a later start if it
                    ' no longer validates.
                    OBVEVO.Common.Settings.Instance.APasswdHash = passwd
                End If
                If Not BDLoginned() Then

                    Alert.Warning(Me, "Нет подключения к базе данных.")
                    Return
                End If

                ' Checked after the database test, so a missing connection is reported ahead of
                ' empty fields.
                If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(passwd) Then
                    Alert.Warning(Me, "Введите логин и пароль.")
                    Return
                End If

                ' получение базы пользователей и проверка введенных данных
                Dim userData = UserBO.GetByLogin(login)
                ' An unknown login gets the same message as a wrong password.
                If userData.User.Rows.Count = 0 Then
                    Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                    DialogResult = DialogResult.None
                    Return
                End If
                ' Only the first matching row is used if several users share the login.
                Dim rowUser As UserDS.UserRow = userData.User(0)

                Dim users As UserDS.UserDataTable = userData.User

                Dim dbPasswd As String = rowUser.password
                If passwd <> dbPasswd Then
                    Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                    DialogResult = DialogResult.None
                    ' Returns focus to the password field so the user can retype it.
                    Me._form.SelectPassword()
                    Return
                End If

                ' 16.02.12 - Для программы "Управляющая компания" управляющий всегда единственный
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    'Пометка базы как редакции "Управляющая компания"
                    BO.SystemBO.SetSystemTableValue("ISENTERPRISE", "TRUE")
                    ' In the enterprise branch the first manager in the licence list becomes
                    ' Launcher.Host, and none is looked up from the user row.
                    Dim lManagers As ArrayList = LicenseManager2.ListManagers(True)
                    If lManagers.Count > 0 Then
                        Launcher.Host = CType(lManagers(0), LicenseInfo)
                        If Not ValidateLicense(Launcher.Host) Then
                            Return
                        End If
                    Else
                        Alert.Warning(Me, "Управляющий не найден в базе данных")
                        DialogResult = DialogResult.None
                        Return
                    End If
                Else
                    ' получение справочника управляющих
                    Dim managerData = ManagerBO.[GetById](rowUser.manager_id)
                    If managerData.Manager.Count > 0 Then
                        Try
                            Dim rowManager = managerData.Manager(0)
                            ' проверка регистрационной информации и сохранение в переменную времени жизни программы
                            Launcher.Host = LicenseManager2.GetManagerLicense(rowManager.lastname, rowManager.middlename, rowManager.firstname)
                            If Not ValidateLicense(Launcher.Host) Then
                                Return
                            End If

                        Catch ex As ProfileNotFoundException
                            ' The message depends on IsLicensed: without a licence the user is
                            ' told the manager is absent from the key; otherwise the generic
                            ' credentials message appears.
                            _log.[Error]("Error", ex)
                            If Not LicenseManager2.IsLicensed Then
                                Alert.Warning(Me, "Данные об управляющем отсутствуют в ключе регистрации на этом компьютере." + vbCrLf + "Создайте запрос в Сервисный центр!")
                            Else
                                Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                            End If
                            DialogResult = DialogResult.None
                            Return
                        End Try

                    Else
                        Alert.Warning(Me, "Управляющий не найден в базе данных")
                        DialogResult = DialogResult.None
                        Return
                    End If

                    ' Debtor limits apply only in the non-enterprise branch and only when
                    ' MaxDebtors is positive.
                    If Launcher.Host.MaxDebtors > 0 Then
                        If Not CheckLawCompanyEnterprises(Launcher.Host.MaxDebtors, managerData.Manager(0).manager_id) Then
                            DialogResult = DialogResult.None
                            Return
                        End If
                        Dim message As New StringBuilder()
                        ' Empty debtor information blocks sign-in outright with the OxL message.
                        If ManagerBO.IsDeptorInfoEmpty(managerData.Manager(0)) Then
                            'Если информация о предприятиях пустая, то выводим предупреждение с кодом OxL
                            message.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
                            message.Append(vbNewLine)
                            message.Append("Данные о предприятиях отсутствуют в ключе регистрации на этом компьютере.")
                            message.Append(vbNewLine)
                            message.Append("Обратитесь в сервисный центр для решения проблемы (код ошибки OxL)!")

                            Alert.Warning(Me, message.ToString())
                            DialogResult = DialogResult.None
                            Return
                        End If
                        Dim isNumDefault As Boolean = ManagerBO.IsDeptorInfoCorrect(rowUser.manager_id)
                        Dim isStatusDefault As Boolean = ManagerBO.IsDeptorInfoCorrect(rowUser.manager_id)
                        Dim isPriceDefault As Boolean = ManagerBO.IsDeptorInfoCorrect(rowUser.manager_id)

                        ' The correction prompt appears only when all three flags are False. Yes
                        ' logs the message and restores debtors from the correction journal; No
                        ' keeps the form open.
                        If isNumDefault = False AndAlso isStatusDefault = False AndAlso isPriceDefault = False Then
                            message.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
                            message.Append(vbNewLine)
                            message.Append(vbNewLine)
                            message.Append("При продолжении работы база данных будет ПРИВЕДЕНА АВТОМАТИЧЕСКИ в исходное состояние:")
                            message.Append(vbNewLine)
                            message.Append(vbNewLine)
                            Dim correctionInfo = ManagerBO.MakeCorrectionJournal(rowUser.manager_id)
                            correctionInfo.FormatJournal(message)

                            message.Append(vbNewLine)
                            message.Append("Либо обратитесь в сервисный центр для решения проблемы.")
                            message.Append(vbNewLine)

                            message.Append(vbNewLine)

                            message.Append("Продолжить работу?")

                            If Alert.YesNo(Me, message.ToString()) Then
                                _log.Info(message.ToString())
                                Me.Cursor = Cursors.WaitCursor
                                DeptorBO.RestoreDeptors(rowUser.manager_id, correctionInfo)
                                Me.Cursor = Cursors.Default
                            Else
                                DialogResult = DialogResult.None
                                Return
                            End If
                        End If
                    End If

                    ' A database still marked ISENTERPRISE asks for confirmation, and declining
                    ' stops sign-in.
                    If Not CheckIsEnterpriseLicense() Then
                        Return
                    End If
                End If

                ' Applies to both branches, using whichever Launcher.Host was set above. A failure
                ' exits the whole application rather than returning to the form.
                If Not IsCanWorkOnTerminal(Launcher.Host) Then
                    If Launcher.Host.TerminalCount = 0 Then
                        OBVEVO.Common.Alert.Warning(Nothing, "Условия регистрации при работе LORDATEC на терминальных серверах изменились, для получения нового ключа обратитесь в службу технической поддержки." & Environment.NewLine & "Приложение будет закрыто.")
                    Else
                        OBVEVO.Common.Alert.Warning(Nothing, "Количество запущенных копий LORDATEC превысило допустимое лицензией значение." & Environment.NewLine & "Приложение будет закрыто.")
                    End If
                    Application.[Exit]()
                    Return
                End If

                ' выборка уровня доступа пользователя
                WorkspaceState.CurrentUser = (New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection)).GetUserById(rowUser.user_id)
                OBVEVO.Data.AccessInspector.Initialise(WorkspaceState.CurrentUser)
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    ' Enterprise sign-in records Guid.Empty as the manager, and ShowMain then
                    ' saves that value as ALastManager.
                    WorkspaceState.CurrentManagerId = Guid.Empty
                Else
                    WorkspaceState.CurrentManagerId = DBCommon.GuidDBValue(rowUser, "manager_id")
                End If
                WorkspaceState.CachedTitle = DBCommon.StringDBValue(rowUser, "login")
                ' accesslevel falls back to 0 when the column has no value.
                WorkspaceState.AccessLevel = DBCommon.IntDBValue(rowUser, "accesslevel", 0)
            Catch exp As Exception
                ' The cursor is reset here because the RestoreDeptors path sets WaitCursor and
                ' does not reach its reset when an exception is thrown.
                Me.Cursor = Cursors.Default
                ' A lost connection is reported with the connection message, and any other
                ' exception is shown in the error box.
                If Not BDLoginned() Then
                    Alert.Warning(Me, "Нет подключения к базе данных.")
                    Return
                Else
                    Alert.ShowErrorBox(exp)
                    DialogResult = DialogResult.None
                End If
                Return
            End Try

            ' Only the presence of the key is tested, so any value, including an empty one,
            ' disables the maintenance check.
            If System.Configuration.ConfigurationManager.AppSettings("do-not-optimize-db-on-start") Is Nothing Then

                ' при определенных условиях производится оптимизация базы данных
                If WorkspaceState.GetStatusDB(True) = DB.StatusDB.Ok AndAlso DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    If (Not Settings.Instance.IgnoreMaintenanceCheck) AndAlso CheckLicenseRegistrationInfo() Then

                        Dim maintBO As New GARTARO.Data.CS.Maintenance.BO.MaintenanceBO(OBVEVO.Data.DB.g_Connection)
                        If Not maintBO.IsReplicaBase() Then

                            maintBO.RecalculateNextMaintenanceDate()
                            ' If NextMaintenanceRunDate is yesterday or today, the maintenance
                            ' form opens instead of the main window.
                            If Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date Then
                                ShowMaintenanceForm(True)
                                Return
                            End If
                        End If
                    End If
                End If

            End If

            ShowMain()

        End Sub

        Private Function CheckLicenseRegistrationInfo() As [Boolean]
            ' True only when a host licence exists and it is not support-expired, trial or
            ' expired.
            Return Launcher.Host IsNot Nothing AndAlso (Not Launcher.Host.IsSupportExpired) AndAlso (Not Launcher.Host.IsTrial) AndAlso (Not Launcher.Host.IsExpired)
        End Function

        ''' <summary>
        ''' UpdateNeeded and NewDatabase also count as connected. Only the other statuses block
        ''' sign-in.
        ''' </summary>
        Private Function BDLoginned() As Boolean

            Dim sDBStatus As OBVEVO.Data.DB.StatusDB = WorkspaceState.GetStatusDB(True)
            Return sDBStatus = OBVEVO.Data.DB.StatusDB.Ok OrElse sDBStatus = OBVEVO.Data.DB.StatusDB.UpdateNeeded OrElse sDBStatus = OBVEVO.Data.DB.StatusDB.NewDatabase

        End Function

        ''' <summary>
        ''' The main form becomes the context's MainForm before this form closes, and ExitOnClose is
        ''' cleared so the Closed handler does not end the program. DoEvents lets the main form
        ''' appear first.
        ''' </summary>
        Private Sub ShowMain()

            Settings.Instance.ALastLogin = WorkspaceState.CachedTitle
            Settings.Instance.ALastManager = WorkspaceState.CurrentManagerId

            Cursor = Cursors.WaitCursor

            _form.HideLogin()
            WriteStartupLogMessages()

            Dim mForm = New MainForm2(_args)
            GAppContext.Instance.MainForm = mForm
            mForm.Show()
            ExitOnClose = False
            Application.DoEvents()
            Me.Close()

            Dim updater = UpdateManager.GetInstance()
            ' The update check runs on a pool thread so it does not hold up the UI thread.
            ThreadPool.QueueUserWorkItem(Sub(o) updater.CheckForUpdate())
            LicenseManager.StartSendingLicenseStatus()
        End Sub


        Private Sub WriteStartupLogMessages()
            _log.Info("")
            _log.Info("Login into the program")
            _logOptimization.Info("Login into the program")
            _log.InfoFormat("UserName: {0}", WorkspaceState.CachedTitle)
            _logOptimization.InfoFormat("UserName: {0}", WorkspaceState.CachedTitle)

            ' Manager and registration details are logged only when a manager row matches
            ' CurrentManagerId.
            Dim manDS As ManagerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
            If manDS.Manager.Count > 0 Then
                Dim r = manDS.Manager(0)
                _log.InfoFormat("Manager: {0} {1} {2}", r.lastname, r.firstname, r.middlename)
                _log.InfoFormat("RegisterInfo: {0} / {1} ", Launcher.Host.ContractNumber, Launcher.Host.ElrolorNumber)
                _logOptimization.InfoFormat("Manager: {0} {1} {2}", r.lastname, r.firstname, r.middlename)
                _logOptimization.InfoFormat("RegisterInfo: {0} / {1} ", Launcher.Host.ContractNumber, Launcher.Host.ElrolorNumber)
            End If

            _log.InfoFormat("Version: {0}", Settings.Instance.PRODUCT_VERSION_FULL)

            Dim dbType As String = String.Empty
            ' The label follows the DBConnectionType setting, where any value other than "PG" is
            ' labelled as Access. The path lines below follow the live connection type instead.
            If Settings.Instance.DBConnectionType = "PG" Then
                dbType = "PostgreSQL"
            Else
                dbType = "MS Access"
            End If
            _log.InfoFormat("DBType: {0}", dbType)

            If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
                _log.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
                _log.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
            Else
                _log.InfoFormat("DB: Postgres\{0}:{1}\{2}", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
                _log.InfoFormat("DB User: {0}", Settings.Instance.PGDBUser)
            End If
            ' The optimisation log always receives the Access-style path settings, whatever the
            ' connection type.
            _logOptimization.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
            _logOptimization.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
            _log.InfoFormat("XsltTemplate: {0}", Settings.Instance.AXsltTemplateRoot)
            _log.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)
            _logOptimization.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)
            _log.InfoFormat("TempFolder: {0}", Settings.Instance.TempFolder)

            _log.Info("")
        End Sub


        ''' <summary>
        ''' проверка регистрационных данных ключа
        ''' </summary>
        Friend Function ValidateLicense(ByVal oCurrentManagerRegistredInfo As LicenseInfo) As [Boolean]


            ' An expired licence shows ExpiredLicenseForm modally and always fails validation.
            If oCurrentManagerRegistredInfo.IsExpired Then
                Dim frm As New ExpiredLicenseForm(oCurrentManagerRegistredInfo)
                frm.ShowDialog(Me)

                Return False
            End If

            ' Or is not short-circuiting, so both calls run. A trial licence passes only when
            ' IsTrialExpired() and IsLicenseDateValid() both return True.
            If oCurrentManagerRegistredInfo.IsTrial AndAlso (Not LicenseManager2.IsTrialExpired() Or Not LicenseManager.IsLicenseDateValid()) Then
                OBVEVO.Common.Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Проверка базы на редакцию "Управляющая компания". 
        ''' </summary>
        ''' <returns>false - не обрабатывать регистрацию/true - обрабатывать регистрацию</returns>
        Private Function CheckIsEnterpriseLicense() As Boolean
            ' ToUpper makes the check case-insensitive, so the "TRUE" written by Accept and the
            ' "False" written below are both recognised.
            If SystemBO.GetSystemTableValue("ISENTERPRISE", Nothing).ToUpper() <> "TRUE" Then
                Return True
            End If

            If Alert.YesNo(Me, "Вы пытаетесь подключиться к базе данных, использованной в редакции программы " + _
                           "«Управляющая компания»." + _
                           ControlChars.NewLine + "В базе данных имеются сведения о разграничении доступа! " + _
                           ControlChars.NewLine + "ВНИМАНИЕ! При продолжении работы, все сведения о разграничении доступа будут удалены! " + _
                           "Продолжить работу?") Then
                Try
                    ' Even if resetting the flag fails, the method still returns True and sign-in
                    ' continues.
                    SystemBO.SetSystemTableValue("ISENTERPRISE", "False")
                Catch ex As Exception
                    _log.Error(ex)
                    Alert.Warning(Me, "Произошла ошибка при удалении разграничений доступа. Связи не удалены")
                End Try
                Return True
            Else
                Return False
            End If

        End Function

        Private Sub FormLogin_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
            ' Disposal happens on every close, and the application exits unless a successor form
            ' has cleared ExitOnClose.
            MyBase.Dispose()
            If Me.ExitOnClose Then
                Application.Exit()
            End If
        End Sub

        ''' <summary>
        ''' Defaults to True, so closing the login form without going further ends the application.
        ''' </summary>
        Public ExitOnClose As Boolean = True

        ''' <summary>
        ''' The admin form is made the context's MainForm before this form closes.
        ''' StartMaintenanceForm is True only on the scheduled-maintenance path in Accept.
        ''' </summary>
        Private Sub ShowMaintenanceForm(Optional ByVal StartMaintenanceForm As Boolean = False)

            Me.Cursor = Cursors.WaitCursor

            Dim mForm = New AdminForm
            mForm.StartMaintenanceForm = StartMaintenanceForm
            mForm.Show()
            GAppContext.Instance.MainForm = mForm
            Me.ExitOnClose = False

            Me.Cursor = Cursors.Default
            Me.Close()

        End Sub

        Private Sub ShowSettings()
            ShowMaintenanceForm()
        End Sub

#Region "private nestedlcass"

        ''' <summary>
        ''' Stays None until PrepareFile runs, which lets Timer1_Tick detect that preparation never
        ''' happened.
        ''' </summary>
        Private _result As LoginResult = LoginResult.None
        Private _form As OBVEVO.UI.FormLoginUI
        ''' <summary>
        ''' Created with the form, and InitLoginUI sets its Child and docking before it is added.
        ''' </summary>
        Private _elementHost As New ElementHost


#End Region

    End Class
End Namespace
