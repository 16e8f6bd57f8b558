' Abstract user control that frames a content view with a left toolbar, a right toolbar, a status
' bar and clickable service items (file manager, instruction, calendar, calculator, statute).
' Clicks on those items go to the controller as named commands. The controller must be a
' MainController, and the view's state is a GridViewState built lazily from the view itself.
' Toolbars are filled from the controller's action lists through ToolBarHelper, and then their
' widths are recomputed from item sizes. Derived classes supply data loading, refreshing, settings
' saving and view setup.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.StatusBar
Imports OBVEVO.UIBase
Imports Interop.Datamart

Namespace CreditorClaims
''' <summary>
''' Базовое представление содержимого.
''' </summary>
Public MustInherit Class BaseContentView
    Inherits System.Windows.Forms.UserControl
    Implements OBVEVO.UIBase.IView

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ExtGridControl))

    Public Sub New()
        Me.InitializeComponent()
        ' InitStatus must follow InitializeComponent, because it reads the status bar items and
        ' resizes PanelStatus, which exist only after the designer code runs.
        Me.InitStatus()
    End Sub

    Public Property IsShowInstruction As Boolean
        Get
            Return pnlInstruction.Visible
        End Get
        Set(ByVal value As Boolean)
            pnlInstruction.Visible = value
            ' InitStatus counts only visible status items, so it runs again after the visibility
            ' change to keep the status panel width in step.
            InitStatus()
        End Set
    End Property

    Public Overridable Property Controller As IController Implements IView.Controller
        Get
            Return m_controller
        End Get
        Set(ByVal value As IController)
            ' A controller that is not an MainController throws an InvalidCastException here.
            m_controller = DirectCast(value, MainController)
        End Set
    End Property

    ''' <summary>
    ''' Получение текущего состояния представления
    ''' </summary>
    Public Property State As IState Implements IView.State
        Get
            ' The state is built once, on first read, through the overridable CurrentState and
            ' then cached. Assigning Nothing makes the next read build it again.
            If m_state Is Nothing Then
                m_state = Me.CurrentState
            End If
            Return m_state
        End Get
        Set(ByVal value As IState)
            ' DirectCast accepts only a GridViewState or Nothing; any other IState throws an
            ' InvalidCastException.
            m_state = DirectCast(value, GridViewState)
        End Set
    End Property

    Private m_controller As MainController = Nothing
    Private m_state As GridViewState = Nothing

    Protected Overridable ReadOnly Property CurrentState As GridViewState
        Get
            Return New GridViewState(Me)
        End Get
    End Property

    Public Overridable ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(State, GridViewState)
        End Get
    End Property

    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(Me.Controller, MainController).AMAState
        End Get
    End Property

    Public ReadOnly Property ContentController As GridViewBase
        Get
            Return CType(Me.Controller, GridViewBase)
        End Get
    End Property

    Public Overridable Sub InitToolbar()
        ' Both toolbars are cleared first, so calling InitToolbar again does not duplicate the
        ' controller's actions.
        Me.ContentViewToolbar.Items.Clear()
        Me.ContentRightToolbar.Items.Clear()
        ToolBarHelper.SetUpToolBar(Me.ContentViewToolbar, Me.ContentController.ContentToolbarActions, Me, (New IconList).GetType())
        ToolBarHelper.SetUpToolBar(Me.ContentRightToolbar, Me.ContentController.RightToolbarActions, Me, (New IconList).GetType())

        ResizeRightToolbar()
    End Sub

    ''' <summary>
    ''' Изменение размера тулбара (SmartToolBar) при инициализации
    ''' </summary>
    Private Sub ResizeRightToolbar()
        ' The width is the sum of every item's bounds plus the toolbar's left and right margins.
        ' For example, items 24, 24 and 32 wide with margins of 3 and 3 give 86.
        Dim fullWidth As Integer = 0
        For Each item As SmartItem In Me.ContentRightToolbar.Items
            fullWidth += item.Bounds.Width
        Next
        Me.ContentRightToolbar.Width = fullWidth + Me.ContentRightToolbar.Margin.Left + Me.ContentRightToolbar.Margin.Right
    End Sub

    Private Sub InitStatus()
        ' fullWidth starts at zero by default, and hidden items add nothing. For example, visible
        ' items with ideal widths 120 and 80 and margins of 2 and 2 give a panel width of 204.
        Dim fullWidth As Integer

        For Each statusItem As SmartItem In Me.ContentViewStatusBar.Items
            If statusItem.Visible Then
                fullWidth += statusItem.IdealSize.Width
            End If
        Next

        Me.PanelStatus.Width = fullWidth + Me.ContentViewStatusBar.Margin.Left + Me.ContentViewStatusBar.Margin.Right
    End Sub

    Private Sub pnlTop_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlTop.Resize
        ' Whenever the top panel is resized, it is set back to its preferred height, so its height
        ' follows its content rather than the surrounding layout.
        Me.pnlTop.Height = pnlTop.PreferredSize.Height
    End Sub

    Public Sub SetContentVisible(ByVal hideContent As Boolean)
        Me.ContentViewToolbar.Visible = Not hideContent
        Me.Panel2.Visible = Not hideContent
    End Sub

    Public Overridable Sub ShowProcedureAlert(ByVal visible As Boolean)
        ' The flag is passed as hideContent. Showing the alert (True) hides the toolbar and Panel2
        ' while the label fills the view; False restores them and hides the label.
        SetContentVisible(visible)
        Me.lblProcedureAlert.Dock = DockStyle.Fill
        Me.lblProcedureAlert.Visible = visible
    End Sub

    Private Sub pnlFileManagerClick(ByVal sender As Object, ByVal e As SmartItemClickEventArgs) _
    Handles pnlFileManager.Click
        ' Each service item maps to one command name, which the controller executes.
        Me.Controller.DoCommand("ServiceFileExplorer")
    End Sub

    Private Sub pnlInstructionClick(ByVal sender As Object, ByVal e As SmartItemClickEventArgs) _
    Handles pnlInstruction.Click
        ' Use of the instruction section is reported before the command runs.
        DMStatisticSender.Instance.SendStatistic("", "", "", DMStatisticSections.InstructionSection)
        Me.Controller.DoCommand("ServiceInstruction")
    End Sub

    Private Sub pnlDateOpen(ByVal sender As Object, ByVal e As SmartItemClickEventArgs) _
    Handles pnlDate.Click
        Me.Controller.DoCommand("ServiceCalendar")
    End Sub

    Private Sub pnlCalcOpen(ByVal sender As Object, ByVal e As SmartItemClickEventArgs) _
       Handles pnlCalc.Click
        Me.Controller.DoCommand("ServiceCalculator")
    End Sub

    Private Sub pnlCalcMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles pnlCalc.MouseEnter
        ' Hovering shows the highlighted icon, and MouseLeave restores the normal one.
        Me.pnlCalc.Image = IconList.GetImage("ico_calc_hover.png")
    End Sub

    Private Sub pnlCalcMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles pnlCalc.MouseLeave
        Me.pnlCalc.Image = IconList.GetImage("ico_calc.png")
    End Sub

    Private Sub pnlZakonOpen(ByVal sender As Object, ByVal e As SmartItemClickEventArgs) _
            Handles pnlZakon.Click
        Me.Controller.DoCommand("ServiceStatute")
    End Sub

    Private Sub pnlZakonMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles pnlZakon.MouseEnter
        Me.pnlZakon.Image = IconList.GetImage("zakon_hover.png")
    End Sub

    Private Sub pnlZakonMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles pnlZakon.MouseLeave
        Me.pnlZakon.Image = IconList.GetImage("zakon.png")
    End Sub

#Region "IView Members"
    ''' <summary>
    ''' Derived views must implement these IView members. InitView is declared here but not called
    ''' by this class.
    ''' </summary>
    Public MustOverride Sub LoadData()

    Public MustOverride Sub RefreshView()

    Public MustOverride Sub SaveSettings()

    Protected MustOverride Sub InitView()
#End Region

End Class
End Namespace
