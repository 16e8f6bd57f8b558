' Hosts an embedded web page where the user sets up background data exchange, and exposes this
' COM-visible object to that page's script as its external bridge. Page calls arrive through the
' IExternalDataExchange methods. They read and write per-procedure exchange flags, per-user
' settings, offer acceptance, scheduler options and account credentials, and return results mostly
' as JSON strings. State changes of the shared BackgroundDataExchanger are pushed back into the
' page by script calls. StartTransferData closes this form, builds a DataTransferSettings from
' stored settings and the procedure list, and shows the transfer dialog. Account registration and
' the folder picker run through BackgroundWorker instances whose results return to the caller or
' the page.
Imports System.ComponentModel
Imports System.IO
Imports System.Web.Script.Serialization
Imports AMA.Galtenor.AccountRegistration
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.CaseBook
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DB
Imports OBVEVO.Model.DataExchange
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.ActionLog
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange
Imports OBVEVO.WebForms.Model

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Public Class DataExchangeForm
	Inherits WebBrowserFormBase
	Implements IExternalDataExchange


#Region "Declarations"
	''' <summary>
	''' Shared logger. It records failures that the bridge methods swallow instead of passing back
	''' to the page.
	''' </summary>
	Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(DataExchangeForm))


	''' <summary>
	''' Passed to the constructor and stored, but no member below reads it.
	''' </summary>
	Private ReadOnly _contextId As Guid
	''' <summary>
	''' Cached user settings. Set by the constructor and replaced by SaveDataExchangeUserOptions. It
	''' is Nothing when the current user has no stored row.
	''' </summary>
	Private _settings As UserDataExchangeSettings
	''' <summary>
	''' Google Calendar client bound to the current user. LoadSettings needs it to check
	''' authorization, so it must exist before settings are loaded.
	''' </summary>
	Private _googleCalendar As GoogleCalendarAPI.GoogleCalendarClient
	''' <summary>
	''' Category and action labels sent with the analytics event when a calendar is attached.
	''' </summary>
	Private Const GoogleCalendarCategory As String = "Google Календарь"
	Private Const AttachToGoogleCalendarLabel As String = "Привязать к Google Календарю"
	Private Const DetachFromGoogleCalendarLabel As String = "Отвязать от Google Календаря"
	''' <summary>
	''' Declared but not read below. The registration flow drives the shared Progress window through
	''' its static members instead.
	''' </summary>
	Private _progress As Progress
	''' <summary>
	''' Worker for the current account registration. The AccountCreated, AccountConfirmed and
	''' AccountRegisterStatusChecked handlers report progress through this field, so it must be
	''' assigned before the worker starts.
	''' </summary>
	Private _bgWorker As BackgroundWorker
	''' <summary>
	''' Result written by DoRegisterAccount on the worker thread. GalteNorAccountRegister reads it
	''' only after the worker is no longer busy.
	''' </summary>
	Private _galtenorRegisterResult As RegisterResult


#End Region

#Region "Properties"
	''' <summary>
	''' Workspace state of the main controller. The account methods use its ManProcId to find the
	''' manager of the open procedure.
	''' </summary>
	Private ReadOnly Property AMAState As WorkspaceState
		Get
			' CType throws if the controller does not implement MainController.
			Return CType(AMABaseController.Instance, MainController).AMAState
		End Get
	End Property
#End Region

#Region "Constructor"
	''' <summary>
	''' Builds the bridge for one context and loads the user's exchange settings. It subscribes to
	''' the shared exchanger's start and finish events so the page can show transfer progress.
	''' </summary>
	Public Sub New(ByVal contextId As Guid)
		InitializeComponent()
		' Sets DPI-based scaling with a 120 DPI design baseline, so the form scales with the
		' system DPI.
		Me.AutoScaleDimensions = New SizeF(120.0F, 120.0F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

		_contextId = contextId
		' Created before LoadSettings runs, because LoadSettings calls IsAuthorized on this client
		' to clear the calendar sync flag.
		_googleCalendar = New GoogleCalendarAPI.GoogleCalendarClient(WorkspaceState.CurrentUser.Id)
		_settings = LoadSettings()

		AddHandler Load, AddressOf OnFormLoad
		' BackgroundDataExchanger is a shared instance that outlives the form. These subscriptions
		' are undone in DataExchangeForm_FormClosing.
		AddHandler BackgroundDataExchanger.Instance.DataExchangeStarted, AddressOf DataExchangeStarted
		AddHandler BackgroundDataExchanger.Instance.DataExchangeFinished, AddressOf DataExchangeFinished
		AddHandler FormClosing, AddressOf DataExchangeForm_FormClosing
	End Sub
#End Region


#Region "Form events"
	''' <summary>
	''' Tells the page script that a transfer is running, by passing the state name
	''' "dataTransferProcessing" and the string "true".
	''' </summary>
	Private Sub DataExchangeStarted()
		WebBrowser.InvokeScript("window.externalObj.changeState", "dataTransferProcessing", "true")
	End Sub

	Private Sub DataExchangeFinished()
		WebBrowser.InvokeScript("window.externalObj.changeState", "dataTransferProcessing", "false")
	End Sub

	''' <summary>
	''' Detaches from the shared exchanger so that its later events do not call script on a closed
	''' form's browser. It also removes itself, so the cleanup runs once.
	''' </summary>
	Private Sub DataExchangeForm_FormClosing(ByVal sender As Object, ByVal e As EventArgs)
		RemoveHandler BackgroundDataExchanger.Instance.DataExchangeStarted, AddressOf DataExchangeStarted
		RemoveHandler BackgroundDataExchanger.Instance.DataExchangeFinished, AddressOf DataExchangeFinished
		RemoveHandler FormClosing, AddressOf DataExchangeForm_FormClosing
	End Sub


	''' <summary>
	''' Lets the page ask, on load, whether a transfer is already running. It returns the text
	''' "true" or "false" to match the strings used by changeState.
	''' </summary>
	Public Function IsDataTransferWorking() As String Implements IExternalDataExchange.IsDataTransferWorking
		Return IIf(BackgroundDataExchanger.Instance.IsDataExchangeProcessing, "true", "false")
	End Function

	''' <summary>
	''' Navigates to the local HTML page that carries the settings UI, then attaches the input
	''' context menu and reports the screen view by the form's title.
	''' </summary>
	Public Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)
		WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
		SetContextMenuItemForInputElement()
		SendScreenToGoogleAnalitycs(Text)
	End Sub

	''' <summary>
	''' Identifier of this form used by the base browser form.
	''' </summary>
	Public Overrides Function GetFormName() As String
		Return "dataExchange"
	End Function

	Public Overrides Sub CloseForm()
		Me.Close()
	End Sub
#End Region

