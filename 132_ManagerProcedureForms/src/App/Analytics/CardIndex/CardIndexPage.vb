' Sets up an analytics browser page that opens the card index address with the current license id
' as its token, and hides the content toolbar.
Imports Xceed.Grid
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace App.Analytics.CardIndex
Public Class CardIndexPage
    Inherits ManagerProcedureForms.AnalyticsBrowserPage

    Sub New()
        MyBase.New()
        ' Read once in the constructor, so the link uses the license that is current when the page
        ' is created.
        Dim licenseId = CreditorClaims.LicenseManager2.CurrentLicense.license_id
        ' The license id is sent as the token query parameter.
        Me.LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.GetLinkToLinkCardIndexV2(), licenseId))
        Me.ContentViewToolbar.Hide()
    End Sub
End Class
End Namespace
