' Browser page whose link is the request-history address with the current license id added as the
' token query parameter; the content toolbar is hidden.
Imports Xceed.Grid
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace App.Analytics.History
Public Class RequestHistoryPage
    Inherits ManagerProcedureForms.AnalyticsBrowserPage

    Sub New()
        MyBase.New()
        Dim licenseId = CreditorClaims.LicenseManager2.CurrentLicense.license_id
        ' For a base link L and license id 7, the resulting URL is L/?token=7.
        Me.LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.GetLinkRequestHistory(), licenseId))
        Me.ContentViewToolbar.Hide()
    End Sub

    Public Delegate Sub RequestHistoryHandler(sender As Object, _bankCardNums As Integer)

    ''' <summary>
    ''' Событие отправки заявки
    ''' </summary>
    Public Event RequestHasBeenSent As RequestHistoryHandler
End Class
End Namespace
