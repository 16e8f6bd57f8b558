' Connects a WebView2-hosted page to local services for the auction section. Each public
' Do...Async method does its work on a thread-pool task through Task.Run. Module calls use the
' global connection string and answer the page by invoking the named script with a status code
' (200 or 400), a result string and the callback id. The debtor-duplicate methods use a DAO or the
' debtor form and answer through InvokeExternalObjectSuccess/Fail, keyed by a command Guid.
' Document generation writes page-supplied HTML into the procedure's file storage folder, converts
' it to .doc, records the action and opens the file, one run at a time under a lock. A shared
' field keeps the most recently constructed controller.
Imports System.IO
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports OBVEVO.Reports.BO.ComBO
Imports Interop.Datamart
Imports Interop.Instruction
Imports GARTARO.DBHelpers
Imports GARTARO.Data.CS.FileStorage.BO
Imports GARTARO.Data.CS.AuctionRETP.DAO
Imports GARTARO.Data.CS.AuctionRETP.Models
Imports GARTARO.WebView2Adapter

Namespace OBVEVO
	Public Class Auction2Controller
		Inherits CreditorClaims.GridViewBase
		''' <summary>
		''' Shared by every instance and written to from background tasks, since most failures here
		''' are only logged rather than rethrown.
		''' </summary>
		Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Auction2Controller))

		''' <summary>
		''' Both Init and the constructor assign this field, so it always points at the last
		''' controller created by either route.
		''' </summary>
		Private Shared _Instance As Auction2Controller = Nothing

		''' <summary>
		''' Status codes passed as the first script argument so the page can tell success from
		''' failure; set once in the constructor to 200 and 400.
		''' </summary>
		Private ReadOnly _successCode As Integer
		Private ReadOnly _errorCode As Integer
		''' <summary>
		''' Per-instance lock that serialises GenerateDocument, so two quick requests on the same
		''' controller cannot run two progress forms and conversions at once.
		''' </summary>
		Private ReadOnly _docGenLockObj As New Object()

		Public Shared Sub Init(ByVal view As IView)
			_Instance = New Auction2Controller(view)
		End Sub

		Public Sub New(ByVal view As IView)
			MyBase.New(view)
			_Instance = Me
			_successCode = 200
			_errorCode = 400
		End Sub

		Public Shared Property Auction2ControllerInstance() As Auction2Controller
			Get
				Return _Instance
			End Get
			Set(ByVal value As Auction2Controller)
				_Instance = value
			End Set
		End Property

		Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
			Return MyBase.EnabledCommand(commandId)
		End Function

		''' <summary>
		''' Only "ServiceInstruction" is handled here, by opening the instruction URL through the
		''' shell; every other id goes to the base class. The wait cursor is restored in Finally
		''' even when the command fails, and errors are shown in a box instead of propagating.
		''' </summary>
		Public Overrides Sub DoCommand(ByVal commandId As String)
			If Not EnabledCommand(commandId) Then Return
			GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
			Try
				Select Case commandId
					Case "ServiceInstruction"
						Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.ePurchaseInfo))
					Case Else
						MyBase.DoCommand(commandId)
				End Select
			Catch eEx As Exception
				Alert.ShowErrorBox(eEx)
			Finally
				GAppContext.Instance.MainForm.Cursor = Cursors.Default
			End Try
		End Sub

		''' <summary>
		''' For "LClick" the parameter is cast to DataCell, so a parameter of another type raises
		''' InvalidCastException, which the Catch shows as an error box. Other ids are forwarded to
		''' the base overload without the parameter.
		''' </summary>
		Public Overrides Sub DoCommand(ByVal commandId As String, ByVal parameter As Object)
			If Not EnabledCommand(commandId) Then Return
			GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
			Try
				Select Case commandId
					Case "LClick"
						Dim cell As DataCell = CType(parameter, DataCell)
					Case Else
						MyBase.DoCommand(commandId)
				End Select
			Catch eEx As Exception
				Alert.ShowErrorBox(eEx)
			Finally
				GAppContext.Instance.MainForm.Cursor = Cursors.Default
			End Try
		End Sub

#Region "Команды"

		Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
			Get
				' An upper bound of -1 yields a zero-length array, so this view offers no popup
				' actions.
				Return New OBVEVO.UIBase.Action(-1) {}
			End Get
		End Property

