' User control hosting a browser that loads LinkSite. It shows a centered progress image while a
' page navigates and hides it once navigation completes. LoadData attaches the Navigating,
' Navigated and Resize handlers before calling Navigate, so the first load already shows the
' image. RefreshView reloads the page unless the view needs a debtor procedure that is not
' selected, in which case it shows an alert. Settings are saved on refresh and when focus leaves
' the control.
Imports OBVEVO.UIBase
Imports log4net

Namespace CreditorClaims
Public Class ExtBrowserControl
    Implements OBVEVO.WebForms.Interfaces.IAnalyticsExternal

    Protected _groupCollapseIcon As Image = OBVEVO.UIBase.IconList.GetImage("group_collapse.png")
    Private Shared _log As ILog = LogManager.GetLogger(GetType(ExtBrowserControl))

    Private _browser As OBVEVO.Analytics.Forms.Browser
    Public Property Browser As OBVEVO.Analytics.Forms.Browser
        Get
            Return _browser
        End Get
        Set(value As OBVEVO.Analytics.Forms.Browser)
            _browser = value
        End Set
    End Property

    Private Shared _optimizationLog As ILog = OBVEVO.Common.OptimizationLog.Log

    Public Sub New()
        MyBase.New()
        Me.IsShowInstruction = True
        InitializeComponent()
    End Sub

    Public ReadOnly Property ProgressBar As PictureBox
        Get
            Return _progressBar
        End Get
    End Property

    Public Sub OpenCustomUrl(customUrl As String) Implements OBVEVO.WebForms.Interfaces.IAnalyticsExternal.OpenCustomUrl
        If (Not String.IsNullOrEmpty(customUrl)) AndAlso customUrl.StartsWith("https://") Then
            Diagnostics.Process.Start(customUrl)
        End If
    End Sub

    Protected Overrides Sub InitView()
    End Sub

    Public Overrides Property Controller As IController
        Get
            ' Reads always return the shared AnalyticsControllerInstance. A value that is set goes
            ' to the base, but it does not change what this getter returns.
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Private _linkSite As Uri
    Public Property LinkSite As Uri
        Get
            Return _linkSite
        End Get
        Set(value As Uri)
            _linkSite = value
        End Set
    End Property

    ''' <summary>The page to load, as text: the address LinkSite holds.</summary>
    Public Property URL As String
        Get
            Return If(_linkSite Is Nothing, Nothing, _linkSite.OriginalString)
        End Get
        Set(value As String)
            ' Throws UriFormatException for a relative or malformed address, and LinkSite then
            ' stays unchanged.
            _linkSite = New Uri(value)
        End Set
    End Property

    ''' <summary>
    ''' Serves both as the status font size and as the gap below the progress image.
    ''' </summary>
    Private _statusIndent As Integer = 14

    Public Overrides Sub LoadData()
        _optimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)

        'Navigate
        AddHandler Browser.Navigating, AddressOf Browser_Navigating
        'FitView
        AddHandler Me.Resize, AddressOf BaseExtBrowserControl_Resize
        AddHandler Browser.Navigated, AddressOf Browser_Navigated
        Browser.SetErrorNavigate()
        Browser.Navigate(LinkSite)
        Browser.Visible = True
        Browser.ScrollBarsEnabled = True

        _log.Debug("Browser version: " + Browser.Version.ToString)

        InitToolbar()
        _optimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
    End Sub

    Private Sub Browser_StatusTextChanged(sender As Object, e As PaintEventArgs)
        Me._statusLabel.Font = New Font("Arial", Me._statusIndent)
        Me._statusLabel.Text = Browser.StatusText
        ' Places the label a quarter of the progress bar's width in from its left edge and 14
        ' pixels below the image. For example, a bar at (100, 50) with width 40 and image height
        ' 32 puts the label at (110, 96).
        Me._statusLabel.Location = New Point(Me._progressBar.Location.X + CInt(Me._progressBar.Width / 4), Me._progressBar.Location.Y + Me._progressBar.Image.Size.Height + Me._statusIndent)
    End Sub

    Public Sub SetProgressVisible(ByVal webRequest As Boolean)
        Me._progressBar.Visible = webRequest
        ' The status label is hidden in every case, even when the progress image is shown.
        Me._statusLabel.Visible = False
    End Sub

    Private Sub Browser_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs)
        SetProgressVisible(False)
    End Sub

    Private Sub BaseExtBrowserControl_Resize(sender As Object, e As EventArgs)
        Me.CenterProgressBar()
    End Sub

    Public Sub CenterProgressBar()
        ' Centers by the image size, not the PictureBox size, and CInt rounds halves to even. For
        ' example, a 400x300 control with a 33x32 image gives (184, 134).
        Me._progressBar.Location = New Point(CInt((Me.Width / 2) - (Me._progressBar.Image.Width / 2)), CInt((Me.Height / 2) - (Me._progressBar.Image.Height / 2)))
    End Sub

    Private Sub Browser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs)
        Me.CenterProgressBar()
        SetProgressVisible(True)
    End Sub

    Public Overrides Sub SaveSettings()
    End Sub

    Public Overrides Sub RefreshView()
        _optimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)
        If Me.AMAState.IsProcedureDependent AndAlso Not Me.AMAState.IsDebtorProcedureSelected Then
            Me.ShowProcedureAlert(True)
        Else
            ' Skipped while settings are being applied, so applying them does not immediately save
            ' over them.
            If Not ContentViewState.ApplyingSettings Then
                Me.SaveSettings()
            End If
            If Me.Browser IsNot Nothing Then
                Browser.Refresh()
            End If
        End If
        _optimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
    End Sub

    Private Sub UserControl_LeaveValidated(sender As Object, e As EventArgs) Handles Me.Leave
        SaveSettings()
    End Sub

End Class
End Namespace
