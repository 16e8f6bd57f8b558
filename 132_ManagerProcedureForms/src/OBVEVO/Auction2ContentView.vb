' Shows the RETP auction web page, or a local error page, in this view's browser control, and
' serves as the script object named "retp" that the loaded page calls back into. LoadData and
' RefreshView choose the page from licence state and debtor data. The RETP URL carries the current
' debtor's and manager's identifiers. Page requests arrive through ajax, which reads an action
' from the request URL and forwards it, with the request id, callback name and browser, to the
' shared Auction2Controller instance, which handles the work and the reply. The navigation
' handlers track each navigation's URL by id, so that a failed RETP load can be swapped for the
' connection-error page, and they clear the flag that ReconnectToRetp sets. Methods that return a
' GUID string give the page a handle that is later completed through the browser's
' InvokeExternalObjectSuccess.
Imports OBVEVO.Domain
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
Imports GARTARO.WebView2Adapter
Imports System.IO
Imports System.Threading
Imports log4net
Imports System.Diagnostics

Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Windows.Forms
Imports ManagerProcedureForms
Imports Interop.Datamart

Namespace OBVEVO
''' <summary>
''' COM visibility lets this instance be handed to the browser as the page's script object, which
''' every navigation method does before it navigates.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class Auction2ContentView
    Inherits BaseContentView
    Implements IUserPermissionChecker, IAuctionRETPExternal

    ''' <summary>
    ''' Receives the page's own debug messages through write_to_log, and the errors from the
    ''' background launcher tasks.
    ''' </summary>
    Protected WithEvents _log As ILog = LogManager.GetLogger(GetType(Auction2ContentView))

    Public Sub New()
        IsShowInstruction = True
        InitializeComponent()
    End Sub


#Region " Properties "

    Public Overrides Property Controller As IController
        Get
            ' The getter ignores the base value and returns the shared controller singleton; the
            ' setter stores only into the base, so an assigned controller is not what this
            ' property reads back.
            Return Auction2Controller.Auction2ControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

#End Region ' Properties


#Region " Methods "

    ''' <summary>
    ''' Nothing is prepared here; the page is chosen on every LoadData and RefreshView instead.
    ''' </summary>
    Protected Overrides Sub InitView()
    End Sub

    Public Overrides Sub LoadData()
        ' Loading and refreshing run the same page choice, so the RETP URL is rebuilt from the
        ' current debtor, manager and licence state each time.
        NavigateToPageByConditions()
    End Sub

    Public Overrides Sub RefreshView()
        NavigateToPageByConditions()
    End Sub

    Private Sub NavigateToPageByConditions()
        ' RETP opens only when the host is neither a trial nor past its support period. For
        ' example, IsTrial False with IsSupportExpired True leads to the inactive-support page.
        If Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired Then
            NavigateToRetp()
        Else
            NavigateToInactiveSupportPage()
        End If
    End Sub

    Private Sub NavigateToRetp()
        ' If the debtor row is missing, INN, OGRN and SNILS stay empty strings and are still sent
        ' in the URL.
        Dim debtor As DeptorDS = DeptorBO.GetById(AMAState.DebtorID)
        Dim inn As String = String.Empty
        Dim ogrn As String = String.Empty
        Dim snils As String = String.Empty
        If debtor.Deptor.Count > 0 Then
            With debtor.Deptor(0)
                inn = .inn
                ogrn = .ogrn
                snils = .snils
            End With
        End If

        ' An empty INN skips the lookup and leaves the count at 0, so such a debtor goes to RETP
        ' rather than to the duplicate page.
        Dim countDebtorsWithSameINN = 0
        If Not String.IsNullOrEmpty(inn) Then
            countDebtorsWithSameINN = DeptorBO.GetCountDebtorsByInn(inn, Nothing)
        End If

        ' Zero or one record with this INN counts as unique. With a count of 2, the
        ' duplicate-debtors page opens with that INN.
        If countDebtorsWithSameINN <= 1 Then
            ' The manager's INN comes from the workspace's current manager and is empty when no
            ' row is found.
            Dim arbitr As ManagerDS = ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId)
            Dim innM = String.Empty
            If arbitr.Manager.Count > 0 Then
                innM = arbitr.Manager(0).inn
            End If

            ' With no current licence, the null-conditional yields Nothing. The next line turns
            ' that into an empty string, so the URL carries "token=".
            Dim token As String = LicenseManager2.CurrentLicense?.license_id
            If token Is Nothing Then token = String.Empty

            Dim Ver As String = Common.Settings.Instance.PRODUCT_VERSION
            Dim Edition As String = CreditorClaims.WorkspaceState.ProductEdition

            Dim retpUrl As String = Common.Settings.Instance.RetpLink
            ' OGRN and SNILS pass through Uri.EscapeDataString, while the other values are
            ' inserted as they are. For example, with debtor INN "7701" and manager INN "5000",
            ' the query begins "?debtor=7701&manager=5000&deb[INN]=7701", and platform is fixed to
            ' "ama".
            retpUrl += $"?debtor={inn}&manager={innM}&deb[INN]={inn}&deb[OGRN]={Uri.EscapeDataString(ogrn)}&deb[SNILS]={Uri.EscapeDataString(snils)}&token={token}&ver={Ver}&platform=ama&edition={Edition}"

            ' The script object's name and instance are set before Navigate, so the page that
            ' loads can reach this view as "retp".
            browser.ObjectForScriptingName = "retp"
            browser.ObjectForScriptng = Me
            browser.Navigate(retpUrl)
        Else
            NavigateToDublicateDebtorsErrorPage(inn)
        End If
    End Sub

    Private Sub NavigateToDublicateDebtorsErrorPage(inn As String)
        ' The local error page takes a "page" query value that picks its view. Here the duplicate
        ' view also receives the INN.
        Dim pageUri As Uri = New Uri(Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))
        browser.ObjectForScriptingName = "retp"
        browser.ObjectForScriptng = Me
        browser.Navigate(pageUri.ToString() + $"?page=duplicate_debtors_error&inn={inn}")
    End Sub

    Private Sub NavigateToInactiveSupportPage()
        Dim pageUri As Uri = New Uri(Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))
        browser.ObjectForScriptingName = "retp"
        browser.ObjectForScriptng = Me
        browser.Navigate(pageUri.ToString() + $"?page=inactive_support")
    End Sub

    Private Sub NavigateToInternetConnectionErrorPage()
        Dim pageUri As Uri = New Uri(Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))
        browser.ObjectForScriptingName = "retp"
        browser.ObjectForScriptng = Me
        ' With no query string, the error page shows its default view, which is used after a
        ' failed RETP connection.
        browser.Navigate(pageUri.ToString())
    End Sub

    ''' <summary>
    ''' Serialises ajax calls: each request's parsing and dispatch run one at a time, even when the
    ''' page fires several.
    ''' </summary>
    Private ReadOnly ajaxLockObj As New Object()

    ''' <summary>
    ''' Routes one page request by its "action" query value. Every forwarded call passes requestId,
    ''' callbackName and the browser, so the controller can answer the right page callback.
    ''' </summary>
    Public Sub ajax(ByVal requestId As String, ByVal httpMethod As String, ByVal requestUrl As String, ByVal requestBody As String, ByVal callbackName As String) Implements IAuctionRETPExternal.ajax
        SyncLock ajaxLockObj
            ' The query of requestUrl supplies both the action and its parameters. A missing
            ' action leaves "", which matches no case and falls through to the unknown-function
            ' reply.
            Dim cfg = New UrlGetParamsCollection(requestUrl)

            Dim action As String = ""
            If cfg.UrlParams.ContainsKey("action") Then
                action = cfg.UrlParams("action")
            End If

            Dim params As Dictionary(Of String, String) = cfg.UrlParams

            Dim auctionCtrl = Auction2Controller.Auction2ControllerInstance
            ' Any case whose method or parameter check fails leaves this False, and the request is
            ' then passed to DoGetUnknownFunctionResultAsync. For example, a POST for
            ' "manager.info" gets that reply.
            Dim wasActionInProcess As Boolean = False

            Select Case action
                Case "manager.info"
                    If httpMethod = "GET" AndAlso params.ContainsKey("inn") Then
                        auctionCtrl.DoGetManagerInfoAsync(params("inn"), requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "debtor.info"
                    If httpMethod = "GET" AndAlso params.ContainsKey("inn") Then
                        auctionCtrl.DoGetDebtorInfoAsync(params("inn"), requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "debtor.bank-accounts"
                    If httpMethod = "GET" AndAlso params.ContainsKey("inn") Then
                        auctionCtrl.DoGetDebtorAccountsAsync(params("inn"), requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "debtor.get-bankrupt-objects"
                    If httpMethod = "GET" AndAlso params.ContainsKey("inn") AndAlso params.ContainsKey("ama_ids") Then

                        ' ama_ids arrives as a JSON array of strings in the query. For example,
                        ' ["1","2"] becomes the array {"1","2"}.
                        Dim idsString As String = params("ama_ids")

                        Dim jsonParser As New JavaScriptSerializer()
                        Dim ids() As String = jsonParser.Deserialize(Of String())(idsString)

                        auctionCtrl.DoGetBankruptObjectsAsync(params("inn"), ids, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "debtor.find-bankrupt-objects"
                    If httpMethod = "GET" AndAlso params.ContainsKey("inn") AndAlso params.ContainsKey("search_string") Then

                        Dim searchString As String = params("search_string")

                        auctionCtrl.DoFindBankruptObjectsAsync(params("inn"), searchString, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "procedure.info"
                    ' Unlike the other lookups, this one needs both the "debtor" and "manager"
                    ' parameters, not "inn".
                    If httpMethod = "GET" AndAlso params.ContainsKey("debtor") AndAlso params.ContainsKey("manager") Then
                        auctionCtrl.DoGetManagerProcedureInfoAsync(params("debtor"), params("manager"), requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If

                Case "document.save"
                    If httpMethod = "POST" Then
                        ' The POST body is forwarded unparsed; the controller interprets it.
                        auctionCtrl.DoGenerateDocumentAsync(requestBody, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If

                Case "efrsb.public-message"
                    Dim jsonTxt As String = Nothing

                    ' A POST body is unwrapped first, because it may arrive as a JSON string
                    ' literal. A GET takes json_txt from the query. If neither gives text, the
                    ' request falls to the unknown-function reply.
                    If httpMethod = "POST" AndAlso Not String.IsNullOrWhiteSpace(requestBody) Then
                        jsonTxt = UnwrapPostedJson(requestBody)
                    ElseIf httpMethod = "GET" AndAlso params.ContainsKey("json_txt") Then
                        jsonTxt = params("json_txt")
                    End If

                    If Not String.IsNullOrWhiteSpace(jsonTxt) Then
                        ' The current manager, debtor and procedure ids come from workspace state,
                        ' not from the request.
                        auctionCtrl.DoPostDraftTenderAnnouncementOnEFRSBAsync(jsonTxt, CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If

                Case "statistic.save-lot-info"
                    If httpMethod = "GET" Then
                        ' The request is logged at once, and the statistic is sent with no
                        ' requestId or callback, so nothing is routed back to the page for it.
                        Auction2Controller.LogInstantAjax(action, requestUrl, requestBody)

                        auctionCtrl.DoSendStatisticToDatamart(DMStatisticSections.SaveLotInfoRETP, Nothing)
                        wasActionInProcess = True
                    End If
                ' A GET with a url parameter counts as handled, so it is not answered through
                ' DoGetUnknownFunctionResultAsync.
                Case "trade-etp.open"
                    Dim url As String = Nothing

                    If httpMethod = "GET" AndAlso params.TryGetValue("url", url) Then
                        Try
                            ' Only http and https URLs are passed to the shell. Other schemes are
                            ' silently skipped, yet are still logged and count as handled.
                            If url.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                                Process.Start(url)
                            End If
                            Auction2Controller.LogInstantAjax(action, requestUrl, requestBody)
                        Catch ex As Exception
                            Auction2Controller.LogAjaxError(action, requestUrl, "Раздел торгов RETP - Ошибка при открытии ссылки ЭТП.", ex)
                        End Try
                        wasActionInProcess = True
                    End If

                ' These five actions share one call, and the action name tells DoRetpLotAsync
                ' which operation to perform. A non-empty json_txt is required.
                Case "lot.photos-for-preview", "lot.add-photos", "lot.attach-km-photos", "lot.open-photos-folder", "lot.prepare-photos-for-etp" ' Список actions, где нужно прочитать JSON
                    Dim jsonTxt As String = Nothing

                    If httpMethod = "GET" AndAlso params.TryGetValue("json_txt", jsonTxt) AndAlso Not String.IsNullOrEmpty(jsonTxt) Then
                        auctionCtrl.DoRetpLotAsync(action, jsonTxt, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If

                Case "lot.delete-photos"
                    Dim jsonTxt As String = Nothing
                    Dim jsonFilenames As String = Nothing
                    If httpMethod = "GET" AndAlso params.TryGetValue("json_txt", jsonTxt) AndAlso Not String.IsNullOrEmpty(jsonTxt) Then
                        ' The filenames parameter is optional and stays Nothing when absent.
                        params.TryGetValue("filenames", jsonFilenames)

                        auctionCtrl.DoRetpLotDeletePhotosAsync(jsonTxt, jsonFilenames, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "lot.open-photo"
                    Dim jsonTxt As String = Nothing
                    Dim filename As String = Nothing
                    If httpMethod = "GET" AndAlso params.TryGetValue("json_txt", jsonTxt) AndAlso Not String.IsNullOrEmpty(jsonTxt) Then
                        ' The filename is optional and passed as Nothing when missing.
                        params.TryGetValue("filename", filename)

                        auctionCtrl.DoRetpLotOpenPhotoAsync(jsonTxt, filename, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
                Case "lot.read-photo-for-etp"
                    Dim jsonTxt As String = Nothing
                    Dim filename As String = Nothing
                    If httpMethod = "GET" AndAlso params.TryGetValue("json_txt", jsonTxt) AndAlso Not String.IsNullOrEmpty(jsonTxt) Then
                        params.TryGetValue("filename", filename)

                        ' As with opening a photo, only json_txt is required and the filename may
                        ' be Nothing.
                        auctionCtrl.DoRetpLotReadPhotoForETPAsync(jsonTxt, filename, requestId, callbackName, browser, requestUrl)

                        wasActionInProcess = True
                    End If
                Case "lot.notify-date-change"
                    Dim jsonTxt As String = Nothing
                    ' No HTTP method is checked here. json_txt comes from the query, or from the
                    ' body when the query value is absent or empty.
                    If Not params.TryGetValue("json_txt", jsonTxt) OrElse String.IsNullOrEmpty(jsonTxt) Then
                        jsonTxt = requestBody
                    End If

                    If Not String.IsNullOrEmpty(jsonTxt) Then
                        Dim oldDate As String = Nothing
                        Dim newDate As String = Nothing
                        ' Snake-case date names take priority, and camel-case names are the
                        ' fallback. For example, old_date "" with oldDate "01.02" yields "01.02".
                        ' Either date can end up Nothing.
                        If Not params.TryGetValue("old_date", oldDate) OrElse String.IsNullOrEmpty(oldDate) Then
                            params.TryGetValue("oldDate", oldDate)
                        End If
                        If Not params.TryGetValue("new_date", newDate) OrElse String.IsNullOrEmpty(newDate) Then
                            params.TryGetValue("newDate", newDate)
                        End If

                        auctionCtrl.DoRetpLotNotifyDateChangeAsync(jsonTxt, oldDate, newDate, requestId, callbackName, browser, requestUrl)
                        wasActionInProcess = True
                    End If
            End Select

            If Not wasActionInProcess Then
                auctionCtrl.DoGetUnknownFunctionResultAsync(requestId, callbackName, browser, requestUrl)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the inner text when the input is a JSON string literal. For example, the quoted text
    ''' "{\"a\":1}" becomes {"a":1}. Anything else, or a literal that fails to parse or decodes to
    ''' empty, is returned trimmed. Nothing becomes "". MaxJsonLength is raised so the serializer's
    ''' default size limit does not reject long bodies.
    ''' </summary>
    Private Function UnwrapPostedJson(i As String) As String
        Dim trimmed As String = If(i, String.Empty).Trim()

        ' A leading quote with at least two characters marks a possible string literal. Plain JSON
        ' objects skip deserialisation.
        If trimmed.Length >= 2 AndAlso trimmed(0) = ControlChars.Quote Then
            Try
                Dim result As String = New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}.Deserialize(Of String)(trimmed)
                If Not String.IsNullOrEmpty(result) Then
                    Return result
                End If
            Catch
            End Try
        End If

        Return trimmed
    End Function

    ''' <summary>
    ''' Lets the page write into this view's logger at Debug level.
    ''' </summary>
    Public Sub write_to_log(ByVal message As String) Implements IAuctionRETPExternal.write_to_log
        _log.Debug(message)
    End Sub

    Public Function GetIsTrial() As Boolean Implements IAuctionRETPExternal.GetIsTrial
        Return Launcher.Host.IsTrial
    End Function

    Public Function GetInfoEmail() As String Implements IAuctionRETPExternal.GetInfoEmail
        Return Common.Settings.Instance.InfoEmail
    End Function

    Public Function GetSupportPhonenumbers() As String Implements IAuctionRETPExternal.GetSupportPhonenumbers
        ' The phone list is serialised to JSON text, since the script call returns a string.
        Return JsonConvert.SerializeObject(Common.Settings.Instance.SupportPhoneNumbers)
    End Function

    Public Function OpenDordadorSite() As String Implements IAuctionRETPExternal.OpenDordadorSite
        ' Returns a fresh GUID at once. A background task pauses 500 ms, opens the link and then
        ' reports success with that GUID. The report sits after the catch, so it is sent even when
        ' opening fails.
        Dim g As Guid = Guid.NewGuid()
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    Process.Start("https://vendor.example/")
                Catch ex As Exception
                    _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер по умолчанию со ссылкой на главную страницу DORDADOR", ex)
                End Try

                browser.InvokeExternalObjectSuccess(g, "")
            End Sub
            )
        Return g.ToString()
    End Function

    Public Function OpenDordadorProfile() As String Implements IAuctionRETPExternal.OpenDordadorProfile
        ' Same handle pattern as the site link, with a different target page.
        Dim g As Guid = Guid.NewGuid()
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    Process.Start("https://vendor.example/register/ama/supkeys/")
                Catch ex As Exception
                    _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер по умолчанию со ссылкой на страницу личного кабинета DORDADOR", ex)
                End Try

                browser.InvokeExternalObjectSuccess(g, "")
            End Sub
            )
        Return g.ToString()
    End Function

    Public Function MailToInfoMail() As String Implements IAuctionRETPExternal.MailToInfoMail
        ' Opens the mail client for the configured info address, using the same GUID-and-task
        ' pattern.
        Dim g As Guid = Guid.NewGuid()
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    Process.Start("mailto:" & Common.Settings.Instance.InfoEmail)
                Catch ex As Exception
                    _log.Error("Раздел торгов RETP - Ошибка при попытке открыть клиент для написания письма по адресу электронной информационной почты", ex)
                End Try

                browser.InvokeExternalObjectSuccess(g, "")
            End Sub
            )
        Return g.ToString()
    End Function

    Public Function BuyProgram() As String Implements IAuctionRETPExternal.BuyProgram
        Dim g As Guid = Guid.NewGuid()
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    ' The purchase page is opened through LicenseManager3, not Process.Start.
                    ' Success is still reported after any failure.
                    LicenseManager3.OpenDordadorBuyPage()
                Catch ex As Exception
                    _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер со ссылкой на покупку программы", ex)
                End Try

                browser.InvokeExternalObjectSuccess(g, "")
            End Sub
            )
        Return g.ToString()
    End Function

    ''' <summary>
    ''' Set by ReconnectToRetp and cleared when any navigation completes, so only one queued
    ''' reconnect is pending at a time.
    ''' </summary>
    Private reconnectingToRetp As Boolean = False

    ''' <summary>
    ''' A reconnect is ignored while one is pending. The flag is set before the delegate is queued
    ''' to the UI thread. BrowserTopLevelControl must be non-null, so the browser has to be
    ''' inside a form.
    ''' </summary>
    Public Sub ReconnectToRetp() Implements IAuctionRETPExternal.ReconnectToRetp
        If Not reconnectingToRetp Then
            reconnectingToRetp = True
            ' The page choice runs later, on the thread that owns the form, rather than inside the
            ' script call.
            CType(browser.TopLevelControl, Control).BeginInvoke(Sub()
                                                                    NavigateToPageByConditions()
                                                                End Sub)
        End If
    End Sub

    Public Function GetSupportEmail() As String Implements IAuctionRETPExternal.GetSupportEmail
        ' Returned directly from settings, unlike the phone numbers, which are serialised to JSON.
        Return Common.Settings.Instance.SupportEmail
    End Function
    Public Function MailToSupport() As String Implements IAuctionRETPExternal.MailToSupport
        ' Same handle pattern, addressed to the configured support mailbox.
        Dim g As Guid = Guid.NewGuid()
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    Process.Start("mailto:" & Common.Settings.Instance.SupportEmail)
                Catch ex As Exception
                    _log.Error("Раздел торгов RETP - Ошибка при попытке открыть клиент для написания письма по адресу электронной почты тех. поддержки", ex)
                End Try

                browser.InvokeExternalObjectSuccess(g, "")
            End Sub
            )
        Return g.ToString()
    End Function

    Private Sub OnBrowserWindowOpen(sender As Object, e As NewWindowRequestedEventArgs)
        ' Requests for new windows with http or https URLs open in the default browser. Handled is
        ' set only after Process.Start succeeds. Other schemes, or a failed start, leave Handled
        ' unchanged for the browser to decide.
        If e.Url Is Nothing Then
            Exit Sub
        ElseIf e.Url.StartsWith("http://") OrElse e.Url.StartsWith("https://") Then
            Try
                Process.Start(e.Url)
                e.Handled = True
            Catch ex As Exception
                _log.Error($"Раздел торгов RETP - Произошла ошибка при открытии страницы '{e.Url}' в браузере по умолчанию.", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps a navigation id to the URL it started with. Completion uses the map to tell RETP loads
    ''' apart and then removes the entry.
    ''' </summary>
    Private ReadOnly urlByNavId As New Dictionary(Of ULong, String)

    Public Function GetDuplicateDebtorsData(inn As String) As String Implements IAuctionRETPExternal.GetDuplicateDebtorsData
        Dim g As Guid = Guid.NewGuid()

        ' The GUID goes to the controller, which completes it when the duplicate data for this INN
        ' is ready. The page gets the handle immediately.
        Auction2Controller.Auction2ControllerInstance.GetDuplicateDebtorsAsync(inn, browser, g)
        Return g.ToString()
    End Function

    Public Function DoDebtorEditAction(data As String) As String Implements IAuctionRETPExternal.DoDebtorEditAction
        Dim g As Guid = Guid.NewGuid()

        ' The raw data string is forwarded unchanged, and the returned GUID is the handle that the
        ' controller completes.
        Auction2Controller.Auction2ControllerInstance.DoDebtorEditActionAsync(data, browser, g)
        Return g.ToString()
    End Function

    Private Sub OnNavigationStarting(sender As Object, e As NavigationStartingEventArgs)
        ' If an id starts again, the URL recorded first is kept.
        If Not urlByNavId.ContainsKey(e.NavigationId) Then
            urlByNavId.Add(e.NavigationId, e.Url)
        End If
    End Sub

    Private Sub OnNavigationCompleted(sender As Object, e As NavigationCompletedEventArgs)
        ' Only navigations whose recorded URL begins with RetpLink can bring up the error page. A
        ' failed load elsewhere leaves the current page in place.
        Dim isRetpLink As Boolean = urlByNavId.ContainsKey(e.NavigationId) AndAlso urlByNavId(e.NavigationId).StartsWith(Common.Settings.Instance.RetpLink)
        Dim needToShowErrorPage As Boolean = False

        If isRetpLink Then
            Select Case e.WebErrorStatus
                ' These three statuses do not count as connection loss. For example, a failed RETP
                ' load with ConnectionAborted stays as it is, while any other failure status
                ' switches to the connection-error page.
                Case WebView2WebErrorStatus.Unknown, WebView2WebErrorStatus.ErrorHttpInvalidServerResponse, WebView2WebErrorStatus.ConnectionAborted
                    needToShowErrorPage = False

                Case Else
                    needToShowErrorPage = True
            End Select
        End If

        ' A failure status alone is not enough; the navigation must also have failed.
        If Not e.IsSuccess AndAlso needToShowErrorPage Then
            NavigateToInternetConnectionErrorPage()
        End If

        ' Removing the finished entry keeps the map from growing with each navigation.
        If urlByNavId.ContainsKey(e.NavigationId) Then
            urlByNavId.Remove(e.NavigationId)
        End If

        ' Cleared on every completion, successful or not, RETP or not, so the next ReconnectToRetp
        ' call is accepted.
        reconnectingToRetp = False
    End Sub

    ''' <summary>
    ''' This view keeps no settings of its own.
    ''' </summary>
    Public Overrides Sub SaveSettings()
    End Sub

    Public Function IsOperationAvailable(operationName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        ' Outside ProPlus every operation is allowed. Otherwise the requested operation is
        ' checked.
        If Not Common.Common.g_IsProPlus Then
            Return True
        End If

        ' In ProPlus, the current user is checked against the project group for this operation.
        Return PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, operationName)
    End Function

#End Region ' Methods

End Class
End Namespace
