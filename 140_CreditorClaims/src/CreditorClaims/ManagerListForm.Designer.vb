Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManagerListForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents panelTop As System.Windows.Forms.Panel
    Friend WithEvents toolbarMain As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents ManagerList As OBVEVO.UIBase.BaseXceedListControl
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As New System.Resources.ResourceManager(GetType(ManagerListForm))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.panelTop = New System.Windows.Forms.Panel
        Me.toolbarMain = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.panelMain = New System.Windows.Forms.Panel
        Me.ManagerList = New OBVEVO.UIBase.BaseXceedListControl
        Me.Panel1.SuspendLayout()
        Me.panelTop.SuspendLayout()
        CType(Me.toolbarMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.DockPadding.All = 4
        Me.Panel1.Location = New System.Drawing.Point(0, 436)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(796, 40)
        Me.Panel1.TabIndex = 14
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(0, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(0, 0)
        Me.btnCancel.TabIndex = 103
        Me.btnCancel.Text = "Button1"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(703, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Закрыть"
        '
        'panelTop
        '
        Me.panelTop.Controls.Add(Me.toolbarMain)
        Me.panelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelTop.Location = New System.Drawing.Point(0, 0)
        Me.panelTop.Name = "panelTop"
        Me.panelTop.Size = New System.Drawing.Size(796, 30)
        Me.panelTop.TabIndex = 15
        '
        'toolbarMain
        '
        Me.toolbarMain.BackColor = System.Drawing.SystemColors.Control
        Me.toolbarMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolbarMain.Location = New System.Drawing.Point(0, 0)
        Me.toolbarMain.Name = "toolbarMain"
        Me.toolbarMain.Size = New System.Drawing.Size(796, 26)
        Me.toolbarMain.TabIndex = 14
        Me.toolbarMain.Text = "toolbarMain"
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.ManagerList)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 30)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(796, 406)
        Me.panelMain.TabIndex = 16
        '
        'ManagerList
        '
        Me.ManagerList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManagerList.Location = New System.Drawing.Point(0, 0)
        Me.ManagerList.Name = "ManagerList"
        Me.ManagerList.Size = New System.Drawing.Size(796, 406)
        Me.ManagerList.TabIndex = 9
        '
        'FormManagerListEnterprise
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(796, 476)
        Me.Controls.Add(Me.panelMain)
        Me.Controls.Add(Me.panelTop)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerListEnterprise"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Список арбитражных управляющих"
        Me.Panel1.ResumeLayout(False)
        Me.panelTop.ResumeLayout(False)
        CType(Me.toolbarMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