#Region "IExternalDataExchange"
	''' <summary>
	''' Returns JSON to the page. A ResultHolder with True means success. A ResultOrError with False
	''' and the exception text is returned when OpenUrl throws. OpenUrl handles a failed shell
	''' launch itself, so only a failing fallback reaches the catch.
	''' </summary>
	Public Function OpenSite(ByVal supportLink As String) As String Implements IExternalDataExchange.OpenSite
		Dim jsonSerializer = New JavaScriptSerializer()
		Dim exceptionMessage As String = String.Empty
		Try
			OpenUrl(supportLink)
		Catch ex As Exception
			exceptionMessage = ex.Message
		End Try

		If String.IsNullOrEmpty(exceptionMessage) Then
			Return jsonSerializer.Serialize(New App.Interop.ResultHolder(Of [Boolean])(True))
		End If
		Return jsonSerializer.Serialize(New App.Messaging.ResultOrError(Of [Boolean], String)(False, exceptionMessage))
	End Function


	''' <summary>
	''' The page passes a knowledge-base article id as text. Anything that does not parse as an
	''' Integer is logged and ignored, and any other failure is logged instead of thrown to the
	''' script.
	''' </summary>
	Public Sub OpenSupportLink(ByVal supportLink As String) Implements IExternalDataExchange.OpenSupportLink
		Try
			Dim articleId As Integer = 0
			If Integer.TryParse(supportLink, articleId) Then
				Dim url As String = InstructionUrlHelper.GetUrl(articleId)


				OpenSite(url)
			Else
				_log.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", supportLink)
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
		End Try
	End Sub


	''' <summary>
	''' Reloads license data first so the check sees the current support end date. Only dates are
	''' compared, so support that ends today still counts as active.
	''' </summary>
	Public Function GetSupportIsActive() As Boolean Implements IExternalDataExchange.GetSupportIsActive
		WorkspaceState.InitializeLicense()
		Return WorkspaceState.MaxSupportDate.Date >= DateTime.Now.Date
	End Function

	Public Function GetIsTrial() As Boolean Implements IExternalDataExchange.GetIsTrial
		Return Launcher.Host.IsTrial
	End Function

	''' <summary>
	''' Opens the vendor site, refreshes license data and reloads the page. Reloading lets the page
	''' re-query support status after an activation. The context menu is attached again because
	''' navigation replaces the document.
	''' </summary>
	Public Sub ShowActivateSupportForm() Implements IExternalDataExchange.ShowActivateSupportForm
		LicenseManager.OpenDordadorSite()
		WorkspaceState.InitializeLicense()
		WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
		SetContextMenuItemForInputElement()
	End Sub

	''' <summary>
	''' Opens the default mail client through a mailto: URI addressed to the configured support
	''' address.
	''' </summary>
	Public Sub MailToSupport() Implements IExternalDataExchange.MailToSupport
		Process.Start("mailto:" + OBVEVO.Common.Settings.Instance.SupportEmail)
	End Sub

	Public Sub CloseDataExchangeForm() Implements IExternalDataExchange.CloseDataExchangeForm
		Me.Close()
	End Sub


	''' <summary>
	''' Returns the procedures visible to the current manager as a JSON array of nested tuples.
	''' </summary>
	Public Function GetProceduresList() As String Implements IExternalDataExchange.GetProceduresList
		Dim procedures = LoadProcedureList()
		Dim jSerializer = New JavaScriptSerializer()
		' Raises the serializer's length limit above its default so long procedure lists can still
		' be serialized. Output beyond 8388608 characters makes Serialize throw.
		jSerializer.MaxJsonLength = 8388608

		Return jSerializer.Serialize(procedures.[Select](Function(cp) cp.ToTuple()).ToArray())
	End Function


	''' <summary>
	''' Expects a JSON array of objects, each with a "ManProcId" and the keys read by
	''' ChangeManProcDataExchange. Every ManProcId must belong to the current manager's procedure
	''' list, or no row is found for it. All changes go into one dataset and are saved by a single
	''' update at the end, so a failing item stops the loop before anything is saved.
	''' </summary>
	Public Sub SaveAllDataExchangeProcedures(ByVal json As String) Implements IExternalDataExchange.SaveAllDataExchangeProcedures

		Dim items = CType(New JavaScriptSerializer().DeserializeObject(json), Object())

		Dim procedureList = DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId)

		For Each entry As Object In items
			Dim item = CType(entry, Dictionary(Of String, Object))
			Dim manProcId = New Guid(item("ManProcId").ToString())
			Dim row = procedureList.DataExchange.FirstOrDefault(Function(x) x.manproc_id = manProcId)

			ChangeManProcDataExchange(row, item)
		Next

		DataExchangeBO.UpdateManagerProcedure(procedureList)
	End Sub


	''' <summary>
	''' Saves one procedure. Empty input, a missing "ManProcId" key, or an id with no data-exchange
	''' row is ignored without error.
	''' </summary>
	Public Sub SaveDataExchangeProcedure(ByVal json As String) Implements IExternalDataExchange.SaveDataExchangeProcedure
		If String.IsNullOrEmpty(json) Then
			Return
		End If
		Dim dJson As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(json)
		If dJson.ContainsKey("ManProcId") Then
			Dim procedureData = DataExchangeBO.GetByManprocId(New Guid(dJson("ManProcId").ToString()))
			If procedureData.DataExchange.Count > 0 Then
				Dim row = procedureData.DataExchange(0)

				ChangeManProcDataExchange(row, dJson)
				DataExchangeBO.UpdateManagerProcedure(procedureData)
			End If
		End If
	End Sub


	''' <summary>
	''' The item must hold a "DatamartDataExchange" object with "Registry", "Report", "KM" and "RTT"
	''' keys, plus "GalteNorDataExchange", "OutcomeSourceType" and "SendKmForBidding". A missing
	''' key throws. Values go through ToString, so both booleans and "true"/"false" strings are
	''' accepted.
	''' </summary>
	Private Sub ChangeManProcDataExchange(ByVal row As DataExchangeDS.DataExchangeRow, ByVal item As Dictionary(Of String, Object))
		row.is_use_data_mart = CBool(item("DatamartDataExchange")("Registry").ToString())
		row.is_use_data_mart_report = CBool(item("DatamartDataExchange")("Report").ToString())
		row.is_use_data_mart_km = CBool(item("DatamartDataExchange")("KM").ToString())
		row.is_use_data_mart_rtt = CBool(item("DatamartDataExchange")("RTT").ToString())

		' "GalteNorDataExchange" sets the access flag. "OutcomeSourceType" must be an integer
		' string, and GetCheckboxDataExchangeProceedures later treats the value 1 as debtor-paid.
		row.is_use_access_available = CBool(item("GalteNorDataExchange").ToString())
		row.outcome_source_type = CInt(item("OutcomeSourceType").ToString())
		row.send_km_for_bidding = CBool(CBool(item("SendKmForBidding")).ToString())
	End Sub


	''' <summary>
	''' Replaces the cached settings with the page's data, forces court-document saving and
	''' court-date fetching on, and stores the serialized form in the user record. The shared
	''' exchanger then reloads settings so background runs use the new values.
	''' </summary>
	Public Sub SaveDataExchangeUserOptions(ByVal data As String) Implements IExternalDataExchange.SaveDataExchangeUserOptions
		Dim userId = WorkspaceState.CurrentUser.Id
		_settings = DataExchangeSettingsSerializer.DeserializeSettings(data)
		_settings.SaveCourtDocs = True
		_settings.GetCourtDates = True

		Dim serializedSettings = DataExchangeSettingsSerializer.SerializeSettings(_settings)
		UserBO.UpdateUserDataExchangeOptions(userId, serializedSettings)
		BackgroundDataExchanger.Instance.LoadUserSettings()
	End Sub

	''' <summary>
	''' Reads the settings fresh from the database rather than from _settings. It returns an empty
	''' string when the user row is missing, so the page must handle that case.
	''' </summary>
	Public Function GetDataExchangeUserOptions() As String Implements IExternalDataExchange.GetDataExchangeUserOptions
		Dim mh = LoadSettings()
		If mh IsNot Nothing Then
			Dim jSerializer As New JavaScriptSerializer()
			Dim dk As String = jSerializer.Serialize(mh)
			Return dk
		Else
			Return String.Empty
		End If
	End Function

	''' <summary>
	''' Deserializes the user's stored settings, with a missing value passed in as an empty string.
	''' The result is then adjusted: calendar sync is cleared unless the Google client is
	''' authorized, and court dates and court documents are always switched on. It returns Nothing
	''' when no user row exists.
	''' </summary>
	Private Function LoadSettings() As UserDataExchangeSettings
		Dim userData = UserBO.GetById(WorkspaceState.CurrentUser.Id)
		If userData.User.Count <= 0 Then
			Return Nothing
		End If
		Dim user = userData.User(0)
		Dim settings As String = ""
		If Not userData.User(0).Isdata_exchange_settingsNull() Then
			settings = userData.User(0).data_exchange_settings
		End If
		Dim userSettings As UserDataExchangeSettings = DataExchangeSettingsSerializer.DeserializeSettings(settings)
		If Not _googleCalendar.IsAuthorized() Then
			userSettings.SendCourtDatesToGoogleCalendar = False
		End If
		userSettings.GetCourtDates = True
		userSettings.SaveCourtDocs = True
		Return userSettings
	End Function


	''' <summary>
	''' Builds the update-log list for the page. Null columns become empty strings or
	''' DateTime.MinValue, and relative file paths are joined to the log directory.
	''' </summary>
	Public Function GetDataExchangeLogs() As String Implements IExternalDataExchange.GetDataExchangeLogs
		Dim entries As New List(Of DataExchangeLogEntry)
		Dim logData As DataExchangeLogDS = DataExchangeLogBO.GetAll()
		Dim logDirPath = FileStorageBO.GetDataTransferLogsPath()
		For Each logRow As DataExchangeLogDS.DataExchangeLogRow In logData.DataExchangeLog
			Dim logInfo As New DataExchangeLogEntry()
			Dim username As String = String.Empty
			Dim filepath As String = String.Empty
			Dim description As String = String.Empty
			Dim startDate As DateTime = DateTime.MinValue
			Dim finishDate As DateTime = DateTime.MinValue

			If Not logRow.IsfilepathNull() Then
				filepath = logRow.filepath
				If Not String.IsNullOrEmpty(filepath) AndAlso Not System.IO.Path.IsPathRooted(filepath) Then
					' Дополняем путь к файлу, если он не абсолютный. Такое может быть после перезагрузки из архива.
					filepath = System.IO.Path.Combine(logDirPath, filepath)
				End If
			End If
			If Not logRow.IsdescriptionNull() Then
				description = logRow.description
			End If
			' Здесь не использована функция, т.к. передаются два разных значения: отформатированная дата и объект с датой.
			' Записи в ЖО упорядочиваются по текстовому представлению даты начала операции.
			If Not logRow.Is_usernameNull() Then
				username = logRow._username
			End If
			If Not logRow.Isstart_dateNull() Then
				startDate = logRow.start_date
			End If
			If Not logRow.Isfinish_dateNull() Then
				finishDate = logRow.finish_date
			End If

			logInfo.Description = description
			logInfo.Filepath = filepath
			logInfo.IsStartedByTimer = logRow.is_started_by_timer
			' The backslash escapes "/", so the separator is a literal slash whatever the
			' culture's date separator. For example, 5 March 2024 14:07:09 becomes "2024/03/05
			' 14:07:09". A null date gives "".
			logInfo.StartDate = IIf(logRow.Isstart_dateNull(), "", startDate.ToString("yyyy\/MM\/dd HH:mm:ss"))
			logInfo.FinishDate = IIf(logRow.Isfinish_dateNull(), "", finishDate.ToString("yyyy\/MM\/dd HH:mm:ss"))
			logInfo.Username = username
			entries.Add(logInfo)
		Next

		' The fixed-width, year-first text sorts in the same order as the dates it encodes.
		' "2024/03/05 ..." comes before "2024/02/28 ..." in descending order, and entries with an
		' empty start date sort last.
		entries = entries.OrderByDescending(Function(x) x.StartDate).ToList()

		Dim jSerializer = New JavaScriptSerializer()
		Dim json As String = jSerializer.Serialize(entries)
		Return json
	End Function

	''' <summary>
	''' Opens only files that exist and whose extension is exactly ".txt". Both checks show a
	''' warning instead of throwing. Process.Start then opens the file with the shell's associated
	''' program.
	''' </summary>
	Public Sub OpenFile(ByVal filepath As String) Implements IExternalDataExchange.OpenFile
		If Not (File.Exists(filepath)) Then
			Alert.Warning(Nothing, "Файл журнала обновления не найден")
		Else
			If Path.GetExtension(filepath) <> ".txt" Then
				Alert.Warning(Nothing, "Искомый файл не является файлом журнала обновления")
				Return
			End If
			Process.Start(filepath)
		End If
	End Sub

	Public Function CheckGoogleCalendarAttach() As Boolean Implements IExternalDataExchange.CheckGoogleCalendarAttach
		Return _googleCalendar.IsAuthorized()
	End Function

	''' <summary>
	''' Starts the Google Calendar login. Analytics and the statistics event are sent only after a
	''' successful login, and their failures are logged without affecting the login result.
	''' </summary>
	Public Sub AttachToGoogleCalendar() Implements IExternalDataExchange.AttachToGoogleCalendar
		If _googleCalendar.Login() Then
			Try
				Dim analytics As New GoogleAnalytics()
				Dim gaAction As String = "Click"
				analytics.SendAction(GoogleCalendarCategory, gaAction, AttachToGoogleCalendarLabel)

				'Отправка статистики в DM
				SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.GoogleColendar) 'DM 72

			Catch ex As Exception
				_log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
			End Try
		End If
	End Sub
