Namespace OBVEVO.Interop
Partial Class FormMassaImport1C
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents panMain As System.Windows.Forms.Panel
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
	Friend WithEvents DateEndPicker As OBVEVO.Common.DatePicker
	Friend WithEvents ComboBoxKmImport As System.Windows.Forms.ComboBox
	Friend WithEvents ComboBoxAssetGroup As System.Windows.Forms.ComboBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents ComboBox1cGroup As System.Windows.Forms.ComboBox
	Friend WithEvents txtDate As System.Windows.Forms.TextBox

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.panMain = New System.Windows.Forms.Panel
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnOk = New System.Windows.Forms.Button
		Me.ComboBoxKmImport = New System.Windows.Forms.ComboBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.txtDate = New System.Windows.Forms.TextBox
		Me.DateEndPicker = New OBVEVO.Common.DatePicker
		Me.Label3 = New System.Windows.Forms.Label
		Me.ComboBoxAssetGroup = New System.Windows.Forms.ComboBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
		Me.Label2 = New System.Windows.Forms.Label
		Me.ComboBox1cGroup = New System.Windows.Forms.ComboBox
		Me.panMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'panMain
		'
		Me.panMain.Controls.Add(Me.btnCancel)
		Me.panMain.Controls.Add(Me.btnOk)
		Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.panMain.Location = New System.Drawing.Point(0, 221)
		Me.panMain.Name = "panMain"
		Me.panMain.Size = New System.Drawing.Size(443, 36)
		Me.panMain.TabIndex = 77
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(339, 5)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(96, 24)
		Me.btnCancel.TabIndex = 1
		Me.btnCancel.Text = "Отмена"
		'
		'btnOk
		'
		Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOk.Location = New System.Drawing.Point(234, 5)
		Me.btnOk.Name = "btnOk"
		Me.btnOk.Size = New System.Drawing.Size(96, 24)
		Me.btnOk.TabIndex = 0
		Me.btnOk.Text = "ОК"
		'
		'ComboBoxKmImport
		'
		Me.ComboBoxKmImport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBoxKmImport.Items.AddRange(New Object() {"Основные средства", "Незавершенное строительство", "Материалы", "Денежные средства", "Дебиторская задолженность", "НДС (Налог на добавленную стоимость)"})
		Me.ComboBoxKmImport.Location = New System.Drawing.Point(11, 32)
		Me.ComboBoxKmImport.Name = "ComboBoxKmImport"
		Me.ComboBoxKmImport.Size = New System.Drawing.Size(422, 21)
		Me.ComboBoxKmImport.TabIndex = 3
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label4.Location = New System.Drawing.Point(14, 14)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(142, 17)
		Me.Label4.TabIndex = 92
		Me.Label4.Text = "Счет в 1С для импорта:"
		'
		'txtDate
		'
		Me.txtDate.Location = New System.Drawing.Point(14, 97)
		Me.txtDate.MaxLength = 10
		Me.txtDate.Name = "txtDate"
		Me.txtDate.Size = New System.Drawing.Size(78, 20)
		Me.txtDate.TabIndex = 4
		Me.txtDate.Text = ""
		'
		'DateEndPicker
		'
		Me.DateEndPicker.DateFormat = OBVEVO.Common.Util.DateFormat.ddmmyyyy
		Me.DateEndPicker.Location = New System.Drawing.Point(97, 99)
		Me.DateEndPicker.Name = "DateEndPicker"
		Me.DateEndPicker.Size = New System.Drawing.Size(27, 24)
		Me.DateEndPicker.TabIndex = 94
		'
		'Label3
		'
		Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label3.Location = New System.Drawing.Point(14, 59)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(233, 31)
		Me.Label3.TabIndex = 95
		Me.Label3.Text = "Остаточная стоимость объектов конкурсной массы  на дату:"
		'
		'ComboBoxAssetGroup
		'
		Me.ComboBoxAssetGroup.BackColor = System.Drawing.SystemColors.Window
		Me.ComboBoxAssetGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBoxAssetGroup.Enabled = False
		Me.ComboBoxAssetGroup.Location = New System.Drawing.Point(13, 194)
		Me.ComboBoxAssetGroup.Name = "ComboBoxAssetGroup"
		Me.ComboBoxAssetGroup.Size = New System.Drawing.Size(422, 21)
		Me.ComboBoxAssetGroup.TabIndex = 6
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label1.Location = New System.Drawing.Point(13, 173)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(231, 17)
		Me.Label1.TabIndex = 97
		Me.Label1.Text = "В группу объектов конкурсной массы:"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label2.Location = New System.Drawing.Point(13, 125)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(238, 17)
		Me.Label2.TabIndex = 98
		Me.Label2.Text = "Импортировать группу объектов из 1С:"
		'
		'ComboBox1cGroup
		'
		Me.ComboBox1cGroup.BackColor = System.Drawing.SystemColors.Window
		Me.ComboBox1cGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox1cGroup.Enabled = False
		Me.ComboBox1cGroup.Location = New System.Drawing.Point(13, 146)
		Me.ComboBox1cGroup.Name = "ComboBox1cGroup"
		Me.ComboBox1cGroup.Size = New System.Drawing.Size(422, 21)
		Me.ComboBox1cGroup.TabIndex = 5
		'
		'FormMassaImport1C
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(443, 257)
		Me.Controls.Add(Me.ComboBox1cGroup)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.txtDate)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.ComboBoxAssetGroup)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.DateEndPicker)
		Me.Controls.Add(Me.ComboBoxKmImport)
		Me.Controls.Add(Me.panMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormMassaImport1C"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Импорт конкурсной массы из 1С"
		Me.panMain.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
End Class
End Namespace
