Imports log4net

Namespace ManagerProcedureForms
    Public Class LoginForm2
        Private Shared Logger As ILog = LogManager.GetLogger(GetType(LoginForm2))
        Private Shared Started As Boolean = False

        Public IsReady As Boolean = True
        Private PreloadHost As New System.Windows.Forms.Integration.ElementHost()
        Private PreloadView As OBVEVO.UI.FormPreloadUI
        Private StartupArgs As String() = New String() {}

        Public Sub New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        Public Sub New(ByVal args As String())
            Me.New()
            StartupArgs = args
        End Sub

        Private Sub ShowPreloader()
            PreloadView = New OBVEVO.UI.FormPreloadUI

            PreloadHost.Child = PreloadView
            PreloadHost.Dock = System.Windows.Forms.DockStyle.Fill

            ' Clearing first makes the preload host the only child control, so Fill docking covers
            ' the whole window.
            Me.Controls.Clear()
            Me.Controls.Add(PreloadHost)
        End Sub

        Private Sub LoginForm2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ShowPreloader()
            Dim currentScreen As Screen = Screen.FromHandle(Me.Handle)
            ' Integer division keeps the position whole; e.g. a 463-pixel-wide form on a
            ' 1920-pixel screen starting at the origin gets Left = 728.
            Me.Left = currentScreen.Bounds.Left + (currentScreen.Bounds.Width - Me.Width) \ 2
            Me.Top = currentScreen.Bounds.Top + (currentScreen.Bounds.Height - Me.Height) \ 2
        End Sub

    End Class
End Namespace