#End Region

#Region "Получение согласия арб.управляющего"
	''' <summary>
	''' Set by GetManagerAcceptOffertsData when the stored access flag is false.
	''' SaveManagerAcceptOffertsData then sends one statistics event when that flag changes to
	''' accepted, so the event fires only if Get ran first in this form's lifetime.
	''' </summary>
	Private _shouldSendOffertDataMartStatisticMessage As Boolean = False

	''' <summary>
	''' Returns the manager's acceptance flags as JSON. Null columns keep the default False, and an
	''' empty object is returned when the manager has no row.
	''' </summary>
	Public Function GetManagerAcceptOffertsData() As String Implements IExternalDataExchange.GetManagerAcceptOffertsData
		Dim dt As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(WorkspaceState.CurrentManagerId)
		If dt.ManagerDataExchange.Count > 0 Then
			Dim dr As DataExchangeDS.ManagerDataExchangeRow = dt.ManagerDataExchange(0)
			Dim li As New ManagerOffersStatus()
			If Not dr.Isis_accept_data_martNull() Then
				li.IsAcceptDatamart = dr.is_accept_data_mart
			End If
			If Not dr.Isis_accept_accessNull() Then
				li.IsAcceptAccess = dr.is_accept_access
				_shouldSendOffertDataMartStatisticMessage = Not dr.is_accept_access
			End If
			Return JsonConvert.SerializeObject(li)
		End If
		Return JsonConvert.SerializeObject(New ManagerOffersStatus())
	End Function

	''' <summary>
	''' Builds a detached row from a new dataset holding only the manager id and the two flags, and
	''' passes it to UpdateAcceptStatusByManagerId. Any failure, including malformed JSON, is shown
	''' to the user as a warning and not rethrown.
	''' </summary>
	Public Sub SaveManagerAcceptOffertsData(ByVal json As String) Implements IExternalDataExchange.SaveManagerAcceptOffertsData
		Try
			Dim li As ManagerOffersStatus = New JavaScriptSerializer().Deserialize(Of ManagerOffersStatus)(json)
			Dim dr As DataExchangeDS.ManagerDataExchangeRow = New DataExchangeDS().ManagerDataExchange.NewManagerDataExchangeRow()
			dr.is_accept_data_mart = li.IsAcceptDatamart
			dr.is_accept_access = li.IsAcceptAccess
			dr.manager_id = WorkspaceState.CurrentManagerId
			ManagerDataExchangeBO.UpdateAcceptStatusByManagerId(dr)

			If dr.is_accept_access <> False AndAlso _shouldSendOffertDataMartStatisticMessage Then
				SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OfferDistributionAgreementInNewVersion) 'DM 479
				_shouldSendOffertDataMartStatisticMessage = False
			End If
		Catch ex As Exception
			Alert.Warning(Me, "Произошла ошибка при сохранении данных о согласии с офертами, попробуйте перезапустить форму настроек обновления данных")
		End Try
	End Sub
