' Shows a section as a web page inside a WebView2 host and serves that page's script calls. Each
' load or refresh first checks the host's trial and support status, then checks whether the
' debtor's INN appears on more than one debtor. It then navigates either to a local error page or
' to the RetpLink address, which is built from the debtor INN, manager INN, license id and product
' version. Every navigation first exposes this view to page scripts as "ama-section", so the page
' can call ajax and write_to_log. ajax hands each request to Auction2Controller together with its
' request id and callback name. The navigation handlers map navigation ids to URLs, so a RetpLink
' navigation that fails with a critical status is replaced by the generic error page.
Imports System.Windows.Forms

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Public MustInherit Class BaseWebView2SectionView
    Inherits BaseContentView
    Implements OBVEVO.WebForms.IUserPermissionChecker
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAjax_external

    Protected Property _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(OBVEVO.Auction2ContentView))

#Region "BaseWebView2SectionContentView Interfaces Implementations"

#Region "JS Implemenation"
    ''' <summary>
    ''' Lock object for ajax. Requests from the page are dispatched to the controller one at a time,
    ''' and the lock is held only while a request is dispatched.
    ''' </summary>
    Private ReadOnly _asyncWebControl As New Object()
    Private _isAsyncOperationWithMdl As Boolean = False

    ''' <summary>
    ''' Navigation id to start URL. NavigationStarting adds an entry, and NavigationCompleted reads
    ''' it to tell whether the navigation went to RetpLink, then removes it.
    ''' </summary>
    Private ReadOnly _navigations As New Dictionary(Of ULong, String)()

#End Region

