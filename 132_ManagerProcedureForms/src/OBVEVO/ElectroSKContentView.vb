' Hosts an embedded browser page and hands this object to the page's script under a scripting
' name, so the page's JavaScript can call its public methods. LoadData and RefreshView both choose
' between the module URL from the shared controller and a local inactive-support page, depending
' on trial and support status. Navigation-start events record each navigation's URL by id. On
' completion, a failed navigation to the configured link with certain error statuses switches to a
' local connection-error page, and the reconnect flag is cleared. Several script-callable methods
' return a request id at once and report completion through the browser later.
Option Strict On

Imports System.Collections.Concurrent
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports log4net
Imports ManagerProcedureForms

Namespace OBVEVO
<ComVisible(True)>
Public Class ElectroSKContentView
    Inherits BaseContentView
    Implements IUserPermissionChecker


    ''' <summary>
    ''' Shadows the base Log with a logger named after the runtime type.
    ''' </summary>
    Protected Shadows Property Log As ILog = log4net.LogManager.GetLogger(Me.[GetType]())

    Public Sub New()
        IsShowInstruction = True
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The getter ignores the base value and returns the shared controller instance. The setter
    ''' still writes to the base property, so a value assigned here is not read back through this
    ''' property.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return ElectrSKController.ElectrSKControllerInstance
        End Get
        Set
            MyBase.Controller = Value
        End Set
    End Property

    Protected Overrides Sub InitView()

    End Sub

    Public Overrides Sub LoadData()
        NavigateToPageByConditions()
    End Sub

    Public Overrides Sub RefreshView()
        NavigateToPageByConditions()
    End Sub

    Private Sub NavigateToPageByConditions()
        ' The module page is shown only when the host is neither in trial nor past its support
        ' period. For example, IsTrial True leads to the inactive-support page even if support is
        ' still valid.
        If Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired Then
            NavigateToModule()
        Else
            NavigateToInactiveSupportPage()
        End If
    End Sub

    Private Sub NavigateToModule()
        Dim uriBuilder As UriBuilder = New UriBuilder(ElectrSKController.ElectrSKControllerInstance.GetBrowserUrl())

        ' Set before Navigate on each call, so the page reached by this navigation finds this
        ' object under that name.
        browser.ObjectForScriptingName = MockAmaScriptionName
        browser.ObjectForScriptng = Me

        browser.Navigate(uriBuilder.ToString)
    End Sub

    Private Sub NavigateToInactiveSupportPage()
        Dim url = New Uri(Path.Combine(Helpers.PathHelper.FormsPath, "retp_errors.index.html"))

        browser.ObjectForScriptingName = MockAmaScriptionName
        browser.ObjectForScriptng = Me

        ' Both error pages use the same local file. Only this one adds a page query parameter, and
        ' the connection-error navigation sends no query and registers a different scripting name.
        browser.Navigate(url.ToString() & "?page=inactive_support")
    End Sub

    Private Sub NavigateToInternetConnectionErrorPage()
        Dim url = New Uri(Path.Combine(Helpers.PathHelper.FormsPath, "retp_errors.index.html"))

        browser.ObjectForScriptingName = "resk"
        browser.ObjectForScriptng = Me

        browser.Navigate(url.ToString())
    End Sub

    ''' <summary>
    ''' Serializes calls to ajax coming from script, so only one BrowserExternalAjax call runs at a
    ''' time for this view.
    ''' </summary>
    Private ReadOnly ajaxLockObj As Object = New Object()

    Public Sub ajax(assport As String, sonDoc As String, onByConfig As String, i As String, ManagerProcedureListDataTable As String)
        SyncLock ajaxLockObj
            ' The arguments are passed in a different order from the one received: assport moves
            ' to fifth position and the browser is added last.
            ElectrSKController.ElectrSKControllerInstance.BrowserExternalAjax(sonDoc, onByConfig, i, ManagerProcedureListDataTable, assport, browser)
        End SyncLock
    End Sub

    Public Sub write_to_log(sonDoc As String)
        Log.Debug(sonDoc)
    End Sub

    Public Function GetIsTrial() As Boolean
        Return Launcher.Host.IsTrial
    End Function

    Public Function GetInfoEmail() As String
        Return Common.Settings.Instance.InfoEmail
    End Function

    Public Function GetSupportPhonenumbers() As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(Common.Settings.Instance.SupportPhoneNumbers)
    End Function

    Public Function OpenDordadorSite() As String
        ' The id is returned to script at once. The background task waits 500 ms, tries the
        ' launch, then signals success with the same id even when the launch threw, because the
        ' exception is only logged. The page can match the later completion to its call by this
        ' id.
        Dim request As Guid = Guid.NewGuid()

        Task.Run(Sub()
                     Try
                         Thread.Sleep(500)
                         Process.Start("https://vendor.example/")
                     Catch ex As Exception
                         Log.Error("Раздел торгов RESK - Ошибка при попытке открыть браузер по умолчанию со ссылкой на главную страницу Vendor", ex)
                     End Try
                     browser.InvokeExternalObjectSuccess(request, "")
                 End Sub)

        Return request.ToString()
    End Function

    Public Function OpenDordadorProfile() As String
        ' Same request-id and delayed-launch pattern as OpenDordadorSite.
        Dim request As Guid = Guid.NewGuid()

        Task.Run(Sub()
                     Try
                         Thread.Sleep(500)
                         Process.Start("https://vendor.example/register/ama/supkeys/")
                     Catch ex As Exception
                         Log.Error("Раздел торгов RESK - Ошибка при попытке открыть браузер по умолчанию со ссылкой на страницу личного кабинета Vendor", ex)
                     End Try
                     browser.InvokeExternalObjectSuccess(request, "")
                 End Sub)

        Return request.ToString()
    End Function

    Public Function MailToInfoMail() As String
        Dim request As Guid = Guid.NewGuid()

        Task.Run(Sub()
                     Try
                         Thread.Sleep(500)
                         Process.Start("mailto:" & Common.Settings.Instance.InfoEmail)
                     Catch ex As Exception
                         Log.Error("Раздел торгов RESK - Ошибка при попытке открыть клиент для написания письма по адресу электронной информационной почты", ex)
                     End Try
                     browser.InvokeExternalObjectSuccess(request, "")
                 End Sub)

        Return request.ToString()
    End Function

    Public Function BuyProgram() As String
        Dim request As Guid = Guid.NewGuid()

        Task.Run(Sub()
                     Try
                         Thread.Sleep(500)
                         ' The launch is handed to LicenseManager3 rather than Process.Start, but
                         ' completion is reported the same way.
                         LicenseManager3.OpenDordadorBuyPage()
                     Catch ex As Exception
                         Log.Error("Раздел торгов RESK - Ошибка при попытке открыть браузер со ссылкой на покупку программы", ex)
                     End Try
                     browser.InvokeExternalObjectSuccess(request, "")
                 End Sub)

        Return request.ToString()
    End Function

    Public Sub ReconnectToRetp()
        ' The flag is set before the delegate is queued, and navigation happens on the thread
        ' that owns the top-level control.
        If Not reconnectingToRetp Then
            reconnectingToRetp = True
            browser.TopLevelControl.BeginInvoke(Sub()
                                                    NavigateToPageByConditions()
                                                End Sub)
        End If
    End Sub

    Public Function GetSupportEmail() As String
        Return Common.Settings.Instance.SupportEmail
    End Function

    Public Function MailToSupport() As String
        Dim request As Guid = Guid.NewGuid()

        Task.Run(Sub()
                     Try
                         Thread.Sleep(500)
                         Process.Start("mailto:" & Common.Settings.Instance.SupportEmail)
                     Catch ex As Exception
                         Log.Error("Раздел торгов RESK - Ошибка при попытке открыть клиент для написания письма по адресу электронной почты тех. поддержки", ex)
                     End Try
                     browser.InvokeExternalObjectSuccess(request, "")
                 End Sub)

        Return request.ToString()
    End Function

    Private Sub OnBrowserWindowOpen(sender As Object, e As Global.GARTARO.WebView2Adapter.NewWindowRequestedEventArgs)
        If Not e.Url Is Nothing Then
            ' Only http and https URLs go to the default browser and are marked Handled. For other
            ' schemes, or when the launch throws, Handled is left as it was.
            If e.Url.StartsWith("http://") OrElse
               e.Url.StartsWith("https://") Then

                Try
                    Process.Start(e.Url)
                    e.Handled = True
                Catch ex As Exception
                    Log.Error($"Раздел торгов RETP - Произошла ошибка при открытии страницы '{e.Url}' в браузере по умолчанию.", ex)
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps each navigation id to the URL it started with. Entries are added in
    ''' OnNavigationStarting and removed in OnNavigationCompleted.
    ''' </summary>
    Private ReadOnly urlByNavId As New Dictionary(Of ULong, String)

    Private Sub OnNavigationStarting(sender As Object, e As Global.GARTARO.WebView2Adapter.NavigationStartingEventArgs)
        ' If a duplicate id arrives, the first recorded URL is kept.
        If Not urlByNavId.ContainsKey(e.NavigationId) Then
            urlByNavId.Add(e.NavigationId, e.Url)
        End If
    End Sub

    Private Sub OnNavigationCompleted(sender As Object, e As Global.GARTARO.WebView2Adapter.NavigationCompletedEventArgs)
        ' Only navigations whose recorded URL starts with RetpLink are checked. An id with no
        ' recorded URL yields False, so no error page is shown for it.
        Dim isNavigationStartedForRetpModule As Boolean = urlByNavId.ContainsKey(e.NavigationId) AndAlso urlByNavId(e.NavigationId).StartsWith(Common.Settings.Instance.RetpLink)

        Dim isNeedToNavigateToInternetConnectionError As Boolean = False
        If isNavigationStartedForRetpModule Then
            ' The statuses Unknown, ErrorHttpInvalidServerResponse and ConnectionAborted do not
            ' lead to the error page, and any other status does. The flag only matters when
            ' IsSuccess is False, so a successful navigation never redirects.
            Select Case e.WebErrorStatus
                Case Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.Unknown,
                Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.ErrorHttpInvalidServerResponse,
                Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.ConnectionAborted
                    isNeedToNavigateToInternetConnectionError = False

                Case Else
                    isNeedToNavigateToInternetConnectionError = True

            End Select
        End If

        If Not e.IsSuccess Then
            If isNeedToNavigateToInternetConnectionError Then
                NavigateToInternetConnectionErrorPage()
            End If
        End If

        ' Removing the finished entry keeps the map from growing with every navigation.
        If urlByNavId.ContainsKey(e.NavigationId) Then urlByNavId.Remove(e.NavigationId)

        ' Any completed navigation clears the flag, including one to an error page, so a later
        ' ReconnectToRetp can queue another attempt.
        reconnectingToRetp = False
    End Sub

    Private reconnectingToRetp As Boolean = False

    Const MockAmaScriptionName As String = "mockama"

    Public Overrides Sub SaveSettings()

    End Sub

    Public Function IsOperationAvailable(operationName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        ' Without g_IsProPlus every operation is allowed. Otherwise the check uses the current
        ' user and the project group.
        If Not g_IsProPlus Then
            Return True
        End If
        Dim operation As String = operationName
        Return PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, operation)
    End Function
End Class
End Namespace
