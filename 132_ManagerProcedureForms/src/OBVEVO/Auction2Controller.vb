' Connects a WebView2-hosted auction page to the desktop side. Each Do…Async request from the page
' runs on a thread-pool task and calls RetpModule, the document generator or the debtor data
' layer. The page gets its answer either through a named script call with a status code and
' callback id, or through the container's request-id callbacks. Every script-answered request is
' wrapped by StartAjax and then FinishAjax or FailAjax, which time it and write start, end and
' error lines to log4net. Work that touches forms or the RetpModule photo functions is marshalled
' onto the UI thread with Invoke, while database reads and document generation stay on the worker
' thread.
Imports System.IO
Imports System.Text
Imports System.Threading

Imports GARTARO.ActionLog.Controllers
Imports GARTARO.ActionLog.Models
Imports GARTARO.Data.CS.AuctionRETP.DAO
Imports GARTARO.Data.CS.AuctionRETP.Models
Imports GARTARO.Data.CS.FileStorage.BO
Imports GARTARO.DBHelpers
Imports GARTARO.WebView2Adapter
Imports Interop.Datamart
Imports Interop.Instruction
Imports ManagerProcedureForms
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase

Imports Newtonsoft.Json
Imports log4net
Imports RetpModule = valvinia.[mod].alravio.binded.[Module]

