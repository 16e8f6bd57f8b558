Imports System.Windows.Forms.Integration
Imports OBVEVO.Common
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace CreditorClaims
    ''' <summary>
    ''' The main window that LoginForm3 opens after the login. It is the view of MainController and
    ''' WorkspaceState: the WPF toolbar with the main menu, procedure selector, report menu and
    ''' messages on top, the WPF section navigation (full or narrow) on the left, the action and
    ''' manager menus, and the content area where MainController.ShowXxxSection puts each section's
    ''' view. Every command goes to MainController.DoCommand.
    ''' </summary>
    Public Class MainForm2
        Inherits Form
        Implements IView

        Private ReadOnly _args As String()
        Private _controller As MainController
        Private _state As WorkspaceState

        Friend WithEvents mnuMain As MenuStrip
        Friend WithEvents mnuAction As ToolStripMenuItem
        Friend WithEvents mnuManager As ToolStripMenuItem
        Friend WithEvents pnlRightBottom As Panel
        Private ReadOnly _toolbarHost As ElementHost
        Private ReadOnly _navigationHost As ElementHost
        Private ReadOnly _taskListHost As ElementHost
        Private ReadOnly _navigateFull As PanelNavigateFull
        Private ReadOnly _navigateMini As PanelNavigateMini
        Private ReadOnly _taskList As PanelManagerTaskList

        ''' <summary>The WPF toolbar: manager photo, procedure selector, report menu, messages, main menu.</summary>
        Public ReadOnly ManagerPanel As MainToolbar

        ''' <summary>The manager's tasks that the task list and the task page show and change.</summary>
        Public ReadOnly ManagerTaskController As New TaskFrontService()
        Private _taskPropsHost As ElementHost

        ''' <summary>Ticks the scheduled tasks (notifications, query checks, news, licence check, toolbar refresh) while the window is open.</summary>
        Private ReadOnly _tasksTimer As New Timer() With {.Interval = 1000}

        Public Sub New(ByVal args As String())
            _args = args
            Text = "AM Assistant"
            WindowState = FormWindowState.Maximized
            KeyPreview = True

            mnuAction = New ToolStripMenuItem("Действия")
            mnuManager = New ToolStripMenuItem("Управляющий")
            mnuMain = New MenuStrip()
            mnuMain.Items.AddRange(New ToolStripItem() {mnuManager, mnuAction})

            ManagerPanel = New MainToolbar()
            _toolbarHost = New ElementHost() With {.Dock = DockStyle.Top, .Height = 56, .Child = ManagerPanel}

            _navigateFull = New PanelNavigateFull()
            _navigateMini = New PanelNavigateMini()
            _navigationHost = New ElementHost() With {.Dock = DockStyle.Left, .Width = 220, .Child = _navigateFull}

            _taskList = New PanelManagerTaskList()
            _taskListHost = New ElementHost() With {.Dock = DockStyle.Top, .Height = 74, .Child = _taskList}

            pnlRightBottom = New Panel() With {.Dock = DockStyle.Fill}

            Controls.Add(pnlRightBottom)
            Controls.Add(_taskListHost)
            Controls.Add(_navigationHost)
            Controls.Add(_toolbarHost)
            Controls.Add(mnuMain)
            MainMenuStrip = mnuMain

            ' The state must exist before the controller, whose AMAState reads View.State.
            _state = New WorkspaceState(Me)
            _controller = New MainController(Me)
            ' The controller registers itself with WindowManager; ContactEditForm and DeptorBindingList
            ' read the same controller from SectionNavigator.
            SectionNavigator.Instance.SetController(_controller)
        End Sub

#Region "IView"
        Public Property Controller() As IController Implements IView.Controller
            Get
                Return _controller
            End Get
            Set(ByVal value As IController)
                _controller = DirectCast(value, MainController)
            End Set
        End Property

        Public Property State() As IState Implements IView.State
            Get
                Return _state
            End Get
            Set(ByVal value As IState)
                _state = DirectCast(value, WorkspaceState)
            End Set
        End Property
