' Browser page whose address is the V2 card index link plus "/?token=" and the license id; its
' toolbar is hidden.
Namespace App.Interop
Public Class CardIndexPage

    Sub New()
        MyBase.New()

        Dim appParam As String = CreditorClaims.LicenseManager2.CurrentLicense.license_id
        LinkSite = New Uri(String.Format("{0}/?token={1}", OBVEVO.Analytics.API.APIStorageLinks.GetLinkToLinkCardIndexV2(), appParam))

        Me.ContentViewToolbar.Hide()
    End Sub
End Class
End Namespace
