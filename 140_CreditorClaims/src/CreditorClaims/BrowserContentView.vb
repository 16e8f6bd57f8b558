' Base for sections shown in one shared WebBrowser. Each view takes the browser from
' Browser.SectionInstance, docks it in Panel2, and exposes itself to page script, which can then
' call its logging, alert and info members. LoadData logs timing around InitView and
' LoadView(True); RefreshView turns navigation back on and calls LoadView(False). The page is
' loaded only when a debtor, a managed procedure and a procedure are all selected in AMAState.
Imports OBVEVO.Common
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal

Namespace CreditorClaims
    ''' <summary>
    ''' Базовый класс для представления разделов окна браузера
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public MustInherit Class BrowserContentView
        Inherits BaseContentView
        Implements IView
        Implements ILog
        Implements IAlert

        ''' <summary>
        ''' The same browser instance serves each section view, so settings made on it, such as
        ''' AllowNavigation and ObjectForScripting, carry over to whichever view holds it next.
        ''' </summary>
        Public ReadOnly _browser As WebBrowser

        Public MustOverride Function GetViewName() As String Implements IView.GetViewName

        Public MustOverride Sub SaveToAMA(value As String) Implements IView.SaveToAMA
        Public MustOverride Function GetViewContent() As String Implements IView.GetViewContent

        ''' <summary>
        ''' Per-subclass logger for messages the page sends through LogError, LogDebug and LogInfo.
        ''' The shared log below records only load timings.
        ''' </summary>
        Protected MustOverride Property _log() As log4net.ILog

        Private Shared log As log4net.ILog = OptimizationLog.Log

        Public Sub New()
            MyBase.New()

            ' This must be assigned before InitializeComponent, which adds this browser to Panel2
            ' and subscribes to its PreviewKeyDown.
            _browser = Browser.SectionInstance
            InitializeComponent()
            ' Page script reaches this view's public members through window.external.
            _browser.ObjectForScripting = Me

            _browser.ScriptErrorsSuppressed = False

            HidePanelTop()

        End Sub

        Private Sub InitializeComponent()
            Me.Panel2.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel2
            '
            Me.Panel2.Controls.Add(Me._browser)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
            '
            'Browser
            '
            Me._browser.BackColor = System.Drawing.SystemColors.Control
            Me._browser.Dock = System.Windows.Forms.DockStyle.Fill
            Me._browser.ForeColor = System.Drawing.SystemColors.Control
            Me._browser.Location = New System.Drawing.Point(0, 0)
            Me._browser.Name = "Browser"
            Me._browser.Size = New System.Drawing.Size(664, 406)
            Me._browser.TabIndex = 4
            '
            'BaseBrowserContentView
            '
            Me.Name = "BaseBrowserContentView"
            Me.Controls.SetChildIndex(Me.Panel2, 0)
            Me.Panel2.ResumeLayout(False)
            Me.ResumeLayout(False)

            AddHandler _browser.PreviewKeyDown, AddressOf CatchKeysForBrowser
        End Sub

        ''' <summary>
        ''' Handles ContextMenuShowing. ReturnValue True lets the default menu open and False
        ''' suppresses it, so only INPUT and TEXTAREA elements under the cursor get a menu. When no
        ''' element is found at that point, the menu is suppressed too.
        ''' </summary>
        Private Sub AddContextMenuForBrowser(sender As Object,
            e As HtmlElementEventArgs)
            Dim element As HtmlElement = DirectCast(sender, HtmlDocument) _
                .GetElementFromPoint(e.ClientMousePosition)


            If element IsNot Nothing AndAlso
               (element.TagName.ToUpper().Equals("INPUT") OrElse
                element.TagName.ToUpper().Equals("TEXTAREA")) Then
                e.ReturnValue = True
            Else
                e.ReturnValue = False
            End If
        End Sub

        ''' <summary>
        ''' Removing before adding leaves exactly one subscription when this runs again for the same
        ''' document. It does nothing while no document exists.
        ''' </summary>
        Protected Sub AttachContextMenuHandler()
            If _browser.Document IsNot Nothing Then
                RemoveHandler _browser.Document.ContextMenuShowing, AddressOf AddContextMenuForBrowser
                AddHandler _browser.Document.ContextMenuShowing, AddressOf AddContextMenuForBrowser
            End If
        End Sub

        Private Sub CatchKeysForBrowser(sender As Object,
            e As PreviewKeyDownEventArgs)
            ' Only Backspace is trapped. Navigation stays off until RefreshView or Dispose sets
            ' AllowNavigation back to True.
            If e.KeyCode = Keys.Back Then
                _browser.AllowNavigation = False
            End If
        End Sub

        Public Overrides Sub LoadData()
            log.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)
            InitView() 'Создание панели обзора и кнопок тулбара
            LoadView(True) 'Загрузка  панели обзора
            log.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
        End Sub

        Protected Overrides Sub InitView()
        End Sub

        Public Overrides Sub RefreshView()
            _browser.AllowNavigation = True
            LoadView(False)
        End Sub

        ''' <summary>
        ''' LoadData passes True here and RefreshView passes False.
        ''' </summary>
        Public Overridable Sub LoadView(ByVal firstFlag As Boolean)
            log.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)

            ' All three ids must be non-empty. If any one equals Guid.Empty, the browser is hidden
            ' and the toolbar is not initialised.
            If AMAState.DebtorID <> Guid.Empty AndAlso
               AMAState.ManProcId <> Guid.Empty AndAlso
               AMAState.ProcedureID <> Guid.Empty Then

                _browser.Visible = True
                ' Every call navigates to the index page again, on refresh as well as on first
                ' load.
                _browser.Navigate(PathHelper.Index)

                InitToolbar()
            Else
                _browser.Visible = False
            End If

            log.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
        End Sub

        Public Overrides Sub SaveSettings()
        End Sub


        ''' <summary>
        ''' Detaches the context menu handler and re-enables navigation, undoing any Backspace
        ''' block. The shared browser is taken out of Panel2 before the view's own controls are
        ''' released; the next section's view hosts it again.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If _browser.Document IsNot Nothing Then
                RemoveHandler _browser.Document.ContextMenuShowing, AddressOf AddContextMenuForBrowser
            End If
            _browser.AllowNavigation = True
            Panel2.Controls.Remove(_browser)
            MyBase.Dispose(disposing)
        End Sub

        Private Sub HidePanelTop()
            pnlTop.Visible = False
        End Sub

