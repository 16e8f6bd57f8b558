' Hosts a browser page for the trading section, choosing between the module page and an
' inactive-support page from trial and support state. The view is registered as the page's script
' object, and its public methods are called from script. Actions that launch external programs
' return a GUID at once, then run on a background task that reports completion with that GUID.
' Navigation start events record URLs by id so that completion events can decide whether a failed
' navigation targeted RetpLink and should show the connection error page.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports System.Threading
Imports OBVEVO.WebForms
Imports Newtonsoft.Json

Namespace OBVEVO
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class ElectroSKContentView
    Inherits Global.CreditorClaims.BaseContentView
    Implements IUserPermissionChecker


    ''' <summary>
    ''' The logger is named after the runtime type, so a derived class logs under its own name.
    ''' </summary>
    Protected Property Logger As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType())

    ''' <summary>
    ''' Makes calls from page script enter BrowserExternalAjax one at a time.
    ''' </summary>
    Private ReadOnly ajaxLockObj As New Object

    ''' <summary>
    ''' Set when a queued reconnect runs and cleared by every completed navigation; ReconnectToRetp
    ''' does nothing while it is True.
    ''' </summary>
    Private reconnectingToRetp As Boolean = False

    Public Sub New()
        IsShowInstruction = True
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The getter ignores the stored value and always returns the shared controller instance, but
    ''' the setter still passes the value to the base class.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return ElectrSKController.ElectrSKControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value

        End Set
    End Property


    Protected Overrides Sub InitView()

    End Sub


    Public Overrides Sub LoadData()
        ' LoadData and RefreshView both repeat the same page choice, so a refresh can move between
        ' the module page and the inactive-support page.
        NavigateToPageByConditions()
    End Sub


    Public Overrides Sub RefreshView()
        NavigateToPageByConditions()
    End Sub

    Private Sub NavigateToPageByConditions()
        ' A trial or expired support takes precedence: in either case the inactive-support page is
        ' shown instead of the module.
        If AMAState.IsTrial OrElse AMAState.IsSupportExpired Then
            NavigateToInactiveSupportPage()
        Else
            NavigateToModule()
        End If
    End Sub

    Private Sub NavigateToModule()
        Dim ub As UriBuilder = New UriBuilder(ElectrSKController.ElectrSKControllerInstance.GetBrowserUrl())

        ' The script object is set before each navigation so that the loaded page can call this
        ' view's public methods under the name "mockama".
        browser.ObjectForScriptingName = scriptionName
        browser.ObjectForScriptng = Me

        browser.Navigate(ub.ToString)
    End Sub

    Private Sub NavigateToInactiveSupportPage()
        Dim ub As Uri = New Uri(IO.Path.Combine(AMA.WebForms.Helpers.PathHelper.FormsPath, "retp_errors.index.html"))

        browser.ObjectForScriptingName = scriptionName
        browser.ObjectForScriptng = Me

        ' The shared error file gets page=inactive_support here; the connection error page loads
        ' the same file without a query.
        browser.Navigate(ub.ToString & "?page=inactive_support")
    End Sub

    Private Sub NavigateToInternetConnectionErrorPage()
        Dim ub As Uri = New Uri(IO.Path.Combine(AMA.WebForms.Helpers.PathHelper.FormsPath, "retp_errors.index.html"))

        ' The error page receives this view under the name "resk", not under the name used by the
        ' other two pages.
        browser.ObjectForScriptingName = "resk"
        browser.ObjectForScriptng = Me

        browser.Navigate(ub.ToString)
    End Sub


    '
    ' функция вызывается из браузера
    '
    Private Const scriptionName As String = "mockama"

    Public Sub RunExternalAjax(callbackId As String, url As String, method As String, data As String, contentType As String)
        SyncLock ajaxLockObj
            ' The request fields, callbackId and the browser are passed on to the controller
            ' unchanged.
            ElectrSKController.ElectrSKControllerInstance.BrowserExternalAjax(url, method, data, contentType, callbackId, browser)
        End SyncLock
    End Sub

    Public Sub write_to_log(message As String)
        Logger.Debug(message)
    End Sub

    Public Function GetIsTrial() As Boolean
        Return AMAState.IsTrial
    End Function


    Public Function GetInfoEmail() As String
        Return Settings.Instance.InfoEmail
    End Function

    Public Function GetSupportPhonenumbers() As String
        ' Phone numbers go to the page as one JSON string.
        Return JsonConvert.SerializeObject(Settings.Instance.SupportPhoneNumbers)
    End Function

    Public Function OpenDordadorSite() As String
        ' The GUID returns to the page immediately; the task waits 500 ms, opens the default
        ' handler for the URL, logs any failure and then reports success for the same GUID.
        Dim guid As Guid = Guid.NewGuid
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)

                    Dim ps As ProcessStartInfo = New ProcessStartInfo("https://www.vendor.example/")
                    Diagnostics.Process.Start(ps)
                Catch ex As System.Exception
                    Logger.Error($"Раздел торгов RESK - Ошибка при попытке открыть браузер по умолчанию со ссылкой на главную страницу DORDADOR", ex)
                End Try
                ' This runs after both a launch and a logged failure, so the page receives a
                ' completion for this GUID either way.
                browser.InvokeExternalObjectSuccess(guid, "")
            End Sub)
        Return guid.ToString
    End Function

    Public Function OpenDordadorProfile() As String
        ' Follows the same deferred pattern as OpenDordadorSite, but opens the profile page.
        Dim guid As Guid = Guid.NewGuid
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)

                    Dim ps As ProcessStartInfo = New ProcessStartInfo("https://www.vendor.example/register/ama/supkeys/")
                    Diagnostics.Process.Start(ps)
                Catch ex As System.Exception
                    Logger.Error($"Раздел торгов RESK - Ошибка при попытке открыть браузер по умолчанию со ссылкой на страницу личного кабинета DORDADOR", ex)
                End Try
                browser.InvokeExternalObjectSuccess(guid, "")
            End Sub)
        Return guid.ToString
    End Function


    Public Function MailToInfoMail() As String
        Dim guid As Guid = Guid.NewGuid
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    ' The address is read inside the task, so it reflects InfoEmail at launch
                    ' time, not at call time.
                    Dim ps As ProcessStartInfo = New ProcessStartInfo($"mailto:{Settings.Instance.InfoEmail}")
                    Diagnostics.Process.Start(ps)
                Catch ex As System.Exception
                    Logger.Error($"Раздел торгов RESK - Ошибка при попытке открыть клиент для написания письма по адресу электронной информационной почты", ex)
                End Try
                browser.InvokeExternalObjectSuccess(guid, "")
            End Sub)
        Return guid.ToString
    End Function

    Public Function BuyProgram() As String
        Dim guid As Guid = Guid.NewGuid
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    ' The launch is delegated to LicenseManager instead of starting a process
                    ' here.
                    Global.CreditorClaims.LicenseManager.OpenDordadorSite()
                Catch ex As System.Exception
                    Logger.Error($"Раздел торгов RESK - Ошибка при попытке открыть браузер со ссылкой на покупку программы", ex)
                End Try
                browser.InvokeExternalObjectSuccess(guid, "")
            End Sub)
        Return guid.ToString
    End Function

    Public Sub ReconnectToRetp()
        If Not reconnectingToRetp Then
            ' Navigation is marshaled through the top-level control's BeginInvoke, so it runs on
            ' that control's thread and not on the caller's thread.
            browser.TopLevelControl.BeginInvoke(New Global.NewsDialog.VoidCallback(
                Sub()
                    reconnectingToRetp = True
                    NavigateToPageByConditions()
                End Sub))
        End If
    End Sub

    Public Function GetSupportEmail() As String
        Return Settings.Instance.SupportEmail
    End Function
    Public Function MailToSupport() As String
        ' Follows the same deferred pattern, using the support address instead of the info
        ' address.
        Dim guid As Guid = Guid.NewGuid
        Task.Run(
            Sub()
                Try
                    Thread.Sleep(500)
                    Dim ps As ProcessStartInfo = New ProcessStartInfo($"mailto:{Settings.Instance.SupportEmail}")
                    Diagnostics.Process.Start(ps)
                Catch ex As System.Exception
                    Logger.Error($"Раздел торгов RESK - Ошибка при попытке открыть клиент для написания письма по адресу электронной почты тех. поддержки", ex)
                End Try
                browser.InvokeExternalObjectSuccess(guid, "")
            End Sub)
        Return guid.ToString
    End Function

    Private Sub OnBrowserWindowOpen(sender As Object, e As Global.GARTARO.WebView2Adapter.NewWindowRequestedEventArgs)
        If e.Url IsNot Nothing _
            Then
            ' Only http and https URLs are sent to the default browser. Handled is set only after
            ' a successful launch, so other schemes and failed launches leave it False.
            If e.Url.StartsWith("http://") OrElse e.Url.StartsWith("https://") Then
                Try
                    Process.Start(e.Url)
                    e.Handled = True
                Catch ex As System.Exception
                    Logger.Error(String.Format("Раздел торгов RETP - Произошла ошибка при открытии страницы '{0}' в браузере по умолчанию.", e.Url), ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds each navigation's starting URL from its start event until its completion event removes
    ''' it.
    ''' </summary>
    Private ReadOnly urlByNavId As Dictionary(Of ULong, String) = New Dictionary(Of ULong, String)

    Private Sub OnNavigationStarting(sender As Object, e As Global.GARTARO.WebView2Adapter.NavigationStartingEventArgs)
        ' The first URL recorded for an id is kept; a later start with the same id does not
        ' overwrite it.
        If Not urlByNavId.ContainsKey(e.NavigationId) Then
            urlByNavId.Add(e.NavigationId, e.Url)
        End If
    End Sub

    Private Sub OnNavigationCompleted(sender As Object, e As Global.GARTARO.WebView2Adapter.NavigationCompletedEventArgs)
        ' Only navigations whose recorded starting URL begins with RetpLink can lead to the error
        ' page; an unrecorded id counts as not matching.
        Dim isSerb As Boolean = urlByNavId.ContainsKey(e.NavigationId) AndAlso urlByNavId(e.NavigationId).StartsWith(Settings.Instance.RetpLink)
        Dim errStatus As Boolean = False

        If isSerb Then
            ' Unknown, invalid server response and aborted connection are not treated as
            ' connection errors; any other status is. For example, a failed RetpLink navigation
            ' with ConnectionAborted leaves the page as it is.
            Select Case e.WebErrorStatus
                Case Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.Unknown,
                     Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.ErrorHttpInvalidServerResponse,
                     Global.GARTARO.WebView2Adapter.WebView2WebErrorStatus.ConnectionAborted
                    errStatus = False
                Case Else
                    errStatus = True
            End Select
        End If


        ' Both a failed navigation and a qualifying status are required before the view switches
        ' to the error page.
        If Not e.IsSuccess AndAlso errStatus Then
            NavigateToInternetConnectionErrorPage()
        End If
        ' Removing the id keeps the map to navigations still in progress.
        If urlByNavId.ContainsKey(e.NavigationId) Then
            urlByNavId.Remove(e.NavigationId)
        End If

        ' Every completion, successful or not, allows ReconnectToRetp to queue a reconnect again.
        reconnectingToRetp = False
    End Sub

    Public Overrides Sub SaveSettings()

    End Sub

    Public Function IsOperationAvailable(operation As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        ' Outside enterprise mode every operation is allowed; otherwise the check uses the current
        ' user and the project group.
        If Not Common.g_IsEnterprise Then Return True

        Dim operationName As String = operation
        Return Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, operationName)
    End Function
End Class
End Namespace
