' Base for content views showing a web page in a WebView2 control that fills Panel2. On load or
' refresh it opens the RetpLink address, with the debtor INN, manager INN, license token and
' product version in the query. It shows a local error page instead when support is inactive, when
' the debtor's INN is shared, or when a RetpLink navigation fails. The view registers itself as
' the page's scripting object. The page's ajax calls are routed by their "action" query parameter
' to Auction2Controller, one at a time. Navigation URLs are kept by navigation id between the
' starting and completed events.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
Imports BO = OBVEVO.Data.BO

Namespace ManagerProcedureForms
    <Runtime.InteropServices.ComVisible(True)>
    Public MustInherit Class WebView2ContentBase
        Inherits BaseContentView
        Implements OBVEVO.WebForms.IUserPermissionChecker
        Implements IAjax_external 'Интерфейс для вызова из JavaScript'

#Region "Поля"
        ''' <summary>
        ''' Entries are written under the logger of OBVEVO.Auction2ContentView, not this class.
        ''' </summary>
        Protected Property Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(OBVEVO.Auction2ContentView))
        Public ReadOnly _webView As New GARTARO.WebView2Adapter.UCWebView2Container

        Private ReadOnly _lockAjax As New Object
        ''' <summary>
        ''' признак навигации на другую страницу
        ''' </summary>
        Private isNavigating As Boolean = False
        ''' <summary>
        ''' URL of each navigation in progress, keyed by navigation id. Entries are added when
        ''' navigation starts and removed when it completes.
        ''' </summary>
        Private ReadOnly navigationUrls As New Dictionary(Of ULong, String)
#End Region