#End Region

#Region "GalteNor"
	''' <summary>
	''' Checks that first name, last name, email and phone are present, in that order, and returns
	''' the first missing one as an error in the JSON result. The INN is then taken from the manager
	''' record when it is set there, overriding any INN from the page. Registration runs on a worker
	''' while this call waits, so the page gets the final result synchronously.
	''' </summary>
	Public Function GalteNorAccountRegister(ByVal js As String) As String
		Dim registerInfo As GaltenorAccountRegisterInfo = JsonConvert.DeserializeObject(Of GaltenorAccountRegisterInfo)(js)
		Dim result As New RegisterResult()
		result.IsSuccessful = False
		If String.IsNullOrEmpty(registerInfo.FirstName) Then
			result.Error = "Не задано имя арбитражного управляющего"
			Return JsonConvert.SerializeObject(result)
		End If
		If String.IsNullOrEmpty(registerInfo.LastName) Then
			result.Error = "Не задана фамилия арбитражного управляющего"
			Return JsonConvert.SerializeObject(result)
		End If
		If String.IsNullOrEmpty(registerInfo.Email) Then
			result.Error = "Не задан адрес электронной почты арбитражного управляющего"
			Return JsonConvert.SerializeObject(result)
		End If
		If String.IsNullOrEmpty(registerInfo.Phone) Then
			result.Error = "Не задан номер телефона арбитражного управляющего"
			Return JsonConvert.SerializeObject(result)
		End If

		Dim manprocRow As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
		Dim managerId As Integer = manprocRow.ManagerProcedure(0).manager_id
		Dim managerInfo As ManagerDS = ManagerBO.GetById(managerId)
		If managerInfo.Manager(0).IsinnNull() = False Then
			registerInfo.Inn = managerInfo.Manager(0).inn
		End If
		If String.IsNullOrEmpty(registerInfo.Inn) Then
			result.Error = "Не задан ИНН арбитражного управляющего"
			Return JsonConvert.SerializeObject(result)
		End If

		' Cleared before the worker starts, so a result left over from an earlier registration
		' cannot be returned.
		_galtenorRegisterResult = Nothing
		_bgWorker = New BackgroundWorker()
		_bgWorker.WorkerReportsProgress = True
		_bgWorker.WorkerSupportsCancellation = False
		AddHandler _bgWorker.DoWork, AddressOf DoRegisterAccount
		AddHandler _bgWorker.ProgressChanged, AddressOf RegisterProgressChanged

		Try
			Progress.Start(Me, "Регистрация учётной записи в системе Bankro.TECH", "Начало регистрации учётной записи в системе Bankro.TECH", False, False)
			_bgWorker.RunWorkerAsync(registerInfo)
			' Pumps UI messages while waiting. ProgressChanged events are marshalled back to this
			' thread, so without the pump the progress window would freeze and the messages would
			' not be shown until the end.
			While _bgWorker.IsBusy
				System.Windows.Forms.Application.DoEvents()
			End While
			Progress.CloseP()
			' The worker leaves its result in _galtenorRegisterResult. If it returned early or
			' produced nothing, the locally built result with IsSuccessful False is returned
			' instead.
			If _galtenorRegisterResult IsNot Nothing Then
				result = _galtenorRegisterResult
			End If

			Dim manager As ManagerDS.ManagerRow = managerInfo.Manager(0)
			' Credentials are stored only when the result carries email, subdomain and password,
			' with the password encrypted. need_account_register stays True when registration
			' reported failure, so a partial account can still be flagged for completion.
			If Not String.IsNullOrEmpty(result.Email) AndAlso Not String.IsNullOrEmpty(result.SubDomainName) AndAlso Not String.IsNullOrEmpty(result.Password) Then
				manager.galtenor_email = result.Email
				manager.galtenor_domain = result.SubDomainName
				Dim password As String = OBVEVO.Common.Util.EncriptString(result.Password)
				manager.galtenor_password = password
				manager.need_account_register = Not result.IsSuccessful
				ManagerBO.Update(managerInfo)
			End If
		Finally
			RemoveHandler _bgWorker.DoWork, AddressOf DoRegisterAccount
			RemoveHandler _bgWorker.ProgressChanged, AddressOf RegisterProgressChanged
			_bgWorker.Dispose()
		End Try
		Return JsonConvert.SerializeObject(result)
	End Function

	''' <summary>
	''' Runs on the worker thread. It subscribes to the helper's events so each stage is reported as
	''' progress, and stores the outcome in _galtenorRegisterResult. An exception becomes a failed
	''' result carrying the exception message. A missing argument leaves the field Nothing, so the
	''' caller returns its own unsuccessful result.
	''' </summary>
	Private Sub DoRegisterAccount(ByVal sender As Object, ByVal e As DoWorkEventArgs)
		Dim args = TryCast(e.Argument, GaltenorAccountRegisterInfo)
		If args Is Nothing Then
			Return
		End If
		Dim accountRegister As New AccountRegistrationHelper
		Try
			AddHandler accountRegister.AccountCreated, AddressOf AccountCreated
			AddHandler accountRegister.AccountConfirmed, AddressOf AccountConfirmed
			AddHandler accountRegister.AccountRegisterStatusChecked, AddressOf AccountRegisterStatusChecked
			_galtenorRegisterResult = accountRegister.Register(args)
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при регистрации учётной записи в системе Bankro.TECH: {0}", ex)
			_galtenorRegisterResult = New RegisterResult()
			_galtenorRegisterResult.IsSuccessful = False
			_galtenorRegisterResult.Error = ex.Message
		Finally
			RemoveHandler accountRegister.AccountCreated, AddressOf AccountCreated
			RemoveHandler accountRegister.AccountConfirmed, AddressOf AccountConfirmed
			RemoveHandler accountRegister.AccountRegisterStatusChecked, AddressOf AccountRegisterStatusChecked
		End Try
	End Sub


	''' <summary>
	''' Runs on the UI thread and shows each stage text with a trailing ellipsis. Reports without a
	''' state object are ignored.
	''' </summary>
	Private Sub RegisterProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
		If e.UserState IsNot Nothing Then
			Progress.ShowMessage(String.Format("{0}...", e.UserState.ToString()))
		End If
	End Sub

	Private Sub AccountCreated()
		_bgWorker.ReportProgress(0, "Зарегистрирована учётная запись в системе Bankro.TECH")
	End Sub

	Private Sub AccountConfirmed()
		_bgWorker.ReportProgress(0, "Подтверждение регистрации учётной записи в системе Bankro.TECH")
	End Sub

	''' <summary>
	''' Reports the checked registration state as one of two fixed labels, chosen by e.IsRegistered.
	''' </summary>
	Private Sub AccountRegisterStatusChecked(ByVal sender As Object, ByVal e As AccountRegistrationStatusEventArgs)
		_bgWorker.ReportProgress(0, String.Format("Проверка состояния регистрации учётной записи в системе Bankro.TECH: ""{0}""", If(e.IsRegistered, "Зарегистрирована", "Не зарегистрирована")))
	End Sub

	''' <summary>
	''' Returns the stored credentials of the open procedure's manager, with the password decrypted.
	''' The login falls back to the manager's ordinary email when no dedicated email is stored, and
	''' missing values become empty strings.
	''' </summary>
	Public Function GetGaltenorAccountInfo() As String
		Dim manprocRow As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
		Dim managerId As Integer = manprocRow.ManagerProcedure(0).manager_id
		Dim managerInfo As ManagerDS = ManagerBO.GetById(managerId)
		Dim manager As ManagerDS.ManagerRow = managerInfo.Manager(0)
		Dim needAccountRegister As Boolean = manager.need_account_register
		Dim login As String = String.Empty
		Dim domain As String = String.Empty
		Dim password As String = String.Empty
		If Not manager.Isgaltenor_emailNull() Then
			login = manager.galtenor_email
		ElseIf (Not manager.IsemailNull()) AndAlso String.IsNullOrEmpty(login) Then
			login = manager.email
		End If
		If Not manager.Isgaltenor_domainNull() Then
			domain = manager.galtenor_domain
		End If
		If Not manager.Isgaltenor_passwordNull() Then
			password = manager.galtenor_password
			If Not String.IsNullOrEmpty(password) Then
				password = OBVEVO.Common.Util.DecriptString(password)
			End If
		End If
		Return New JavaScriptSerializer().Serialize(New Accounting.LoginCredentials(Of Boolean, String, String, String)(needAccountRegister, login, domain, password))
	End Function

	''' <summary>
	''' Pre-fills the registration form from the manager record. Null name, email or cell phone
	''' columns are sent as empty strings.
	''' </summary>
	Public Function GetManagerInfoForGalteNorRegister() As String Implements IExternalDataExchange.GetManagerInfoForGalteNorRegister
		Dim manprocRow = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
		Dim managerId As Integer = manprocRow.ManagerProcedure(0).manager_id
		Dim managerInfo As ManagerDS = ManagerBO.GetById(managerId)
		Dim manager As ManagerDS.ManagerRow = managerInfo.Manager(0)
		Dim firstname As String = String.Empty
		Dim lastname As String = String.Empty
		Dim email As String = String.Empty
		Dim phone As String = String.Empty
		If Not manager.IsfirstnameNull() Then
			firstname = manager.firstname
		End If
		If Not manager.IslastnameNull() Then
			lastname = manager.lastname
		End If
		If Not manager.IsemailNull() Then
			email = manager.email
		End If
		If Not manager.IscelphoneNull() Then
			phone = manager.celphone
		End If
		Return New JavaScriptSerializer().Serialize(New App.Payments.ContactInfo(Of String, String, String, String)(firstname, lastname, email, phone))
	End Function

	''' <summary>
	''' Stores the credentials entered by the user as given, including empty values. Only a
	''' non-empty password is encrypted, so an empty or null password is saved as it is.
	''' </summary>
	Public Sub SaveGaltenorAccountInfo(ByVal js As String)
		Dim galtenorAccountInfo As GaltenorAccountInfo = JsonConvert.DeserializeObject(Of GaltenorAccountInfo)(js)
		Dim manprocRow As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
		Dim managerId As Integer = manprocRow.ManagerProcedure(0).manager_id
		Dim managerInfo As ManagerDS = ManagerBO.GetById(managerId)
		Dim manager As ManagerDS.ManagerRow = managerInfo.Manager(0)
		manager.galtenor_domain = galtenorAccountInfo.Domain
		manager.galtenor_email = galtenorAccountInfo.Email
		Dim password As String = galtenorAccountInfo.Password
		If Not String.IsNullOrEmpty(password) Then
			password = OBVEVO.Common.Util.EncriptString(password)
		End If
		manager.galtenor_password = password
		ManagerBO.Update(managerInfo)
	End Sub
