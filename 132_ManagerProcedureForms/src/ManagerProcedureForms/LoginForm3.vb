' Runs the start-up and sign-in sequence that comes before the main window opens. On Load the form
' hosts a WPF login control and picks a StartupAction through PrepareStartup, which checks
' database status, the license and any pending update; it may also sign in at once with the saved
' login and password hash. Timer1 then acts on that action, closing the form or handing over to
' the admin form. DoLogin, also fired by the control's Accept event, checks the user and password
' hash, puts the license record in Launcher.Host and enforces the debtor and terminal limits. It
' then fills WorkspaceState and opens either the admin form in maintenance mode or MainForm2.
Imports OBVEVO.Common

Namespace ManagerProcedureForms
	Partial Public Class LoginForm3
		''' <summary>
		''' FLog is this class's own log4net logger; OptLog is a shared log that receives a shorter
		''' copy of the login details in LogLoginInfo.
		''' </summary>
		Private Shared FLog As log4net.ILog = log4net.LogManager.GetLogger(GetType(LoginForm3))
		Private Shared OptLog As log4net.ILog = OBVEVO.Common.OptimizationLog.Log

		Sub New()

			MyBase.New()

			'ВНИМАНИЕ: вызов следующей процедуры является обязательным для конструктора форм Windows Forms.
			'Не изменяйте ее в редакторе кода.
			InitializeComponent()

		End Sub

		''' <summary>
		''' When skipLicenseCheck is True, CheckLicense skips the license lookup and its
		''' registration dialogs but still requires that some manager can be activated or that a
		''' valid license exists.
		''' </summary>
		Sub New(ByVal skipLicenseCheck As Boolean)

			Me.New()

			_skipLicenseCheck = skipLicenseCheck

		End Sub

		Private _skipLicenseCheck As Boolean = False

		''' <summary>
		''' Read by LoginForm3_Closed: while True, closing this form ends the application.
		''' OpenMainForm and ShowAdminForm set it False before closing so the next form keeps
		''' running.
		''' </summary>
		Public _exitOnClose As Boolean = True

		''' <summary>
		''' WinForms ElementHost that carries the WPF login control; CreateLoginUI makes it the only
		''' control on the form.
		''' </summary>
		Private _host As System.Windows.Forms.Integration.ElementHost = New System.Windows.Forms.Integration.ElementHost()
		Private _loginUI As OBVEVO.UI.FormLoginUI

		''' <summary>
		''' Starts as None; Load fills it from PrepareStartup, and Timer1_Tick calls PrepareStartup
		''' again only if it is still None.
		''' </summary>
		Private _startupAction As StartupAction = StartupAction.None
		''' <summary>
		''' Command-line arguments passed unchanged to MainForm2; empty unless the args constructor
		''' is used.
		''' </summary>
		Private _args() As String = New String() {}

		Private _managers As ArrayList

		''' <summary>
		''' Raised from the Finally block of CheckLicense, so subscribers are told whether the
		''' license steps passed, returned early or threw; it is not raised when the license check
		''' is skipped.
		''' </summary>
		Public Event LicenseChecked As Action(Of Object, EventArgs)

		Private ReadOnly Property AsseblyName() As String
			Get
				Return "AM Assistant"
			End Get
		End Property

		''' <summary>
		''' Outside a terminal session the answer is always True. On a terminal it asks WMI for
		''' every process and counts those whose Name contains the AsseblyName text, so this process
		''' is counted too if its name matches. With TerminalCount 2, two matching processes pass
		''' and a third fails.
		''' </summary>
		Private ReadOnly Property IsCanWorkOnTerminal(ByVal manager As LicenseInfo) As Boolean
			Get
				If Not AppInfo.IsTerminal Then
					Return True
				End If

				Dim numOpenedPAU As Int32 = 0

				Dim oSearcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_Process")
				Dim Collection As Management.ManagementObjectCollection

				Collection = oSearcher.Get()

				numOpenedPAU = Collection.Cast(Of Management.ManagementObject)().Count(Function(tmpObj As Management.ManagementObject) tmpObj("Name") IsNot Nothing AndAlso tmpObj("Name").ToString().Contains(AsseblyName))

				Return numOpenedPAU <= manager.TerminalCount
			End Get
		End Property

		Public Sub New(ByVal args() As String)
			Me.New()
			_args = args
		End Sub

		''' <summary>
		''' Builds a new WPF login control and wires its events: Close closes this form, Accept runs
		''' DoLogin with login and password hash, and ShowSettings opens the admin form without
		''' maintenance. Clearing Controls leaves the host as the only child, docked to fill the
		''' form.
		''' </summary>
		Private Sub CreateLoginUI()

			_loginUI = New OBVEVO.UI.FormLoginUI()
			AddHandler _loginUI.Close, AddressOf Close
			AddHandler _loginUI.Accept, AddressOf DoLogin
			AddHandler _loginUI.ShowSettings, Sub() Me.ShowAdminForm(False)
			_host.Child = _loginUI
			_host.Dock = DockStyle.Fill

			Controls.Clear()
			Controls.Add(_host)

		End Sub

		''' <summary>
		''' Centres the form on its screen with integer division: a 1920-wide screen and a 600-wide
		''' form give Left = screen left + 660. Auto-login runs only when the action is Open and
		''' auto-login is on; a stored hash that no longer matches is wiped. Timer1 is enabled last,
		''' so its tick comes after Load finishes.
		''' </summary>
		Private Sub LoginForm3_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
			Me.Cursor = Cursors.WaitCursor
			' Must come before PrepareStartup, which fills the login control only when _loginUI
			' already exists.
			Me.CreateLoginUI()
			Dim oScreen As Screen = Screen.FromHandle(Me.Handle)
			Me.Left = oScreen.Bounds.Left + ((oScreen.Bounds.Width) - (Me.Width)) \ 2
			Me.Top = oScreen.Bounds.Top + ((oScreen.Bounds.Height) - (Me.Height)) \ 2
			_startupAction = PrepareStartup()
			If _startupAction = StartupAction.Open AndAlso Settings.Instance.AIsAutoLogin Then

				If OBVEVO.Data.BO.UserBO.IsValidLoginPassword(Settings.Instance.ALastLogin, Settings.Instance.APasswdHash) Then
					DoLogin(Settings.Instance.ALastLogin, Settings.Instance.APasswdHash)
				Else
					OBVEVO.Common.Settings.Instance.APasswdHash = String.Empty
				End If
			End If
			Timer1.Enabled = True
		End Sub

		''' <summary>
		''' Decides what the form does next, in a fixed order: database check, license, pending data
		''' move, registration status with a possible database update, then the final database
		''' status. The first failing step returns at once. Close ends the application through the
		''' timer, and RunFormAdmin hands over to the admin form. Exceptions are not caught here,
		''' but Finally still restores the cursor.
		''' </summary>
		Private Function PrepareStartup() As StartupAction
			Me.Cursor = Cursors.WaitCursor
			Try
				Dim oScreen As Screen = Screen.FromHandle(Me.Handle)
				' Both flags come from the screen width: an 800-pixel screen sets both, a
				' 1024-pixel screen only the medium one, and a 1920-pixel screen neither.
				Launcher.IsSmallScreen = (oScreen.Bounds.Width <= 800)
				Launcher.IsMediumScreen = (oScreen.Bounds.Width <= 1280)

				Call OBVEVO.Data.DB.GetStatusDB()
				' Goes to the admin form only when the database check fails and the state is not
				' UpdateNeeded.
				If Not OBVEVO.Data.DB.CheckDatabase() AndAlso WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.UpdateNeeded Then
					Return StartupAction.RunFormAdmin
				End If

				' A failed license check closes the application before any update or admin step
				' runs.
				If Not CheckLicense() Then
					Return StartupAction.Close
				End If

				If OBVEVO.ServiceAdmin.AdminState.IsMoveData Then
					Return StartupAction.RunFormAdmin
				End If
				Call WorkspaceState.InitializeLicense()

				' Each listed status tries a database update only when the database reports
				' UpdateNeeded, and the trial statuses do so only while MaxTrialDate has not
				' passed. A failed or refused update returns Close. Statuses not listed here fall
				' straight through to the final status check.
				Select Case WorkspaceState.GetStatusRegistred
					Case OBVEVO.WorkContext.StatusRegistred.IsSupported
						If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded AndAlso Not CheckUpdate() Then
							Return StartupAction.Close
						End If
					Case OBVEVO.WorkContext.StatusRegistred.PureTrial, OBVEVO.WorkContext.StatusRegistred.PureTrialExpired
						If WorkspaceState.MaxTrialDate >= DateTime.Now AndAlso WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded AndAlso Not CheckUpdate() Then
							Return StartupAction.Close
						End If
					Case OBVEVO.WorkContext.StatusRegistred.IsSupportedExpired, OBVEVO.WorkContext.StatusRegistred.NotSupported
						If WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded AndAlso Not CheckUpdate() Then
							Return StartupAction.Close
						End If
				End Select

				' Any state other than Ok, including UpdateNeeded after the update, sends the
				' user to the admin form.
				If WorkspaceState.GetStatusDB(True) <> OBVEVO.Data.DB.StatusDB.Ok Then
					Return StartupAction.RunFormAdmin
				End If

				' Reached only on the Open path, so the control is filled only when login is going
				' to be offered.
				If Not (_loginUI Is Nothing) Then
					_loginUI.LoadData()
				End If
			Finally
				Me.Cursor = Cursors.Default
			End Try
			Return StartupAction.Open
		End Function

		''' <summary>
		''' Loads the manager's debtors and fails, after showing the limit message, when they number
		''' more than maxDeptors; a limit of 0 or less means no limit. With maxDeptors 10, ten
		''' debtors pass and eleven fail.
		''' </summary>
		Private Function CheckDeptorLimit(ByVal maxDeptors As Int32, ByVal managerId As Guid) As Boolean

			Dim allDeptor As OBVEVO.Data.DeptorDS = OBVEVO.Data.BO.DeptorBO.GetByManagerId(managerId, True)

			If maxDeptors > 0 And allDeptor.Deptor.Count > maxDeptors Then
				LicenseManager3.ShowDebtorLimitReached(Me)
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Disabled first so the tick acts only once. An action already chosen by Load is reused;
		''' Open needs nothing here because the user signs in through the control.
		''' </summary>
		Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
			Timer1.Enabled = False
			If _startupAction = StartupAction.None Then
				_startupAction = PrepareStartup()
			End If
			Select Case _startupAction
				Case StartupAction.Close
					Me.Close()
				Case StartupAction.RunFormAdmin
					Me.ShowAdminForm()
			End Select

		End Sub

		''' <summary>
		''' An update is tried only for a legal update and a status other than PureTrial; otherwise
		''' the support-expired dialog is shown. Every path except a successful update opens the
		''' admin form and returns False, which PrepareStartup turns into Close.
		''' </summary>
		Private Function CheckUpdate() As Boolean
			If WorkspaceState.IsLegalUpdate And WorkspaceState.GetStatusRegistred <> OBVEVO.WorkContext.StatusRegistred.PureTrial Then
				If OBVEVO.ServiceAdmin.AdminController.DoUpdateDB(Me) Then
					Return True
				Else
					Call ShowAdminForm()
					Return False
				End If
			Else
				Dim fa As New SupportExpiredDialog
				fa.ShowDialog()
				Call ShowAdminForm()
				Return False
			End If
		End Function

		Public Function ShowRegistrationDialog() As Boolean
			Dim wa As New LicenceManagerForm
			wa.ShowDialog()
			' The result comes from LicenseManager2.IsLicensed after the dialog closes, not from
			' the dialog's own result.
			Return LicenseManager2.IsLicensed
		End Function

		''' <summary>
		''' Runs in two stages. Unless skipped, the first loads the license and offers the
		''' registration dialog when none comes back or the response has an error. It also sets up
		''' statistics and instruction links, starts diagnostics and checks the manager license.
		''' Exceptions in that stage are logged and not rethrown, so the second stage still runs.
		''' The second stage needs some manager to activate or a valid license, and gives the
		''' registration dialog one more chance before returning False.
		''' </summary>
		Public Function CheckLicense() As Boolean

			If Not (_skipLicenseCheck) Then
				Dim oLicense As GARTARO.ServerLicense.Models.license_response = New GARTARO.ServerLicense.Models.license_response()
				Try
					FLog.Debug("Start GetLicense")

					' A Nothing result leaves the registration dialog as the only way on; if the
					' product is still unlicensed afterwards, the check returns False.
					oLicense = LicenseManager3.LoadLicense(Nothing, "", "", "")
					If oLicense Is Nothing Then
						If Not ShowRegistrationDialog() Then
							Return False
						End If
					End If

					' Only a warning is logged; both configuration calls below check for a missing
					' license or unpacked part themselves.
					If oLicense Is Nothing OrElse oLicense.license_unpacked Is Nothing Then
						FLog.Warn("Код ошибки: 00FE, запись невозможна")
					End If

					ConfigureStatistics(oLicense)

					ConfigureInstructionUrl(oLicense)

					' Diagnostics go out on a separate named thread with the stored backup date as
					' argument, so the check does not wait for them. They are skipped once the
					' library flag reports them as sent, and errors while preparing them are only
					' logged.
					Try
						If Not GARTARO.ServerLicense.SLFunctions.diagnosticInfoIsSend Then
							Dim backupDateStr As String = OBVEVO.Data.BO.SystemBO.GetSystemTableValue("DATEBACKUP", Nothing)
							Dim _thread As Threading.Thread = New Threading.Thread(Sub(oo As Object)
																					   LicenseManager3.SendDiagnostics(CType(oo, String))
																				   End Sub
							) With {
								.Name = "SendDiagnosticInfo"
							}
							_thread.Start(backupDateStr)
						End If
					Catch ex As Exception
						FLog.ErrorFormat("Ошибка при сборе информации для диагностики: {0}", ex.Message)
					End Try

					' Any error in the response leads to the registration dialog; in the ProPlus
					' edition without Enterprise, a no-free-seats error also shows the manager
					' limit warning first.
					If oLicense.error IsNot Nothing Then
						If Common.g_IsProPlus AndAlso Not Common.g_IsEnterprise AndAlso oLicense.error.Contains("Нет свободных мест для АУ") Then
							Call LicenseManager3.ShowManagerLimitWarning(oLicense.error)
						End If
						If Not ShowRegistrationDialog() Then
							Return False
						End If
					End If

					' Fails when the product is licensed but the manager license is not valid;
					' Enterprise is exempt from this rule.
					If LicenseManager2.IsLicensed And Not LicenseManager3.IsManagerLicenseValid() And Not Common.g_IsEnterprise Then
						Return False
					End If

				Catch ex As Exception
					FLog.ErrorFormat("Ошибка на шаге проверки лицензии: {0}", ex.Message)
				Finally
					RaiseEvent LicenseChecked(Me, EventArgs.Empty)
				End Try
			End If

			' Also runs when the check was skipped: the dialog is shown once, and the check fails
			' only if both tests still fail after it.
			If Not LicenseManager2.ActivateAnyManager() And Not LicenseManager2.HasValidLicense() Then

				Dim wb As New LicenceManagerForm
				wb.ShowDialog()

				If Not LicenseManager2.ActivateAnyManager() And Not LicenseManager2.HasValidLicense() Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' Edition and version are always set; the token is set only when the license has an
		''' unpacked part, and otherwise the earlier token stays in place.
		''' </summary>
		Private Sub ConfigureInstructionUrl(ByVal oLicense As GARTARO.ServerLicense.Models.license_response)

			Interop.Instruction.InstructionUrlHelper.Edition = WorkspaceState.ProductEdition

			Interop.Instruction.InstructionUrlHelper.Version = Settings.Instance.PRODUCT_VERSION_FULL

			If oLicense IsNot Nothing AndAlso oLicense.license_unpacked IsNot Nothing Then
				Interop.Instruction.InstructionUrlHelper.Token = oLicense.license_unpacked.license_id
			End If
		End Sub

		'BJB_01070 конфигурация отправки статистики в Datamart
		Private Sub ConfigureStatistics(ByVal oLicense As GARTARO.ServerLicense.Models.license_response)
			' Fills the shared statistics sender: the contract number when a license exists, the
			' token when it has an unpacked part, and the link from settings in every case.
			Dim oDMStatisticSender As Interop.Datamart.DMStatisticSender = Interop.Datamart.DMStatisticSender.Instance

			If oLicense IsNot Nothing Then
				oDMStatisticSender.ContractNumber = oLicense.contract_number

				If oLicense.license_unpacked IsNot Nothing Then
					oDMStatisticSender.Token = oLicense.license_unpacked.license_id
				End If
			End If

			oDMStatisticSender.RamsUrl = Settings.Instance.RamsLink
		End Sub

		''' <summary>
		''' Serves both auto-login and the control's Accept event. Each rejection shows a warning
		''' and returns with the form still open, and setting DialogResult to None keeps a modally
		''' shown form open. Only a full pass reaches the maintenance check and OpenMainForm. Any
		''' exception in the main block is reported and also stops the login.
		''' </summary>
		Private Sub DoLogin(ByVal login As String, ByVal passwordHash As String)
			Try
				' The hash is stored before any check runs, so with auto-login on, a hash that is
				' later rejected is saved as well.
				If Settings.Instance.AIsAutoLogin Then
					Settings.Instance.APasswdHash = passwordHash
				End If

				If Not IsDatabaseConnected() Then
					OBVEVO.Common.Alert.Warning(Me, "Нет подключения к базе данных.")
					Return
				End If
				If (String.IsNullOrEmpty(login)) OrElse (String.IsNullOrEmpty(passwordHash)) Then
					OBVEVO.Common.Alert.Warning(Me, "Введите логин и пароль.")
					Return
				End If

				Dim ds As OBVEVO.Data.UserDS = OBVEVO.Data.BO.UserBO.GetByLogin(login)

				' An unknown login and a wrong password give the same message.
				If ds.User.Rows.Count = 0 Then
					OBVEVO.Common.Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
					DialogResult = DialogResult.None
					Return
				End If

				Dim ma As OBVEVO.Data.UserDS.UserRow = ds.User(0)

				Dim pwdHash As String = ma.password

				' The hash from the control is compared as a plain string with the stored column;
				' only a wrong password returns focus to the password box.
				If (passwordHash <> pwdHash) Then
					OBVEVO.Common.Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
					DialogResult = DialogResult.None
					_loginUI.SelectPassword()
					Return
				End If

				' ProPlus marks the database as Enterprise and signs in under the first manager
				' from the license list. Other editions look up the user's own manager by name in
				' the license, then apply the debtor and Enterprise checks.
				Select Case Common.g_IsProPlus
					Case True
						Call OBVEVO.Data.BO.SystemBO.SetSystemTableValue("ISENTERPRISE", "TRUE")
						Dim numOfManager As ArrayList = LicenseManager2.ListManagers(True)
						If numOfManager.Count > 0 Then
							Launcher.Host = CType(numOfManager(0), LicenseInfo)
							If IsRegistrationValid(Launcher.Host) = False Then Return
						Else
							OBVEVO.Common.Alert.Warning(Me, "Управляющий не найден в базе данных")
							DialogResult = DialogResult.None
							Return
						End If
					Case False
						Dim ob As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(ma.manager_id)
						If ob.Manager.Count > 0 Then
							Try
								Dim ms As OBVEVO.Data.ManagerDS.ManagerRow = ob.Manager(0)
								Launcher.Host = LicenseManager2.GetManagerLicense(ms.lastname, ms.middlename, ms.firstname)
								If IsRegistrationValid(Launcher.Host) = False Then Return
							Catch e1 As RecordNotFoundException
								FLog.Error("Error", e1)
								If Not LicenseManager2.IsLicensed Then
									OBVEVO.Common.Alert.Warning(Me, "Данные об управляющем отсутствуют в ключе регистрации на этом компьютере." & vbCrLf & "Создайте запрос в Сервисный центр!")
								Else
									OBVEVO.Common.Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
								End If
								DialogResult = DialogResult.None
								Return
							End Try
						Else
							OBVEVO.Common.Alert.Warning(Me, "Управляющий не найден в базе данных")
							DialogResult = DialogResult.None
							Return
						End If

						' The debtor checks run only when the license sets a limit above 0.
						If Launcher.Host.MaxDebtors > 0 Then
							If Not (CheckDeptorLimit(Launcher.Host.MaxDebtors, ob.Manager(0).manager_id)) Then
								DialogResult = DialogResult.None
								Return
							End If

							Dim journalText As System.Text.StringBuilder = New System.Text.StringBuilder()
							' Missing debtor information on the manager row stops the login
							' outright.
							If OBVEVO.Data.BO.ManagerBO.IsDeptorInfoEmpty(ob.Manager(0)) Then
								journalText.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
								journalText.Append(vbCrLf)
								journalText.Append("Данные о предприятиях отсутствуют в ключе регистрации на этом компьютере.")
								journalText.Append(vbCrLf)
								journalText.Append("Обратитесь в сервисный центр для решения проблемы (код ошибки OxL)!")

								OBVEVO.Common.Alert.Warning(Me, journalText.ToString())
								DialogResult = DialogResult.None
								Return
							End If

							Dim _hasNotInfoAboutDeptorBO As Boolean = OBVEVO.Data.BO.ManagerBO.IsDeptorInfoCorrect(ma.manager_id)
							Dim _hasNotInfoAboutPaymentBO As Boolean = OBVEVO.Data.BO.ManagerBO.IsDeptorInfoCorrect(ma.manager_id)
							Dim _hasNotInfoAboutExecInstructionBO As Boolean = OBVEVO.Data.BO.ManagerBO.IsDeptorInfoCorrect(ma.manager_id)

							' When all three checks return False, the user sees a correction
							' journal and can either let the debtors be restored to it or cancel
							' the login.
							If Not _hasNotInfoAboutDeptorBO AndAlso Not _hasNotInfoAboutPaymentBO AndAlso Not _hasNotInfoAboutExecInstructionBO Then

								journalText.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
								journalText.Append(vbCrLf)
								journalText.Append(vbCrLf)
								journalText.Append("При продолжении работы база данных будет ПРИВЕДЕНА АВТОМАТИЧЕСКИ в исходное состояние:")
								journalText.Append(vbCrLf)
								journalText.Append(vbCrLf)
								Dim correctionJournal As OBVEVO.Data.BO.CorrectionInfo = OBVEVO.Data.BO.ManagerBO.MakeCorrectionJournal(ma.manager_id)
								correctionJournal.FormatJournal(journalText)
								journalText.Append(vbCrLf)
								journalText.Append("Либо обратитесь в сервисный центр для решения проблемы.")
								journalText.Append(vbCrLf)
								journalText.Append(vbCrLf)
								journalText.Append("Продолжить работу?")
								If OBVEVO.Common.Alert.YesNo(Me, journalText.ToString()) Then
									FLog.Info(journalText.ToString())
									Me.Cursor = Cursors.WaitCursor
									OBVEVO.Data.BO.DeptorBO.RestoreDeptors(ma.manager_id, correctionJournal)
									Me.Cursor = Cursors.Default
								Else
									DialogResult = DialogResult.None
									Return
								End If
							End If
						End If

						' Comes last for non-ProPlus editions: a database marked Enterprise must
						' be reset, and the user may decline.
						If ConfirmEnterpriseReset() = False Then
							Return
						End If

				End Select

				' A terminal limit failure ends the whole application rather than returning to the
				' form; a TerminalCount of 0 gets its own message.
				If Not (Me.IsCanWorkOnTerminal(Launcher.Host)) Then

					If Launcher.Host.TerminalCount = 0 Then
						OBVEVO.Common.Alert.Warning(Nothing, "Условия регистрации при работе LORDATEC на терминальных серверах изменились, для получения нового ключа обратитесь в службу технической поддержки." & vbCrLf & "Приложение будет закрыто.")
					Else
						OBVEVO.Common.Alert.Warning(Nothing, "Количество запущенных копий LORDATEC превысило допустимое лицензией значение." & vbCrLf & "Приложение будет закрыто.")
					End If
					Application.Exit()
					Return
				End If

				' From here the session state is filled: the user and its permissions, the manager
				' id (Guid.Empty for ProPlus), the login as cached title, and the access level,
				' which defaults to 0.
				WorkspaceState.CurrentUser = New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection).GetUserById(ma.user_id)
				OBVEVO.Data.AccessInspector.Initialise(WorkspaceState.CurrentUser)

				If Common.g_IsProPlus Then
					WorkspaceState.CurrentManagerId = Guid.Empty
				Else
					WorkspaceState.CurrentManagerId = OBVEVO.Data.DBCommon.GuidDBValue(ma, "manager_id")
				End If
				WorkspaceState.CachedTitle = OBVEVO.Data.DBCommon.StringDBValue(ma, "login")

				WorkspaceState.AccessLevel = OBVEVO.Data.DBCommon.IntDBValue(ma, "accesslevel", 0)
			Catch ex2 As Exception
				Cursor = Cursors.Default
				If Not IsDatabaseConnected() Then
					OBVEVO.Common.Alert.Warning(Me, "Нет подключения к базе данных.")
					Return
				Else
					OBVEVO.Common.Alert.ShowErrorBox(ex2)
					DialogResult = DialogResult.None
					Return
				End If
			End Try

			' Maintenance can replace the main form only when the do-not-optimize app setting is
			' absent and the database is Ok and MS Access. The maintenance check must also not be
			' ignored in settings, and CanRunMaintenance must pass. On a non-replica database the
			' next date is recalculated first; a date of today or earlier opens the admin form in
			' maintenance mode instead.
			If Configuration.ConfigurationManager.AppSettings("do-not-optimize-db-on-start") Is Nothing AndAlso
				WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.Ok AndAlso
				OBVEVO.Data.DB.GConnectionType = OBVEVO.Data.DB.DBConnectionType.MSAccess AndAlso
				Not Settings.Instance.IgnoreMaintenanceCheck AndAlso
				CanRunMaintenance() Then

				Dim mbo As GARTARO.Data.CS.Maintenance.BO.MaintenanceBO = New GARTARO.Data.CS.Maintenance.BO.MaintenanceBO(OBVEVO.Data.DB.g_Connection)
				If Not mbo.IsReplicaBase() Then
					mbo.RecalculateNextMaintenanceDate()
					If Settings.Instance.NextMaintenanceRunDate <= DateTime.Now.Date Then  ' Запуск процедуры обновления статистики и обслуживание

						Call ShowAdminForm(True)
						Return
					End If
				End If
			End If

			' Запуск главного окна
			OpenMainForm()

		End Sub

		''' <summary>
		''' True only for a current full license: a Host is set, and it is not support-expired,
		''' trial or expired.
		''' </summary>
		Private Function CanRunMaintenance() As Boolean

			If Launcher.Host IsNot Nothing AndAlso Not Launcher.Host.IsSupportExpired AndAlso Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsExpired Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Ok, NewDatabase and UpdateNeeded all count as connected; any other status counts as no
		''' connection.
		''' </summary>
		Private Function IsDatabaseConnected() As Boolean
			Dim paradoxDBState As OBVEVO.Data.DB.StatusDB = WorkspaceState.GetStatusDB(True)

			Return (paradoxDBState = OBVEVO.Data.DB.StatusDB.Ok) OrElse
				 (paradoxDBState = OBVEVO.Data.DB.StatusDB.NewDatabase) OrElse
				 (paradoxDBState = OBVEVO.Data.DB.StatusDB.UpdateNeeded)
		End Function

		''' <summary>
		''' Saves the login and manager for the next start, logs the session, shows MainForm2 and
		''' makes it the application context's main form. _exitOnClose is cleared before Close so
		''' the Closed handler does not end the application. The update check then runs on a
		''' thread-pool thread, and sending of license status starts.
		''' </summary>
		Private Sub OpenMainForm()
			Settings.Instance.ALastLogin = WorkspaceState.CachedTitle
			Settings.Instance.ALastManager = WorkspaceState.CurrentManagerId
			Me.Cursor = Cursors.WaitCursor

			_loginUI.HideLogin()
			Me.LogLoginInfo()
			Dim _form As MainForm2 = New MainForm2(_args)
			GAppContext.Instance.MainForm = _form
			_form.Show()

			_exitOnClose = False
			Application.DoEvents()

			Close()

			Dim updater As UpdateManager = UpdateManager.GetInstance()
			Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(Sub(state As Object)
																				  updater.CheckForUpdate()
																			  End Sub
			))

			LicenseManager3.StartSendingLicenseStatus()
		End Sub

		''' <summary>
		''' Writes a session block to FLog and a shorter copy to OptLog. The manager and
		''' registration lines appear only when a manager row exists for CurrentManagerId.
		''' </summary>
		Private Sub LogLoginInfo()
			FLog.Info("")
			FLog.Info("Login into the program")
			OptLog.Info("Login into the program")
			FLog.InfoFormat("UserName: {0}", WorkspaceState.CachedTitle)
			OptLog.InfoFormat("UserName: {0}", WorkspaceState.CachedTitle)

			Dim ob As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)
			If ob.Manager.Count > 0 Then
				Dim ms As OBVEVO.Data.ManagerDS.ManagerRow = ob.Manager(0)
				FLog.InfoFormat("Manager: {0} {1} {2}", ms.lastname, ms.firstname, ms.middlename)
				FLog.InfoFormat("RegisterInfo: {0} / {1} ", Launcher.Host.ContractNumber, Launcher.Host.ElrolorNumber)
				OptLog.InfoFormat("Manager: {0} {1} {2}", ms.lastname, ms.firstname, ms.middlename)
				OptLog.InfoFormat("RegisterInfo: {0} / {1} ", Launcher.Host.ContractNumber, Launcher.Host.ElrolorNumber)
			End If

			FLog.InfoFormat("Version: {0}", Settings.Instance.PRODUCT_VERSION_FULL)
			Dim dbstr As String = String.Empty
			' The label reads PostgreSQL only for the setting value PG and MS Access for any other
			' value, while the path lines below follow the live connection type.
			If Settings.Instance.DBConnectionType = "PG" Then
				dbstr = "PostgreSQL"
			Else
				dbstr = "MS Access"
			End If

			FLog.InfoFormat("DBType: {0}", dbstr)

			If OBVEVO.Data.DB.GetConnectionType(OBVEVO.Data.DB.g_Connection) = OBVEVO.Data.DB.DBConnectionType.MSAccess Then
				FLog.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
				FLog.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
			Else
				FLog.InfoFormat("DB: Postgres\{0}:{1}\{2}", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
				FLog.InfoFormat("DB User: {0}", Settings.Instance.PGDBUser)
			End If
			OptLog.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
			OptLog.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)

			FLog.InfoFormat("XsltTemplate: {0}", Settings.Instance.AXsltTemplateRoot)
			FLog.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)
			OptLog.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)

			FLog.InfoFormat("TempFolder: {0}", Settings.Instance.TempFolder)
			FLog.Info("")
		End Sub

		''' <summary>
		''' An expired license shows the expired-license dialog and fails. A trial fails with a date
		''' warning when either the trial-expired test or the date-valid test returns False. Any
		''' other license passes.
		''' </summary>
		Friend Function IsRegistrationValid(ByVal colMan As LicenseInfo) As Boolean
			If colMan.IsExpired Then
				Dim eArbitrationAgree As ExpiredLicenseForm
				eArbitrationAgree = New ExpiredLicenseForm(colMan)
				eArbitrationAgree.ShowDialog(Me)
				Return False
			ElseIf colMan.IsTrial Then
				If (Not LicenseManager2.IsTrialExpired()) Or (Not LicenseManager3.IsLicenseDateValid()) Then

					OBVEVO.Common.Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
					Return False
				End If
			End If
			Return True
		End Function

		Private Function ConfirmEnterpriseReset() As Boolean
			' Passes at once unless the ISENTERPRISE system value reads TRUE in any letter case.
			' Otherwise the user must agree to losing the access-control data. On agreement the
			' flag is set to False, and the login goes on even if that write fails, after a log
			' entry and a warning.
			If OBVEVO.Data.BO.SystemBO.GetSystemTableValue("ISENTERPRISE", Nothing).ToUpper <> "TRUE" Then
				Return True
			ElseIf OBVEVO.Common.Alert.YesNo(Me, "Вы пытаетесь подключиться к базе данных, использованной в редакции программы «Управляющая компания / Профессионал+»." & vbCrLf & "В базе данных имеются сведения о разграничении доступа! " & vbCrLf & "ВНИМАНИЕ! При продолжении работы, все сведения о разграничении доступа будут удалены! Продолжить работу?") Then
				Try
					OBVEVO.Data.BO.SystemBO.SetSystemTableValue("ISENTERPRISE", "False")
				Catch ex2 As Exception
					FLog.Error(ex2)
					Alert.Warning(Me, "Произошла ошибка при удалении разграничений доступа. Связи не удалены")
				End Try
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Disposes the form, then ends the application unless a hand-over to another form cleared
		''' _exitOnClose.
		''' </summary>
		Private Sub LoginForm3_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
			Me.Dispose()
			If _exitOnClose Then
				Application.Exit()
			End If
		End Sub

		''' <summary>
		''' Opens the admin form non-modally, optionally straight into maintenance, makes it the
		''' context's main form, and closes this form without ending the application.
		''' </summary>
		Private Sub ShowAdminForm(Optional ByVal StartMaintenanceForm As Boolean = False)
			Me.Cursor = Cursors.WaitCursor
			Dim frms As AdminForm = New AdminForm()
			frms.StartMaintenanceForm = StartMaintenanceForm
			frms.Show()
			GAppContext.Instance.MainForm = frms
			_exitOnClose = False
			Me.Cursor = Cursors.Default
			Me.Close()

		End Sub

		''' <summary>
		''' What the form does after startup: None means not decided yet, Open offers login, Close
		''' ends the application, and RunFormAdmin hands over to the admin form.
		''' </summary>
		Private Enum StartupAction As Integer
			None = 0
			Open = 1
			Close = 2
			RunFormAdmin = 3
		End Enum
	End Class
End Namespace
