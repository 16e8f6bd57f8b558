Namespace OBVEVO
Partial Class ElectroSKContentView

    Public ReadOnly browser As Global.GARTARO.WebView2Adapter.UCWebView2Container = New Global.GARTARO.WebView2Adapter.UCWebView2Container()

    Private Sub InitializeComponent()

        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()

        Me.Panel2.Controls.Add(Me.browser)

        '
        'Panel2
        '
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        '
        'pnlTop
        '
        Me.pnlTop.Visible = False

        '
        'browser
        '
        Me.browser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browser.Location = New System.Drawing.Point(0, 0)
        '
        'ElectroSKContentView
        '
        Me.Name = Me.[GetType]().Name
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

        RemoveHandler browser.NewWindowRequested, AddressOf OnBrowserWindowOpen
        AddHandler browser.NewWindowRequested, AddressOf OnBrowserWindowOpen

        RemoveHandler browser.NavigationStarting, AddressOf OnNavigationStarting
        AddHandler browser.NavigationStarting, AddressOf OnNavigationStarting

        RemoveHandler browser.NavigationCompleted, AddressOf OnNavigationCompleted
        AddHandler browser.NavigationCompleted, AddressOf OnNavigationCompleted

    End Sub
End Class
End Namespace