#Region "ILog"

        ''' <summary>
        ''' Always True for this view type; page script reads it through IView.
        ''' </summary>
        Public Function IsAMA() As Boolean Implements IView.IsAMA
            Return True
        End Function

        ''' <summary>
        ''' info is wrapped in a new Exception so the log shows it as the exception detail next to
        ''' value.
        ''' </summary>
        Public Sub LogError(value As String,
                            info As String) Implements ILog.LogError
            _log.Error(value, New Exception(info))
        End Sub

        Public Sub LogDebug(value As String) Implements ILog.LogDebug
            _log.Debug(value)
        End Sub

        Public Sub LogInfo(value As String) Implements ILog.LogInfo
            _log.Info(value)
        End Sub

#End Region

#Region "IAlert"

        Public Sub AlertInfo(message As String) Implements IAlert.AlertInfo
            Alert.Info(Me, message)
        End Sub

        Public Sub AlertWarning(message As String) Implements IAlert.AlertWarning
            Alert.Warning(Me, message)
        End Sub

        Public Function AlertYesNo(message As String) As Boolean Implements IAlert.AlertYesNo
            Return Alert.YesNo(Me, message)
        End Function

        Public Sub AlertError(message As String,
                              info As String) Implements IAlert.AlertError
            ' Unlike the other alerts, this one passes no owner window, and info travels as an
            ' exception object.
            Alert.Error(message, New Exception(info))
        End Sub

#End Region

        ''' <summary>
        ''' The current license id is what page script receives as its token.
        ''' </summary>
        Public Function GetToken() As String Implements IView.GetToken
            Return LicenseManager2.CurrentLicense.license_id
        End Function

        Public Function GetSupportEmail() As String Implements IView.GetSupportEmail
            Return Settings.Instance.SupportEmail
        End Function

        Public Function GetInfoEmail() As String Implements IView.GetInfoEmail
            Return Settings.Instance.InfoEmail
        End Function

        Public Function GetVersion() As String Implements IView.GetVersion
            Return Settings.Instance.PRODUCT_VERSION_FULL
        End Function
    End Class
End Namespace
