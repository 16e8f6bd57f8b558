Namespace CreditorClaims
Partial Class DebtorSelectorForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Обязательный элемент управления Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание. Следующая процедура является обязательной для конструктора форм Windows Forms.
    'Для ее изменения используйте конструктор форм Windows Forms. 
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DebtorSelectorForm))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.DeptorSelectorToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DeptorSelectorGrid = New OBVEVO.UIBase.BaseXceedListControl()
        Me.ProcedureSelectorGrid = New OBVEVO.UIBase.BaseXceedListControl()
        CType(Me.DeptorSelectorToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(8, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(0, 0)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Button1"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(8, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(0, 0)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Button1"
        '
        'DeptorSelectorToolbar
        '
        Me.DeptorSelectorToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.DeptorSelectorToolbar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DeptorSelectorToolbar.Location = New System.Drawing.Point(0, 0)
        Me.DeptorSelectorToolbar.Name = "DeptorSelectorToolbar"
        Me.DeptorSelectorToolbar.Size = New System.Drawing.Size(394, 26)
        Me.DeptorSelectorToolbar.TabIndex = 0
        Me.DeptorSelectorToolbar.TabStop = True
        Me.DeptorSelectorToolbar.Text = "DeptorSelectorToolbar"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DeptorSelectorGrid)
        Me.Panel1.Controls.Add(Me.ProcedureSelectorGrid)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 26)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(394, 542)
        Me.Panel1.TabIndex = 1
        '
        'DeptorSelectorGrid
        '
        Me.DeptorSelectorGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeptorSelectorGrid.Location = New System.Drawing.Point(0, 0)
        Me.DeptorSelectorGrid.Name = "DeptorSelectorGrid"
        Me.DeptorSelectorGrid.Size = New System.Drawing.Size(394, 542)
        Me.DeptorSelectorGrid.TabIndex = 2
        '
        'ProcedureSelectorGrid
        '
        Me.ProcedureSelectorGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProcedureSelectorGrid.Location = New System.Drawing.Point(0, 0)
        Me.ProcedureSelectorGrid.Name = "ProcedureSelectorGrid"
        Me.ProcedureSelectorGrid.Size = New System.Drawing.Size(394, 542)
        Me.ProcedureSelectorGrid.TabIndex = 1
        '
        'FormDeptorSelector
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(394, 568)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DeptorSelectorToolbar)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(400, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 50)
        Me.Name = "FormDeptorSelector"
        Me.ShowInTaskbar = False
        Me.Text = "Выбор предприятия"
        CType(Me.DeptorSelectorToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProcedureSelectorGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents DeptorSelectorGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents DeptorSelectorToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
End Class
End Namespace