#End Region

#Region "Запуск синхронизации"
	''' <summary>
	''' Refuses to run in local-database mode. Otherwise it closes this form and builds the transfer
	''' settings from the procedure list and freshly loaded user settings. Court documents and court
	''' dates are always on, regardless of stored values.
	''' </summary>
	Public Sub StartTransferData() Implements IExternalDataExchange.StartTransferData
		If OBVEVO.Common.Settings.Instance.IsLocalDB Then
			Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
			Return
		End If
		Me.Close()

		Dim procedures = LoadProcedureList()

		Dim lt = GetCheckboxDataExchangeProceedures(procedures)

		Dim procedureCount As Int64 = lt.Count

		Dim settings = LoadSettings()

		Dim dataTransferSettings As New DataTransferSettings()

		dataTransferSettings.AMAVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL.ToString()
		dataTransferSettings.ManagerId = WorkspaceState.CurrentManagerId
		dataTransferSettings.UserId = WorkspaceState.CurrentUser.Id
		dataTransferSettings.SaveCourtDocs = True
		dataTransferSettings.GetCourtDates = True
		dataTransferSettings.AddElrolorOutcomes = settings.AddElrolorOutcomes
		dataTransferSettings.IsConfirmedOutcomes = settings.IsConfirmedOutcomes
		dataTransferSettings.DownloadEfrsbMessage = settings.DownloadEfrsbMessage
		dataTransferSettings.AutomationEfrsbMessageInManagerProcedureProps = settings.AutomationEfrsbMessageInManagerProcedureProps
		dataTransferSettings.AutomationEfrsbMessageInMeetingProps = settings.AutomationEfrsbMessageInMeetingProps
		dataTransferSettings.AutomationEfrsbMessageInCreditorClaimAboutReceiving = settings.AutomationEfrsbMessageInCreditorClaimAboutReceiving
		dataTransferSettings.AutomationEfrsbMessageInCreditorClaimAboutInclusion = settings.AutomationEfrsbMessageInCreditorClaimAboutInclusion
		dataTransferSettings.ShouldSyncWithGoogleCalendar = settings.SendCourtDatesToGoogleCalendar
		dataTransferSettings.ShouldSaveClaims = settings.ShouldSaveClaims
		dataTransferSettings.SkipClaimsWithoutContactData = settings.SkipClaimsWithoutContactData
		dataTransferSettings.DeleteContentAfterSync = settings.DeleteContentAfterSync
		dataTransferSettings.ContentSyncPath = settings.ContentSyncPath
		dataTransferSettings.Procedures = lt
		dataTransferSettings.Token = LicenseManager2.CurrentLicense.license_id
		dataTransferSettings.ContractNumber = LicenseManager2.DefaultContractNumber
		dataTransferSettings.ProductEdition = WorkspaceState.ProductEdition
		dataTransferSettings.SendKmForBidding = settings.SendKmForBidding

		' Debtor debt is sent only when the host is neither a trial nor out of support, and a
		' Mimelio subscription is active. Trial or expired support wins even with a subscription.
		dataTransferSettings.IsSendDebtorsDebt = If(Launcher.Host.IsTrial OrElse Launcher.Host.IsSupportExpired, False,
												   If(HasMimelioSubscription(), True, False))

		dataTransferSettings.LoadControlPersons = If(settings.LoadControlPersons AndAlso HasMimelioSubscription(), True, False)

		Dim transferForm As OBVEVO.CaseBook.DataTransferForm.DataTransferForm = Nothing
		' With background mode on, the dialog is handed the shared exchanger. Otherwise it gets
		' only the settings.
		If settings.IsUseBackground Then
			transferForm = New OBVEVO.CaseBook.DataTransferForm.DataTransferForm(BackgroundDataExchanger.Instance, dataTransferSettings)
		Else
			transferForm = New OBVEVO.CaseBook.DataTransferForm.DataTransferForm(dataTransferSettings)
		End If

		Using transferForm
			transferForm.ShowDialog(Me)
		End Using
		'GALRIRIX-4503 Обновление List легло на плечи Завершения идущих транзакций, а не элементов интерфейса. Только нужно перерисовать список, после закрытия формы миграции и новых транзакций.
		AMABaseController.Instance.DoCommand("Refresh")
	End Sub

	''' <summary>
	''' Closing the form for any reason, including from StartTransferData, also asks the controller
	''' to refresh.
	''' </summary>
	Private Sub DataExchangeForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		AMABaseController.Instance.DoCommand("Refresh")
	End Sub

#End Region


#Region "IExternalConstants"

	''' <summary>
	''' Returns the user's stored scheduler JSON as it is. Without a user row, or with a null or
	''' empty value, it returns defaults with assembly, court-date and trade sync all on.
	''' </summary>
	Public Function GetSchedullerOptions() As String Implements IExternalDataExchange.GetSchedullerOptions
		Dim userData = UserBO.GetById(WorkspaceState.CurrentUser.Id)
		If userData.User.Count > 0 AndAlso Not userData.User(0).Isscheduller_optionsNull Then
			Dim jsonString As String = userData.User(0).scheduller_options
			If Not String.IsNullOrEmpty(jsonString) Then
				Return jsonString
			End If
		End If
		'Значения по умолчанию.
		Return JsonConvert.SerializeObject(New SchedullerSettings() With {.SyncAssembly = True, .SyncCourtDates = True, .SyncTrades = True})
	End Function

#End Region

#Region "IOpenFolder"
	''' <summary>
	''' Worker for the folder dialog. It is set per request and cleared in DoExchangeCompleted.
	''' </summary>
	Private _dataExchangeWorker As BackgroundWorker

	Private Sub OpenFolderDialogAsync(ByVal bwArgs As BwFormArgs)
		_dataExchangeWorker = New BackgroundWorker()
		AddHandler _dataExchangeWorker.DoWork, AddressOf DoExchangeWork
		AddHandler _dataExchangeWorker.RunWorkerCompleted, AddressOf DoExchangeCompleted
		_dataExchangeWorker.RunWorkerAsync(bwArgs)
	End Sub

	''' <summary>
	''' Runs on a worker thread but shows the dialog through Invoke, because the dialog must run on
	''' the form's UI thread. The result is "" on cancel, the chosen folder on OK, and "error" if
	''' anything throws.
	''' </summary>
	Private Sub DoExchangeWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
		Dim bwArgs As BwFormArgs = CType(e.Argument, BwFormArgs)
		Dim exchangeArgs As New BwFormArgs(bwArgs.CallbackId, bwArgs.FormName, bwArgs.FormOperation, String.Empty)
		Dim result As String = String.Empty
		Try
			Invoke(Sub()
					   Select Case bwArgs.FormName
						   Case "OpenFolderDialog"
							   Dim fileDia As New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx()
							   fileDia.ShowEditbox = True
							   fileDia.Title = "Выбор папки"
							   fileDia.RootFolder = Environment.SpecialFolder.MyComputer
							   ' Starts at the folder passed from the page when it exists.
							   ' Otherwise it starts at a fixed subfolder of the user profile if
							   ' present, and else at the profile folder.
							   If System.IO.Directory.Exists(bwArgs.Data) Then
								   fileDia.SelectedPath = bwArgs.Data
							   Else
								   'Определим пользователя
								   Dim userProfileFolderPath = Environment.GetEnvironmentVariable("USERPROFILE")
								   Dim yandexDiskFolder As String = System.IO.Path.Combine(userProfileFolderPath, System.IO.Path.Combine("YandexDisk", "LORDATEC"))
								   If System.IO.Directory.Exists(yandexDiskFolder) Then
									   fileDia.SelectedPath = yandexDiskFolder
								   Else
									   fileDia.SelectedPath = userProfileFolderPath
								   End If
							   End If

							   fileDia.StartPosition = FormStartPosition.CenterParent
							   If fileDia.ShowDialog(Me) = DialogResult.OK Then
								   ' An OK with an empty selection returns the page's original
								   ' path, so the field is not cleared.
								   If Not String.IsNullOrEmpty(fileDia.SelectedPath) Then
									   result = fileDia.SelectedPath
								   Else
									   result = bwArgs.Data
								   End If
							   End If
					   End Select
					   exchangeArgs.Data = result
					   e.Result = exchangeArgs
				   End Sub)
		Catch ex As Exception
			exchangeArgs.Data = "error"
			e.Result = exchangeArgs
		End Try
	End Sub

	''' <summary>
	''' Delivers the result to the page by calling success with the callback id issued by
	''' OpenFolderDialog. Script errors are swallowed, and the worker's handlers are detached
	''' whether or not delivery succeeded.
	''' </summary>
	Private Sub DoExchangeCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
		Try
			Dim exchangeArgs As BwFormArgs = CType(e.Result, BwFormArgs)
			If WebBrowser.IsHandleCreated Then
				WebBrowser.InvokeScript("window.externalObj.success", exchangeArgs.CallbackId, exchangeArgs.Data)
			End If

		Catch ex As Exception
		End Try
		RemoveHandler _dataExchangeWorker.DoWork, AddressOf DoExchangeWork
		RemoveHandler _dataExchangeWorker.RunWorkerCompleted, AddressOf DoExchangeCompleted
		_dataExchangeWorker = Nothing
	End Sub

	''' <summary>
	''' Returns a new callback id at once and shows the dialog asynchronously. The page must keep
	''' the id to match the later success call.
	''' </summary>
	Public Function OpenFolderDialog(ByVal filepath As String) As String Implements IExternalDataExchange.OpenFolderDialog
		Dim callbackId As Guid = Guid.NewGuid()
		Dim bwArgs As New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, filepath)
		OpenFolderDialogAsync(bwArgs)
		Return callbackId.ToString()
	End Function

	''' <summary>
	''' An empty path counts as valid, so clearing the field passes. Any other value is valid only
	''' if the directory exists now.
	''' </summary>
	Public Function ValidatePath(ByVal nativeFilepath As String) As Boolean Implements IExternalDataExchange.ValidatePath
		Dim isValid = False
		If nativeFilepath = String.Empty Then
			isValid = True
		Else
			isValid = Directory.Exists(nativeFilepath)
		End If

		Return isValid
	End Function

