' A form that shows the trial-expired page in a WebBrowser sized to the screen DPI.
' ExpiredLicenseBridge is the scripting object that page script calls, to open the buy page or to
' read the info email.
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal

Namespace ManagerProcedureForms
Public Class ExpiredLicenseForm
    Private _licenseInfo As LicenseInfo

    Public Sub New(ByVal info As LicenseInfo)
        Me.InitializeComponent()
        Me._licenseInfo = info
        Me.WebBrowser1.ObjectForScripting() = New ExpiredLicenseBridge()
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        ' The base size is 550×500 at 96 DPI and is scaled up only above that. At 144 DPI the
        ' scale is 1.5, giving 825×750. At 96 DPI or below the size stays 550×500.
        Dim defaultWidth = 550
        Dim defaultHeight = 500
        Using g = Me.CreateGraphics()
            Dim d = CInt(g.DpiX)
            Dim scale As Double = 1
            If d > 96 Then
                scale = d / 96
            End If
            Dim width = CInt(defaultWidth * scale)
            Dim height = CInt(defaultHeight * scale)
            Me.WebBrowser1.ScrollBarsEnabled = False
            Me.ClientSize = New Size(width, height)
        End Using
        ' The screen view is reported under the form's caption text.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub ExpiredLicenseForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Navigation waits until Load, so the page opens in a form that already has its final
        ' size.
        Me.WebBrowser1.Navigate(PathHelper.TrialExpiredIndexPath)
    End Sub
End Class

Public Class ExpiredLicenseBridge
    Implements IBridgeExpiredLicense

    Public Sub ClickBuy() Implements IBridgeExpiredLicense.ClickBuy
        Try
            LicenseManager3.OpenDordadorBuyPage()
        Catch
        End Try
    End Sub

  Public Function GetInfoEmail() As String Implements IBridgeExpiredLicense.GetInfoEmail
    Return Settings.Instance.InfoEmail
  End Function
End Class
End Namespace
