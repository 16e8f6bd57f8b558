' Base for content sections that show an HTML page in the shared Browser.SectionInstance
' WebBrowser. The view hands itself to page script as the scripting object, so the page can call
' its IView, ILog and IAlert members. The constructor hosts the browser in Panel2 and hides the
' top panel. LoadData runs InitView and then LoadView(True), while RefreshView turns navigation
' back on before LoadView(False). Subclasses supply the logger, the view name, the page content
' and how content is saved.
Imports System.Windows.Forms
Imports GARTARO.Domain
Imports OBVEVO.Common
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal

Namespace ManagerProcedureForms
Public MustInherit Class BrowserContentView
    Inherits BaseContentView
    Implements IView, ILog, IAlert

    ''' <summary>
    ''' This is the shared section browser, not one created for this view; see Dispose for how it is
    ''' handed back.
    ''' </summary>
    Public ReadOnly _browser As WebBrowser
    Protected MustOverride Property Logger As log4net.ILog
    Private Shared _optimizationLog As log4net.ILog = OptimizationLog.Log

    Public Sub New()
        MyBase.New()
        _browser = Browser.SectionInstance()
        Me.InitializeBrowser()
        ' Page script calls the public members of this view through window.external.
        _browser.ObjectForScripting() = Me
        ' Script errors are not suppressed, so they surface instead of failing silently.
        _browser.ScriptErrorsSuppressed = False
        Me.HideTopPanel()
    End Sub

    Private Sub InitializeBrowser()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        Me.Panel2.Controls.Add(Me._browser)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me._browser.BackColor = System.Drawing.SystemColors.Control
        Me._browser.Dock = System.Windows.Forms.DockStyle.Fill
        Me._browser.ForeColor = System.Drawing.SystemColors.Control
        Me._browser.Location = New System.Drawing.Point(0, 0)
        Me._browser.Name = "Browser"
        Me._browser.Size = New System.Drawing.Size(664, 406)
        Me._browser.TabIndex = 4
        Me.Name = "BaseBrowserContentView"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        ' The Backspace filter is attached once here, for the life of the view.
        AddHandler Me._browser.PreviewKeyDown, AddressOf OnBrowserPreviewKeyDown
    End Sub

    Private Sub OnContextMenuShowing(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        Dim document = CType(sender, HtmlDocument)
        Dim element = document.GetElementFromPoint(e.ClientMousePosition)
        If Not element Is Nothing Then
            ' Setting ReturnValue to True allows the browser's own context menu. That happens only
            ' over INPUT and TEXTAREA elements; everywhere else, including empty space, the menu
            ' is blocked.
            If element.TagName.ToUpper.Equals("INPUT") OrElse element.TagName.ToUpper.Equals("TEXTAREA") Then
                e.ReturnValue = True
            Else
                e.ReturnValue = False
            End If
        Else
            e.ReturnValue = False
        End If
    End Sub

    ''' <summary>
    ''' The handler is removed before it is added, so calling this after every page load never
    ''' registers it twice. With no document loaded, nothing is attached.
    ''' </summary>
    Protected Sub AttachContextMenuHandler()
        If Not Me._browser.Document Is Nothing Then
            RemoveHandler Me._browser.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
            AddHandler Me._browser.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        End If
    End Sub

    ''' <summary>
    ''' Backspace turns AllowNavigation off, so the page cannot be left. It stays off until
    ''' RefreshView or Dispose sets it back to True.
    ''' </summary>
    Private Sub OnBrowserPreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Back Then
            Me._browser.AllowNavigation = False
        End If
    End Sub
#Region "Init"

    Public Overrides Sub LoadData()
        ' The start and end lines go to the optimization log, so the time to load each section can
        ' be measured by its type name.
        _optimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)
        Me.InitView()
        Me.LoadView(True)
        _optimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
    End Sub

    Protected Overrides Sub InitView()
    End Sub
#End Region

    Public Overrides Sub RefreshView()
        Me._browser.AllowNavigation = True
        Me.LoadView(False)
    End Sub

    Public Overridable Sub LoadView(ByVal initial As Boolean)
        _optimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)
        ' All three IDs (debtor, manager procedure and procedure) must be non-empty for the page
        ' to load. If any one is Guid.Empty, the browser is only hidden.
        If Me.AMAState.DebtorID <> System.Guid.Empty Then
            If Me.AMAState.ManProcId <> System.Guid.Empty Then
                If Me.AMAState.ProcedureID <> System.Guid.Empty Then
                    Me._browser.Visible = True
                    Me._browser.Navigate(PathHelper.Index)
                    ' The toolbar is set up only when the page is actually loaded.
                    Me.InitToolbar()
                Else
                    Me._browser.Visible = False
                End If
            Else
                Me._browser.Visible = False
            End If
        Else
            Me._browser.Visible = False
        End If
        _optimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
    End Sub

    Public Overloads Overrides Sub SaveSettings()
    End Sub

    ''' <summary>
    ''' Detaches the context menu handler and restores navigation. The browser is the shared
    ''' Browser.SectionInstance, so it is taken out of Panel2 before the view's own controls are
    ''' released; the next section's view hosts it again.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me._browser.Document Is Nothing Then
            RemoveHandler Me._browser.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        End If
        Me._browser.AllowNavigation = True
        Me.Panel2.Controls.Remove(Me._browser)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub HideTopPanel()
        Me.pnlTop.Visible = False
    End Sub

    Public Function IsAMA() As Boolean Implements IView.IsAMA
        Return True
    End Function

    Public Sub LogError(ByVal message As String, ByVal details As String) Implements ILog.LogError
        ' The details text is wrapped in an Exception, so the log entry carries both the message
        ' and the details.
        Me.Logger.[Error](message, New Exception(details))
    End Sub

    Public Sub LogDebug(ByVal message As String) Implements ILog.LogDebug
        Me.Logger.Debug(message)
    End Sub

    Public Sub LogInfo(ByVal message As String) Implements ILog.LogInfo
        Me.Logger.Info(message)
    End Sub

    Public Sub AlertInfo(ByVal message As String) Implements IAlert.AlertInfo
        ' The alert helpers pass this view as the owner, except AlertError, which passes Nothing.
        Alert.Info(Me, message)
    End Sub

    Public Sub AlertWarning(ByVal message As String) Implements IAlert.AlertWarning
        Alert.Warning(Me, message)
    End Sub

    Public Function AlertYesNo(ByVal message As String) As Boolean Implements IAlert.AlertYesNo
        Return Alert.YesNo(Me, message)
    End Function

    Public Sub AlertError(ByVal message As String, ByVal details As String) Implements IAlert.AlertError
        Alert.[Error](message, New Exception(details), Nothing)
    End Sub

    Public Function GetToken() As String Implements IView.GetToken
        ' The token handed to page script is the current license's license_id.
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

    ''' <summary>
    ''' Each subclass supplies its name, saves content sent from the page, and returns the content
    ''' the page should show.
    ''' </summary>
    Public MustOverride Function GetViewName() As String Implements IView.GetViewName
    Public MustOverride Sub SaveToAMA(ByVal content As String) Implements IView.SaveToAMA
    Public MustOverride Function GetViewContent() As String Implements IView.GetViewContent
End Class
End Namespace