#End Region


#Region "IExternalAnalytics"
	''' <summary>
	''' These page hooks only record statistics events. They change no settings.
	''' </summary>
	Public Sub OnSaveBackgroundSettings() Implements IExternalDataExchange.OnSaveBackgroundSettings
		' Сохранение настроек фоновых действий.
		SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SettingsBackgroundActions)
	End Sub

	Public Sub OnSaveSyncPhotoPath() Implements IExternalDataExchange.OnSaveSyncPhotoPath
		SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SyncPhotoPath)
	End Sub

	''' <summary>
	''' Обработчик проставления галки "Передавать ключевые моменты участникам торгов".
	''' </summary>
	Public Sub OnSendKmForBiddingChecked() Implements IExternalDataExchange.OnSendKmForBiddingChecked
		SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SendKmForBidding)
	End Sub

	Public Sub OnGaltenorTabEnterFirstTime() Implements IExternalDataExchange.OnGaltenorTabEnterFirstTime
		SendStatisticToDatamart(Interop.Datamart.DMStatisticSections.GalteNorProfile) 'DM 478
	End Sub

	''' <summary>
	''' Nothing is sent when the controller does not implement MainController.
	''' </summary>
	Private Sub SendStatisticToDatamart(ByVal dificationId As Interop.Datamart.DMStatisticSections)
		Dim controller = TryCast(AMABaseController.Instance, MainController)
		If controller IsNot Nothing Then
			controller.DoSendStatisticToDatamart(dificationId, Nothing)
		End If
	End Sub

#End Region

#Region "Mimelio"

	''' <summary>
	''' True only when the license has a subscription end date that parses and is today or later.
	''' Comparison is by date, so the end day itself counts. A missing license, empty date or
	''' unparsable date gives False.
	''' </summary>
	Public Function HasMimelioSubscription() As Boolean Implements IExternalDataExchange.HasMimelioSubscription
		If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
			Dim dateEnd As DateTime = DateTime.MinValue
			If DateTime.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, dateEnd) Then
				Return dateEnd.Date >= DateTime.Now.Date
			End If
		End If
		Return False
	End Function

	Public Sub OpenDordadorWithLoginPopup() Implements IExternalDataExchange.OpenDordadorWithLoginPopup
		Dim supportLink As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.DordadorLinkToDeveloper)
		OpenUrl(supportLink)
	End Sub

	Public Sub OpenMimelioSubscribeInstruction() Implements IExternalDataExchange.OpenMimelioSubscribeInstruction
		Dim supportLink As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.MimelioSubcribe)
		OpenUrl(supportLink)
	End Sub
