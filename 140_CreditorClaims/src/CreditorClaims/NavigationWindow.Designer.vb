Imports Xceed.DockingWindows
Imports Xceed.SmartUI.Controls.StatusBar
Imports Xceed.SmartUI.Controls.ToolBar

Namespace CreditorClaims
    Partial Public Class NavigationWindow
        Inherits Xceed.DockingWindows.ToolWindow

#Region " Windows Form Designer generated code "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
            If Not dockManager Is Nothing Then
                dockManager.Dispose()
            End If
        End Sub

        Private components As System.ComponentModel.IContainer
        Friend WithEvents ContentStatusBar As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar
        Friend WithEvents labelExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents labelDeExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents SeparatorTool1 As Xceed.SmartUI.Controls.ToolBar.SeparatorTool
        Friend WithEvents label3 As Xceed.SmartUI.Controls.ToolBar.LabelTool
        Friend WithEvents panel As SectionTaskPane
        Friend WithEvents PinIcon As NavigationWindow.PinButton
        Friend WithEvents panelStatus As System.Windows.Forms.Panel
        Friend WithEvents Manager As Xceed.DockingWindows.DockLayoutManager

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent(ByVal def As Xceed.DockingWindows.ToolWindowState, ByVal windowWidth As Integer)
            Me.components = New System.ComponentModel.Container
            Me.ContentStatusBar = New Xceed.SmartUI.Controls.StatusBar.SmartStatusBar(Me.components)
            Me.labelExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.labelDeExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.SeparatorTool1 = New Xceed.SmartUI.Controls.ToolBar.SeparatorTool
            Me.label3 = New Xceed.SmartUI.Controls.ToolBar.LabelTool
            Me.PinIcon = New NavigationWindow.PinButton
            Me.panelStatus = New System.Windows.Forms.Panel
            CType(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'labelExp
            '
            Me.labelExp.Text = "развернуть все"
            Me.labelExp.ForeColor = Color.FromArgb(0, 0, 255)
            Me.labelExp.Font = New Font("Tahoma", 8.25!, FontStyle.Underline, GraphicsUnit.Point, CType(204, Byte))
            Me.labelExp.Cursor = Cursors.Hand
            '
            'labelDeExp
            '
            Me.labelDeExp.Text = "свернуть все"
            Me.labelDeExp.ForeColor = Color.FromArgb(0, 0, 255)
            Me.labelDeExp.Font = New Font("Tahoma", 8.25!, FontStyle.Underline, GraphicsUnit.Point, CType(204, Byte))
            Me.labelDeExp.Cursor = Cursors.Hand
            '
            'label3
            '
            Me.label3.Text = ""
            Me.label3.Font = New Font("Tahoma", 8.25!, FontStyle.Underline, GraphicsUnit.Point, CType(204, Byte))

            Me.PinIcon.Name = "pic"
            Me.PinIcon.Size = New System.Drawing.Size(19, 18)
            Me.PinIcon.BackColor = System.Drawing.Color.Transparent

            '
            'ContentStatusBar
            '
            Me.ContentStatusBar.BackColor = Color.FromKnownColor(KnownColor.Control)
            Me.ContentStatusBar.Items.AddRange(New Object() {Me.labelDeExp, Me.SeparatorTool1, Me.labelExp, Me.label3})

            Me.ContentStatusBar.Location = New System.Drawing.Point(0, 0)
            Me.ContentStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.ContentStatusBar.Size = New System.Drawing.Size(664, 20)
            Me.ContentStatusBar.Name = "ContentStatusBar"
            Me.ContentStatusBar.TabIndex = 7
            panelStatus.Controls.Add(ContentStatusBar)
            panelStatus.Dock = DockStyle.Bottom
            panelStatus.Location = New Point(0, 0)
            panelStatus.Name = "PanelStatus"
            panelStatus.Size = New Size(664, 22)
            panelStatus.TabIndex = 8
            '
            'NavigationWindow
            '
            Me.BorderColor = Color.FromKnownColor(KnownColor.Control)
            Me.Text = "Панель разделов"
            Me.State = def
            Me.Visible = False
            CType(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
