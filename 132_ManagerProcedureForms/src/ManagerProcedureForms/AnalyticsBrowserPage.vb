' Base content view that hosts an embedded browser and sends it to LinkSite in LoadData. It shows
' a centered loading picture from the start of a navigation until the navigation completes.
' Subclasses set LinkSite in their constructors, before LoadData runs. OpenCustomUrl is exposed
' through an external-call interface so page script can open https links in the system's default
' handler. RefreshView either shows a procedure alert or reloads the browser.
Imports System.ComponentModel
Imports Xceed.Grid
Imports log4net
Imports OBVEVO
Imports OBVEVO.Analytics.API
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
''' <summary>
''' Класс для отображения страницы с подгруженной подстраницей. Используется как родительский класс.
''' </summary>
Public Class AnalyticsBrowserPage
    Inherits BaseContentView
    Implements OBVEVO.WebForms.Interfaces.IAnalyticsExternal

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(AnalyticsBrowserPage))

    Private Shared _optimizationLog As ILog = Common.OptimizationLog.Log
    ''' <summary>
    ''' картинка (кнопка сворачивания) свернуть
    ''' </summary>
    Protected _groupIcon As Image = IconList.GetImage("group_collapse.png")
    Private _linksite As Uri = Nothing
    Private _indent As Integer = 14
    Public Property Browser() As Analytics.Forms.Browser
        Get
            Return _browser
        End Get
        Set(value As Analytics.Forms.Browser)
            _browser = value
        End Set
    End Property
    Public Sub New()

        'Настройка стиля
        Me.IsShowInstruction = True
        Me.InitializeComponent()
    End Sub

    Public ReadOnly Property ProgressBar() As PictureBox
        Get
            Return _loadPicture
        End Get
    End Property

    ' Метод, который вызывается из JavaScript
    Public Sub OpenCustomUrl(url As String) Implements OBVEVO.WebForms.Interfaces.IAnalyticsExternal.OpenCustomUrl
        If Not (String.IsNullOrEmpty(url) = True) AndAlso (url.StartsWith("https://")) Then
            Process.Start(url)
        End If
    End Sub

    Protected Overrides Sub InitView()

    End Sub
    ''' <summary>
    ''' AMA Controller
    ''' </summary>
    Public Overrides Property Controller As UIBase.IController
        Get
            ' The getter ignores any value given to the setter and returns the shared analytics
            ' controller instance, so every page of this type reports that same controller.
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(value As UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Property LinkSite As Uri
        Get
            Return _linksite
        End Get
        Set(value As Uri)
            _linksite = value
        End Set
    End Property

    Public Overrides Sub LoadData()
        _optimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.[GetType]().Name)
        ' Handlers are attached before Navigate so that the first navigation already raises
        ' Navigating and shows the loading picture.
        AddHandler Browser.Navigating, New WebBrowserNavigatingEventHandler(AddressOf Browser_Navigating)
        AddHandler Resize, New EventHandler(AddressOf OnPanel1SizeChanged)
        AddHandler Browser.Navigated, New WebBrowserNavigatedEventHandler(AddressOf Browser_Navigated)
        Browser.SetErrorNavigate()
        Browser.Navigate(LinkSite)
        Browser.Visible = True
        Browser.ScrollBarsEnabled = True
        _logger.Debug("Browser version: " + Browser.Version.ToString())
        InitToolbar()
        _optimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.[GetType]().Name)
    End Sub

    Private Sub BrowserOnProgressChanged(sender As Object, e As PaintEventArgs)
        m_WaitingLabel.Font = New Font("Arial", _indent)
        m_WaitingLabel.Text = Browser.StatusText
        m_WaitingLabel.Location = New Point(_loadPicture.Location.X + CInt(_loadPicture.Width / 4), _loadPicture.Location.Y + _loadPicture.Image.Size.Height + _indent)
    End Sub
    ''' <summary>
    '''  Показываем/скрываем иконку загрузки страницы
    ''' </summary>
    '''  <param name="visible">true - показать</param>
    Public Sub SetLoadBarVisible(ByVal visible As Boolean)
        ' Only the picture follows the argument; the waiting label is hidden in both cases.
        _loadPicture.Visible = visible
        m_WaitingLabel.Visible = False
    End Sub

    Private Sub Browser_Navigated(ByVal sender As Object, ByVal e As WebBrowserNavigatedEventArgs)
        'Показываем/скрываем иконку загрузки страницы
        SetLoadBarVisible(False)
    End Sub

    Private Sub OnPanel1SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        CenterLoadBar()
    End Sub
    ''' <summary>
    '''  автомасштабирование иконки загрузки страницы
    ''' </summary>
    Public Sub CenterLoadBar()
        ' Centers on the image size, not the PictureBox size. In a 400x300 view with a 32x32
        ' image, the picture is placed at (184, 134).
        _loadPicture.Location = New Point(CInt((Me.Width / 2) - (_loadPicture.Image.Width / 2)), CInt((Me.Height / 2) - (_loadPicture.Image.Height / 2)))
    End Sub

    Private Sub Browser_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs)
        ' Показываем иконку загрузки страницы
        CenterLoadBar()
        ' The picture is centered first so that it appears in the right place for the current
        ' size.
        SetLoadBarVisible(True)
    End Sub

    Public Overrides Sub SaveSettings()

    End Sub


    Public Overrides Sub RefreshView()
        _optimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.[GetType]().Name)
        ' A procedure-dependent section with no debtor procedure selected shows the alert instead
        ' of reloading the browser.
        If AMAState.IsProcedureDependent AndAlso (Not AMAState.IsDebtorProcedureSelected) Then
            ShowProcedureAlert(True)
        Else
            ' Settings are saved unless they are being applied at that moment; SaveSettings has an
            ' empty body here that subclasses can override.
            If Not ContentViewState.ApplyingSettings Then
                SaveSettings()
            End If
            If Not (Me.Browser Is Nothing) Then
                Me.Browser.Refresh()
            End If
        End If
        _optimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.[GetType]().Name)
    End Sub

    Private Sub BaseBrowserControl_Leave(sender As Object, e As EventArgs) _
        Handles MyBase.Leave
        ' Leaving the control calls the same save hook that a refresh uses.
        SaveSettings()
    End Sub

End Class

End Namespace
