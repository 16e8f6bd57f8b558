' On load, replaces the designer controls with a hosted WPF preload view filling the form, then
' centres the form on its current screen.
Imports log4net

Namespace CreditorClaims
Public Class LoginForm

    Private Shared _log As ILog = LogManager.GetLogger(GetType(LoginForm))
    Private Shared _isDisposing As Boolean = False

    Public _isReady As Boolean = True

    ''' <summary>
    ''' Хост для WPF-контрола Предзагрузочная форма
    ''' </summary>
    Private _winFormHost As New Integration.ElementHost

    Private _preloadUI As OBVEVO.UI.FormPreloadUI

    Private _args() As String = {}

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Keeps the given arguments; the parameterless constructor leaves _args an empty array.
    ''' </summary>
    Public Sub New(ByVal args As String())
        Me.New()
        _args = args
    End Sub

    Private Sub InjectPreloadUI()
        _preloadUI = New OBVEVO.UI.FormPreloadUI

        _winFormHost.Child = _preloadUI
        _winFormHost.Dock = DockStyle.Fill

        ' Clearing first drops all designer-placed controls, so the host is the form's only child.
        Me.Controls.Clear()
        Me.Controls.Add(_winFormHost)
    End Sub

    Private Sub FormLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InjectPreloadUI()

        Dim screen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromHandle(Me.Handle)
        ' For example, a 1920-wide screen at left 0 and a 400-wide form give Left 760.
        Me.Left = screen.Bounds.Left + (screen.Bounds.Width - Me.Width) \ 2
        Me.Top = screen.Bounds.Top + (screen.Bounds.Height - Me.Height) \ 2
    End Sub

End Class
End Namespace