#End Region

        Public ReadOnly Property AMAState() As WorkspaceState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>The procedures the toolbar's selector lists (for the printed procedure list).</summary>
        Public ReadOnly Property ProceduresList() As List(Of OBVEVO.Data.viewManagerProcedureListDS.ViewManagerProcedureListRow)
            Get
                Return ManagerPanel.ProceduresList
            End Get
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ManagerPanel.InitToolbar(Me, DeviceDpi / 96.0R)
            _navigateFull.SetSections(Nothing)
            _navigateMini.SetSections(Nothing)
            AddHandler Resize, AddressOf ManagerPanel.MainFormResize
            _controller.DoCommand("FillManagerProperties")
            _controller.DoCommand("RefreshProcedureList")
            _controller.DoCommand(WorkspaceState.DefaultSectionName)
            If Settings.Instance.AShowManagerTaskPanel Then ShowManagerTaskPanel() Else HideManagerTaskPanel()
            AddHandler _tasksTimer.Tick, AddressOf TaskScheduler.Instance.OnTasksTick
            _tasksTimer.Start()
            BackgroundDataExchange.Instance.LoadUserSettings()
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            _tasksTimer.Dispose()
            MyBase.OnFormClosed(e)
        End Sub

        ''' <summary>
        ''' MainController sends "ShowLeftPanel" as SetBusy(True) and "HideLeftPanel" as
        ''' SetBusy(False): True shows the full section navigation, False the narrow one.
        ''' </summary>
        Public Sub SetBusy(ByVal value As Boolean)
            _navigationHost.Child = If(value, CType(_navigateFull, System.Windows.UIElement), _navigateMini)
            _navigationHost.Width = If(value, 220, 48)
        End Sub

        ''' <summary>
        ''' MenuDialogHelpers calls this after a procedure switch, a section load and a change of the
        ''' sections' visibility: the navigation is read again (as UiCommandHelper's ClearFilter does).
        ''' </summary>
        Public Sub ToggleNavigationPanel()
            ClearFilter()
        End Sub

        Public Sub RefreshToolbar()
            ManagerPanel.Refresh()
        End Sub

        Public Sub UpdateShowPacketRequestsState()
            ManagerPanel.Refresh()
        End Sub

        ''' <summary>Re-reads the sections for the selected procedure and the toolbar.</summary>
        Public Sub RefreshContent()
            _navigateFull.RefreshView(_state.ProcedureID)
            _navigateMini.RefreshView(_state.ProcedureID)
            ManagerPanel.Refresh()
        End Sub

        ''' <summary>Re-reads the section navigation for the selected procedure (after a list refresh or a visibility change).</summary>
        Public Sub ClearFilter()
            _navigateFull.RefreshView(_state.ProcedureID)
            _navigateMini.RefreshView(_state.ProcedureID)
        End Sub

        ''' <summary>After the debtor's category changed its meetings' type: the sections and the shown list are read again.</summary>
        Public Sub RefreshAssemblies()
            RefreshContent()
            If _state.ContentView IsNot Nothing Then _state.ContentView.RefreshView()
        End Sub

        ''' <summary>A form that needs active support (the bankruptcy petition) calls this: the support activation form opens over it.</summary>
        Public Sub CallSupportPage(ByVal sender As Form)
            Using form As New SupportActivationForm()
                form.ShowDialog(sender)
            End Using
        End Sub

        ''' <summary>The message check found changes: the toolbar (with its messages) is refreshed; callable from any thread.</summary>
        Public Sub I()
            ManagerPanel.Refresh()
        End Sub

        Public Sub ResetContent()
            pnlRightBottom.Controls.Clear()
            RefreshContent()
        End Sub

        Public Sub ShowManagerTaskPanel()
            Settings.Instance.AManagerTaskOpened = True
            _taskListHost.Visible = True
            _taskList.LoadTaskListView()
        End Sub

        Public Sub HideManagerTaskPanel()
            Settings.Instance.AManagerTaskOpened = False
            _taskListHost.Visible = False
        End Sub

        Public Sub CollapseManagerTaskList()
            _taskList.HideManagerTaskListControls()
        End Sub

        Public Sub ExpandTasksListPanel()
            _taskList.Expand()
        End Sub

        ''' <summary>Shows the page of one task (its JSON and the EFRSB message text) over the content.</summary>
        Public Sub OpenTaskProps(ByVal taskJson As String, ByVal message As String, ByVal managerProcedureId As Guid)
            CloseTaskPropsPanel()
            Dim panel As New ManagerProcedureForms.TaskPropsPanel(managerProcedureId)
            panel.SetBrowserCredentials(taskJson, message)
            _taskPropsHost = New ElementHost() With {.Dock = DockStyle.Fill, .Child = panel}
            pnlRightBottom.Controls.Add(_taskPropsHost)
            _taskPropsHost.BringToFront()
        End Sub

        Public Sub CloseTaskPropsPanel()
            If _taskPropsHost Is Nothing Then Return
            pnlRightBottom.Controls.Remove(_taskPropsHost)
            _taskPropsHost.Dispose()
            _taskPropsHost = Nothing
        End Sub

        ''' <summary>After a task (the one named, or any) changed: the task page closes and the list is read again.</summary>
        Public Sub RefreshCourtContent(ByVal taskId As String)
            CloseTaskPropsPanel()
            _taskList.LoadTaskListView()
        End Sub
    End Class
End Namespace
