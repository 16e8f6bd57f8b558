' Browser page that opens an address carrying the license token. Once the page finishes loading,
' it hooks a close element in the page so that a click can open the request history command.
Imports System.Windows.Forms.Integration
Imports OBVEVO.UIBase

Namespace App.Hashing
Public Class RequestSentPage


    Sub New()
        MyBase.New()

        Dim appParam As String = CreditorClaims.LicenseManager2.CurrentLicense.license_id
        ' Authenticated users get the server's personal path followed by "?token="; others get the
        ' general link address followed by "/?token=". In both cases the token is the current
        ' license id.
        If OBVEVO.Analytics.API.AnalyticsAPI.Instance.CheckAuth Then
            LinkSite = New Uri(String.Format("{0}?token={1}", OBVEVO.Analytics.API.APIStorageLinks.ServerAddressPlusCustomPath("/user/personal/"), appParam))
        Else
            LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.LinkUrl, appParam))
        End If



        Me.ContentViewToolbar.Hide()
        AddHandler Browser.ProgressChanged, AddressOf Browser_ProgressChanged
    End Sub

    Private Sub Browser_ProgressChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserProgressChangedEventArgs)
        If e.CurrentProgress = e.MaximumProgress Then
            DoAjax()
        End If
    End Sub

    Private _closeElement As HtmlElement = Nothing

    Private Sub DoAjax()
        If Browser.Document IsNot Nothing Then
            _closeElement = Browser.Document.GetElementById("pau-request-close")
            If _closeElement IsNot Nothing Then
                ' This runs on every completed load, so removing the handler first keeps exactly
                ' one click subscription on the element.
                RemoveHandler _closeElement.Click, AddressOf PauDialog_Click
                AddHandler _closeElement.Click, AddressOf PauDialog_Click
            End If
        End If
    End Sub

    Private Sub PauDialog_Click(sender As Object, e As System.Windows.Forms.HtmlElementEventArgs)
        ' Cancels the element's default click behavior.
        e.ReturnValue = False

        Dim raElement As HtmlElement
        ' If the page has no pau-action-request element, the value stays 1 and the history command
        ' still runs; any other number skips the command.
        Dim raValue As Integer = 1
        raElement = Browser.Document.GetElementById("pau-action-request")
        If raElement IsNot Nothing Then
            raValue = Convert.ToInt32(raElement.GetAttribute("value"))
        End If

        If raValue = 1 Then
            OBVEVO.UIBase.AMABaseController.Instance.DoCommand("AnalyticsRequestHistoryWEB")
        End If
    End Sub

    Public Event RequestHasBeenSent As RequestSentHandler

    Public Delegate Sub RequestSentHandler(ByVal sender As Object, ByVal value As Integer)

End Class
End Namespace
