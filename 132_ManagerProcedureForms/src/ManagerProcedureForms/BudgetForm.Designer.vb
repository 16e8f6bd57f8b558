Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BudgetForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BudgetForm))
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BudgetGrid = New BudgetListControl()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cbHideZeroValues = New System.Windows.Forms.CheckBox()
        Me.cbFullGrid = New System.Windows.Forms.CheckBox()
        Me.DatePicker2 = New OBVEVO.Common.DatePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDateModif = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDateEnd = New System.Windows.Forms.TextBox()
        Me.txtDateBegin = New System.Windows.Forms.TextBox()
        Me.lblProcFullName = New System.Windows.Forms.Label()
        Me.PanelToolBar = New System.Windows.Forms.Panel()
        Me.toolBarBudget = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.rightToolBarBudget = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlRightToolBar = New System.Windows.Forms.Panel()
        Me.mtbDateModif = New System.Windows.Forms.MaskedTextBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PanelToolBar.SuspendLayout()
        CType(Me.toolBarBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rightToolBarBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRightToolBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 485)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(966, 40)
        Me.Panel1.TabIndex = 116
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(864, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Закрыть"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.BudgetGrid)
        Me.Panel2.Location = New System.Drawing.Point(0, 76)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(966, 409)
        Me.Panel2.TabIndex = 207
        '
        'BudgetGrid
        '
        Me.BudgetGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BudgetGrid.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BudgetGrid.Location = New System.Drawing.Point(0, 0)
        Me.BudgetGrid.Name = "BudgetGrid"
        Me.BudgetGrid.Size = New System.Drawing.Size(966, 409)
        Me.BudgetGrid.TabIndex = 207
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.Control
        Me.Panel3.Controls.Add(Me.mtbDateModif)
        Me.Panel3.Controls.Add(Me.cbHideZeroValues)
        Me.Panel3.Controls.Add(Me.cbFullGrid)
        Me.Panel3.Controls.Add(Me.DatePicker2)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.lblDateModif)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.txtDateEnd)
        Me.Panel3.Controls.Add(Me.txtDateBegin)
        Me.Panel3.Controls.Add(Me.lblProcFullName)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(966, 36)
        Me.Panel3.TabIndex = 208
        '
        'cbHideZeroValues
        '
        Me.cbHideZeroValues.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cbHideZeroValues.AutoSize = True
        Me.cbHideZeroValues.Location = New System.Drawing.Point(660, 9)
        Me.cbHideZeroValues.Name = "cbHideZeroValues"
        Me.cbHideZeroValues.Size = New System.Drawing.Size(162, 17)
        Me.cbHideZeroValues.TabIndex = 131
        Me.cbHideZeroValues.Text = "Скрыть нулевые значения"
        Me.cbHideZeroValues.UseVisualStyleBackColor = True
        '
        'cbFullGrid
        '
        Me.cbFullGrid.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cbFullGrid.AutoSize = True
        Me.cbFullGrid.Location = New System.Drawing.Point(828, 9)
        Me.cbFullGrid.Name = "cbFullGrid"
        Me.cbFullGrid.Size = New System.Drawing.Size(132, 17)
        Me.cbFullGrid.TabIndex = 130
        Me.cbFullGrid.Text = "Расшифровка списка"
        Me.cbFullGrid.UseVisualStyleBackColor = True
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.ShortMonthName
        Me.DatePicker2.Location = New System.Drawing.Point(578, 8)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(172, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(7, 17)
        Me.Label4.TabIndex = 129
        Me.Label4.Text = "с"
        '
        'lblDateModif
        '
        Me.lblDateModif.AutoSize = True
        Me.lblDateModif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDateModif.Location = New System.Drawing.Point(337, 11)
        Me.lblDateModif.Name = "lblDateModif"
        Me.lblDateModif.Size = New System.Drawing.Size(158, 13)
        Me.lblDateModif.TabIndex = 128
        Me.lblDateModif.Text = "Дата составления бюджета: "
        Me.lblDateModif.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(252, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 17)
        Me.Label2.TabIndex = 125
        Me.Label2.Text = "по"
        '
        'txtDateEnd
        '
        Me.txtDateEnd.Location = New System.Drawing.Point(268, 8)
        Me.txtDateEnd.Name = "txtDateEnd"
        Me.txtDateEnd.ReadOnly = True
        Me.txtDateEnd.Size = New System.Drawing.Size(64, 21)
        Me.txtDateEnd.TabIndex = 123
        Me.txtDateEnd.TabStop = False
        '
        'txtDateBegin
        '
        Me.txtDateBegin.Location = New System.Drawing.Point(184, 8)
        Me.txtDateBegin.Name = "txtDateBegin"
        Me.txtDateBegin.ReadOnly = True
        Me.txtDateBegin.Size = New System.Drawing.Size(64, 21)
        Me.txtDateBegin.TabIndex = 122
        Me.txtDateBegin.TabStop = False
        '
        'lblProcFullName
        '
        Me.lblProcFullName.AutoSize = True
        Me.lblProcFullName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblProcFullName.Location = New System.Drawing.Point(8, 11)
        Me.lblProcFullName.Name = "lblProcFullName"
        Me.lblProcFullName.Size = New System.Drawing.Size(166, 13)
        Me.lblProcFullName.TabIndex = 0
        Me.lblProcFullName.Text = "КОНКУРСНОЕ ПРОИЗВОДСТВО "
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelToolBar.Controls.Add(Me.toolBarBudget)
        Me.PanelToolBar.Location = New System.Drawing.Point(12, 37)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(881, 40)
        Me.PanelToolBar.TabIndex = 208
        '
        'toolBarBudget
        '
        Me.toolBarBudget.BackColor = System.Drawing.Color.White
        Me.toolBarBudget.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.toolBarBudget.Location = New System.Drawing.Point(0, 0)
        Me.toolBarBudget.Name = "toolBarBudget"
        Me.toolBarBudget.Size = New System.Drawing.Size(881, 26)
        Me.toolBarBudget.TabIndex = 210
        Me.toolBarBudget.TabStop = True
        Me.toolBarBudget.Text = "toolBarBudget"
        '
        'rightToolBarBudget
        '
        Me.rightToolBarBudget.BackColor = System.Drawing.Color.White
        Me.rightToolBarBudget.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.rightToolBarBudget.Location = New System.Drawing.Point(0, 0)
        Me.rightToolBarBudget.Name = "rightToolBarBudget"
        Me.rightToolBarBudget.Size = New System.Drawing.Size(74, 26)
        Me.rightToolBarBudget.TabIndex = 210
        Me.rightToolBarBudget.TabStop = True
        Me.rightToolBarBudget.Text = "rightToolBarBudget"
        '
        'pnlRightToolBar
        '
        Me.pnlRightToolBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRightToolBar.Controls.Add(Me.rightToolBarBudget)
        Me.pnlRightToolBar.Location = New System.Drawing.Point(892, 37)
        Me.pnlRightToolBar.Name = "pnlRightToolBar"
        Me.pnlRightToolBar.Size = New System.Drawing.Size(74, 40)
        Me.pnlRightToolBar.TabIndex = 209
        '
        'mtbDateModif
        '
        Me.mtbDateModif.Location = New System.Drawing.Point(498, 8)
        Me.mtbDateModif.Mask = "00/00/0000"
        Me.mtbDateModif.Name = "mtbDateModif"
        Me.mtbDateModif.Size = New System.Drawing.Size(76, 21)
        Me.mtbDateModif.TabIndex = 2
        Me.mtbDateModif.ValidatingType = GetType(Date)
        '
        'FormBudgetProps
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(966, 525)
        Me.Controls.Add(Me.pnlRightToolBar)
        Me.Controls.Add(Me.PanelToolBar)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(916, 564)
        Me.Name = "FormBudgetProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Бюджет"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PanelToolBar.ResumeLayout(False)
        CType(Me.toolBarBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rightToolBarBudget, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRightToolBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BudgetGrid As BudgetListControl
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents txtDateBegin As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDateModif As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblProcFullName As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    Public WithEvents cbFullGrid As System.Windows.Forms.CheckBox
    Public WithEvents cbHideZeroValues As System.Windows.Forms.CheckBox
    Friend WithEvents toolBarBudget As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents rightToolBarBudget As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents pnlRightToolBar As System.Windows.Forms.Panel
    Friend WithEvents mtbDateModif As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtDateEnd As System.Windows.Forms.TextBox
End Class
End Namespace