#Region "Конструктор"
        ''' <summary>
        ''' Each handler is removed before it is added, so it is attached only once.
        ''' </summary>
        Public Sub New()
            IsShowInstruction = True

            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()

            ' Initialization

            Panel2.SuspendLayout()
            SuspendLayout()

            ' Panel2 
            Panel2.Controls.Add(_webView)
            Panel2.Name = "Panel2"
            Panel2.Padding = New Padding(0)
            Panel2.Margin = New Padding(0)

            pnlTop.Visible = False
            _webView.Dock = DockStyle.Fill
            _webView.Location = New Point(0, 0)

            Name = "BaseWebView2SectionContentView"

            Controls.SetChildIndex(Panel2, 0)

            Panel2.ResumeLayout(False)
            ResumeLayout(False)

            RemoveHandler _webView.NewWindowRequested, AddressOf WebView2_NewWindowRequested
            AddHandler _webView.NewWindowRequested, AddressOf WebView2_NewWindowRequested
            RemoveHandler _webView.NavigationStarting, AddressOf WebView2_NavigationStarting
            AddHandler _webView.NavigationStarting, AddressOf WebView2_NavigationStarting
            RemoveHandler _webView.NavigationCompleted, AddressOf WebView2_NavigationCompleted
            AddHandler _webView.NavigationCompleted, AddressOf WebView2_NavigationCompleted
        End Sub

#End Region

#Region "WebView2SectionContentView"

        Protected Overrides Sub InitView()
        End Sub

        Public Overrides Sub LoadData()
            ' Load and refresh both rebuild the page address and navigate again.
            ShowRetpInUI()
        End Sub

        Public Overrides Sub RefreshView()
            ShowRetpInUI()
        End Sub

        Private Sub ShowRetpInUI()
            ' A trial or an expired-support host gets the inactive-support page instead of the
            ' site.
            If Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired Then
                RedirectToRetpWebsite()
            Else
                HandleInactiveSupport()
            End If
        End Sub

        Private Sub RedirectToRetpWebsite()
            Dim debtor As DeptorDS = BO.DeptorBO.GetById(AMAState.DebtorID)
            Dim debtorInn = String.Empty
            If debtor.Deptor.Count > 0 Then
                debtorInn = debtor.Deptor(0).inn
            End If

            Dim duplicateDebtorsCount As Integer = 0
            If Not String.IsNullOrEmpty(debtorInn) Then
                duplicateDebtorsCount = BO.DeptorBO.GetCountDebtorsByInn(debtorInn, Nothing)
            End If

            ' More than one debtor with the same INN stops the redirect and shows the duplicate
            ' error page. An empty INN is never counted.
            If duplicateDebtorsCount > 1 Then
                HandleDuplicateDebtors(debtorInn)
                Return
            End If

            Dim manager As ManagerDS = BO.ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId)
            Dim managerInn = String.Empty
            If manager.Manager.Count > 0 Then
                managerInn = manager.Manager(0).inn
            End If

            ' Without a license, the token is sent as an empty string.
            Dim userToken As String = Nothing
            If LicenseManager2.CurrentLicense IsNot Nothing Then
                userToken = LicenseManager2.CurrentLicense.license_id
            End If
            If userToken Is Nothing Then
                userToken = String.Empty
            End If

            Dim appVersion As String = Settings.Instance.PRODUCT_VERSION

            Dim dataUrl = BuildRetpLink(debtorInn, managerInn, userToken, appVersion)
            LoadGuiPage(dataUrl)
        End Sub

        Protected Function BuildRetpLink(debtorInn As String, managerInn As String, userToken As String, appVersion As String) As String
            ' For example, debtor 1001, manager 2002, token t1 and version 5 give RetpLink
            ' followed by "?debtor=1001&manager=2002&token=t1&ver=5&platform=ama".
            Return Settings.Instance.RetpLink & $"?debtor={debtorInn}&manager={managerInn}&token={userToken}&ver={appVersion}&platform=ama"
        End Function

        Private Sub LoadGuiPage(dataUrl As String)
            ' The page reaches this object under the name "ama-section". It is set before
            ' navigating so the page can call it as soon as it loads.
            _webView.ObjectForScriptingName = "ama-section"
            _webView.ObjectForScriptng = Me
            _webView.Navigate(dataUrl)
        End Sub

        Private Sub ShowErrorPage(Optional extendError As String = Nothing)
            ' A file URI of the local error page. The optional query, such as
            ' "?page=inactive_support", selects the message shown.
            Dim logoPath As String = New Uri(Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, "retp_errors.index.html")).ToString()
            If extendError IsNot Nothing Then
                logoPath += extendError
            End If

            LoadGuiPage(logoPath)
        End Sub

        Private Sub HandleDuplicateDebtors(debtorInn As String)
            ShowErrorPage($"?page=duplicate_debtors_error&inn={debtorInn}")
        End Sub

        Private Sub HandleInactiveSupport()
            ShowErrorPage("?page=inactive_support")
        End Sub

        Private Sub HandleRetpError()
            ShowErrorPage()
        End Sub

#End Region

#Region "ajax callback"

        Public Sub HandleAjaxRequest(onReady As String, method As String, url As String, data As String, loadingContent As String) Implements IAjax_external.ajax
            ' The lock makes concurrent script calls start one after another. For example, GET
            ' with "?action=debtor.info&inn=123" goes to DoGetDebtorInfoAsync. An unknown action,
            ' a wrong method or a missing parameter falls through to
            ' DoGetUnknownFunctionResultAsync.
            SyncLock _lockAjax
                Dim urlGetParams = New GARTARO.WebView2Adapter.UrlGetParamsCollection(url)

                Dim action As String = ""
                If urlGetParams.UrlParams.ContainsKey("action") Then
                    action = urlGetParams.UrlParams.Item("action")
                End If

                Dim getParams = urlGetParams.UrlParams
                Dim controller As OBVEVO.Auction2Controller = OBVEVO.Auction2Controller.Auction2ControllerInstance

                Dim processed As Boolean = False
                Select Case action

                    Case "manager.info"
                        If method = "GET" AndAlso getParams.ContainsKey("inn") Then
                            controller.DoGetManagerInfoAsync(getParams("inn"), onReady, loadingContent, _webView, url)
                            processed = True
                        End If

                    Case "debtor.info"
                        If method = "GET" AndAlso getParams.ContainsKey("inn") Then
                            controller.DoGetDebtorInfoAsync(getParams("inn"), onReady, loadingContent, _webView, url)
                            processed = True
                        End If

                    Case "debtor.bank-accounts"
                        If method = "GET" AndAlso getParams.ContainsKey("inn") Then
                            controller.DoGetDebtorAccountsAsync(getParams("inn"), onReady, loadingContent, _webView, url)
                            processed = True
                        End If

                    Case "procedure.info"
                        If method = "GET" AndAlso getParams.ContainsKey("debtor") AndAlso getParams.ContainsKey("manager") Then
                            controller.DoGetManagerProcedureInfoAsync(getParams("debtor"), getParams("manager"), onReady, loadingContent, _webView, url)
                            processed = True
                        End If

                    Case "document.save"
                        ' document.save uses the POST body, not the query parameters.
                        If method = "POST" Then
                            controller.DoGenerateDocumentAsync(data, onReady, loadingContent, _webView, url)
                            processed = True
                        End If

                End Select

                If Not processed Then
                    controller.DoGetUnknownFunctionResultAsync(onReady, loadingContent, _webView, url)
                End If
            End SyncLock
        End Sub

        ''' Вывод в лога
        Public Sub write_to_log(message As String) Implements IAjax_external.write_to_log
            Log.Debug(message)
        End Sub

