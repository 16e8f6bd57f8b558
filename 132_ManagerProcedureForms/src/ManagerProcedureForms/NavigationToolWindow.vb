' Builds the docked navigation side panel that hosts a SectionPanel, and switches it between
' docked and auto-hide through a pin button. The constructor wraps the window in its own
' DockLayoutManager, and the Load handler then creates the panel. So ExpandAll, CollapseAll,
' RefreshLayout, ResetLayout and SetState check that panel exists before use. A click on
' PinButton2 flips its state first, then raises Click with a PinStatusEventArgs that carries the
' new state. PinButton_Click reads that state to set State, while mSavedWidth lets OnParentChanged
' carry the width across the switch.
Imports OBVEVO

Namespace ManagerProcedureForms
Public Class NavigationToolWindow

    Private mLayoutManager As Xceed.DockingWindows.DockLayoutManager

#Region " Инициализация "
    Public Sub New(ByVal child As System.Windows.Forms.Control, ByVal layoutChild As System.Windows.Forms.Control, _
                   ByVal windowState As Xceed.DockingWindows.ToolWindowState, ByVal panelWidth As Integer)
        ' UpdatePin runs right after InitializeComponent, so the pin image matches the starting
        ' windowState before the window is ever shown.
        MyBase.New("PanelNavigate")
        'Инициализация формы
        InitializeComponent(windowState, panelWidth)
        'Специфика
        UpdatePin(windowState)
        'Манагер
        mLayoutManager = New Xceed.DockingWindows.DockLayoutManager(child, layoutChild)
        ' Hide, floating and docking are all turned off, so this window only moves between Docked
        ' and AutoHide through the pin. The caption is reduced to 8 pixels.
        mLayoutManager.SuspendLayout()
        mLayoutManager.AllowHide = False
        mLayoutManager.AllowFloating = False
        mLayoutManager.AllowDocking = False
        mLayoutManager.ToolWindows.Add(Me)
        mLayoutManager.CaptionAppearance.Height = 8
        mLayoutManager.AutoHideFrameAppearance.AnimationDuration = 200
        mLayoutManager.AutoHideFrameAppearance.BackColor = System.Drawing.SystemColors.Control
        mLayoutManager.AutoHideFrameAppearance.TabBackColor = System.Drawing.Color.White
        mLayoutManager.ResumeLayout()

        ' Width is set after the layout manager has taken the window, so the requested panelWidth
        ' is the final width.
        Me.Width = panelWidth
        Me.Visible = True
    End Sub
