Namespace CreditorClaims
	Partial Class AccountGroupForm2
		Inherits System.Windows.Forms.Form

		'Форма заменяет метод Dispose для очистки списка компонент.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		' Является обязательной для конструктора форм Windows Forms
		Private components As System.ComponentModel.IContainer

		Friend WithEvents tabMain As System.Windows.Forms.TabControl
		Friend WithEvents lblDocumentName As System.Windows.Forms.Label
		Friend WithEvents lblNumber As System.Windows.Forms.Label
		Friend WithEvents tbpMain As System.Windows.Forms.TabPage
		Friend WithEvents btnCancel As System.Windows.Forms.Button
		Friend WithEvents btnOk As System.Windows.Forms.Button
		Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
		Friend WithEvents panMain As System.Windows.Forms.Panel
		Friend WithEvents imgButtons As System.Windows.Forms.ImageList
		Friend WithEvents txtNotes As System.Windows.Forms.TextBox
		Friend WithEvents txtName As System.Windows.Forms.TextBox
		Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
		Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
		Friend WithEvents lblReceiptDate As System.Windows.Forms.Label
		Friend WithEvents lblSendDate As System.Windows.Forms.Label
		Friend WithEvents txtOpeningAmount As System.Windows.Forms.TextBox
		Friend WithEvents mtbOpeningDate As System.Windows.Forms.MaskedTextBox
		Friend WithEvents cbInReport As System.Windows.Forms.CheckBox

		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountGroupForm2))
			Me.panMain = New System.Windows.Forms.Panel()
			Me.btnCancel = New System.Windows.Forms.Button()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.tabMain = New System.Windows.Forms.TabControl()
			Me.tbpMain = New System.Windows.Forms.TabPage()
			Me.GroupBox1 = New System.Windows.Forms.GroupBox()
			Me.dtpSendDate = New OBVEVO.Common.DatePicker()
			Me.lblReceiptDate = New System.Windows.Forms.Label()
			Me.lblSendDate = New System.Windows.Forms.Label()
			Me.txtOpeningAmount = New System.Windows.Forms.TextBox()
			Me.txtNotes = New System.Windows.Forms.TextBox()
			Me.lblNumber = New System.Windows.Forms.Label()
			Me.txtName = New System.Windows.Forms.TextBox()
			Me.lblDocumentName = New System.Windows.Forms.Label()
			Me.cbInReport = New System.Windows.Forms.CheckBox()
			Me.imgButtons = New System.Windows.Forms.ImageList(Me.components)
			Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
			Me.mtbOpeningDate = New System.Windows.Forms.MaskedTextBox()
			Me.panMain.SuspendLayout()
			Me.tabMain.SuspendLayout()
			Me.tbpMain.SuspendLayout()
			Me.GroupBox1.SuspendLayout()
			Me.SuspendLayout()
			'
			'panMain
			'
			Me.panMain.Controls.Add(Me.btnCancel)
			Me.panMain.Controls.Add(Me.btnOk)
			Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.panMain.Location = New System.Drawing.Point(4, 230)
			Me.panMain.Name = "panMain"
			Me.panMain.Size = New System.Drawing.Size(358, 36)
			Me.panMain.TabIndex = 75
			'
			'btnCancel
			'
			Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnCancel.Location = New System.Drawing.Point(262, 8)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(96, 24)
			Me.btnCancel.TabIndex = 90
			Me.btnCancel.Text = "Отмена"
			'
			'btnOk
			'
			Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnOk.Location = New System.Drawing.Point(158, 8)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(96, 24)
			Me.btnOk.TabIndex = 80
			Me.btnOk.Text = "ОК"
			'
			'tabMain
			'
			Me.tabMain.Controls.Add(Me.tbpMain)
			Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
			Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
			Me.tabMain.Location = New System.Drawing.Point(4, 4)
			Me.tabMain.Name = "tabMain"
			Me.tabMain.SelectedIndex = 0
			Me.tabMain.ShowToolTips = True
			Me.tabMain.Size = New System.Drawing.Size(358, 226)
			Me.tabMain.TabIndex = 0
			Me.tabMain.TabStop = False
			'
			'tbpMain
			'
			Me.tbpMain.Controls.Add(Me.GroupBox1)
			Me.tbpMain.Controls.Add(Me.txtNotes)
			Me.tbpMain.Controls.Add(Me.lblNumber)
			Me.tbpMain.Controls.Add(Me.txtName)
			Me.tbpMain.Controls.Add(Me.lblDocumentName)
			Me.tbpMain.Controls.Add(Me.cbInReport)
			Me.tbpMain.Location = New System.Drawing.Point(4, 24)
			Me.tbpMain.Name = "tbpMain"
			Me.tbpMain.Size = New System.Drawing.Size(350, 198)
			Me.tbpMain.TabIndex = 0
			Me.tbpMain.Text = " Общие "
			'
			'GroupBox1
			'
			Me.GroupBox1.Controls.Add(Me.mtbOpeningDate)
			Me.GroupBox1.Controls.Add(Me.dtpSendDate)
			Me.GroupBox1.Controls.Add(Me.lblReceiptDate)
			Me.GroupBox1.Controls.Add(Me.lblSendDate)
			Me.GroupBox1.Controls.Add(Me.txtOpeningAmount)
			Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.GroupBox1.Location = New System.Drawing.Point(12, 98)
			Me.GroupBox1.Name = "GroupBox1"
			Me.GroupBox1.Size = New System.Drawing.Size(328, 92)
			Me.GroupBox1.TabIndex = 6
			Me.GroupBox1.TabStop = False
			Me.GroupBox1.Text = "Начальный баланс"
			'
			'dtpSendDate
			'
			Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.Date
			Me.dtpSendDate.Location = New System.Drawing.Point(200, 24)
			Me.dtpSendDate.Name = "dtpSendDate"
			Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
			Me.dtpSendDate.TabIndex = 2
			'
			'lblReceiptDate
			'
			Me.lblReceiptDate.AutoSize = True
			Me.lblReceiptDate.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.lblReceiptDate.Location = New System.Drawing.Point(12, 56)
			Me.lblReceiptDate.Name = "lblReceiptDate"
			Me.lblReceiptDate.Size = New System.Drawing.Size(42, 13)
			Me.lblReceiptDate.TabIndex = 3
			Me.lblReceiptDate.Text = "Сумма:"
			'
			'lblSendDate
			'
			Me.lblSendDate.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.lblSendDate.Location = New System.Drawing.Point(12, 28)
			Me.lblSendDate.Name = "lblSendDate"
			Me.lblSendDate.Size = New System.Drawing.Size(44, 16)
			Me.lblSendDate.TabIndex = 0
			Me.lblSendDate.Text = "Дата:"
			'
			'txtOpeningAmount
			'
			Me.txtOpeningAmount.Location = New System.Drawing.Point(96, 52)
			Me.txtOpeningAmount.Name = "txtOpeningAmount"
			Me.txtOpeningAmount.Size = New System.Drawing.Size(123, 21)
			Me.txtOpeningAmount.TabIndex = 4
			Me.txtOpeningAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
			'
			'txtNotes
			'
			Me.txtNotes.Location = New System.Drawing.Point(108, 41)
			Me.txtNotes.MaxLength = 255
			Me.txtNotes.Name = "txtNotes"
			Me.txtNotes.Size = New System.Drawing.Size(232, 21)
			Me.txtNotes.TabIndex = 3
			'
			'lblNumber
			'
			Me.lblNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.lblNumber.Location = New System.Drawing.Point(7, 14)
			Me.lblNumber.Name = "lblNumber"
			Me.lblNumber.Size = New System.Drawing.Size(97, 16)
			Me.lblNumber.TabIndex = 0
			Me.lblNumber.Text = "Наименование:"
			'
			'txtName
			'
			Me.txtName.Location = New System.Drawing.Point(108, 11)
			Me.txtName.MaxLength = 100
			Me.txtName.Name = "txtName"
			Me.txtName.Size = New System.Drawing.Size(232, 21)
			Me.txtName.TabIndex = 1
			'
			'lblDocumentName
			'
			Me.lblDocumentName.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.lblDocumentName.Location = New System.Drawing.Point(7, 43)
			Me.lblDocumentName.Name = "lblDocumentName"
			Me.lblDocumentName.Size = New System.Drawing.Size(120, 16)
			Me.lblDocumentName.TabIndex = 2
			Me.lblDocumentName.Text = "Примечание:"
			'
			'cbInReport
			'
			Me.cbInReport.Checked = True
			Me.cbInReport.CheckState = System.Windows.Forms.CheckState.Checked
			Me.cbInReport.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.cbInReport.Location = New System.Drawing.Point(108, 70)
			Me.cbInReport.Name = "cbInReport"
			Me.cbInReport.Size = New System.Drawing.Size(236, 28)
			Me.cbInReport.TabIndex = 7
			Me.cbInReport.Text = "Отображать движение по учётной группе в отчете об использовании ДС"
			Me.cbInReport.TextAlign = System.Drawing.ContentAlignment.TopLeft
			'
			'imgButtons
			'
			Me.imgButtons.ImageStream = CType(resources.GetObject("imgButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
			Me.imgButtons.TransparentColor = System.Drawing.Color.Magenta
			Me.imgButtons.Images.SetKeyName(0, "")
			Me.imgButtons.Images.SetKeyName(1, "")
			'
			'mtbOpeningDate
			'
			Me.mtbOpeningDate.Location = New System.Drawing.Point(96, 24)
			Me.mtbOpeningDate.Mask = "00/00/0000"
			Me.mtbOpeningDate.Name = "mtbOpeningDate"
			Me.mtbOpeningDate.Size = New System.Drawing.Size(99, 21)
			Me.mtbOpeningDate.TabIndex = 1
			Me.mtbOpeningDate.ValidatingType = GetType(Date)
			'
			'AccountGroupForm2
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(366, 270)
			Me.Controls.Add(Me.tabMain)
			Me.Controls.Add(Me.panMain)
			Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "FormAccountProps"
			Me.Padding = New System.Windows.Forms.Padding(4)
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Свойства учётной группы"
			Me.panMain.ResumeLayout(False)
			Me.tabMain.ResumeLayout(False)
			Me.tbpMain.ResumeLayout(False)
			Me.tbpMain.PerformLayout()
			Me.GroupBox1.ResumeLayout(False)
			Me.GroupBox1.PerformLayout()
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
