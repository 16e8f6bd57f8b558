' Shows a subscription-expired page in an embedded browser sized for the screen DPI, and exposes
' SubscriptionExpiredBridge to the page's script so the page can open the portal or read the info
' email from Settings.
Namespace CreditorClaims
Public Class SubscriptionExpiredForm
    Public Sub New()
        InitializeComponent()
        ' Page script reaches the bridge's methods through window.external.
        WebBrowser1.ObjectForScripting = New SubscriptionExpiredBridge()
        WebBrowser1.ScriptErrorsSuppressed = True
        Dim initHeight As Integer = 370
        Dim initWidth As Integer = 540
        Using graphics As System.Drawing.Graphics = CreateGraphics()
            Dim dpiX As Integer = graphics.DpiX
            Dim scale As Double = 1
            ' Only scales up: at 144 DPI the scale is 1.5, giving 810 by 555, while below 96 DPI
            ' the 540 by 370 base size is kept.
            If dpiX > 96 Then
                scale = dpiX / 96
            End If
            initHeight = initHeight * scale
            initWidth = initWidth * scale
        End Using
        WebBrowser1.ScrollBarsEnabled = False
        Me.ClientSize = New System.Drawing.Size(initWidth, initHeight)

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Navigation waits for Load, so the bridge and the size are already set.
        WebBrowser1.Navigate(OBVEVO.WebForms.Helpers.PathHelper.SubscriptionExpiredIndexPath)
    End Sub
End Class

Public Class SubscriptionExpiredBridge
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.IBridgeSubscriptionExpired
    Private Shared Logger As log4net.ILog =
            log4net.LogManager.GetLogger(GetType(SubscriptionExpiredBridge))

    Public Sub OpenDordador() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.IBridgeSubscriptionExpired.OpenRsit
        ' A failure to start the browser is logged and swallowed, so the page script's call does
        ' not throw.
        Try
            Process.Start("https://portal.example/auth/")
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка открытия сайта portal.example:{0}", ex.Message)
        End Try
    End Sub

    Public Function GetInfoEmail() As String _
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.IBridgeSubscriptionExpired.GetInfoEmail
        Return OBVEVO.Common.Settings.Instance.InfoEmail
    End Function
End Class
End Namespace