#End Region

    Private Sub labelExp_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelExp.Click
        Me.panel.ExpandGroupsDefault()
    End Sub

    Private Sub labelDeExp_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelDeExp.Click
        Me.panel.CollapseAllGroups()
    End Sub

    Private Sub panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panel.Paint
        ' Puts the pin at the point the panel gives on every repaint, so it follows the panel's
        ' layout.
        PinButton.Location = panel.PointGlygh
    End Sub

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal boundsWidth As Integer, ByVal boundsHeight As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' Inside a layout manager the bounds grow to cover the caption strip. With caption height
        ' 8, captionHeight is 12, so (10, 20, 200, 300) becomes (8, 8, 202, 312).
        If Not DockLayoutManager Is Nothing Then
            Dim captionHeight As Integer = DockLayoutManager.CaptionAppearance.Height + 4
            MyBase.SetBoundsCore(x - 2, y - captionHeight, boundsWidth + 2, boundsHeight + captionHeight, specified)
        Else
            MyBase.SetBoundsCore(x, y, boundsWidth, boundsHeight, specified)
        End If
    End Sub

    Public Sub ExpandAll()
        If Not panel Is Nothing Then panel.SyncExpandedToSection()
    End Sub

    Public Sub CollapseAll()
        If Not panel Is Nothing Then panel.CollapseAllGroups()
    End Sub

    Public Sub RefreshLayout()
        If Not panel Is Nothing Then panel.ActivateCurrentSection()
    End Sub

    Public Sub ResetLayout()
        If Not panel Is Nothing Then panel.RefreshCurrentGroup()
    End Sub

    Private Sub PinButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinButton.Click
        '/////перерисовка панели
        DockLayoutManager.SuspendLayout()

        ' The cast works because PinButton2.OnClick passes a PinStatusEventArgs that already holds
        ' the toggled state. SAuto means the user is unpinning.
        If CType(e, PinStatusEventArgs).Status = PinState.SAuto Then 'auto
            ' Keeps the visible width without the auto-hide frame edges, for example 220 - 4 =
            ' 216. It is nonzero only while State is being assigned, so OnParentChanged applies it
            ' only if the parent changes during that assignment.
            mSavedWidth = Width - DockLayoutManager.AutoHideFrameAppearance.LeftRightWidth
            State = Xceed.DockingWindows.ToolWindowState.AutoHide
            mSavedWidth = 0
        Else
            State = Xceed.DockingWindows.ToolWindowState.Docked
        End If
        DockLayoutManager.ResumeLayout()
        ' Focus goes back to the main client area after the switch.
        DockLayoutManager.ClientHost.Focus()
        '/////перерисовка панели
    End Sub
    Dim mSavedWidth As Integer = 0
    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        ' Zero means no switch is in progress, and then the parent keeps its own width.
        If Not Parent Is Nothing AndAlso mSavedWidth > 0 Then Parent.Width = mSavedWidth
        MyBase.OnParentChanged(e)
    End Sub

    ''' <summary>
    ''' присоединение панели
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetState(ByVal windowState As Xceed.DockingWindows.ToolWindowState)
        State = windowState
        UpdatePin(State)
        ' Focus moves only once the Load handler has built panel.
        If Not panel Is Nothing Then DockLayoutManager.ClientHost.Focus()
    End Sub

    Private Sub UpdatePin(ByVal windowState As Xceed.DockingWindows.ToolWindowState)
        ' Every state other than Docked shows the auto pin image.
        If windowState = Xceed.DockingWindows.ToolWindowState.Docked Then
            PinButton.SetPinState(PinState.SDock)
        Else
            PinButton.SetPinState(PinState.SAuto)
        End If
    End Sub
    Private Sub InitializeToolWin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Замена стиля на новый
        OBVEVO.UIBase.StyleHelper.ApplyStyleHooks(Me.ContentStatusBar)

        'панель задач
        panel = New SectionPanel()
        ' The pin button becomes a child of the panel, so it draws on top of it at the point set
        ' in panel_Paint.
        panel.Dock = DockStyle.Fill

        panel.Controls.Add(PinButton)

        Me.Controls.Add(panel)
        Me.Controls.Add(panelStatus)

        '///цвета
        Dim controlColor As System.Drawing.Color = System.Drawing.SystemColors.Control
        ' Caption back, border and fore colors all equal the control color, so the thin caption
        ' strip shows as a plain band with no visible text or frame.
        Me.BackColor = controlColor
        DockLayoutManager.CaptionAppearance.BackColor = controlColor
        DockLayoutManager.CaptionAppearance.BorderColor = controlColor
        DockLayoutManager.CaptionAppearance.InactiveBackColor = controlColor
        DockLayoutManager.CaptionAppearance.InactiveBorderColor = controlColor
        DockLayoutManager.CaptionAppearance.ForeColor = controlColor
        DockLayoutManager.CaptionAppearance.InactiveForeColor = controlColor
    End Sub


    ''' <summary>
    ''' Values mirror the two window states: SAuto for AutoHide and SDock for Docked.
    ''' </summary>
    Public Enum PinState
        ''' <summary>
        '''  В авто
        ''' </summary>
        ''' <remarks></remarks>
        SAuto = 0
        ''' <summary>
        ''' закреплено
        ''' </summary>
        ''' <remarks></remarks>
        SDock = 1
    End Enum

    ''' <summary>
    ''' Панель статус
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PinButton2
        Inherits Windows.Forms.PictureBox
#Region " Закрыть/открыть панель "
        ''' <summary>
        ''' Each state has a normal image and an "active" image shown while the cursor hovers.
        ''' </summary>
        Private BMPPinDock As System.Drawing.Image = _
                UIBase.IconList.GetImage("pin_doc.png")
        Private BMPPinAuto As System.Drawing.Image = _
                UIBase.IconList.GetImage("pin_auto.png")
        Private BMPActPinDock As System.Drawing.Image = _
                UIBase.IconList.GetImage("pin_doc_active.png")
        Private BMPActPinAuto As System.Drawing.Image = _
                UIBase.IconList.GetImage("pin_auto_active.png")
        ''' <summary>
        ''' Current pin state. It chooses between the normal and active images and sets the state
        ''' passed on a click.
        ''' </summary>
        Private Statee As PinState
        ''' <summary>
        ''' событие ухода курсора
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub DeactivationPin(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.MouseLeave
            ' On mouse leave the normal image for the current state comes back.
            If Statee = PinState.SAuto Then
                Image = BMPPinAuto
            Else
                Image = BMPPinDock
            End If
        End Sub
        ''' <summary>
        ''' событие наведение курсора
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub ActivationPin(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.MouseHover
            ' On hover the active image for the current state is shown.
            If Statee = PinState.SAuto Then
                Image = BMPActPinAuto
            Else
                Image = BMPActPinDock
            End If
        End Sub

        ''' <summary>
        ''' событие нажатия
        ''' </summary>
        ''' <param name="state"></param>
        ''' <remarks></remarks>
        Public Sub SetPinState(ByVal state As PinState)
            ' The stored state changes along with the image, so later hover and leave events use
            ' the new state.
            Statee = state
            If state = PinState.SAuto Then
                Image = BMPPinAuto
            Else
                Image = BMPPinDock
            End If
        End Sub

        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            ' The state toggles before the event is raised. A click on a docked pin sends SAuto,
            ' and the owner then switches to AutoHide.
            If Statee = PinState.SAuto Then
                SetPinState(PinState.SDock)
            Else
                SetPinState(PinState.SAuto)
            End If
            Dim ps As PinStatusEventArgs = New PinStatusEventArgs(Statee)

            ' Passing the derived args to the base OnClick lets Click handlers cast e to
            ' PinStatusEventArgs.
            MyBase.OnClick(ps)
        End Sub
        Public Sub New()
            Cursor = Cursors.Hand
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Расширенное событие панели статус
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PinStatusEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' The pin state after the click, read by Click handlers through Status.
        ''' </summary>
        Private mStatee As PinState
        Public Sub New(ByVal state As PinState)
            MyBase.New()
            mStatee = state
        End Sub
        Public ReadOnly Property Status() As PinState
            Get
                Return mStatee
            End Get
        End Property
    End Class

End Class
End Namespace