Namespace OBVEVO
    ''' <summary>
    ''' Derives from CreditorClaims.GridViewBase and adds only command overrides of its own; the
    ''' rest of its members serve requests from the embedded page.
    ''' </summary>
    Public Class Auction2Controller
        Inherits CreditorClaims.GridViewBase

        ''' <summary>
        ''' Timing record for one request, created by StartAjax and passed to FinishAjax or
        ''' FailAjax. Watch measures the duration, Started gives the wall-clock start for the log
        ''' line, and Extra holds a ready-formatted suffix such as the payload length.
        ''' </summary>
        Private Class AjaxCallLog
            Public Action As String
            Public Url As String
            Public Extra As String
            Public Started As Date
            Public Watch As Stopwatch
        End Class

        ''' <summary>
        ''' Shared by all instances and by the shared logging helpers, so the ajax lines of every
        ''' request go to one logger named after this type.
        ''' </summary>
        Private Shared _log As ILog = LogManager.GetLogger(GetType(Auction2Controller))
        ''' <summary>
        ''' Sent as the first script argument on success; set to 200 in the constructor and not
        ''' changed afterwards.
        ''' </summary>
        Private ReadOnly _successCode As Integer
        ''' <summary>
        ''' Sent as the first script argument whenever a request fails or is unknown; set to 400 in
        ''' the constructor.
        ''' </summary>
        Private ReadOnly _errorCode As Integer

        ''' <summary>
        ''' Exposes the shared instance; the setter, Init and every constructor call all replace it.
        ''' </summary>
        Public Shared Property Auction2ControllerInstance As Auction2Controller
            Get
                Return _Instance
            End Get
            Set(value As Auction2Controller)
                _Instance = value
            End Set
        End Property

        Private Shared _Instance As Auction2Controller = Nothing

        ''' <summary>
        ''' Creates a controller for the view; the constructor already stores the new object in
        ''' _Instance, so this assignment repeats it.
        ''' </summary>
        Public Shared Sub Init(view As IView)
            _Instance = New Auction2Controller(view)
        End Sub

        ''' <summary>
        ''' Shape of the JSON the page sends for generation. The property names match the JSON keys
        ''' filename and file_body_html, which both GenerateDocument and SendStatisticsByDocument
        ''' read.
        ''' </summary>
        Private Class Auction2DocumentInfo
            Public Property filename As String
            Public Property file_body_html As String
        End Class

        ''' <summary>
        ''' Instance lock that makes GenerateDocument build one document at a time for this
        ''' controller, even when the page fires several save requests on separate tasks.
        ''' </summary>
        Private ReadOnly _docGenLockObj As New Object

        ''' <summary>
        ''' The base constructor runs first; then this instance becomes the shared one and the two
        ''' status codes are fixed.
        ''' </summary>
        Public Sub New(view As IView)
            MyBase.New(view)
            _Instance = Me
            _successCode = 200
            _errorCode = 400
        End Sub


        ''' <summary>
        ''' Adds no rules of its own: command availability is decided entirely by the base class.
        ''' </summary>
        Public Overrides Function EnabledCommand(id As String) As Boolean
            Return MyBase.EnabledCommand(id)
        End Function

        ''' <summary>
        ''' The wait cursor is set before dispatch and restored in Finally, so it is reset even when
        ''' the command throws and the error box is shown.
        ''' </summary>
        Public Overrides Sub DoCommand(id As String)
            If Not EnabledCommand(id) Then Exit Sub
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case id
                    Case "ServiceInstruction"
                        ' Opens the instruction address through the shell, so the system's default
                        ' handler receives the URL returned by InstructionUrlHelper.
                        Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.ProceduresArchivalManagement_Realize))
                    Case Else
                        ' Any other command id is left to the base grid view.
                        MyBase.DoCommand(id)
                End Select
            Catch ex As Exception
                ' Errors are shown to the user in an error box rather than rethrown to the caller.
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' Same cursor and error handling as the single-argument overload; param is cast only for
        ''' the LClick case.
        ''' </summary>
        Public Overrides Sub DoCommand(id As String, param As Object)
            If Not EnabledCommand(id) Then Exit Sub
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case id
                    Case "LClick"
                        ' An argument that is not a grid data cell throws InvalidCastException
                        ' here, which the Catch shows in an error box.
                        Dim cell As Xceed.Grid.DataCell = CType(param, Xceed.Grid.DataCell)
                    Case Else
                        MyBase.DoCommand(id, param)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' Returns an empty array, so the controller offers no popup actions.
        ''' </summary>
        Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {}
            End Get
        End Property

        ''' <summary>
        ''' Pattern shared by the RETP read requests below. It starts a timed log entry, calls the
        ''' module with the global connection string and sends the returned string to the page
        ''' script with 200, then finishes the log. On any exception it logs the failure, answers
        ''' with 400 and no result, and tries to record an exception statistic. The method returns
        ''' at once because the work runs on a thread-pool task.
        ''' </summary>
        Public Sub DoGetManagerInfoAsync(
                                claimNumber As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("manager.info", url)
                         Try
                             ' Runs on the worker thread, not the UI thread; the result string is
                             ' passed to the page unchanged.
                             Dim result As String = RetpModule.Получить_АУ(Data.DB.g_Connection.ConnectionString, claimNumber)
                             ' InvokeBrowserCode is an Async Sub, so it returns once the script
                             ' call is under way; the duration logged next may not include the
                             ' script's completion.
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке получить информацию об АУ с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 ' Statistic failures are swallowed, so they can neither hide the
                                 ' original error nor escape the task.
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Same flow as DoGetManagerInfoAsync, calling Получить_Должника for the claim.
        ''' </summary>
        Public Sub DoGetDebtorInfoAsync(
                                claimNumber As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("debtor.info", url)
                         Try
                             Dim result As String = RetpModule.Получить_Должника(Data.DB.g_Connection.ConnectionString, claimNumber)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Same flow, calling Получить_Счета; the failure log text is the same one the debtor
        ''' request uses.
        ''' </summary>
        Public Sub DoGetDebtorAccountsAsync(
                                claimNumber As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("debtor.bank-accounts", url)
                         Try
                             Dim result As String = RetpModule.Получить_Счета(Data.DB.g_Connection.ConnectionString, claimNumber)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Passes the requested objectIds array straight to the module together with the claim
        ''' number.
        ''' </summary>
        Public Sub DoGetBankruptObjectsAsync(
                                claimNumber As String, objectIds() As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("debtor.get-bankrupt-objects", url)
                         Try
                             Dim result As String = RetpModule.получить_учетные_единицы(Data.DB.g_Connection.ConnectionString, claimNumber, objectIds)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке найти учетные единицы с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Same flow, passing the page's search text to найти_учетные_единицы.
        ''' </summary>
        Public Sub DoFindBankruptObjectsAsync(
                                claimNumber As String, searchText As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("debtor.find-bankrupt-objects", url)
                         Try
                             Dim result As String = RetpModule.найти_учетные_единицы(Data.DB.g_Connection.ConnectionString, claimNumber, searchText)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке найти учетные единицы с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        Public Sub DoGetManagerProcedureInfoAsync(
                                claimNumber As String, procedureNumber As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("procedure.info", url)
                         Try
                             ' Argument order differs from the other reads: the procedure number
                             ' comes before the claim number.
                             Dim result As String = RetpModule.получить_информацию_о_процедуре(Data.DB.g_Connection.ConnectionString, procedureNumber, claimNumber)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при попытке получить информацию о должнике с помощью модуля RETP.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch
                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Generates a document from the page's JSON while the hosting window is disabled, answers
        ''' the page, and then records a statistic by document type whether generation succeeded or
        ''' not.
        ''' </summary>
        Public Sub DoGenerateDocumentAsync(
            documentJson As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         ' Captured before work starts so the Finally can reactivate the same
                         ' form. It is Nothing when the top-level control is not a Form, and then
                         ' the Finally only re-enables the control.
                         Dim curForm As Form = TryCast(webView.TopLevelControl, Form)
                         ' Only the payload length goes to the log, not the HTML body.
                         Dim ajaxLog = StartAjax("document.save", url, DescribePost(documentJson))
                         Try
                             ' Invoke blocks until the UI thread has disabled the window, so the
                             ' user cannot interact with it while GenerateDocument runs.
                             webView.TopLevelControl.Invoke(Sub()
                                                                webView.TopLevelControl.Enabled = False
                                                            End Sub)
                             ' Runs on the worker thread and waits on _docGenLockObj if another
                             ' generation is in progress; an exception from any of its rethrowing
                             ' steps lands in the Catch below.
                             GenerateDocument(documentJson, curForm)
                             InvokeBrowserCode(webView, scriptName, _successCode, Nothing, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при сохранении документа.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             ' BeginInvoke queues the alert without waiting, so the Finally
                             ' re-enables the window right away instead of after the user closes
                             ' the message.
                             webView.TopLevelControl.BeginInvoke(Sub()
                                                                     Alert.Error("Раздел торгов RETP - Произошла ошибка при сохранении документа.", ex, Nothing)
                                                                 End Sub)
                         Finally
                             'Разблокируем форму
                             webView.TopLevelControl.Invoke(Sub()
                                                                webView.TopLevelControl.Enabled = True
                                                                ' Runs after both success and failure, returning
                                                                ' focus to the form that was disabled.
                                                                If curForm IsNot Nothing Then curForm.Activate()
                                                            End Sub)
                         End Try
                         'Расчет статистики
                         Try
                             ' Runs after the window is unlocked and the page has already been
                             ' answered; any exception here is swallowed, so statistics cannot
                             ' change that answer.
                             SendStatisticsByDocument(documentJson)
                         Catch

                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Photo requests differ from the reads. The connection string and the current procedure id
        ''' from AMAState are read on the worker thread, and the module call itself is marshalled
        ''' onto the UI thread.
        ''' </summary>
        Public Sub DoRetpLotDeletePhotosAsync(
                                payload As String, claimNumber As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("lot.delete-photos", url, DescribePost(payload))
                         Try
                             Dim result As String = Nothing
                             Dim connectionString As String = Data.DB.g_Connection.ConnectionString
                             Dim procedureId As Guid = AMAState.ManProcId
                             ' Invoke is synchronous, so result is assigned before the page is
                             ' answered. An exception thrown inside the delegate is rethrown here
                             ' on the worker thread and reaches the Catch.
                             webView.TopLevelControl.Invoke(Sub() result = RetpModule.lot_delete_photos(connectionString, procedureId, payload, claimNumber))
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при удалении фотографий лота.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch

                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Maps the generated document's file name to a Datamart statistic section by prefix. A
        ''' null JSON string sends nothing.
        ''' </summary>
        Private Sub SendStatisticsByDocument(documentJson As String)
            If documentJson Is Nothing Then
                Return
            End If

            Dim documentInfo As Auction2DocumentInfo = Nothing
            Try
                ' A deserialization failure is logged and ends the method, so no statistic is sent
                ' for malformed JSON.
                documentInfo = JsonConvert.DeserializeObject(Of Auction2DocumentInfo)(documentJson)
            Catch ex As Exception
                _log.Error("Произошла ошибка при десериализации данных о документе RETP 2.", ex)
                Return
            End Try

            'Проверяется, является ли загруженный документ определенным типом.
            If (documentInfo.filename.ToLower().StartsWith("договор_о_задатке")) Then
                DoSendStatisticToDatamart(DMStatisticSections.Auction2_OpenDocument_DogovorOZadatke, Nothing)
            ElseIf (documentInfo.filename.ToLower().StartsWith("договор_купли_продажи")) Then
                DoSendStatisticToDatamart(DMStatisticSections.Auction2_OpenDocument_DogovorKupliProdazhi, Nothing)
            ElseIf (documentInfo.filename.ToLower().StartsWith("акт_приема_передачи")) Then
                DoSendStatisticToDatamart(DMStatisticSections.Auction2_OpenDocument_AktPriemaPeredachiImuschestva, Nothing)
            ElseIf (documentInfo.filename.ToLower().StartsWith("положение_о_торгах")) Then
                DoSendStatisticToDatamart(DMStatisticSections.Auction2_OpenDocument_PolozhenieOTorgah, Nothing)
            Else
                DoSendStatisticToDatamart(DMStatisticSections.Auction2_OpenUnknownDocument, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Same UI-thread flow as DoRetpLotDeletePhotosAsync, passing the reference instead of the
        ''' claim number.
        ''' </summary>
        Public Sub DoRetpLotOpenPhotoAsync(
                                payload As String, reference As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("lot.open-photo", url, DescribePost(payload))
                         Try
                             Dim result As String = Nothing
                             Dim connectionString As String = Data.DB.g_Connection.ConnectionString
                             Dim procedureId As Guid = AMAState.ManProcId
                             webView.TopLevelControl.Invoke(Sub() result = RetpModule.lot_open_photo(connectionString, procedureId, payload, reference))
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при открытии фотографии лота.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch

                             End Try
                         End Try
                     End Sub)
        End Sub


        ''' <summary>
        ''' Same flow, calling lot_read_photo_for_etp with the payload and reference.
        ''' </summary>
        Public Sub DoRetpLotReadPhotoForETPAsync(
                                payload As String, reference As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("lot.read-photo-for-etp", url, DescribePost(payload))
                         Try
                             Dim result As String = Nothing
                             Dim connectionString As String = Data.DB.g_Connection.ConnectionString
                             Dim procedureId As Guid = AMAState.ManProcId
                             webView.TopLevelControl.Invoke(Sub() result = RetpModule.lot_read_photo_for_etp(connectionString, procedureId, payload, reference))
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при чтении фотографии лота для ЭТП.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch

                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Same flow; newDate is passed through as a string without being parsed here.
        ''' </summary>
        Public Sub DoRetpLotNotifyDateChangeAsync(
                                payload As String, reference As String, newDate As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax("lot.notify-date-change", url, DescribePost(payload))
                         Try
                             Dim result As String = Nothing
                             Dim connectionString As String = Data.DB.g_Connection.ConnectionString
                             Dim procedureId As Guid = AMAState.ManProcId
                             webView.TopLevelControl.Invoke(Sub() result = RetpModule.lot_notify_date_change(connectionString, procedureId, payload, reference, newDate))
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при переносе фотографий лота после изменения даты торгов.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch

                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Dispatches five photo actions by name on the UI thread; the same action string also
        ''' names the request in the log.
        ''' </summary>
        Public Sub DoRetpLotAsync(
                                action As String, payload As String, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim ajaxLog = StartAjax(action, url, DescribePost(payload))
                         Try
                             Dim result As String = Nothing
                             Dim connectionString As String = Data.DB.g_Connection.ConnectionString
                             Dim procedureId As Guid = AMAState.ManProcId
                             webView.TopLevelControl.Invoke(Sub()
                                                                ' An action not listed leaves result as Nothing,
                                                                ' which is still sent to the page with the success
                                                                ' code.
                                                                Select Case action
                                                                    Case "lot.photos-for-preview"
                                                                        result = RetpModule.lot_photos_for_preview(connectionString, procedureId, payload)
                                                                    Case "lot.add-photos"
                                                                        result = RetpModule.lot_add_photos(connectionString, procedureId, payload)
                                                                    Case "lot.attach-km-photos"
                                                                        result = RetpModule.lot_attach_km_photos(connectionString, procedureId, payload)
                                                                    Case "lot.open-photos-folder"
                                                                        result = RetpModule.lot_open_photos_folder(connectionString, procedureId, payload)
                                                                    Case "lot.prepare-photos-for-etp"
                                                                        result = RetpModule.lot_prepare_photos_for_etp(connectionString, procedureId, payload)
                                                                End Select
                                                            End Sub)
                             InvokeBrowserCode(webView, scriptName, _successCode, result, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при работе с фотографиями лота.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             Try
                                 DoSendStatisticToDatamart(DMStatisticSections.Auction2_RETP_Exception, Nothing)
                             Catch

                             End Try
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Posts a draft auction announcement through Interop.Elrolor with the window disabled,
        ''' using the same disable, answer and re-enable pattern as document generation.
        ''' </summary>
        Public Sub DoPostDraftTenderAnnouncementOnEFRSBAsync(
                                payload As String, senderId As Guid, messageId As Guid, receiverId As Guid, callbackId As String, scriptName As String,
                                webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         Dim curForm As Form = TryCast(webView.TopLevelControl, Form)
                         Dim ajaxLog = StartAjax("efrsb.public-message", url, DescribePost(payload))
                         Try
                             webView.TopLevelControl.Invoke(Sub()
                                                                webView.TopLevelControl.Enabled = False
                                                            End Sub)

                             ' Unlike the error-path statistics, this call is not wrapped. An
                             ' exception from it goes to the Catch, and the post is not attempted.
                             DoSendStatisticToDatamart(DMStatisticSections.SendElrolorMessageRETP, Nothing)

                             ' Runs on the UI thread and blocks the worker until PostTradeMessage2
                             ' returns; curForm is passed in along with the three ids and the
                             ' payload.
                             webView.TopLevelControl.Invoke(Sub() Interop.Elrolor.PostTradeMessage2(senderId, receiverId, messageId, curForm, payload))
                             InvokeBrowserCode(webView, scriptName, _successCode, Nothing, callbackId)
                             FinishAjax(ajaxLog)
                         Catch ex As Exception
                             FailAjax(ajaxLog, "Раздел торгов RETP - Произошла ошибка при размещении черновика объявления о торгах на ЕФРСБ.", ex)
                             InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                             ' Queued without waiting, as in DoGenerateDocumentAsync, so the
                             ' window is re-enabled before the alert is closed.
                             webView.TopLevelControl.BeginInvoke(Sub()
                                                                     Alert.Error("Раздел торгов RETP - Произошла ошибка при размещении черновика объявления о торгах на ЕФРСБ.", ex, Nothing)
                                                                 End Sub)
                         Finally
                             webView.TopLevelControl.Invoke(Sub()
                                                                webView.TopLevelControl.Enabled = True
                                                                If curForm IsNot Nothing Then curForm.Activate()
                                                            End Sub)
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' First resolves the procedure's auction folder from file storage, then writes the HTML
        ''' body to a time-stamped file and converts it with ComBO.HtmlToWord. It then removes the
        ''' HTML, writes an action-log entry and opens the .doc through the shell. Failures in the
        ''' folder, parsing, writing, conversion and opening steps are rethrown as
        ''' ApplicationException; HTML clean-up and action-log failures are only logged.
        ''' </summary>
        Private Sub GenerateDocument(documentJson As String, curFormContainer As Form)
            ' Serialises generation within this instance: a second request waits here while the
            ' first one's progress form is shown.
            SyncLock _docGenLockObj
                Dim progress = Progress2.Create
                ' Using disposes the progress object after the Finally has closed its form, on
                ' both success and error.
                Using progress
                    progress.ShowForm("Генерация документа торгов", False, curFormContainer)
                    progress.AddMessageToLog("Определение пути до папки процедуры в файловом хранилище..")

                    ' Stays empty until the HTML path is known, so the Finally deletes nothing
                    ' when a failure happens earlier.
                    Dim fileRef As String = ""
                    Dim docNameDoc As String = Nothing
                    Try
                        'Получение пути до файлового хранилища
                        Dim conn As IDbConnection = DbConnectionUtils.GetConnectionByConfig()
                        Dim folderPath As String = ""
                        ' The connection stays open through the action-log write, which reuses it,
                        ' and is disposed before the document is opened.
                        Using conn
                            Try
                                conn.Open()
                            Catch ex As Exception
                                Throw New ApplicationException("Ошибка при открытии подключения к базе данных.", ex)
                            End Try
                            Dim fileStorageBO = New GARTARO.Data.CS.FileStorage.BO.FileStorageBO(conn)
                            Try
                                ' The folder is derived from the current procedure id in AMAState,
                                ' not from anything in the document JSON.
                                folderPath = fileStorageBO.GetAuctionFolder(AMAState.ManProcId, Nothing)
                            Catch ex As Exception
                                Throw New ApplicationException("Ошибка во время получения пути до файлового хранилища", ex)
                            End Try

                            'Создание папки под документ торгов в файловом хранилище.
                            If Not Directory.Exists(folderPath) Then Directory.CreateDirectory(folderPath)
                            progress.AddMessageToLog("..Получение пути до папки процедуры в файловом хранилище завершено.")
                            progress.AddMessageToLog("Десериализация данных о документе..")

                            'Десериализация данных о документе.
                            Dim documentInfo As Auction2DocumentInfo = Nothing
                            Try
                                ' Parsed only after the folder has been resolved and created, so a
                                ' malformed payload still leaves that folder in place.
                                documentInfo = JsonConvert.DeserializeObject(Of Auction2DocumentInfo)(documentJson)
                            Catch ex As Exception
                                Throw New ApplicationException("Произошла ошибка при десериализации данных о документе RETP.", ex)
                            End Try

                            progress.AddMessageToLog("..Десериализация данных о документе завершена.")

                            'Создание временного HTML файла документа торгов.
                            Dim docNameHTML As String = Path.GetFileNameWithoutExtension(documentInfo.filename)
                            ' The ticks suffix keeps repeated generations of one document apart.
                            ' "report.docx" at ticks 123 becomes "report_123.html", and the
                            ' converted file is then expected as "report_123.doc".
                            docNameHTML &= String.Format("_{0}.html", Date.Now.Ticks)
                            Try
                                fileRef = Path.Combine(folderPath, docNameHTML)
                                progress.AddMessageToLog($"Сохранение файла документа в виде HTML по пути '{fileRef}'..")
                                ' File.WriteAllText with Encoding.UTF8 writes the HTML as UTF-8
                                ' preceded by a byte-order mark.
                                File.WriteAllText(fileRef, documentInfo.file_body_html, Encoding.UTF8)
                                progress.AddMessageToLog("..Сохранение файла документа в виде HTML успешно завершено.")
                            Catch ex As Exception
                                Throw New ApplicationException("Произошла ошибка при сохранении временного HTML документа загруженного с сайта RETP.", ex)
                            End Try

                            'Конвертация файла в .doc
                            Try
                                progress.AddMessageToLog("Преобразование документа в .DOC..")
                                ' The conversion is expected to leave a .doc next to the HTML with
                                ' the same base name; the following lines build that path rather
                                ' than receiving one from the call.
                                ComBO.HtmlToWord(fileRef, True, False)
                                progress.AddMessageToLog("..Преобразование документа в .DOC успешно завершено.")
                            Catch ex As Exception
                                Throw New ApplicationException("Произошла ошибка во время преобразования HTML файла документа в .DOC.", ex)
                            End Try

                            ' Rebuilds the path from fileRef: "folder\report_123.html" gives
                            ' "folder\report_123", then "folder\report_123.doc".
                            docNameDoc = Path.Combine(Path.GetDirectoryName(fileRef), Path.GetFileNameWithoutExtension(fileRef))
                            docNameDoc = $"{docNameDoc}.doc"

                            'Удаление временного файла документа.
                            If File.Exists(docNameDoc) AndAlso File.Exists(fileRef) Then
                                ' Reached only when the .doc exists; otherwise the HTML is left
                                ' for the Finally to remove.
                                progress.AddMessageToLog("Удаление файла документа HTML..")
                                Try
                                    File.Delete(fileRef)
                                    progress.AddMessageToLog("..Удаление файла документа HTML успешно завершено.")
                                Catch ex As Exception
                                    _log.Error("Произошла ошибка при удалении временного файла HTML по торгам.", ex)
                                    progress.AddMessageToLog($"..Удаление файла документа HTML завершилось с ошибкой '{ex.Message}'.")
                                End Try
                            End If

                            'Сохранение записи в журнал действий пользователя о генерации документа.
                            Try
                                progress.AddMessageToLog("Сохранение записи о генерации документа в журнал действий пользователя..")

                                Dim actLoggerDbModel As ActionLogDBModel = Nothing
                                Dim messageText As StringBuilder = New StringBuilder()
                                ' The message names the file and its full path; the same path is
                                ' also passed as the record's last argument.
                                messageText.AppendLine($"Был сгенерирован документ «{Path.GetFileName(docNameDoc)}»").AppendLine()
                                messageText.AppendLine($"Расположение документа «{docNameDoc}».")
                                actLoggerDbModel = ActionLogController.GetDbModel(
                                        AMAState.ManProcId,
                                        CreditorClaims.WorkspaceState.CurrentUser.Id,
                                        "Генерация документа",
                                        "Документы",
                                        messageText.ToString(),
                                        "",
                                        Guid.Empty,
                                        Guid.Empty,
                                        Date.Now,
                                        docNameDoc)
                                ' Uses the still-open connection from the Using block; a failure
                                ' here is logged and generation continues.
                                ActionLogController.CreateNewRecordInDB(conn, actLoggerDbModel)
                                progress.AddMessageToLog("..Сохранение записи о генерации документа в журнал действий пользователя успешно завершено.")
                            Catch ex As Exception
                                _log.Error("Раздел торгов RETP - Произошла ошибка при сохранении записи о генерации документа в журнал действий пользователя.", ex)
                            End Try
                        End Using



                        'Открытие сохраненного документа в MS WORD.
                        If Not String.IsNullOrEmpty(docNameDoc) AndAlso File.Exists(docNameDoc) Then
                            Try
                                progress.AddMessageToLog("Открытие документа в Microsoft Word..")
                                ' Opens the .doc through its shell association. The step is
                                ' skipped without error when conversion produced no file.
                                Process.Start(docNameDoc)
                                progress.AddMessageToLog("..Открытие документа в Microsoft Word успешно завершено.")
                            Catch ex As Exception
                                Throw New ApplicationException("Произошла ошибка при открытии документа в Microsoft Word.", ex)
                            End Try
                        End If

                    Finally
                        Try
                            ' Covers every exit path. After success the file is normally gone
                            ' already; after a failure between writing and deletion it is removed
                            ' here.
                            If Not String.IsNullOrEmpty(fileRef) AndAlso File.Exists(fileRef) Then
                                File.Delete(fileRef)
                            End If
                        Catch ex As Exception
                            _log.Error("Произошла ошибка при удалении временного файла HTML по торгам.", ex)
                        End Try
                        ' Closes the progress form before the lock is released, so the next
                        ' waiting request shows its own form.
                        progress.CloseForm()
                    End Try
                End Using
            End SyncLock
        End Sub

        ''' <summary>
        ''' Null action and extra become empty and the URL is shortened by TrimUrl. The start line
        ''' records the time to milliseconds and the managed thread id, which tells concurrent
        ''' requests apart.
        ''' </summary>
        Private Shared Function StartAjax(action As String, url As String, Optional extra As String = Nothing) As AjaxCallLog
            Dim log As New AjaxCallLog() With {
                .Action = If(action, String.Empty),
                .Url = TrimUrl(url),
                .Extra = If(extra, String.Empty),
                .Started = DateTime.Now,
                .Watch = Stopwatch.StartNew()
            }
            _log.Info($"ajax начало {log.Started:yyyy-MM-dd HH:mm:ss.fff} поток={Thread.CurrentThread.ManagedThreadId} action={log.Action} url={log.Url}{FormatExtra(log.Extra)}")
            Return log
        End Function

        Private Shared Sub FinishAjax(callLog As AjaxCallLog)
            ' The duration runs from StartAjax to here; the end line omits Extra, which appears
            ' only in start and error lines.
            callLog.Watch.Stop()
            Dim ended As Date = DateTime.Now
            _log.Info($"ajax конец {ended:yyyy-MM-dd HH:mm:ss.fff} длительность={callLog.Watch.ElapsedMilliseconds} мс поток={Thread.CurrentThread.ManagedThreadId} action={callLog.Action} url={callLog.Url}")
        End Sub

        Private Shared Sub FailAjax(callLog As AjaxCallLog, errorText As String, ex As Exception)
            ' The guard lets FailAjax handle an entry whose watch has already been stopped.
            If callLog.Watch.IsRunning Then callLog.Watch.Stop()
            Dim ended As Date = DateTime.Now
            ' The caller's error text comes first, followed by the same timing fields as the end
            ' line plus the extra suffix.
            Dim message As String = $"{errorText} ajax ошибка {ended:yyyy-MM-dd HH:mm:ss.fff} длительность={callLog.Watch.ElapsedMilliseconds} мс поток={Thread.CurrentThread.ManagedThreadId} action={callLog.Action} url={callLog.Url}{FormatExtra(callLog.Extra)}"
            ' Nothing is passed by DoGetUnknownFunctionResultAsync, which has no exception to
            ' attach.
            If ex Is Nothing Then
                _log.Error(message)
            Else
                _log.Error(message, ex)
            End If
        End Sub

        Private Shared Function TrimUrl(url As String) As String
            ' URLs of up to 500 characters pass through unchanged and null becomes an empty
            ' string. A 1200-character URL becomes its first 500 characters followed by "... (1200
            ' симв.)".
            If String.IsNullOrEmpty(url) OrElse url.Length <= 500 Then
                Return If(url, String.Empty)
            End If
            Return url.Substring(0, 500) & $"... ({url.Length} симв.)"
        End Function

        ''' <summary>
        ''' Logs only whether a payload exists and its length; a 42-character payload gives
        ''' "post=строка 42 симв.".
        ''' </summary>
        Private Shared Function DescribePost(post As String) As String
            If post Is Nothing Then
                Return "post=нет"
            End If
            Return $"post=строка {post.Length} симв."
        End Function

        ''' <summary>
        ''' Adds the separating space only when there is something to append, so lines without extra
        ''' text end right after the URL.
        ''' </summary>
        Private Shared Function FormatExtra(extra As String) As String
            If String.IsNullOrEmpty(extra) Then Return String.Empty
            Return " " & extra
        End Function

        ''' <summary>
        ''' Logs a request that has no work to time: the start and end lines are written back to
        ''' back, with the extra text reduced to its length by DescribePost.
        ''' </summary>
        Friend Shared Sub LogInstantAjax(action As String, url As String, extra As String)
            FinishAjax(StartAjax(action, url, DescribePost(extra)))
        End Sub

        ''' <summary>
        ''' Writes a start line and then an error line for a failure reported from elsewhere; the
        ''' logged duration is close to zero.
        ''' </summary>
        Friend Shared Sub LogAjaxError(action As String, url As String, errorText As String, ex As Exception)
            FailAjax(StartAjax(action, url), errorText, ex)
        End Sub

        ''' <summary>
        ''' Answer for page requests that match no handler: an error line is logged and the script
        ''' receives 400 with no result.
        ''' </summary>
        Public Sub DoGetUnknownFunctionResultAsync(callbackId As String, scriptName As String, webView As UCWebView2Container, Optional url As String = Nothing)
            Task.Run(Sub()
                         FailAjax(StartAjax("unknown", url), "Раздел торгов RETP - Неизвестный ajax-запрос.", Nothing)
                         InvokeBrowserCode(webView, scriptName, _errorCode, Nothing, callbackId)
                     End Sub)
        End Sub


        ''' <summary>
        ''' Answers through the request-id callbacks instead of a named script. Duplicates are
        ''' looked up by INN: per current user when g_IsProPlus is set, per current manager
        ''' otherwise.
        ''' </summary>
        Public Sub GetDuplicateDebtorsAsync(inn As String, webView As UCWebView2Container, requestId As Guid)
            Task.Run(Sub()
                         Dim res As IEnumerable(Of DebtorDuplicateInfo) = Nothing
                         Dim conn As IDbConnection = DbConnectionUtils.GetConnectionByConfig()
                         Try
                             ' Using disposes the connection even on failure. Open and lookup
                             ' errors are rethrown as ApplicationException and reported through
                             ' InvokeExternalObjectFail.
                             Using conn
                                 'Открытие подключения к БД.
                                 Try
                                     conn.Open()
                                 Catch ex As Exception
                                     Throw New ApplicationException("Раздел торгов RETP - Не удалось открыть подключение к базе данных во время загрузки списка дублирующихся должников по ИНН.")
                                 End Try

                                 'Получение списка дублирующихся должников по ИНН.
                                 Dim debtorDAO = New AuctionDebtorDuplicateDAO(conn)
                                 Try
                                     If Common.Common.g_IsProPlus Then
                                         res = debtorDAO.GetDebtorsDuplicatesByUser(inn, CreditorClaims.WorkspaceState.CurrentUser.Id)
                                     Else
                                         res = debtorDAO.GetGetDebtorsDuplicatesByManager(inn, CreditorClaims.WorkspaceState.CurrentManagerId)
                                     End If
                                 Catch ex As Exception
                                     Throw New ApplicationException("Раздел торгов RETP - Не удалось загрузить список дублирующихся должников по ИНН.")
                                 End Try

                                 'Конвертация результата в JSON.
                                 Dim res_json As String = Nothing
                                 ' A Nothing result is sent as a Nothing JSON string, still
                                 ' through the success callback.
                                 If res IsNot Nothing Then
                                     res_json = JsonConvert.SerializeObject(res)
                                 End If

                                 'Отправка результата в браузер.
                                 webView.InvokeExternalObjectSuccess(requestId, res_json)
                             End Using
                         Catch ex As Exception
                             ' Logged with the wrapper's message text, then the page's request is
                             ' failed with no payload.
                             _log.Error(ex.Message, ex)
                             webView.InvokeExternalObjectFail(requestId, Nothing)
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' The payload describes one duplicate debtor. Editing opens the debtor form modally,
        ''' deletion needs the user's confirmation, and the page gets success with "True" whether or
        ''' not anything changed.
        ''' </summary>
        Public Sub DoDebtorEditActionAsync(payload As String, webView As UCWebView2Container, requestId As Guid)
            Task.Run(Sub()
                         Dim actRes As DebtorDuplicateInfo = Nothing
                         Try
                             Try
                                 actRes = JsonConvert.DeserializeObject(Of DebtorDuplicateInfo)(payload)
                             Catch ex As Exception
                                 Throw New ApplicationException("Раздел торгов RETP - Произошла ошибка при десериализации объекта со сведениями дубликата должника.", ex)
                             End Try

                             ' Owner form for the dialogs; Nothing when the top-level control is
                             ' not a Form.
                             Dim actFrm As Form = TryCast(webView.TopLevelControl, Form)
                             ' Editing takes precedence: a debtor that is editable with a
                             ' procedure id is only edited, even if it is also deletable.
                             If actRes.DebtorPropsEditable AndAlso actRes.ManProcId.HasValue Then
                                 ' webView.Invoke runs the dialog on the UI thread and blocks the
                                 ' task until the form closes.
                                 webView.Invoke(Sub()
                                                    Using actForm As New DebtorForm(actRes.ManProcId.Value)
                                                        actForm.ShowDialog(actFrm)
                                                    End Using
                                                End Sub)
                             ElseIf actRes.DebtorDeletable AndAlso actRes.DebtorId <> AMAState.DebtorID AndAlso CBool(webView.Invoke(Function() Alert.YesNoWarning(actFrm, $"Вы уверены что хотите удалить должника [{actRes.DebtorName}]?"))) Then
                                 ' Reached only for a deletable debtor that is not the one in
                                 ' AMAState.DebtorID, after the user answered yes. AndAlso keeps
                                 ' the question from appearing unless the first two checks pass.
                                 Try
                                     ' Runs on the worker thread; a failure is wrapped with the
                                     ' debtor's name and id for the log.
                                     DeptorBO.Delete(actRes.DebtorId)
                                 Catch ex As Exception
                                     Throw New ApplicationException($"Раздел торгов RETP - Произошла ошибка при попытке удалить должника {actRes.DebtorName} (ID: {actRes.DebtorId}).", ex)
                                 End Try
                             End If

                             ' Also sent when neither branch ran or the user declined the
                             ' deletion.
                             webView.InvokeExternalObjectSuccess(requestId, True.ToString())
                         Catch ex As Exception
                             _log.Error(ex.Message, ex)
                             ' Invoke waits for Alert.Warning to return before the failure
                             ' callback is sent to the page.
                             Dim errFrm As Form = TryCast(webView.TopLevelControl, Form)
                             webView.Invoke(Sub() Alert.Warning(errFrm, "Произошла ошибка при попытке отредактировать данные о должниках."))
                             webView.InvokeExternalObjectFail(requestId, Nothing)
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Async Sub: the caller moves on without waiting for the script call. An exception from
        ''' the awaited call is logged here. The arguments go to the script in the
        ''' order: status code, result, callback id.
        ''' </summary>
        Private Async Sub InvokeBrowserCode(webView As UCWebView2Container, scriptName As String, ParamArray args() As Object)
            ' Awaiting inside Try lets a failed script call be logged here, since an exception
            ' escaping an Async Sub cannot be caught by its caller.
            Try
                Await webView.InvokeScript(scriptName, args)
            Catch eEx As Exception
                _log.Error("Раздел торгов RETP - Произошла ошибка при вызове скрипта в браузере.", eEx)
            End Try
        End Sub
    End Class
End Namespace
