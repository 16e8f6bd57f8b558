Namespace CreditorClaims
Partial Class ObjectListControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (Me.components Is Nothing) Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ActionToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents ObjectListGrid As OBVEVO.UIBase.BaseXceedListControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.ActionToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.ObjectListGrid = New OBVEVO.UIBase.BaseXceedListControl
        Me.pnlTop.SuspendLayout()
        CType(Me.ActionToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.ActionToolbar)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(544, 48)
        Me.pnlTop.TabIndex = 0
        '
        'ActionToolbar
        '
        Me.ActionToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.ActionToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ActionToolbar.Name = "ActionToolbar"
        Me.ActionToolbar.Size = New System.Drawing.Size(544, 48)
        Me.ActionToolbar.TabIndex = 0
        Me.ActionToolbar.Text = "ActionToolbar"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.ObjectListGrid)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 28)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(544, 276)
        Me.pnlMain.TabIndex = 1
        '
        'ObjectListGrid
        '
        Me.ObjectListGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectListGrid.Location = New System.Drawing.Point(0, 0)
        Me.ObjectListGrid.Name = "ObjectListGrid"
        Me.ObjectListGrid.Size = New System.Drawing.Size(544, 276)
        Me.ObjectListGrid.TabIndex = 0
        '
        'ObjectList
        '
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Name = "ObjectList"
        Me.Size = New System.Drawing.Size(544, 308)
        Me.pnlTop.ResumeLayout(False)
        CType(Me.ActionToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
