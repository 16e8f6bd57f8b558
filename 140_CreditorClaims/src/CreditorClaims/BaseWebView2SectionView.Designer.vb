Namespace CreditorClaims
Partial Class BaseWebView2SectionView

    Public ReadOnly _webBrowser As New GARTARO.WebView2Adapter.UCWebView2Container

#Region " Component Designer generated code "

    Private Sub InitializeComponent()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._webBrowser)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)

        Me.pnlTop.Visible = False

        Me._webBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me._webBrowser.Location = New System.Drawing.Point(0, 0)
        '
        'BaseWebView2SectionContentView
        '
        Me.Name = "BaseWebView2SectionContentView"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

        RemoveHandler Me._webBrowser.NewWindowRequested, AddressOf oWebBrowser_NewWindowRequested
        AddHandler Me._webBrowser.NewWindowRequested, AddressOf oWebBrowser_NewWindowRequested
        RemoveHandler Me._webBrowser.NavigationStarting, AddressOf oWebBrowser_NavigationStarting
        AddHandler Me._webBrowser.NavigationStarting, AddressOf oWebBrowser_NavigationStarting
        RemoveHandler Me._webBrowser.NavigationCompleted, AddressOf oWebBrowser_NavigationCompleted
        AddHandler Me._webBrowser.NavigationCompleted, AddressOf oWebBrowser_NavigationCompleted
    End Sub

#End Region

End Class
End Namespace