#End Region

		''' <summary>
		''' Получить информацию об АУ RETP.
		''' </summary>
		Public Sub DoGetManagerInfoAsync(ByVal payload As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			' The module's string result is passed to the script unchanged. On any exception the
			' script gets 400 with no result, and the monitoring statistic is sent inside its own
			' Try so a datamart failure cannot escape the background task.
			Task.Run(
				Sub()
					Dim result As String
					Try
						result = valvinia.[mod].retp.[Module].Получить_АУ(DB.g_Connection.ConnectionString, payload)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке получить информацию об АУ с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Получить информацию о должнике RETP 2.
		''' </summary>
		Public Sub DoGetDebtorInfoAsync(ByVal payload As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim result As String
					Try
						result = valvinia.[mod].retp.[Module].Получить_Должника(DB.g_Connection.ConnectionString, payload)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub


		''' <summary>
		''' Same pattern as the other module calls: success sends the module's string with 200, and
		''' failure sends 400, logs and reports the monitoring statistic.
		''' </summary>
		Public Sub DoGetDebtorAccountsAsync(ByVal payload As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim result As String
					Try
						result = valvinia.[mod].retp.[Module].Получить_Счета(DB.g_Connection.ConnectionString, payload)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Получить учетные единицы RETP.
		''' </summary>
		Public Sub DoGetBankruptObjectsAsync(ByVal payload As String, accountingUnitIds() As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim result As String
					Try
						' The accounting unit ids travel alongside the payload as a separate
						' argument rather than inside the JSON.
						result = valvinia.[mod].retp.[Module].получить_учетные_единицы(DB.g_Connection.ConnectionString, payload, accountingUnitIds)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке найти учетные единицы с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Найти учётные единицы по ИНН и наименованию должника RETP.
		''' </summary>
		Public Sub DoFindBankruptObjectsAsync(ByVal payload As String, ByVal filter As String, callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim result As String
					Try
						result = valvinia.[mod].retp.[Module].найти_учетные_единицы(DB.g_Connection.ConnectionString, payload, filter)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке найти учетные единицы с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Получить информацию о процедуре RETP.
		''' </summary>
		Public Sub DoGetManagerProcedureInfoAsync(ByVal procedureId As String, ByVal managerId As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim result As String
					Try
						' The module receives managerId before procedureId, the reverse of this
						' method's parameter order.
						result = valvinia.[mod].retp.[Module].получить_информацию_о_процедуре(DB.g_Connection.ConnectionString, managerId, procedureId)
						InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
					Catch eEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", eEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
						Try
							DoSendStatisticToDatamart(DMStatisticSections.ServicesMonitoringProcedures, Nothing)
						Catch
						End Try
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Генерация документа RETP 2.
		''' </summary>
		Public Sub DoGenerateDocumentAsync(ByVal payload As String, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			' The parent form is captured before any UI work so it can be reactivated at the end.
			' The top-level control is disabled synchronously through Invoke before generation
			' starts, which blocks user input while the background thread builds the document.
			Task.Run(
				Sub()
					Dim eParentForm As Form = TryCast(webView.TopLevelControl, Form)
					Try
						webView.TopLevelControl.Invoke(Sub() webView.TopLevelControl.Enabled = False)
						GenerateDocument(payload, eParentForm)
						InvokeBrowserCode(webView, scriptName, _successCode, Nothing, callbackId)
					Catch gEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при сохранении документа.", gEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)

						' BeginInvoke queues the alert without waiting, so this thread goes on to
						' re-enable the window instead of blocking until the user dismisses the
						' message.
						webView.TopLevelControl.BeginInvoke(Sub() Alert.Error("Раздел торгов RETP - Произошла ошибка при сохранении документа.", gEx))
					Finally
						' Invoke runs synchronously, so the window is enabled and focused again
						' before statistics are sent, on both success and failure.
						webView.TopLevelControl.Invoke(
						Sub()
							webView.TopLevelControl.Enabled = True
							If eParentForm IsNot Nothing Then eParentForm.Activate()
						End Sub)
					End Try
					Try
						' Runs whether generation succeeded or not, and any error is swallowed so
						' statistics never affect the page's result.
						SendStatisticsByDocument(payload)
					Catch
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' The usage statistic is sent before posting, so it is counted even when the post fails.
		''' The post itself runs on the UI thread through Invoke because it is given the parent form
		''' as owner.
		''' </summary>
		Public Sub DoPostDraftTenderAnnouncementOnEFRSBAsync(ByVal messageText As String, ByVal primaryId As Guid, ByVal tertiaryId As Guid, ByVal secondaryId As Guid, ByVal callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					Dim eParentForm As Form = TryCast(webView.TopLevelControl, Form)
					Try
						webView.TopLevelControl.Invoke(Sub() webView.TopLevelControl.Enabled = False)
						DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_PostDraftTenderAnnouncementOnEFRSB, Nothing)
						' Arguments go in the order primary, secondary, tertiary, while this
						' method's parameters list tertiaryId before secondaryId.
						webView.TopLevelControl.Invoke(Sub() OBVEVO.Interop.Elrolor.PostTradeMessage2(primaryId, secondaryId, tertiaryId, eParentForm, messageText))
						InvokeBrowserCode(webView, scriptName, _successCode, Nothing, callbackId)
					Catch gEx As Exception
						_log.Error("Раздел торгов RETP - Произошла ошибка при размещении черновика объявления о торгах на ЕФРСБ.", gEx)
						InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)

						webView.TopLevelControl.BeginInvoke(Sub() Alert.Error("Раздел торгов RETP - Произошла ошибка при размещении черновика объявления о торгах на ЕФРСБ.", gEx))
					Finally
						webView.TopLevelControl.Invoke(
						Sub()
							webView.TopLevelControl.Enabled = True
							If eParentForm IsNot Nothing Then eParentForm.Activate()
						End Sub)
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Each step wraps its exception in an ApplicationException with a step-specific message,
		''' so the caller's log shows where generation stopped. A progress form owned by the parent
		''' reports each step.
		''' </summary>
		Private Sub GenerateDocument(payload As String, eOwnerForm As Form)
			SyncLock _docGenLockObj
				Using eProgress As IProgress2 = Progress2.Create()
					eProgress.ShowForm("Генерация документа торгов", False, eOwnerForm)
					eProgress.AddMessageToLog("Определение пути до папки процедуры в файловом хранилище..")
					Dim ePathToHtml As String = String.Empty
					Dim ePathToDoc As String = Nothing
					Try
						Using eDbConnection As IDbConnection = DbConnectionUtils.GetConnectionByConfig()
							Dim eFolder As String = String.Empty

							Try
								eDbConnection.Open()
							Catch eEx As Exception
								Throw New ApplicationException("Ошибка при открытии подключения к базе данных.", eEx)
							End Try

							Dim eBo As New FileStorageBO(eDbConnection)
							Dim eFileStorageRootPath = ""
							Try
								' The storage root comes from the currently selected procedure
								' (AMAState.ManProcId), not from anything in the payload.
								eFileStorageRootPath = eBo.GetProcedureFolder(AMAState.ManProcId, Nothing)
							Catch eEx As Exception
								Throw New ApplicationException("Ошибка во время получения пути до файлового хранилища", eEx)
							End Try

							eFolder = Path.Combine(eFileStorageRootPath, "Торги")
							' The subfolder is created on first use, so the first document for a
							' procedure also creates its folder.
							If Not Directory.Exists(eFolder) Then Directory.CreateDirectory(eFolder)
							eProgress.AddMessageToLog("..Получение пути до папки процедуры в файловом хранилище завершено.")

							eProgress.AddMessageToLog("Десериализация данных о документе..")

							Dim fileInfo As Auction2DocumentInfo = Nothing
							Try
								fileInfo = JsonConvert.DeserializeObject(Of Auction2DocumentInfo)(payload)
							Catch eEx As Exception
								Throw New ApplicationException("Произошла ошибка при десериализации данных о документе RETP.", eEx)
							End Try

							eProgress.AddMessageToLog("..Десериализация данных о документе завершена.")

							' The extension is dropped and the current tick count appended so
							' repeated generations never overwrite each other. For example,
							' filename "act.pdf" with 123 ticks becomes "act_123.html".
							Dim eFileName As String = Path.GetFileNameWithoutExtension(fileInfo.filename)
							eFileName += $"_{DateTime.Now.Ticks}.html"
							Try
								ePathToHtml = Path.Combine(eFolder, eFileName)
								eProgress.AddMessageToLog($"Сохранение файла документа в виде HTML по пути '{ePathToHtml}'..")
								File.WriteAllText(ePathToHtml, fileInfo.file_body_html, System.Text.Encoding.UTF8)
								eProgress.AddMessageToLog("..Сохранение файла документа в виде HTML успешно завершено.")
							Catch eEx As Exception
								Throw New ApplicationException("Произошла ошибка при сохранении временного HTML документа загруженного с сайта RETP.", eEx)
							End Try
							Try
								eProgress.AddMessageToLog("Преобразование документа в .DOC..")
								HtmlToWord(ePathToHtml, True, False)
								eProgress.AddMessageToLog("..Преобразование документа в .DOC успешно завершено.")
							Catch eEx As Exception
								Throw New ApplicationException("Произошла ошибка во время преобразования HTML файла документа в .DOC.", eEx)
							End Try
							' The .doc path is the HTML path with its extension swapped, e.g.
							' Торги\act_123.html gives Торги\act_123.doc. The File.Exists checks
							' below decide whether conversion actually produced it.
							ePathToDoc = Path.Combine(Path.GetDirectoryName(ePathToHtml), Path.GetFileNameWithoutExtension(ePathToHtml))
							ePathToDoc = $"{ePathToDoc}.doc"

							' The HTML is removed only when the .doc exists beside it. A deletion
							' failure is logged and shown in the progress log but does not stop
							' generation.
							If File.Exists(ePathToDoc) AndAlso File.Exists(ePathToHtml) Then
								eProgress.AddMessageToLog("Удаление файла документа HTML..")
								Try
									File.Delete(ePathToHtml)
									eProgress.AddMessageToLog("..Удаление файла документа HTML успешно завершено.")
								Catch eEx As Exception
									_log.Error("Произошла ошибка при удалении временного файла HTML по торгам.", eEx)
									eProgress.AddMessageToLog($"..Удаление файла документа HTML завершилось с ошибкой '{eEx.Message}'.")
								End Try

							End If

							' The action-log record ties the document path to the procedure and
							' current user. Failure to save it is only logged, so the document is
							' still opened.
							Try
								eProgress.AddMessageToLog("Сохранение записи о генерации документа в журнал действий пользователя..")

								Dim eActionLogRecord As Global.GARTARO.ActionLog.Models.ActionLogDBModel = Nothing
								Dim eTextSB As New System.Text.StringBuilder()
								eTextSB.AppendLine($"Был сгенерирован документ «{Path.GetFileName(ePathToDoc)}»").AppendLine()

								eTextSB.AppendLine($"Расположение документа «{ePathToDoc}».")
								eActionLogRecord = Global.GARTARO.ActionLog.Controllers.ActionLogController.GetDbModel(AMAState.ManProcId, CreditorClaims.WorkspaceState.CurrentUser.Id, "Генерация документа", "Документы", eTextSB.ToString(), "", Guid.Empty, Guid.Empty, DateTime.Now, ePathToDoc)
								Global.GARTARO.ActionLog.Controllers.ActionLogController.CreateNewRecordInDB(eDbConnection, eActionLogRecord)

								eProgress.AddMessageToLog("..Сохранение записи о генерации документа в журнал действий пользователя успешно завершено.")
							Catch eEx As Exception
								_log.Error("Раздел торгов RETP - Произошла ошибка при сохранении записи о генерации документа в журнал действий пользователя.", eEx)
							End Try
						End Using
						' Opening happens after the Using block, so the database connection is
						' already closed. If no .doc was produced, nothing opens and no error is
						' raised.
						If Not String.IsNullOrEmpty(ePathToDoc) AndAlso File.Exists(ePathToDoc) Then
							Try
								eProgress.AddMessageToLog("Открытие документа в Microsoft Word..")
								Process.Start(ePathToDoc)
								eProgress.AddMessageToLog("..Открытие документа в Microsoft Word успешно завершено.")
							Catch eEx As Exception
								Throw New ApplicationException("Произошла ошибка при открытии документа в Microsoft Word.", eEx)
							End Try
						End If
					Finally
						Try
							' Runs on every outcome, so an HTML written before a later step failed
							' is still cleaned up, and the progress form is always closed.
							If Not String.IsNullOrEmpty(ePathToHtml) AndAlso File.Exists(ePathToHtml) Then File.Delete(ePathToHtml)
						Catch eEx As Exception
							_log.Error("Произошла ошибка при удалении временного файла HTML по торгам.", eEx)
						End Try
						eProgress.CloseForm()
					End Try
				End Using
			End SyncLock
		End Sub

		''' <summary>
		''' Picks the statistics section from the lowercased filename prefix. A null payload or
		''' unreadable JSON sends nothing.
		''' </summary>
		Private Sub SendStatisticsByDocument(payload As String)
			If payload Is Nothing Then Return

			Dim eFileInfo As Auction2DocumentInfo = Nothing
			Try
				eFileInfo = JsonConvert.DeserializeObject(Of Auction2DocumentInfo)(payload)
			Catch eEx As Exception
				_log.Error("Произошла ошибка при десериализации данных о документе RETP 2.", eEx)
				Return
			End Try

			' For example "Договор_о_задатке_5.html" lowercases to a match on the first branch.
			' Any name matching none of the four prefixes falls to the generic section.
			If eFileInfo.filename.ToLower().StartsWith("договор_о_задатке") Then
				DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_TemplateDepositAgreement, Nothing)
			ElseIf eFileInfo.filename.ToLower().StartsWith("договор_купли_продажи") Then
				DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_TemplateSalePurchaseAgreement, Nothing)
			ElseIf eFileInfo.filename.ToLower().StartsWith("акт_приема_передачи") Then
				DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_TemplateTransferCertificate, Nothing)
			ElseIf eFileInfo.filename.ToLower().StartsWith("положение_о_торгах") Then
				DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_TemplateTermsOfAuction, Nothing)
			Else
				DoSendStatisticToDatamart(DMStatisticSections.ServicesRETP2_TemplateFromTradeSection, Nothing)
			End If
		End Sub

		''' <summary>
		''' Answers 400 for a function the page asked for but this controller does not handle, so
		''' the page's callback still completes.
		''' </summary>
		Public Sub DoGetUnknownFunctionResultAsync(callbackId As String, scriptName As String, webView As UCWebView2Container)
			Task.Run(
				Sub()
					InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
				End Sub
			)
		End Sub

		''' <summary>
		''' As an Async Sub it returns to the caller at the first Await, so the background tasks
		''' never wait for the script to run. Exceptions must be caught here because an Async Sub
		''' has no task for a caller to observe them on.
		''' </summary>
		Private Async Sub InvokeBrowserCode(webView As UCWebView2Container, scriptName As String, ParamArray args As Object())
			Try
				Await webView.InvokeScript(scriptName, args)
			Catch eEx As Exception
				_log.Error("Раздел торгов RETP - Произошла ошибка при вызове скрипта в браузере.", eEx)
			End Try
		End Sub

		''' <summary>
		''' Получить список дублирующихся должников по ИНН.
		''' </summary>
		''' <param name="webView">Браузер с которого вызвали функцию с JS.</param>
		Public Sub GetDuplicateDebtorsAsync(payload As String, webView As UCWebView2Container, debtorDuplicateInfoListCommand As Guid)
			' The connection is created before the Try but owned by the Using, which disposes it
			' on every path. Any failure, including opening the connection, ends in
			' InvokeExternalObjectFail with no data.
			Task.Run(
				Sub()
					Dim debtorsList As IEnumerable(Of DebtorDuplicateInfo) = Nothing
					Dim eDbConnection As IDbConnection = DbConnectionUtils.GetConnectionByConfig()
					Try
						Using eDbConnection
							Dim eDebtorDuplicateDAO As AuctionDebtorDuplicateDAO
							Try
								eDbConnection.Open()
							Catch eEx As Exception
								Throw New ApplicationException("Раздел торгов RETP - Не удалось открыть подключение к базе данных во время загрузки списка дублирующихся должников по ИНН.")
							End Try

							eDebtorDuplicateDAO = New AuctionDebtorDuplicateDAO(eDbConnection)
							Try
								' Enterprise installations look up duplicates by the current
								' user's id, and others by the current manager id.
								If Common.Common.g_IsEnterprise = True Then
									debtorsList = eDebtorDuplicateDAO.GetDebtorsDuplicatesByUser(payload, CreditorClaims.WorkspaceState.CurrentUser.Id)
								Else
									debtorsList = eDebtorDuplicateDAO.GetGetDebtorsDuplicatesByManager(payload, CreditorClaims.WorkspaceState.CurrentManagerId)
								End If
							Catch eEx As Exception
								Throw New ApplicationException("Раздел торгов RETP - Не удалось загрузить список дублирующихся должников по ИНН.")
							End Try
							Dim debtorListJson As String = Nothing
							' A null list is still reported as success, with a null JSON string
							' rather than an empty array.
							If debtorsList IsNot Nothing Then
								debtorListJson = JsonConvert.SerializeObject(debtorsList)
							End If

							webView.InvokeExternalObjectSuccess(debtorDuplicateInfoListCommand, debtorListJson)
						End Using
					Catch gEx As Exception
						_log.Error(gEx.Message, gEx)
						webView.InvokeExternalObjectFail(debtorDuplicateInfoListCommand, Nothing)
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Редактировать сведения должников RETP.
		''' </summary>
		Public Sub DoDebtorEditActionAsync(payload As String, webView As UCWebView2Container, debtorDuplicateEditCommand As Guid)
			' Chooses one action per debtor: open the modal debtor form when the properties are
			' editable and a procedure id exists, otherwise delete after confirmation when the
			' debtor is deletable. Success with "True" is sent on every path without an exception,
			' including when the user declines or neither branch applies.
			Task.Run(
				Sub()
					Dim debtorToEdit As DebtorDuplicateInfo = Nothing
					Try
						Try
							debtorToEdit = JsonConvert.DeserializeObject(Of DebtorDuplicateInfo)(payload)
						Catch eEx As Exception
							Throw New ApplicationException("Раздел торгов RETP - Произошла ошибка при десериализации объекта со сведениями дубликата должника.", eEx)
						End Try

						Dim eParentFormOfWebView As Form = TryCast(webView.TopLevelControl, Form)
						If debtorToEdit.DebtorPropsEditable AndAlso debtorToEdit.ManProcId IsNot Nothing Then
							' The form is created and shown on the UI thread through
							' webView.Invoke, because this code runs on a thread-pool thread.
							webView.Invoke(
								Sub()
									Using eDebtorForm As New CreditorClaims.DebtorForm(debtorToEdit.ManProcId.Value)
										eDebtorForm.ShowDialog(eParentFormOfWebView)
									End Using
								End Sub
							)
						ElseIf debtorToEdit.DebtorDeletable Then
							' The debtor currently open in the workspace (AMAState.DebtorID) is
							' never deleted from here, and is skipped without a message.
							If (debtorToEdit.DebtorId <> AMAState.DebtorID) Then
								' Invoke returns Object, so the Yes/No answer from the UI thread
								' is converted with CBool before being tested.
								If CBool(webView.Invoke(
									Function() Alert.YesNoWarning(eParentFormOfWebView, $"Вы уверены что хотите удалить должника [{debtorToEdit.DebtorName}]?"))
								) Then
									Try
										DeptorBO.Delete(debtorToEdit.DebtorId)
									Catch eEx As Exception
										Throw New ApplicationException($"Раздел торгов RETP - Произошла ошибка при попытке удалить должника {debtorToEdit.DebtorName} (ID: {debtorToEdit.DebtorId}).", eEx)
									End Try
								End If
							End If
						End If

						webView.InvokeExternalObjectSuccess(debtorDuplicateEditCommand, True.ToString())
					Catch gEx As Exception
						_log.Error(gEx.Message, gEx)

						Dim eErrorParentForm As Form = TryCast(webView.TopLevelControl, Form)
						' The warning is shown synchronously through Invoke, so the user sees it
						' before the page receives the failure.
						webView.Invoke(Sub() Alert.Warning(eErrorParentForm, "Произошла ошибка при попытке отредактировать данные о должниках."))
						webView.InvokeExternalObjectFail(debtorDuplicateEditCommand, Nothing)
					End Try
				End Sub
			)
		End Sub

		''' <summary>
		''' Property names match the JSON keys "filename" and "file_body_html" sent by the page, so
		''' Json.NET can fill them directly.
		''' </summary>
		Private Class Auction2DocumentInfo
			Public Property filename As String
			Public Property file_body_html As String
		End Class

	End Class

End Namespace
