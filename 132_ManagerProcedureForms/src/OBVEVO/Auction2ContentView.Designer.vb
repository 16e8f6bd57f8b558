Imports GARTARO.WebView2Adapter

Namespace OBVEVO
Partial Class Auction2ContentView

    Public ReadOnly browser As New UCWebView2Container()

    Private Sub InitializeComponent()
        Panel2.SuspendLayout()
        SuspendLayout()
        Panel2.Controls.Add(browser)
        Panel2.Name = "Panel2"
        Panel2.Padding = New Padding(0)
        Panel2.Margin = New Padding(0)

        pnlTop.Visible = False

        browser.Dock = DockStyle.Fill
        browser.Location = New Point(0, 0)
        Name = "Auction2ContentView"
        Controls.SetChildIndex(Panel2, 0)
        Panel2.ResumeLayout(False)
        ResumeLayout(False)
        RemoveHandler browser.NewWindowRequested, AddressOf OnBrowserWindowOpen
        AddHandler browser.NewWindowRequested, AddressOf OnBrowserWindowOpen
        RemoveHandler browser.NavigationStarting, AddressOf OnNavigationStarting
        AddHandler browser.NavigationStarting, AddressOf OnNavigationStarting
        RemoveHandler browser.NavigationCompleted, AddressOf OnNavigationCompleted
        AddHandler browser.NavigationCompleted, AddressOf OnNavigationCompleted
    End Sub

End Class
End Namespace
