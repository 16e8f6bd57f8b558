' Sets up a request-history page whose address carries the current licence id as a token, and
' hides the content toolbar when the page is built.
Imports System.Windows.Forms.Integration


Namespace App.Payments
Public Class RequestHistoryPage

    Public Event RequestHasBeenSent As RequestHistoryHandler
    Sub New()
        MyBase.New()

        ' The licence is read once here, so the page keeps the licence that was current when it
        ' was created.
        Dim appParam As String = CreditorClaims.LicenseManager2.CurrentLicense.license_id

        ' Request history link plus "/?token=" and the licence id.
        LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.GetLinkRequestHistory(), appParam))

        Me.ContentViewToolbar.Hide()
    End Sub

    ''' <summary>
    ''' Handlers get the sender and an integer value.
    ''' </summary>
    Public Delegate Sub RequestHistoryHandler(ByVal sender As Object, ByVal value As Integer)
End Class
End Namespace
