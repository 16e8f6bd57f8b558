Namespace CreditorClaims
Partial Class DistributionForm
	Inherits System.Windows.Forms.Form

	'Форма переопределяет dispose для очистки списка компонентов.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Является обязательной для конструктора форм Windows Forms
	Private components As System.ComponentModel.IContainer

	'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.btnOk = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.txtSum = New OBVEVO.Common.CurrencyTextBox()
		Me.DatePicker1 = New OBVEVO.Common.DatePicker()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblLimitNote = New System.Windows.Forms.Label()
		Me.txtComment = New System.Windows.Forms.TextBox()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.DatePicker3 = New OBVEVO.Common.DatePicker()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.ctlPreview = New System.Windows.Forms.ListView()
		Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
		Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
		Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
		Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.lblHasLateClaims = New System.Windows.Forms.Label()
		Me.lblDifferentPaid = New System.Windows.Forms.Label()
		Me.cmbDebtorAccount = New System.Windows.Forms.ComboBox()
		Me.cbCreateOutcome = New System.Windows.Forms.CheckBox()
		Me.mtbDateIn = New System.Windows.Forms.MaskedTextBox()
		Me.mtbDatePaid = New System.Windows.Forms.MaskedTextBox()
		Me.SuspendLayout()
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(610, 417)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(96, 24)
		Me.btnCancel.TabIndex = 60
		Me.btnCancel.Text = "Отмена"
		'
		'btnOk
		'
		Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOk.Location = New System.Drawing.Point(506, 417)
		Me.btnOk.Name = "btnOk"
		Me.btnOk.Size = New System.Drawing.Size(96, 24)
		Me.btnOk.TabIndex = 50
		Me.btnOk.Text = "ОК"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label1.Location = New System.Drawing.Point(12, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(133, 13)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Распределить сумму:"
		'
		'txtSum
		'
		Me.txtSum.Location = New System.Drawing.Point(204, 12)
		Me.txtSum.MaxLength = 25
		Me.txtSum.Name = "txtSum"
		Me.txtSum.Size = New System.Drawing.Size(168, 21)
		Me.txtSum.TabIndex = 1
		Me.txtSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'DatePicker1
		'
		Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
		Me.DatePicker1.Location = New System.Drawing.Point(690, 292)
		Me.DatePicker1.Name = "DatePicker1"
		Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
		Me.DatePicker1.TabIndex = 8
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label2.Location = New System.Drawing.Point(436, 295)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(144, 13)
		Me.Label2.TabIndex = 6
		Me.Label2.Text = "Распределить на дату:"
		'
		'tipValidation
		'
		Me.tipValidation.AutoPopDelay = 5000
		Me.tipValidation.InitialDelay = 500
		Me.tipValidation.ReshowDelay = 500
		'
		'lblLimitNote
		'
		Me.lblLimitNote.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblLimitNote.Location = New System.Drawing.Point(204, 43)
		Me.lblLimitNote.Name = "lblLimitNote"
		Me.lblLimitNote.Size = New System.Drawing.Size(168, 20)
		Me.lblLimitNote.TabIndex = 3
		Me.lblLimitNote.Text = "0,00"
		Me.lblLimitNote.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtComment
		'
		Me.txtComment.Location = New System.Drawing.Point(12, 385)
		Me.txtComment.Name = "txtComment"
		Me.txtComment.Size = New System.Drawing.Size(694, 21)
		Me.txtComment.TabIndex = 13
		'
		'Label6
		'
		Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label6.Location = New System.Drawing.Point(15, 369)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(236, 16)
		Me.Label6.TabIndex = 12
		Me.Label6.Text = "Реквизиты решения о погашении:"
		'
		'DatePicker3
		'
		Me.DatePicker3.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
		Me.DatePicker3.Location = New System.Drawing.Point(315, 293)
		Me.DatePicker3.Name = "DatePicker3"
		Me.DatePicker3.Size = New System.Drawing.Size(16, 16)
		Me.DatePicker3.TabIndex = 11
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Label3.Location = New System.Drawing.Point(12, 296)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(193, 13)
		Me.Label3.TabIndex = 9
		Me.Label3.Text = "Дата внесения записи в реестр:"
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label4.Location = New System.Drawing.Point(15, 43)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(141, 13)
		Me.Label4.TabIndex = 2
		Me.Label4.Text = "Общая сумма требований:"
		'
		'ctlPreview
		'
		Me.ctlPreview.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
		Me.ctlPreview.GridLines = True
		Me.ctlPreview.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
		Me.ctlPreview.Location = New System.Drawing.Point(12, 88)
		Me.ctlPreview.Name = "ctlPreview"
		Me.ctlPreview.Size = New System.Drawing.Size(694, 192)
		Me.ctlPreview.TabIndex = 5
		Me.ctlPreview.TabStop = False
		Me.ctlPreview.UseCompatibleStateImageBehavior = False
		Me.ctlPreview.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Text = "Требование"
		Me.ColumnHeader2.Width = 237
		'
		'ColumnHeader3
		'
		Me.ColumnHeader3.Text = "% от суммы распределения"
		Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.ColumnHeader3.Width = 153
		'
		'ColumnHeader4
		'
		Me.ColumnHeader4.Text = "Сумма, руб."
		Me.ColumnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.ColumnHeader4.Width = 159
		'
		'ColumnHeader5
		'
		Me.ColumnHeader5.Text = "% от суммы требования"
		Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.ColumnHeader5.Width = 140
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.Label5.Location = New System.Drawing.Point(15, 68)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(89, 13)
		Me.Label5.TabIndex = 4
		Me.Label5.Text = "Распределение:"
		'
		'lblHasLateClaims
		'
		Me.lblHasLateClaims.ForeColor = System.Drawing.Color.Red
		Me.lblHasLateClaims.Location = New System.Drawing.Point(211, 315)
		Me.lblHasLateClaims.Name = "lblHasLateClaims"
		Me.lblHasLateClaims.Size = New System.Drawing.Size(495, 17)
		Me.lblHasLateClaims.TabIndex = 61
		Me.lblHasLateClaims.Text = "Внимание! По требованиям зарегистрированы более поздние погашения."
		Me.lblHasLateClaims.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lblHasLateClaims.Visible = False
		'
		'lblDifferentPaid
		'
		Me.lblDifferentPaid.ForeColor = System.Drawing.Color.Blue
		Me.lblDifferentPaid.Location = New System.Drawing.Point(378, 11)
		Me.lblDifferentPaid.Name = "lblDifferentPaid"
		Me.lblDifferentPaid.Size = New System.Drawing.Size(328, 70)
		Me.lblDifferentPaid.TabIndex = 62
		Me.lblDifferentPaid.Text = "Сумма не может быть разделена поровну." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Для равного распределения погашений измените сумму или создайте погашения вручную."
		Me.lblDifferentPaid.Visible = False
		'
		'cmbDebtorAccount
		'
		Me.cmbDebtorAccount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDebtorAccount.DropDownWidth = 485
		Me.cmbDebtorAccount.Enabled = False
		Me.cmbDebtorAccount.FormattingEnabled = True
		Me.cmbDebtorAccount.ItemHeight = 13
		Me.cmbDebtorAccount.Location = New System.Drawing.Point(12, 342)
		Me.cmbDebtorAccount.Name = "cmbDebtorAccount"
		Me.cmbDebtorAccount.Size = New System.Drawing.Size(694, 21)
		Me.cmbDebtorAccount.TabIndex = 67
		'
		'cbCreateOutcome
		'
		Me.cbCreateOutcome.AutoSize = True
		Me.cbCreateOutcome.Location = New System.Drawing.Point(12, 319)
		Me.cbCreateOutcome.Name = "cbCreateOutcome"
		Me.cbCreateOutcome.Size = New System.Drawing.Size(203, 17)
		Me.cbCreateOutcome.TabIndex = 66
		Me.cbCreateOutcome.Text = "Создать записи расходов со счета"
		Me.cbCreateOutcome.UseVisualStyleBackColor = True
		'
		'mtbDateIn
		'
		Me.mtbDateIn.Location = New System.Drawing.Point(211, 292)
		Me.mtbDateIn.Mask = "00/00/0000"
		Me.mtbDateIn.Name = "mtbDateIn"
		Me.mtbDateIn.Size = New System.Drawing.Size(100, 21)
		Me.mtbDateIn.TabIndex = 10
		Me.mtbDateIn.ValidatingType = GetType(Date)
		'
		'mtbDatePaid
		'
		Me.mtbDatePaid.Location = New System.Drawing.Point(586, 291)
		Me.mtbDatePaid.Mask = "00/00/0000"
		Me.mtbDatePaid.Name = "mtbDatePaid"
		Me.mtbDatePaid.Size = New System.Drawing.Size(100, 21)
		Me.mtbDatePaid.TabIndex = 7
		Me.mtbDatePaid.ValidatingType = GetType(Date)
		'
		'FormCreditorAssign
		'
		Me.AcceptButton = Me.btnOk
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(718, 452)
		Me.Controls.Add(Me.mtbDatePaid)
		Me.Controls.Add(Me.mtbDateIn)
		Me.Controls.Add(Me.cmbDebtorAccount)
		Me.Controls.Add(Me.cbCreateOutcome)
		Me.Controls.Add(Me.lblDifferentPaid)
		Me.Controls.Add(Me.lblHasLateClaims)
		Me.Controls.Add(Me.ctlPreview)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.DatePicker3)
		Me.Controls.Add(Me.txtComment)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.lblLimitNote)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.txtSum)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.DatePicker1)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOk)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label5)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormCreditorAssign"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Распределение суммы по требованиям"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtSum As OBVEVO.Common.CurrencyTextBox
	Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
	Friend WithEvents lblLimitNote As System.Windows.Forms.Label
	Friend WithEvents txtComment As System.Windows.Forms.TextBox
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents DatePicker3 As OBVEVO.Common.DatePicker
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ctlPreview As System.Windows.Forms.ListView
	Friend WithEvents lblHasLateClaims As System.Windows.Forms.Label
	Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblDifferentPaid As System.Windows.Forms.Label
	Friend WithEvents cmbDebtorAccount As System.Windows.Forms.ComboBox
	Friend WithEvents cbCreateOutcome As System.Windows.Forms.CheckBox
	Friend WithEvents mtbDateIn As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDatePaid As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label5 As Label
End Class
End Namespace
