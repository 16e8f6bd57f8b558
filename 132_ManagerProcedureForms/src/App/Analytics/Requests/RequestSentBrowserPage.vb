' Browser page that opens a personal-area path when the analytics API reports an authorized
' session and a general link otherwise, passing the license id as the token. Each time page
' progress reaches its maximum, it finds a close element in the loaded document and hooks its
' click. A click reads an action code from another element, and code 1 sends a request-history
' command to the base controller. Dispose detaches both handlers.
Imports Xceed.Grid
Imports log4net
Imports log4net.Core
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace App.Analytics.Requests
Public Class RequestSentBrowserPage
    Inherits ManagerProcedureForms.AnalyticsBrowserPage

    Public Sub New()
        MyBase.New()
        Dim licenseId = CreditorClaims.LicenseManager2.CurrentLicense.license_id

        'Если авторизован, то переходим в Личный кабинет
        If OBVEVO.Analytics.API.AnalyticsAPI.Instance.CheckAuth() Then

            ' The path passed here ends in a slash, so only "?token=" is appended; the other
            ' branch adds "/?token=".
            Me.LinkSite = New Uri(String.Format("{0}?token={1}", OBVEVO.Analytics.API.APIStorageLinks.ServerAddressPlusCustomPath("/user/personal/"), licenseId))
        Else
            Me.LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.LinkUrl, licenseId))
        End If
        Me.ContentViewToolbar.Hide()
        AddHandler Browser.ProgressChanged, AddressOf PageProgressChanged
    End Sub

    ''' <summary>
    ''' Событие - когда прогресс страницы изменяется
    ''' </summary>
    ''' <param name="sender">Страница</param>
    ''' <param name="e">Аргументы события состояния страницы</param>
    Private Sub PageProgressChanged(sender As Object, e As System.Windows.Forms.WebBrowserProgressChangedEventArgs)
        'Проверяем последний этап (чтобы не вызывать многократно событие)
        If e.CurrentProgress = e.MaximumProgress Then
            Me.PageProgressComplete()
        End If
    End Sub

    ''' <summary>
    ''' Событие - когда прогресс страницы завершен
    ''' </summary>
    Private Sub PageProgressComplete()
        If Not Browser.Document Is Nothing Then
            Me.addFinishBtn = Browser.Document.GetElementById("pau-request-close")
            If Me.addFinishBtn IsNot Nothing Then
                ' Removing the handler before adding it keeps a single click handler when progress
                ' completes more than once; RemoveHandler does nothing if the handler is not
                ' attached.
                RemoveHandler Me.addFinishBtn.Click, AddressOf AddFinishBtn_Click
                AddHandler Me.addFinishBtn.Click, AddressOf AddFinishBtn_Click
            End If
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal isDisposing As Boolean)
        If isDisposing Then
            RemoveHandler Browser.ProgressChanged, AddressOf PageProgressChanged
            If Me.addFinishBtn IsNot Nothing Then
                RemoveHandler Me.addFinishBtn.Click, AddressOf AddFinishBtn_Click
            End If
        End If
        MyBase.Dispose(isDisposing)
    End Sub

    Private Sub AddFinishBtn_Click(sender As Object, e As HtmlElementEventArgs)
        ' Setting ReturnValue to False stops the page's default handling of the click. With no
        ' action element the code stays 1, so the history command still runs; any other parsed
        ' code does nothing.
        e.ReturnValue = False
        Dim actionElement = Browser.Document.GetElementById("pau-action-request")
        Dim codeAction As Integer = 1
        If actionElement IsNot Nothing Then
            codeAction = Convert.ToInt32(actionElement.GetAttribute("value"))
        End If
        If codeAction = 1 Then
            UIBase.AMABaseController.Instance.DoCommand("AnalyticsRequestHistoryWEB")
        End If
    End Sub

    Public Delegate Sub RequestSentHandler(sender As Object, _bankCardNums As Integer)

    Public Event RequestHasBeenSent As RequestSentHandler
    ''' <summary>
    ''' Holds the element whose Click handler is attached, so Dispose can detach it.
    ''' </summary>
    Private addFinishBtn As HtmlElement = Nothing
End Class
End Namespace
