Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BudgetSettingsForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents panelGrid As System.Windows.Forms.Panel
    Friend WithEvents BudgetSettings As BudgetSettingsControl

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BudgetSettingsForm))
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.btnOK = New System.Windows.Forms.Button()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.panelMain = New System.Windows.Forms.Panel()
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.tbcBudgetSettings = New System.Windows.Forms.TabControl()
		Me.pageGeneral = New System.Windows.Forms.TabPage()
		Me.panelGrid = New System.Windows.Forms.Panel()
		Me.BudgetSettings = New BudgetSettingsControl()
		Me.lblType = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.cbExpenseType = New System.Windows.Forms.ComboBox()
		Me.txtName = New System.Windows.Forms.TextBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.pageDescription = New System.Windows.Forms.TabPage()
		Me.txtDescription = New System.Windows.Forms.TextBox()
		Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
		Me.Panel1.SuspendLayout()
		Me.panelMain.SuspendLayout()
		Me.Panel2.SuspendLayout()
		Me.tbcBudgetSettings.SuspendLayout()
		Me.pageGeneral.SuspendLayout()
		Me.panelGrid.SuspendLayout()
		Me.pageDescription.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.btnOK)
		Me.Panel1.Controls.Add(Me.btnCancel)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel1.Location = New System.Drawing.Point(0, 421)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Padding = New System.Windows.Forms.Padding(4)
		Me.Panel1.Size = New System.Drawing.Size(554, 40)
		Me.Panel1.TabIndex = 12
		'
		'btnOK
		'
		Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOK.Location = New System.Drawing.Point(365, 8)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(88, 24)
		Me.btnOK.TabIndex = 0
		Me.btnOK.Text = "OK"
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(461, 8)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(88, 24)
		Me.btnCancel.TabIndex = 1
		Me.btnCancel.Text = "Отменить"
		'
		'panelMain
		'
		Me.panelMain.Controls.Add(Me.Panel2)
		Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.panelMain.Location = New System.Drawing.Point(0, 0)
		Me.panelMain.Name = "panelMain"
		Me.panelMain.Size = New System.Drawing.Size(554, 421)
		Me.panelMain.TabIndex = 13
		'
		'Panel2
		'
		Me.Panel2.Controls.Add(Me.tbcBudgetSettings)
		Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel2.Location = New System.Drawing.Point(0, 0)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(554, 421)
		Me.Panel2.TabIndex = 13
		'
		'tbcBudgetSettings
		'
		Me.tbcBudgetSettings.Controls.Add(Me.pageGeneral)
		Me.tbcBudgetSettings.Controls.Add(Me.pageDescription)
		Me.tbcBudgetSettings.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tbcBudgetSettings.ItemSize = New System.Drawing.Size(47, 18)
		Me.tbcBudgetSettings.Location = New System.Drawing.Point(0, 0)
		Me.tbcBudgetSettings.Name = "tbcBudgetSettings"
		Me.tbcBudgetSettings.SelectedIndex = 0
		Me.tbcBudgetSettings.Size = New System.Drawing.Size(554, 421)
		Me.tbcBudgetSettings.TabIndex = 8
		'
		'pageGeneral
		'
		Me.pageGeneral.Controls.Add(Me.panelGrid)
		Me.pageGeneral.Controls.Add(Me.lblType)
		Me.pageGeneral.Controls.Add(Me.Label1)
		Me.pageGeneral.Controls.Add(Me.cbExpenseType)
		Me.pageGeneral.Controls.Add(Me.txtName)
		Me.pageGeneral.Controls.Add(Me.Label3)
		Me.pageGeneral.Location = New System.Drawing.Point(4, 22)
		Me.pageGeneral.Name = "pageGeneral"
		Me.pageGeneral.Size = New System.Drawing.Size(546, 395)
		Me.pageGeneral.TabIndex = 0
		Me.pageGeneral.Text = "Общие"
		'
		'panelGrid
		'
		Me.panelGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
		Me.panelGrid.Controls.Add(Me.BudgetSettings)
		Me.panelGrid.Location = New System.Drawing.Point(18, 97)
		Me.panelGrid.Name = "panelGrid"
		Me.panelGrid.Size = New System.Drawing.Size(512, 282)
		Me.panelGrid.TabIndex = 129
		'
		'BudgetSettings
		'
		Me.BudgetSettings.AccountCategory = Nothing
		Me.BudgetSettings.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BudgetSettings.Location = New System.Drawing.Point(0, 0)
		Me.BudgetSettings.Name = "BudgetSettings"
		Me.BudgetSettings.Size = New System.Drawing.Size(512, 282)
		Me.BudgetSettings.TabIndex = 130
		'
		'lblType
		'
		Me.lblType.AutoSize = True
		Me.lblType.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.lblType.Location = New System.Drawing.Point(16, 81)
		Me.lblType.Name = "lblType"
		Me.lblType.Size = New System.Drawing.Size(223, 13)
		Me.lblType.TabIndex = 128
		Me.lblType.Text = "Виды расходов, входящие в статью"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label1.Location = New System.Drawing.Point(16, 43)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(64, 13)
		Me.Label1.TabIndex = 10
		Me.Label1.Text = "Операция"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cbExpenseType
		'
		Me.cbExpenseType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbExpenseType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.cbExpenseType.Items.AddRange(New Object() {"Доход", "Расход"})
		Me.cbExpenseType.Location = New System.Drawing.Point(221, 40)
		Me.cbExpenseType.Name = "cbExpenseType"
		Me.cbExpenseType.Size = New System.Drawing.Size(232, 21)
		Me.cbExpenseType.TabIndex = 9
		'
		'txtName
		'
		Me.txtName.Location = New System.Drawing.Point(221, 13)
		Me.txtName.MaxLength = 255
		Me.txtName.Name = "txtName"
		Me.txtName.Size = New System.Drawing.Size(309, 21)
		Me.txtName.TabIndex = 8
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label3.Location = New System.Drawing.Point(16, 16)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(199, 13)
		Me.Label3.TabIndex = 7
		Me.Label3.Text = "Наименование статьи бюджета:"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'pageDescription
		'
		Me.pageDescription.Controls.Add(Me.txtDescription)
		Me.pageDescription.Location = New System.Drawing.Point(4, 22)
		Me.pageDescription.Name = "pageDescription"
		Me.pageDescription.Size = New System.Drawing.Size(546, 395)
		Me.pageDescription.TabIndex = 1
		Me.pageDescription.Text = "Примечание"
		Me.pageDescription.Visible = False
		'
		'txtDescription
		'
		Me.txtDescription.AcceptsReturn = True
		Me.txtDescription.AcceptsTab = True
		Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
		Me.txtDescription.Location = New System.Drawing.Point(0, 0)
		Me.txtDescription.Multiline = True
		Me.txtDescription.Name = "txtDescription"
		Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtDescription.Size = New System.Drawing.Size(546, 395)
		Me.txtDescription.TabIndex = 128
		'
		'tipValidation
		'
		Me.tipValidation.ShowAlways = True
		'
		'FormBudgetSettings
		'
		Me.AcceptButton = Me.btnOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(554, 461)
		Me.Controls.Add(Me.panelMain)
		Me.Controls.Add(Me.Panel1)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(570, 500)
		Me.Name = "FormBudgetSettings"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Свойства статьи бюджета"
		Me.Panel1.ResumeLayout(False)
		Me.panelMain.ResumeLayout(False)
		Me.Panel2.ResumeLayout(False)
		Me.tbcBudgetSettings.ResumeLayout(False)
		Me.pageGeneral.ResumeLayout(False)
		Me.pageGeneral.PerformLayout()
		Me.panelGrid.ResumeLayout(False)
		Me.pageDescription.ResumeLayout(False)
		Me.pageDescription.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents pageGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tbcBudgetSettings As System.Windows.Forms.TabControl
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cbExpenseType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pageDescription As System.Windows.Forms.TabPage
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblType As System.Windows.Forms.Label

#End Region

End Class
End Namespace