#End Region

#Region "Private functions"

	''' <summary>
	''' Counts procedures whose registry data-mart flag is set among those returned for the current
	''' manager.
	''' </summary>
	Private Function GetProceedureCount() As Integer
		Dim ds As DataExchangeDS = DataExchangeBO.GetProceduresWithDataExchangeByManager(WorkspaceState.CurrentManagerId)
		Dim i As Integer = 0
		For Each dr As DataExchangeDS.DataExchangeRow In ds.DataExchange
			If dr.is_use_data_mart Then
				i += 1
			End If
		Next
		Return i
	End Function


	''' <summary>
	''' Opens the URL with the shell's default handler. If that throws, it logs the failure and
	''' starts the system web browser executable directly as a fallback.
	''' </summary>
	Private Sub OpenUrl(ByVal requestUrl As String)

		Try
			WinAPIWrapper.ShellExecute(requestUrl)
			Return
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при открытии сайта в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", requestUrl, ex.Message)
		End Try
		' Запасной вариант. Если браузер по умолчанию не задан.
		Process.Start("iexplore.exe", requestUrl)
	End Sub

	''' <summary>
	''' Packs one data-exchange row into the nested record shape used for the page: id, case
	''' reference, four data-mart flags, access flag and the bidding flag.
	''' </summary>
	Private Function Serialize(ByVal row As DataExchangeDS.DataExchangeRow) As Object
		Return New Accounts.ProcedureRecord(Of String, Accounting.CaseReference(Of String, String, String), Accounts.RegistryEntry(Of Boolean, Boolean, Boolean, Boolean), Boolean, Boolean)(row.manproc_id.ToString(), New Accounting.CaseReference(Of String, String, String)(row._debtor_name, row._procedure_type, row._case_number), New Accounts.RegistryEntry(Of Boolean, Boolean, Boolean, Boolean)(row.is_use_data_mart, row.is_use_data_mart_report, row.is_use_data_mart_km, row.is_use_data_mart_rtt), row.is_use_access_available, row.send_km_for_bidding)

	End Function


	''' <summary>
	''' Converts the page-facing procedure items into transfer entries with one entry per item. An
	''' outcome source type of exactly 1 marks the debtor as payer, and any other value leaves it
	''' false.
	''' </summary>
	Private Function GetCheckboxDataExchangeProceedures(ByVal procedures As List(Of ProcedureItem2)) As List(Of DataTransferProcedureInfoShort)
		Dim ps As New List(Of DataTransferProcedureInfoShort)()
		For Each item As ProcedureItem2 In procedures
			Dim info As New DataTransferProcedureInfoShort()
			info.AllowCTB = item._isAccessAvailable
			info.AllowSendKmToDatamart = item._isDatamartKmEnabled
			info.AllowSendRegistryToDatamart = item._isDatamartEnabled
			info.AllowSendReportToDatamart = item._isDatamartReportEnabled
			info.AllowSendRttToDatamart = item._isDatamartRttEnabled
			info.ManProcID = New Guid(item._manProcId)
			info.IsDeptorPayer = item._outcomeSourceType = 1
			info.SendKmForBidding = item._sendKmForBidding
			ps.Add(info)
		Next

		Return ps
	End Function


	''' <summary>
	''' Loads the manager's procedures. In the enterprise edition it keeps only ids allowed by the
	''' user's project groups for permission id 3. It sorts by title and finally drops every
	''' procedure whose license state is read-only, so these never reach the page or a transfer.
	''' </summary>
	Private Function LoadProcedureList() As List(Of ProcedureItem2)
		Dim l As New List(Of Guid)
		Dim procedureData = DataExchangeBO.GetProcedureListByManagerId(WorkspaceState.CurrentManagerId)
		Dim ct As New List(Of ProcedureItem2)()
		If OBVEVO.Common.Common.g_IsEnterprise Then
			Dim projPermissionId As Integer = 3
			Dim userPermissionController = New UserPermissionController(g_Connection)
			Dim groups As List(Of ProjectGroup) = userPermissionController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, projPermissionId)
			l = userPermissionController.GetAvailableProceduresIdByProjectGroupList(groups)
		End If
		'Список в еnterprise версии должен быть отфильтрован согласно правам пользователя.
		If procedureData.DataExchange.Count > 0 Then
			ct.AddRange(procedureData.DataExchange.Where(Function(x)
															 If OBVEVO.Common.Common.g_IsEnterprise Then
																 Return l.Contains(x.manproc_id)
															 Else
																 Return True
															 End If
														 End Function).Select(Function(row) New ProcedureItem2(row)))
			ct.Sort(New ProcedureTitleComparer())
		End If
		Return ct.Where(Function(x) LicenseManager.GetProcedureState(New Guid(x._manProcId)) <> ItemState.ReadOnlyState).ToList()
	End Function

