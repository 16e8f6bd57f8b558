' Hosts the section task pane in a tool window that a DockLayoutManager attaches to the host
' control beside the client control. Hiding, floating and re-docking are disabled, so the only
' change the user can make is the pin button's switch between Docked and AutoHide. The task pane
' is created in the Load handler, so the public Expand, Collapse, Reload and Refresh methods do
' nothing until then. The PinButton raises Click with a PinStateEventArgs that carries the state
' after the toggle, and the window's click handler relies on that to pick the new ToolWindowState.
Imports Xceed.DockingWindows
Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Imports Xceed.SmartUI.Controls.StatusBar
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar
Imports OBVEVO.UIBase

Imports System.ComponentModel

Namespace CreditorClaims
    Public Class NavigationWindow

        Private dockManager As Xceed.DockingWindows.DockLayoutManager

        ''' <summary>
        ''' The pin icon is set from the requested state before the layout manager exists, so the
        ''' icon and the initial state agree.
        ''' </summary>
        Public Sub New(ByVal host As System.Windows.Forms.Control, ByVal client As System.Windows.Forms.Control, ByVal def As Xceed.DockingWindows.ToolWindowState, ByVal windowWidth As Integer)
            MyBase.New("PanelNavigate")
            InitializeComponent(def, windowWidth)
            SetPinState(def)
            dockManager = New Xceed.DockingWindows.DockLayoutManager(host, client)
            ' All layout settings are made between SuspendLayout and ResumeLayout so the manager
            ' lays out once, after the window is registered.
            dockManager.SuspendLayout()
            dockManager.AllowHide = False
            dockManager.AllowFloating = False
            dockManager.AllowDocking = False
            dockManager.ToolWindows.Add(Me)
            dockManager.CaptionAppearance.Height = 8
            dockManager.AutoHideFrameAppearance.AnimationDuration = 200
            dockManager.AutoHideFrameAppearance.BackColor = SystemColors.Control
            dockManager.AutoHideFrameAppearance.TabBackColor = Color.White
            dockManager.ResumeLayout()
            Me.Width = windowWidth
            Me.Visible = True
        End Sub

        Private Sub explExp_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelExp.Click
            panel.ExpandAllGroups()
        End Sub
        Private Sub labDexp_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelDeExp.Click
            panel.CollapseAll()
        End Sub
        Private Sub MoveGlyh(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panel.Paint
            PinIcon.Location = panel.PointGlygh
        End Sub

        ''' <summary>
        ''' Under a layout manager, the bounds grow to cover the thin caption and a 2-pixel left
        ''' edge: with a caption height of 8, captionHeight is 12 and (10,20,200,300) becomes
        ''' (8,8,202,312).
        ''' </summary>
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            If Not Me.DockLayoutManager Is Nothing Then
                Dim captionHeight As Integer = Me.DockLayoutManager.CaptionAppearance.Height + 4
                MyBase.SetBoundsCore(x - 2, y - captionHeight, width + 2, height + captionHeight, specified)
            Else
                MyBase.SetBoundsCore(x, y, width, height, specified)
            End If
        End Sub

        Public Sub ExpandAllItems()
            If Not Me.panel Is Nothing Then
                panel.ExpandAllGroups()
            End If
        End Sub
        Public Sub CollapseAllItems()
            If Not Me.panel Is Nothing Then
                panel.CollapseAll()
            End If
        End Sub
        Public Sub ReloadPanel()
            If Not Me.panel Is Nothing Then
                panel.SelectCurrentSection()
            End If
        End Sub
        Public Sub RefreshPanel()
            If Not Me.panel Is Nothing Then
                panel.RefreshCurrentGroup()
            End If
        End Sub

        Private Sub mnuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinIcon.Click
            Me.DockLayoutManager.SuspendLayout()

            ' The cast holds only because PinButton.OnClick passes a PinStateEventArgs; the status
            ' is the state after the toggle.
            If DirectCast(e, PinStateEventArgs).Status = PinState.SAuto Then

                ' minWidth is non-zero only while State changes to AutoHide, so a parent change
                ' during that switch gets this width minus the frame border, and later reparenting
                ' is left alone.
                minWidth = Me.Width - Me.DockLayoutManager.AutoHideFrameAppearance.LeftRightWidth
                State = ToolWindowState.AutoHide
                minWidth = 0
            Else
                State = ToolWindowState.Docked
            End If

            Me.DockLayoutManager.ResumeLayout()

            Me.DockLayoutManager.ClientHost.Focus()
        End Sub
        Private minWidth As Integer = 0
        Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
            ' Applies the width stored by the pin handler; at zero the new parent keeps its own
            ' width.
            If Not Me.Parent Is Nothing AndAlso minWidth > 0 Then
                Me.Parent.Width = minWidth
            End If
            MyBase.OnParentChanged(e)
        End Sub
        Public Sub ApplyState(ByVal def As Xceed.DockingWindows.ToolWindowState)
            State = def
            ' Syncs the pin image with the state actually applied rather than with the argument.
            SetPinState(State)
            If Not Me.panel Is Nothing Then
                Me.DockLayoutManager.ClientHost.Focus()
            End If
        End Sub
        Private Sub SetPinState(ByVal def As Xceed.DockingWindows.ToolWindowState)
            If def = ToolWindowState.Docked Then
                PinIcon.SetPinState(PinState.SDock)
            Else
                PinIcon.SetPinState(PinState.SAuto)
            End If
        End Sub

        Private Sub FInitControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            StyleHelper.ApplyStyleHooks(ContentStatusBar)

            ' The panel is created here, not in the constructor, which is why the public methods
            ' check it for Nothing; assigning it attaches the Paint handler that positions the
            ' pin.
            panel = New SectionTaskPane
            panel.Dock = DockStyle.Fill
            ' The pin lives inside the panel and is moved to panel.PointGlygh on every paint.
            panel.Controls.Add(PinIcon)
            Me.Controls.Add(panel)

            Me.Controls.Add(Me.panelStatus)

            Dim color As Color = Color.FromKnownColor(KnownColor.Control)

            Me.BackColor = color
            Me.DockLayoutManager.CaptionAppearance.BackColor = color
            Me.DockLayoutManager.CaptionAppearance.BorderColor = color
            Me.DockLayoutManager.CaptionAppearance.InactiveBackColor = color
            Me.DockLayoutManager.CaptionAppearance.InactiveBorderColor = color
            ' Caption text gets the same colour as the background, so the caption shows as a plain
            ' strip.
            Me.DockLayoutManager.CaptionAppearance.ForeColor = color
            Me.DockLayoutManager.CaptionAppearance.InactiveForeColor = color
        End Sub

#Region "inner classes, interfaces and structures"

        Public Class PinButton
            Inherits PictureBox

            ''' <summary>
            ''' In the SAuto state the idle image is pnDocked and the hover image is pnAutoActive;
            ''' in the SDock state they are pnAuto and pnDockedActive.
            ''' </summary>
            Dim pnAuto As Image = OBVEVO.UIBase.IconList.GetImage("pin_doc.png")
            Dim pnDocked As Image = OBVEVO.UIBase.IconList.GetImage("pin_auto.png")
            Dim pnDockedActive As Image = OBVEVO.UIBase.IconList.GetImage("pin_doc_active.png")
            Dim pnAutoActive As Image = OBVEVO.UIBase.IconList.GetImage("pin_auto_active.png")
            ''' <summary>
            ''' Starts as SAuto, the enum default, until SetPinState is called.
            ''' </summary>
            Dim st As PinState

            Public Sub New()
                Cursor = Cursors.Hand
            End Sub
            Private Sub pin_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
                If st = PinState.SAuto Then Me.Image = pnDocked Else Me.Image = pnAuto
            End Sub
            Private Sub pin_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
                If st = PinState.SAuto Then Me.Image = pnAutoActive Else Me.Image = pnDockedActive
            End Sub
            Public Sub SetPinState(ByVal Status As PinState)
                st = Status
                If Status = PinState.SAuto Then
                    Me.Image = pnDocked
                Else
                    Me.Image = pnAuto
                End If
            End Sub
            Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
                ' The state is toggled before Click is raised, so handlers receive the new state.
                If st = PinState.SAuto Then
                    SetPinState(PinState.SDock)
                Else
                    SetPinState(PinState.SAuto)
                End If
                Dim evE As New PinStateEventArgs(st)
                MyBase.OnClick(evE)
            End Sub
        End Class

        Public Class PinStateEventArgs
            Inherits EventArgs
            Private myStatus As PinState
            Public Sub New(ByVal Status As PinState)
                myStatus = Status
            End Sub
            Public ReadOnly Property Status() As PinState
                Get
                    Return myStatus
                End Get

            End Property
        End Class

        Public Enum PinState
            SAuto = 0
            SDock = 1
        End Enum

#End Region

    End Class

End Namespace
