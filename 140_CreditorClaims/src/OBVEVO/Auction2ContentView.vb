' Auction2ContentView hosts the RETP trading page in a WebView2-based browser and exposes itself
' to that page as the script object named "retp". Loading and refreshing choose a page: the RETP
' link built from the debtor's and manager's identifiers, the license token and the product data,
' or a local error page for trial or expired support or for a debtor INN shared by several
' debtors. Page requests arrive through ajax, which reads the "action" query parameter and hands
' the request to an async method of the Auction2Controller singleton along with the script
' callback id and name. Several helper methods return a GUID at once and report completion later
' through the browser with that GUID. The navigation handlers remember the URL of each navigation
' so that a failed RETP load switches to the connection error page and the reconnect flag is
' cleared.
Imports System.Web.Script.Serialization
Imports CreditorClaims
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
Imports GARTARO.WebView2Adapter

Imports System.Threading
Imports System.Threading.Tasks
Imports Interop.Datamart

Namespace OBVEVO
    ''' <summary>
    ''' COM visibility lets the browser's script host call the public members of this class.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Class Auction2ContentView
        Inherits BaseContentView
        Implements IUserPermissionChecker
        Implements IAuctionRETPExternal

        'Реализация обращений к бекенду на RETP.
        Protected Property _log As ILog = LogManager.GetLogger(GetType(Auction2ContentView))

        Public Sub New()
            IsShowInstruction = True
            InitializeComponent()
        End Sub

        Public Overrides Property Controller As UIBase.IController
            Get
                ' The getter always returns the Auction2Controller singleton, whatever was
                ' assigned through the setter.
                Return Auction2Controller.Auction2ControllerInstance
            End Get

            Set
                MyBase.Controller = Value
            End Set
        End Property

        Protected Overrides Sub InitView()
        End Sub

        ''' <summary>
        ''' Loading and refreshing both rerun the page choice, so a refresh rebuilds the RETP link
        ''' from current data.
        ''' </summary>
        Public Overrides Sub LoadData()
            NavigateToPageByConditions()
        End Sub

        Public Overrides Sub RefreshView()
            NavigateToPageByConditions()
        End Sub

        Private Sub NavigateToPageByConditions()
            ' A trial licence or expired support both lead to the inactive-support page; only a
            ' non-trial host with current support reaches RETP.
            If (Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired) Then
                NavigateToRetp()
            Else
                NavigateToInactiveSupportPage()
            End If
        End Sub

        'Метод формирует ссылку для навигации на RETP.
        Private Sub NavigateToRetp()
            'Вытаскиваем из базы информацию о ДОЛЖНИКЕ и АУ.
            Dim debtorDs As DeptorDS = DeptorBO.GetById(AMAState.DebtorID)
            Dim inn = String.Empty
            Dim ogrn = String.Empty
            Dim snils = String.Empty
            ' If no debtor row is found, INN, OGRN and SNILS stay empty strings; otherwise only
            ' the first row is used.
            If (debtorDs.Deptor.Count > 0) Then
                Dim debtor = debtorDs.Deptor(0)
                inn = debtor.inn
                ogrn = debtor.ogrn
                snils = debtor.snils
            End If

            '<Дубликаты>
            Dim duplicatesCount = 0
            ' An empty INN skips the count, so duplicatesCount stays 0 and the RETP link is still
            ' built.
            If (Not String.IsNullOrEmpty(inn)) Then
                '<Подсчет количества должников с таким ИНН для проверки на дубликаты ИНН>
                duplicatesCount = DeptorBO.GetCountDebtorsByInn(inn, Nothing)
            End If
            ' The count includes the current debtor, so 1 passes; if two debtors share the INN the
            ' count is 2 and the duplicate error page is shown instead.
            If (duplicatesCount <= 1) Then
                Dim managerDs = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
                Dim innManager = String.Empty
                If (managerDs.Manager.Count > 0) Then
                    Dim manager = managerDs.Manager(0)
                    innManager = manager.inn
                End If

                ' The null-conditional operator gives Nothing when there is no current licence,
                ' which is then replaced with an empty string.
                Dim token As String = LicenseManager2.CurrentLicense?.license_id
                If (token Is Nothing) Then
                    token = String.Empty
                End If
                Dim version = Settings.Instance.PRODUCT_VERSION
                Dim edition = WorkspaceState.ProductEdition
                Dim platform = "ama"
                'Формирование ссылки для навигации.
                Dim link = Settings.Instance.RetpLink
                ' INN goes in twice, as debtor and as deb[INN], and the manager INN as manager;
                ' only OGRN and SNILS are passed through Uri.EscapeDataString, for example a SNILS
                ' of "123 45" is sent as "123%2045", while the other values are inserted as they
                ' are.
                link &= $"?debtor={inn}&manager={innManager}&deb[INN]={inn}&deb[OGRN]={Uri.EscapeDataString(ogrn)}&deb[SNILS]={Uri.EscapeDataString(snils)}&token={token}&ver={version}&platform={platform}&edition={edition}"

                ' Name and object are set before every Navigate so the loaded page can find this
                ' view under the name "retp".
                browser.ObjectForScriptingName = "retp"
                browser.ObjectForScriptng = Me
                browser.Navigate(link)
            Else
                NavigateToDublicateDebtorsErrorPage(inn)
            End If
        '</Дубликаты>
        End Sub

        'Навигация на страницу с ошибкой дублированных должников.
        Private Sub NavigateToDublicateDebtorsErrorPage(inn As String)
            ' Building a Uri from the local forms path turns it into a file URI to which the query
            ' string can be appended.
            Dim uri As New Uri(System.IO.Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))

            browser.ObjectForScriptingName = "retp"
            browser.ObjectForScriptng = Me
            ' The error page receives the INN so it can ask for the matching debtors through
            ' GetDuplicateDebtorsData.
            browser.Navigate(uri.ToString() + $"?page=duplicate_debtors_error&inn={ inn}")
        End Sub

        'Навигация на страницу с ошибкой отсутствия действующей технической поддержки.
        Private Sub NavigateToInactiveSupportPage()
            Dim uri As New Uri(System.IO.Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))

            browser.ObjectForScriptingName = "retp"
            browser.ObjectForScriptng = Me
            browser.Navigate(uri.ToString() + $"?page=inactive_support")
        End Sub

        'Навигация на страницу с ошибкой отсутсвия интернет соединения.
        Private Sub NavigateToInternetConnectionErrorPage()
            Dim uri As New Uri(System.IO.Path.Combine(PathHelper.FormsPath, "retp_errors.index.html"))

            browser.ObjectForScriptingName = "retp"
            browser.ObjectForScriptng = Me
            ' No page parameter is added here, unlike the other two error pages.
            browser.Navigate(uri.ToString())
        End Sub

        'Точка входа для общения c RETP.
        Public Sub ajax(callbackId As String, method As String, requestUrl As String, data As String, callbackName As String) Implements IAuctionRETPExternal.ajax
            ' The lock makes one ajax dispatch finish before the next starts; it covers only this
            ' method, not any work the controller methods continue after they return.
            SyncLock ajaxLockObj
                Dim helper = New UrlGetParamsCollection(requestUrl)
                Dim action = ""
                ' Without an action parameter the action stays an empty string, which matches no
                ' case and ends in the unknown-function reply.
                If (helper.UrlParams.ContainsKey("action")) Then
                    action = helper.UrlParams("action")
                End If

                'Обработка ajax запросов.
                Dim urlGetParam = helper.UrlParams
                Dim retpController = Auction2Controller.Auction2ControllerInstance
                Dim processed = False

                ' Each case needs the expected HTTP method and its parameters; if any is missing,
                ' processed stays False.
                Select Case action
                    'GET EFRSB Controllers ------------------------------------------
                    Case "manager.info"
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("inn")) Then
                        retpController.DoGetManagerInfoAsync(urlGetParam("inn"), callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "debtor.info"
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("inn")) Then
                        retpController.DoGetDebtorInfoAsync(urlGetParam("inn"), callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "debtor.bank-accounts"
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("inn")) Then
                        retpController.DoGetDebtorAccountsAsync(urlGetParam("inn"), callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "debtor.get-bankrupt-objects"
                    ' ama_ids must hold a JSON array of strings; for example ["a","b"] becomes a
                    ' two-element array passed to the controller.
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("inn") AndAlso urlGetParam.ContainsKey("ama_ids")) Then
                        Dim amaIds = urlGetParam("ama_ids")
                            Dim collection As String(), ser As New JavaScriptSerializer()
                            collection = ser.Deserialize(Of String())(amaIds)
                            retpController.DoGetBankruptObjectsAsync(urlGetParam("inn"), collection, callbackId, callbackName, browser)

                            processed = True
                    End If

                    Case "debtor.find-bankrupt-objects"
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("inn") AndAlso urlGetParam.ContainsKey("search_string")) Then
                        retpController.DoFindBankruptObjectsAsync(urlGetParam("inn"), urlGetParam("search_string"), callbackId, callbackName, browser)

                        processed = True
                    End If

                    'GET AMA Controllers ------------------------------------------
                    Case "procedure.info"
                    ' The debtor and manager keys carry the same INNs that NavigateToRetp put into
                    ' the link.
                    If (method = "GET" AndAlso urlGetParam.ContainsKey("debtor") AndAlso urlGetParam.ContainsKey("manager")) Then
                        retpController.DoGetManagerProcedureInfoAsync(urlGetParam("debtor"), urlGetParam("manager"), callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "document.save"
                    If (method = "POST") Then
                        ' For POST the request body is passed on unchanged.
                        retpController.DoGenerateDocumentAsync(data, callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "efrsb.public-message"
                    If (method = "GET") Then
                        ' The message JSON is sent together with the current manager, debtor and
                        ' procedure ids.
                        retpController.DoPostDraftTenderAnnouncementOnEFRSBAsync(urlGetParam("json_txt"), WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, callbackId, callbackName, browser)

                        processed = True
                    End If

                    Case "statistic.save-lot-info"
                    If (method = "GET") Then
                        ' Only a statistic is recorded here; processed is still set so no
                        ' unknown-function reply is sent.
                        retpController.DoSendStatisticToDatamart(DMStatisticSections.SMS_Open_Bid, Nothing)

                        processed = True
                    End If

                    ' Only http and https URLs are opened in the default browser. processed is
                    ' set only when a URL is opened.
                    Case "trade-etp.open"
                        Dim url As String = Nothing
                        If method = "GET" AndAlso urlGetParam.TryGetValue("url", url) AndAlso url IsNot Nothing AndAlso (url.StartsWith("http://") OrElse url.StartsWith("https://")) Then
                            Process.Start(url)

                            processed = True
                        End If
                End Select

                If (Not processed) Then
                    ' Any unmatched or incomplete request still gets an answer through the script
                    ' callback, so the page is not left waiting.
                    retpController.DoGetUnknownFunctionResultAsync(callbackId, callbackName, browser)
                End If
            End SyncLock
        End Sub

        'Запись в лог.
        Public Sub write_to_log(message As String) Implements IAuctionRETPExternal.write_to_log
            _log.Debug(message)
        End Sub

        'Получает признак пробной версии лицензии.
        Public Function GetIsTrial() As Boolean Implements IAuctionRETPExternal.GetIsTrial
            Return Launcher.Host.IsTrial
        End Function

        'Получает информационную почту.
        Public Function GetInfoEmail() As String Implements IAuctionRETPExternal.GetInfoEmail
            Return Settings.Instance.InfoEmail
        End Function

        'Получает номера техподдержки.
        Public Function GetSupportPhonenumbers() As String Implements IAuctionRETPExternal.GetSupportPhonenumbers
            ' The phone numbers are serialized to JSON because the script receives the value as a
            ' string.
            Return JsonConvert.SerializeObject(Settings.Instance.SupportPhoneNumbers)
        End Function

        'Открывает в браузере по умолчанию сайт разработчика (в другом потоке так как во избежании лагов в работе процессов в программе).
        Public Function OpenDordadorSite() As String Implements IAuctionRETPExternal.OpenDordadorSite
            ' The GUID goes back to the script at once; after a 500 ms delay the site opens on a
            ' thread-pool thread, and success is reported with that GUID even if opening failed
            ' and was only logged.
            Dim resultGuid As Guid = Guid.NewGuid()
            Task.Run(Sub()
                         Try
                             Thread.Sleep(500)
                             Process.Start("https://ortex.example/")
                         Catch ex As Exception
                             _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер по умолчанию со ссылкой на главную страницу Ortex", ex)
                         End Try
                         browser.InvokeExternalObjectSuccess(resultGuid, "")
                     End Sub)
            Return resultGuid.ToString()
        End Function

        'Открывает в браузере по умолчанию страницу личного кабинета на сайте разработчика (в другом потоке так как во избежании лагов в работе процессов в программе).
        Public Function OpenDordadorProfile() As String Implements IAuctionRETPExternal.OpenDordadorProfile
            ' This follows the same pattern as OpenDordadorSite: immediate GUID, delayed launch,
            ' success always reported.
            Dim resultGuid As Guid = Guid.NewGuid()
            Task.Run(Sub()
                         Try
                             Thread.Sleep(500)
                             Process.Start("https://ortex.example/register/ama/supkeys/")
                         Catch ex As Exception
                             _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер по умолчанию со ссылкой на страницу личного кабинета Ortex", ex)
                         End Try
                         browser.InvokeExternalObjectSuccess(resultGuid, "")
                     End Sub)
            Return resultGuid.ToString()
        End Function

        'Переходит на почтовый клиент для написания на информационную почту.
        Public Function MailToInfoMail() As String Implements IAuctionRETPExternal.MailToInfoMail
            Dim resultGuid As Guid = Guid.NewGuid()
            Task.Run(Sub()
                         Try
                             Thread.Sleep(500)
                             ' The mailto link is built from the configured info address at the
                             ' moment the task runs.
                             Process.Start($"mailto:{Settings.Instance.InfoEmail}")
                         Catch ex As Exception
                             _log.Error("Раздел торгов RETP - Ошибка при попытке открыть клиент для написания письма по адресу электронной информационной почты", ex)
                         End Try
                         browser.InvokeExternalObjectSuccess(resultGuid, "")
                     End Sub)
            Return resultGuid.ToString()
        End Function

        'Открывает в браузере по умолчанию страницу покупки программы (в другом потоке так как во избежании лагов в работе процессов в программе).
        Public Function BuyProgram() As String Implements IAuctionRETPExternal.BuyProgram
            Dim resultGuid As Guid = Guid.NewGuid()
            Task.Run(Sub()
                         Try
                             Thread.Sleep(500)
                             ' The launch is delegated to LicenseManager instead of a URL given
                             ' here.
                             LicenseManager.OpenDordadorSite()
                         Catch ex As Exception
                             _log.Error("Раздел торгов RETP - Ошибка при попытке открыть браузер со ссылкой на покупку программы", ex)
                         End Try
                         browser.InvokeExternalObjectSuccess(resultGuid, "")
                     End Sub)
            Return resultGuid.ToString()
        End Function

        ''' <summary>
        ''' Set when a reconnect is requested, and cleared in OnNavigationCompleted.
        ''' </summary>
        Private reconnectingToRetp As Boolean = False

        'Реконнект к браузеру на RETP.
        Public Sub ReconnectToRetp() Implements IAuctionRETPExternal.ReconnectToRetp
            ' While a reconnect is pending, further calls are ignored, so repeated requests from
            ' the page queue at most one navigation.
            If (reconnectingToRetp = False) Then
                ' The call can arrive off the UI thread, so the navigation is posted to the
                ' top-level form's thread. The flag is set before the delegate is posted.
                reconnectingToRetp = True
                ' BeginInvoke returns at once and the page choice runs later on the form's thread.
                browser.TopLevelControl.BeginInvoke(Sub()
                                                        NavigateToPageByConditions()
                                                    End Sub)
            End If
        End Sub

        'Получает почту техподдержки.
        Public Function GetSupportEmail() As String Implements IAuctionRETPExternal.GetSupportEmail
            Return Settings.Instance.SupportEmail
        End Function

        'Переходит на почтовый клиент для написания на почту тех. поддержки.
        Public Function MailToSupport() As String Implements IAuctionRETPExternal.MailToSupport
            ' This follows the same pattern as OpenDordadorSite: immediate GUID, delayed launch,
            ' success always reported.
            Dim resultGuid As Guid = Guid.NewGuid()
            Task.Run(Sub()
                         Try
                             Thread.Sleep(500)
                             Process.Start($"mailto:{Settings.Instance.SupportEmail}")
                         Catch ex As Exception
                             _log.Error("Раздел торгов RETP - Ошибка при попытке открыть клиент для написания письма по адресу электронной почты тех. поддержки", ex)
                         End Try
                         browser.InvokeExternalObjectSuccess(resultGuid, "")
                     End Sub)
            Return resultGuid.ToString()
        End Function

        'Получение дубликатов должников.
        Public Function GetDuplicateDebtorsData(inn As String) As String
            Dim functionResult As Guid = Guid.NewGuid()
            ' The controller gets the browser and the GUID and answers the script under that id
            ' after the lookup.
            Auction2Controller.Auction2ControllerInstance.GetDuplicateDebtorsAsync(inn, browser, functionResult)
            Return functionResult.ToString()
        End Function

        'Открывает должника для редактирования, причем если их несколько, то открывается список,
        'иначе его окно напрямую.
        Public Function DoDebtorEditAction(debtorData As String) As String
            Dim functionResult As Guid = Guid.NewGuid()
            ' As above, the returned GUID identifies the later answer about the opened debtor or
            ' debtor list.
            Auction2Controller.Auction2ControllerInstance.DoDebtorEditActionAsync(debtorData, browser, functionResult)
            Return functionResult.ToString()
        End Function

        'Обработка события открытия новых окон в браузере.
        'Отменяет открытие новых окон в веб-браузере и открывает ссылку во вкладке по умолчанию.
        Private Sub OnBrowserWindowOpen(sender As Object, e As NewWindowRequestedEventArgs)
            ' Handled is set only after http or https URLs open successfully; other URLs, or a
            ' failed launch, leave the request unhandled.
            If (e.Url IsNot Nothing) Then
                If (e.Url.StartsWith("http://") OrElse e.Url.StartsWith("https://")) Then
                    Try
                        Process.Start(e.Url)
                        e.Handled = True
                    Catch ex As Exception
                        _log.Error($"Раздел торгов RETP - Произошла ошибка при открытии страницы '{e.Url}' в браузере по умолчанию.", ex)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps each navigation id to the URL it started with; entries are added when navigation
        ''' starts and removed when it completes.
        ''' </summary>
        Private ReadOnly urlByNavId As New Dictionary(Of ULong, String)

        Private Sub OnNavigationStarting(sender As Object, e As NavigationStartingEventArgs)
            ' The key check avoids the ArgumentException that Add throws on a duplicate id.
            If (Not urlByNavId.ContainsKey(e.NavigationId)) Then
                urlByNavId.Add(e.NavigationId, e.Url)
            End If
        End Sub

        Private Sub OnNavigationCompleted(sender As Object, e As NavigationCompletedEventArgs)
            ' Only navigations whose URL begins with the configured RETP link count, so local
            ' error pages never lead to another error page.
            Dim isRetpUrl As Boolean = urlByNavId.ContainsKey(e.NavigationId) AndAlso urlByNavId(e.NavigationId).StartsWith(Settings.Instance.RetpLink)

            Dim isInternetError As Boolean = False

            If (isRetpUrl) Then
                ' Connected and proxy statuses are not counted as internet errors; every other
                ' status, Unknown included, is. For example, a failed RETP load with
                ' ConnectionAborted leads to the connection error page.
                Select Case e.WebErrorStatus
                    Case WebView2WebErrorStatus.Connected,
                         WebView2WebErrorStatus.DisconnectedFromProxy,
                         WebView2WebErrorStatus.CannotConnectToProxy
                        isInternetError = False
                    Case Else
                        isInternetError = True
                End Select
            End If

            ' Both conditions are needed: a failed navigation that is not an internet error leaves
            ' the current page in place.
            If (Not e.IsSuccess) Then
                If (isInternetError) Then
                    NavigateToInternetConnectionErrorPage()
                End If
            End If

            ' Removing the entry keeps the dictionary from growing with each navigation.
            If (urlByNavId.ContainsKey(e.NavigationId)) Then
                urlByNavId.Remove(e.NavigationId)
            End If

            ' The flag is cleared after every completed navigation, whatever its URL or result, so
            ' ReconnectToRetp works again.
            reconnectingToRetp = False
        End Sub

        Public Overrides Sub SaveSettings()
        End Sub

        ''' <summary>
        ''' Shared by all ajax calls on this view; it is created with the instance, before any
        ''' script call can arrive.
        ''' </summary>
        Private ajaxLockObj As New Object()

        Public Function IsOperationAvailable(operationName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If (Not Common.g_IsEnterprise) Then
                Return True
            End If
            ' In enterprise mode the named operation is checked for the current user and project group.
            Return PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, operationName)
        End Function


    End Class
End Namespace
