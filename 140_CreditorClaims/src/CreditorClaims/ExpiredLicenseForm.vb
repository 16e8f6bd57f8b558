' Shows the trial-expired page in an embedded browser on a form sized for the screen DPI. A bridge
' object lets the page run LicenseManager.OpenDordadorSite and read the info e-mail setting. The
' constructor sets up scripting and size, and the Load handler then navigates to the page.
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal
Imports W = OBVEVO.WebForms

Namespace CreditorClaims
Partial Public Class ExpiredLicenseForm
    ' ReSharper disable once NotAccessedField.Local
    Private _ProcedureInfo As LicenseInfo

    Public Sub New(licenseInfo As LicenseInfo)

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

        _ProcedureInfo = licenseInfo
        WebBrowser1.ObjectForScripting = New ExpiredLicenseBridge()
        WebBrowser1.ScriptErrorsSuppressed = True

        ' This is the client size at 96 DPI. For example, at 144 DPI the factor is 1.5 and the
        ' size becomes 825 by 750, while at 96 DPI or lower it stays 550 by 500.
        Dim formX = 550
        Dim formY = 500

        Using graphics = Me.CreateGraphics()
            Dim dpi = CInt(graphics.DpiX)
            Dim factor = 1.0

            If dpi > 96 Then
                factor = dpi / 96
            End If

            formX = CInt(formX * factor)
            formY = CInt(formY * factor)
        End Using

        WebBrowser1.ScrollBarsEnabled = False
        Me.ClientSize = New Size(formX, formY)

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Private Sub ExpiredLicenseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.WebBrowser1.Navigate(W.Helpers.PathHelper.TrialExpiredIndexPath)
    End Sub

End Class

Public Class ExpiredLicenseBridge
    Implements IBridgeExpiredLicense

    ''' <summary>
    ''' Any exception from opening the site is dropped, so the script call returns normally.
    ''' </summary>
    Public Sub ClickBuy() Implements IBridgeExpiredLicense.ClickBuy

        ' Намеренно пустой catch
        Try
            LicenseManager.OpenDordadorSite()
        Catch
        End Try

    End Sub

    Public Function GetInfoEmail() As String Implements IBridgeExpiredLicense.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function
End Class
End Namespace