#End Region

#Region "Перехват клика по ссылкам в веб-странице"

        ''' <summary>
        ''' Обработка клик по ссылкам
        ''' </summary>
        Private Sub WebView2_NewWindowRequested(sender As Object, e As GARTARO.WebView2Adapter.NewWindowRequestedEventArgs)
            ' Only http and https links go to the default browser, and Handled stops the control
            ' from opening its own window. Other schemes are left to the control. A failed launch
            ' is logged and not marked handled.
            If e.Url Is Nothing Then
                Return
            End If

            If e.Url.StartsWith("http://") OrElse e.Url.StartsWith("https://") Then
                ' Если ссылка начинается на http или https, то открываем ее в браузере по умолчанию
                Try
                    Process.Start(e.Url)
                    e.Handled = True

                Catch ex As Exception
                    Log.Error(String.Format("Произошла ошибка при открытии страницы '{0}' в браузере по умолчанию.", e.Url), ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Начало перехода по сслыке
        ''' </summary>
        Private Sub WebView2_NavigationStarting(sender As Object, e As GARTARO.WebView2Adapter.NavigationStartingEventArgs)
            ' Keeps the first URL seen for a navigation id.
            If Not Me.navigationUrls.ContainsKey(e.NavigationId) Then
                Me.navigationUrls.Add(e.NavigationId, e.Url)
            End If
        End Sub

        ''' <summary>
        ''' Завершение перехода по ссылке
        ''' </summary>
        Private Sub WebView2_NavigationCompleted(sender As Object, e As GARTARO.WebView2Adapter.NavigationCompletedEventArgs)
            Dim existsRetpUrl As Boolean = Me.navigationUrls.ContainsKey(e.NavigationId) AndAlso Me.navigationUrls.Item(e.NavigationId).StartsWith(OBVEVO.Common.Settings.Instance.RetpLink)
            Dim disabledButton As Boolean = False

            ' Only failures of RetpLink navigations count. Unknown, CannotConnect and Success
            ' statuses are excluded, so for example a failed connection keeps the current page
            ' instead of showing the error page.
            If (existsRetpUrl) Then
                Select Case e.WebErrorStatus
                    Case GARTARO.WebView2Adapter.WebView2WebErrorStatus.WebErrorStatusUnknown, GARTARO.WebView2Adapter.WebView2WebErrorStatus.WebErrorStatusCannotConnect, GARTARO.WebView2Adapter.WebView2WebErrorStatus.WebErrorStatusSuccess
                        disabledButton = False
                    Case Else
                        disabledButton = True
                End Select
            End If

            If Not e.IsSuccess Then
                If disabledButton Then
                    HandleRetpError()
                End If
            End If

            ' Removing the entry keeps the dictionary from growing across navigations.
            If (Me.navigationUrls.ContainsKey(e.NavigationId)) Then
                Me.navigationUrls.Remove(e.NavigationId)
            End If

            Me.isNavigating = False
        End Sub

#End Region

        Public Overrides Sub SaveSettings()
        End Sub

        Public Function IsOperationAvailable(operationName As String) As Boolean Implements OBVEVO.WebForms.IUserPermissionChecker.IsOperationAvailable
            ' Standard edition allows everything. Pro Plus checks the named operation for the
            ' current manager and project group.
            If Not OBVEVO.Common.Common.g_IsProPlus Then
                'Для Стандарт версии не требуется разграничение прав доступа
                Return True
            End If
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, operationName)
        End Function

    End Class

End Namespace