#End Region

    ''' <summary>
    ''' The instruction flag is set on the base class before the designer components are created.
    ''' </summary>
    Public Sub New()
        MyBase.IsShowInstruction = True
        InitializeComponent()
    End Sub

    Protected Overrides Sub InitView()

    End Sub

    ''' <summary>
    ''' Loading and refreshing both run the full status and duplicate checks again before
    ''' navigating.
    ''' </summary>
    Public Overrides Sub LoadData()
        LoadWebPage()
    End Sub

    Public Overrides Sub RefreshView()
        LoadWebPage()
    End Sub

    Private Sub LoadWebPage()
        ' Only a host that is neither trial nor past its support term reaches the service page.
        ' Every other host gets the inactive_support error page.
        If Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired Then
            LoadRightPageForRetpService()
            Return
        End If
        Me.RedirectToErrorInactiveSupportPage()
    End Sub

    ''' <summary>
    ''' The duplicate-INN check runs before the link is built. When the debtor has no row, or its
    ''' INN is empty, the count stays 0 and the link is built with an empty debtor INN. Example: two
    ''' debtors share INN 7700 → count 2 → the duplicate error page opens with inn=7700.
    ''' </summary>
    Private Sub LoadRightPageForRetpService()
        ' проверяем нужно ли нам переадресовать пользователя на страницу дублирования ИНН должников 
        Dim debtorInfo As OBVEVO.Data.DeptorDS = OBVEVO.Data.BO.DeptorBO.GetById(Me.AMAState.DebtorID)
        Dim debtorInn As String = String.Empty
        If debtorInfo.Deptor.Count > 0 Then
            debtorInn = debtorInfo.Deptor(0).inn
        End If
        Dim debtorCount As Integer = 0
        If Not String.IsNullOrEmpty(debtorInn) Then
            debtorCount = OBVEVO.Data.BO.DeptorBO.GetCountDebtorsByInn(debtorInn, Nothing)
        End If
        If debtorCount > 1 Then
            RedirectToDuplicateDebtorsIinErrorPage(debtorInn)
            Return
        End If

        ' собираем ссылку и адресуем на сервер РЕТП
        Dim managerInfo As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        Dim managerInn As String = String.Empty

        If managerInfo.Manager.Count > 0 Then
            managerInn = managerInfo.Manager(0).inn
        End If

        ' When no license is loaded, the token ends up as an empty string. The link then carries
        ' "token=" with no value.
        Dim licenseId As String = Nothing

        If LicenseManager2.CurrentLicense IsNot Nothing Then
            licenseId = LicenseManager2.CurrentLicense.license_id
        End If

        If licenseId Is Nothing Then
            licenseId = String.Empty
        End If

        Dim productVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION

        Dim url As String = BuildRetpLink(debtorInn, managerInn, licenseId, productVersion)

        NavigateToAdrSetting(url)
    End Sub

    ''' <summary>
    ''' The query is appended after a "?", so RetpLink must not already contain a query. Example:
    ''' debtor 7700, manager 5000, token L1, version 2.1 gives RetpLink &amp;
    ''' "?debtor=7700&amp;manager=5000&amp;token=L1&amp;ver=2.1&amp;platform=ama".
    ''' </summary>
    Protected Function BuildRetpLink(ByVal debtorInn As String, ByVal managerInn As String,
                                     ByVal token As String, ByVal version As String) As String
        Dim link As String = OBVEVO.Common.Settings.Instance.RetpLink & String.Format("?debtor={0}&manager={1}&token={2}&ver={3}&platform=ama", debtorInn, managerInn, token, version)
        Return link
    End Function

    ''' <summary>
    ''' The scripting name and object are assigned before every Navigate call, so any page loaded
    ''' through this method, including the error pages, can reach ajax and write_to_log. The
    ''' ComVisible attribute on the class is what lets scripts see it.
    ''' </summary>
    Private Sub NavigateToAdrSetting(ByVal url As String)
        _webBrowser.ObjectForScriptingName = "ama-section"
        _webBrowser.ObjectForScriptng = Me

        _webBrowser.Navigate(url)
    End Sub

    Private Sub RedirectToRetpErrorPage(Optional ByVal query As String = Nothing)
        ' The error page is a local file under FormsPath, turned into a file URI. The optional
        ' query, such as "?page=inactive_support", is appended to that URI string.
        Dim url As String = New Uri(System.IO.Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, "retp_errors.index.html")).ToString()
        If query IsNot Nothing Then
            url = url & query
        End If
        NavigateToAdrSetting(url)
    End Sub

    Private Sub RedirectToDuplicateDebtorsIinErrorPage(ByVal inn As String)
        RedirectToRetpErrorPage(String.Format("?page=duplicate_debtors_error&inn={0}", inn))
    End Sub

    Private Sub RedirectToErrorInactiveSupportPage()
        RedirectToRetpErrorPage("?page=inactive_support")
    End Sub

    ''' <summary>
    ''' No query is appended, so the error page opens without a page parameter.
    ''' </summary>
    Private Sub RedirectToNotFoundErrorPage()
        RedirectToRetpErrorPage()
    End Sub

    ''' <summary>
    ''' The "action" parameter of url picks the controller call, and each call also requires its
    ''' method and parameters. Example: "...?action=debtor.info&amp;inn=123" with GET calls
    ''' DoGetDebtorInfoAsync("123", ...). A POST with the same action, a missing inn, an unknown
    ''' action or no action at all falls through to DoGetUnknownFunctionResultAsync, so every
    ''' request gets a reply through callbackName. The method match is case-sensitive, so "get" is
    ''' not accepted.
    ''' </summary>
    Public Sub ajax(ByVal requestId As String, ByVal method As String, ByVal url As String, ByVal body As String, ByVal callbackName As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAjax_external.ajax
        SyncLock _asyncWebControl
            Dim details As New GARTARO.WebView2Adapter.UrlGetParamsCollection(url)
            ' With no "action" parameter the name stays empty, no Case matches, and the request is
            ' answered as an unknown function.
            Dim _funcName = ""
            If details.UrlParams.ContainsKey("action") Then
                _funcName = details.UrlParams("action")
            End If
            Dim _funcParams = details.UrlParams
            Dim controller = OBVEVO.Auction2Controller.Auction2ControllerInstance
            Dim success = False
            Select Case _funcName
                Case "manager.info"
                    If method = "GET" AndAlso _funcParams.ContainsKey("inn") Then
                        controller.DoGetManagerInfoAsync(_funcParams("inn"), requestId, callbackName, _webBrowser)
                        success = True
                    End If
                Case "debtor.info"
                    If method = "GET" AndAlso _funcParams.ContainsKey("inn") Then
                        controller.DoGetDebtorInfoAsync(_funcParams("inn"), requestId, callbackName, _webBrowser)
                        success = True
                    End If
                Case "debtor.bank-accounts"
                    If method = "GET" AndAlso _funcParams.ContainsKey("inn") Then
                        controller.DoGetDebtorAccountsAsync(_funcParams("inn"), requestId, callbackName, _webBrowser)
                        success = True
                    End If
                Case "procedure.info"
                    If method = "GET" AndAlso _funcParams.ContainsKey("debtor") AndAlso _funcParams.ContainsKey("manager") Then
                        controller.DoGetManagerProcedureInfoAsync(_funcParams("debtor"), _funcParams("manager"), requestId, callbackName, _webBrowser)
                        success = True
                    End If
                Case "document.save"
                    ' document.save takes its data from the request body, not from the url
                    ' parameters.
                    If method = "POST" Then
                        controller.DoGenerateDocumentAsync(body, requestId, callbackName, _webBrowser)
                        success = True
                    End If
            End Select
            If Not success Then
                controller.DoGetUnknownFunctionResultAsync(requestId, callbackName, _webBrowser)
            End If
        End SyncLock
    End Sub

    Public Sub write_to_log(ByVal message As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAjax_external.write_to_log
        _log.Debug(message)
    End Sub

#Region "WebView2 Event Handlers"

    ''' <summary>
    ''' Only http and https links are opened in the system default browser and marked as handled.
    ''' Any other scheme, or a failure to start the process, leaves Handled unchanged, and a failure
    ''' is logged.
    ''' </summary>
    Private Sub oWebBrowser_NewWindowRequested(sender As Object, e As GARTARO.WebView2Adapter.NewWindowRequestedEventArgs)
        If e.Url IsNot Nothing Then
            If e.Url.StartsWith("http://") OrElse e.Url.StartsWith("https://") Then
                Try
                    System.Diagnostics.Process.Start(e.Url)
                    e.Handled = True
                Catch exBrowserNewWindow As Exception
                    _log.Error(String.Format("Произошла ошибка при открытии страницы '{0}' в браузере по умолчанию.", e.Url), exBrowserNewWindow)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first URL recorded for a navigation id is kept. A later start with the same id does not
    ''' overwrite it.
    ''' </summary>
    Private Sub oWebBrowser_NavigationStarting(sender As Object, e As GARTARO.WebView2Adapter.NavigationStartingEventArgs)
        If Not (_navigations.ContainsKey(e.NavigationId)) Then
            _navigations.Add(e.NavigationId, e.Url)
        End If
    End Sub

    Private Sub oWebBrowser_NavigationCompleted(sender As Object, e As GARTARO.WebView2Adapter.NavigationCompletedEventArgs)

        ' Only navigations whose start URL begins with RetpLink can trigger the error page.
        ' Failures on any other page, the local error pages included, are only cleaned up.
        Dim isRetpNavigation As Boolean = (_navigations.ContainsKey(e.NavigationId) AndAlso _navigations(e.NavigationId).StartsWith(OBVEVO.Common.Settings.Instance.RetpLink))
        Dim isCriticalNavigationError As Boolean = False

        If (isRetpNavigation) Then

            ' OK, OperationCanceled and ErrorHttpInvalidServerResponse are tolerated. Any other
            ' status counts as critical, but it takes effect only when IsSuccess is false.
            Select Case e.WebErrorStatus
                Case GARTARO.WebView2Adapter.WebView2WebErrorStatus.OK, GARTARO.WebView2Adapter.WebView2WebErrorStatus.OperationCanceled, GARTARO.WebView2Adapter.WebView2WebErrorStatus.ErrorHttpInvalidServerResponse
                    'Cases that doesn't short circuit after error
                    isCriticalNavigationError = False
                Case Else
                    isCriticalNavigationError = True
            End Select
        End If

        If Not e.IsSuccess Then

            'Checks after error
            If (isCriticalNavigationError) Then
                RedirectToNotFoundErrorPage()
            End If

        End If

        ' The entry is removed whether or not the navigation succeeded, so finished ids do not
        ' build up.
        If _navigations.ContainsKey(e.NavigationId) Then
            _navigations.Remove(e.NavigationId)
        End If

        Me._isAsyncOperationWithMdl = False

    End Sub

#End Region

    Public Overrides Sub SaveSettings()

    End Sub

#Region "Инициализация прав на действия в Раздел"

    ''' <summary>
    ''' The operation name is passed to the permission checker unchanged, together with the current
    ''' user and the project group.
    ''' </summary>
    Public Function IsOperationAvailable(ByVal operationName As String) As Boolean Implements OBVEVO.WebForms.IUserPermissionChecker.IsOperationAvailable

        ' Non-enterprise editions allow every operation. Enterprise answers with the user's right
        ' to the named operation in the current project group.
        If Not OBVEVO.Common.Common.g_IsEnterprise Then Return True

        Dim commandName As String
        Dim isAvailable As Boolean

        commandName = operationName

        isAvailable = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                                AMAState.ProjectGroup,
                                                                                commandName)

        IsOperationAvailable = isAvailable

    End Function

#End Region

End Class

End Namespace