#End Region

#Region "JsData"
	''' <summary>
	''' Snapshot of one data-exchange row, kept as plain fields so it can be sorted and turned into
	''' page data without holding the row.
	''' </summary>
	Private Class ProcedureItem2

		Public _manProcId As String
		Public _debtorName As String
		Public _procedureType As String
		Public _caseNumber As String
		Public _isDatamartEnabled As Boolean
		Public _isDatamartReportEnabled As Boolean
		Public _isDatamartKmEnabled As Boolean
		Public _isDatamartRttEnabled As Boolean
		Public _isAccessAvailable As Boolean
		Public _outcomeSourceType As Integer
		Public _sendKmForBidding As Boolean

		''' <summary>
		''' Sort key built as debtor name, comma, procedure type, for example "Debtor, Type".
		''' </summary>
		Public ReadOnly Property Title As String

			Get
				Return Me._debtorName & ", " & Me._procedureType
			End Get
		End Property

		Public Sub New(ByVal row As DataExchangeDS.DataExchangeRow)
			Me._manProcId = row.manproc_id.ToString()
			Me._debtorName = row._debtor_name
			Me._procedureType = row._procedure_type
			Me._caseNumber = row._case_number
			Me._isDatamartEnabled = row.is_use_data_mart
			Me._isDatamartReportEnabled = row.is_use_data_mart_report
			Me._isDatamartKmEnabled = row.is_use_data_mart_km
			Me._isDatamartRttEnabled = row.is_use_data_mart_rtt
			Me._isAccessAvailable = row.is_use_access_available
			Me._outcomeSourceType = row.outcome_source_type
			Me._sendKmForBidding = row.send_km_for_bidding

		End Sub

		''' <summary>
		''' Orders the values as id, case reference, data-mart flags, access flag, outcome source
		''' type and bidding flag. The page relies on this order.
		''' </summary>
		Public Function ToTuple() As Object
			Return New App.Messaging.ProcedureOutcome(Of String, Accounting.CaseReference(Of String, String, String), Accounts.RegistryEntry(Of Boolean, Boolean, Boolean, Boolean), Boolean, Int32, Boolean)(Me._manProcId, New Accounting.CaseReference(Of String, String, String)(Me._debtorName, Me._procedureType, Me._caseNumber), New Accounts.RegistryEntry(Of Boolean, Boolean, Boolean, Boolean)(Me._isDatamartEnabled, Me._isDatamartReportEnabled, Me._isDatamartKmEnabled, Me._isDatamartRttEnabled), Me._isAccessAvailable, Me._outcomeSourceType, Me._sendKmForBidding)
		End Function
	End Class

	''' <summary>
	''' Orders items by Title with culture-sensitive String.Compare, which is used before the list
	''' goes to the page.
	''' </summary>
	Private Class ProcedureTitleComparer
		Implements IComparer(Of ProcedureItem2)

		Public Function Compare(ByVal x As ProcedureItem2, ByVal y As ProcedureItem2) As Integer Implements IComparer(Of ProcedureItem2).Compare

			Return System.String.Compare(x.Title, y.Title)
		End Function

	End Class


	''' <summary>
	''' Credentials posted by the page to SaveGaltenorAccountInfo, read with Json.NET by property
	''' name.
	''' </summary>
	Private Class GaltenorAccountInfo

		Public Property Email As String

		Public Property Domain As String

		Public Property Password As String
	End Class

	''' <summary>
	''' Информация о записи в журнале обновления.
	''' </summary>
	Private Class DataExchangeLogEntry

		''' <summary>
		''' StartDate and FinishDate hold preformatted text, not dates, so the page displays them as
		''' they are and sorting uses their text.
		''' </summary>
		Public Property Filepath As String
		Public Property Description As String
		Public Property StartDate As String
		Public Property FinishDate As String
		Public Property IsStartedByTimer As Boolean
		Public Property Username As String
	End Class

	''' <summary>
	''' Информация о принятии оферт.
	''' </summary>
	Private Class ManagerOffersStatus
		Public Property IsAcceptDatamart As Boolean
		Public Property IsAcceptAccess As Boolean
	End Class


#End Region

End Class
End Namespace
