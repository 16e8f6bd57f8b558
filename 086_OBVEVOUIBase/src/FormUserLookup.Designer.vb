Imports Xceed.SmartUI.Controls.ToolBar
Partial Class FormUserLookup
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents UserSelectorGrid As BaseXceedListControl
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents UserSelectorToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.UserSelectorToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.UserSelectorGrid = New OBVEVO.UIBase.BaseXceedListControl
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.UserSelectorToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'UserSelectorToolbar
        '
        Me.UserSelectorToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.UserSelectorToolbar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.UserSelectorToolbar.Location = New System.Drawing.Point(0, 0)
        Me.UserSelectorToolbar.Name = "UserSelectorToolbar"
        Me.UserSelectorToolbar.Size = New System.Drawing.Size(384, 28)
        Me.UserSelectorToolbar.TabIndex = 0
        Me.UserSelectorToolbar.TabStop = True
        Me.UserSelectorToolbar.Text = "UserSelectorToolbar"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.UserSelectorGrid)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 26)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(384, 539)
        Me.pnlMain.TabIndex = 1
        '
        'UserSelectorGrid
        '
        Me.UserSelectorGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserSelectorGrid.Location = New System.Drawing.Point(0, 0)
        Me.UserSelectorGrid.Name = "UserSelectorGrid"
        Me.UserSelectorGrid.Size = New System.Drawing.Size(384, 539)
        Me.UserSelectorGrid.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(0, 0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(0, 0)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "Button1"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(0, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(0, 0)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Button1"
        '
        'FormUserLookup
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(400, 300)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.UserSelectorToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormUserLookup"
        Me.ShowInTaskbar = False
        Me.Text = "Выбор пользователя"
        CType(Me.UserSelectorToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
