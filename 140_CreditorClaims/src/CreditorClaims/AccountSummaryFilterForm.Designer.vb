Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountSummaryFilterForm
  Inherits System.Windows.Forms.Form

  'Перегруз формы для очистки списка компонент.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso Not (components Is Nothing) Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Является обязательной для конструктора форм Windows Forms
  Private components As System.ComponentModel.IContainer

  'Конструктор форм Windows Form. 
  'Примечание. Следующая процедура является обязательной для конструктора форм Windows Forms.
  'Для ее изменения используйте конструктор форм Windows Form.  
  'Не изменяйте ее в редакторе исходного кода.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.pnlContent = New System.Windows.Forms.Panel()
    Me.linkVisibleAccounts = New System.Windows.Forms.LinkLabel()
    Me.pnlSelectAll = New System.Windows.Forms.Panel()
    Me.radSettings = New System.Windows.Forms.RadioButton()
    Me.radShowAll = New System.Windows.Forms.RadioButton()
    Me.mtbDateBegin = New System.Windows.Forms.MaskedTextBox()
    Me.mtbDateEnd = New System.Windows.Forms.MaskedTextBox()
    Me.cbShowFirst50Rows = New System.Windows.Forms.CheckBox()
    Me.pnlShowPayments = New System.Windows.Forms.Panel()
    Me.cbShowIncomes = New System.Windows.Forms.CheckBox()
    Me.cbShowOutcomes = New System.Windows.Forms.CheckBox()
    Me.cbShowUnacceptedOutcomes = New System.Windows.Forms.CheckBox()
    Me.cbShowForAllTime = New System.Windows.Forms.CheckBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.pnlBottom = New System.Windows.Forms.Panel()
    Me.pnlBorder = New System.Windows.Forms.Panel()
    Me.btnOk = New System.Windows.Forms.Button()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.datePickerEnd = New OBVEVO.Common.DatePicker()
    Me.datePickerBegin = New OBVEVO.Common.DatePicker()
    Me.pnlVisibleAccounts = New System.Windows.Forms.Panel()
    Me.pnlContent.SuspendLayout()
    Me.pnlSelectAll.SuspendLayout()
    Me.pnlShowPayments.SuspendLayout()
    Me.pnlBottom.SuspendLayout()
    Me.pnlVisibleAccounts.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlContent
    '
    Me.pnlContent.Controls.Add(Me.pnlSelectAll)
    Me.pnlContent.Controls.Add(Me.mtbDateBegin)
    Me.pnlContent.Controls.Add(Me.mtbDateEnd)
    Me.pnlContent.Controls.Add(Me.cbShowFirst50Rows)
    Me.pnlContent.Controls.Add(Me.datePickerEnd)
    Me.pnlContent.Controls.Add(Me.datePickerBegin)
    Me.pnlContent.Controls.Add(Me.pnlShowPayments)
    Me.pnlContent.Controls.Add(Me.cbShowForAllTime)
    Me.pnlContent.Controls.Add(Me.Label3)
    Me.pnlContent.Controls.Add(Me.Label2)
    Me.pnlContent.Controls.Add(Me.Label1)
    Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlContent.Location = New System.Drawing.Point(0, 0)
    Me.pnlContent.Name = "pnlContent"
    Me.pnlContent.Size = New System.Drawing.Size(541, 280)
    Me.pnlContent.TabIndex = 2
    '
    'linkVisibleAccounts
    '
    Me.linkVisibleAccounts.AutoEllipsis = True
    Me.linkVisibleAccounts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.linkVisibleAccounts.Location = New System.Drawing.Point(10, 0)
    Me.linkVisibleAccounts.Name = "linkVisibleAccounts"
    Me.linkVisibleAccounts.Size = New System.Drawing.Size(521, 47)
    Me.linkVisibleAccounts.TabIndex = 20
    Me.linkVisibleAccounts.TabStop = True
    Me.linkVisibleAccounts.Text = "Показывать движения средств в учетных группах:"
    '
    'pnlSelectAll
    '
    Me.pnlSelectAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pnlSelectAll.Controls.Add(Me.radSettings)
    Me.pnlSelectAll.Controls.Add(Me.radShowAll)
    Me.pnlSelectAll.Location = New System.Drawing.Point(13, 4)
    Me.pnlSelectAll.Name = "pnlSelectAll"
    Me.pnlSelectAll.Size = New System.Drawing.Size(515, 52)
    Me.pnlSelectAll.TabIndex = 19
    '
    'radSettings
    '
    Me.radSettings.AutoSize = True
    Me.radSettings.Location = New System.Drawing.Point(4, 32)
    Me.radSettings.Name = "radSettings"
    Me.radSettings.Size = New System.Drawing.Size(200, 17)
    Me.radSettings.TabIndex = 1
    Me.radSettings.TabStop = True
    Me.radSettings.Text = "Настроить отображаемые данные"
    Me.radSettings.UseVisualStyleBackColor = True
    '
    'radShowAll
    '
    Me.radShowAll.AutoSize = True
    Me.radShowAll.Location = New System.Drawing.Point(4, 4)
    Me.radShowAll.Name = "radShowAll"
    Me.radShowAll.Size = New System.Drawing.Size(211, 17)
    Me.radShowAll.TabIndex = 0
    Me.radShowAll.TabStop = True
    Me.radShowAll.Text = "Показывать все записи за всё время"
    Me.radShowAll.UseVisualStyleBackColor = True
    '
    'mtbDateBegin
    '
    Me.mtbDateBegin.Location = New System.Drawing.Point(137, 107)
    Me.mtbDateBegin.Mask = "00/00/0000"
    Me.mtbDateBegin.Name = "mtbDateBegin"
    Me.mtbDateBegin.Size = New System.Drawing.Size(100, 21)
    Me.mtbDateBegin.TabIndex = 15
    Me.mtbDateBegin.ValidatingType = GetType(Date)
    '
    'mtbDateEnd
    '
    Me.mtbDateEnd.Location = New System.Drawing.Point(299, 107)
    Me.mtbDateEnd.Mask = "00/00/0000"
    Me.mtbDateEnd.Name = "mtbDateEnd"
    Me.mtbDateEnd.Size = New System.Drawing.Size(100, 21)
    Me.mtbDateEnd.TabIndex = 17
    Me.mtbDateEnd.ValidatingType = GetType(Date)
    '
    'cbShowFirst50Rows
    '
    Me.cbShowFirst50Rows.AutoSize = True
    Me.cbShowFirst50Rows.Location = New System.Drawing.Point(48, 82)
    Me.cbShowFirst50Rows.Name = "cbShowFirst50Rows"
    Me.cbShowFirst50Rows.Size = New System.Drawing.Size(203, 17)
    Me.cbShowFirst50Rows.TabIndex = 18
    Me.cbShowFirst50Rows.Text = "Показывать последние 50 записей"
    Me.cbShowFirst50Rows.UseVisualStyleBackColor = True
    '
    'pnlShowPayments
    '
    Me.pnlShowPayments.Controls.Add(Me.cbShowIncomes)
    Me.pnlShowPayments.Controls.Add(Me.cbShowOutcomes)
    Me.pnlShowPayments.Controls.Add(Me.cbShowUnacceptedOutcomes)
    Me.pnlShowPayments.Location = New System.Drawing.Point(35, 136)
    Me.pnlShowPayments.Name = "pnlShowPayments"
    Me.pnlShowPayments.Size = New System.Drawing.Size(280, 86)
    Me.pnlShowPayments.TabIndex = 12
    '
    'cbShowIncomes
    '
    Me.cbShowIncomes.AutoSize = True
    Me.cbShowIncomes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.cbShowIncomes.Location = New System.Drawing.Point(13, 7)
    Me.cbShowIncomes.Name = "cbShowIncomes"
    Me.cbShowIncomes.Size = New System.Drawing.Size(131, 17)
    Me.cbShowIncomes.TabIndex = 6
    Me.cbShowIncomes.Text = "Показывать доходы"
    Me.cbShowIncomes.UseVisualStyleBackColor = True
    '
    'cbShowOutcomes
    '
    Me.cbShowOutcomes.AutoSize = True
    Me.cbShowOutcomes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.cbShowOutcomes.Location = New System.Drawing.Point(13, 34)
    Me.cbShowOutcomes.Name = "cbShowOutcomes"
    Me.cbShowOutcomes.Size = New System.Drawing.Size(135, 17)
    Me.cbShowOutcomes.TabIndex = 7
    Me.cbShowOutcomes.Text = "Показывать расходы"
    Me.cbShowOutcomes.UseVisualStyleBackColor = True
    '
    'cbShowUnacceptedOutcomes
    '
    Me.cbShowUnacceptedOutcomes.AutoSize = True
    Me.cbShowUnacceptedOutcomes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.cbShowUnacceptedOutcomes.Location = New System.Drawing.Point(13, 61)
    Me.cbShowUnacceptedOutcomes.Name = "cbShowUnacceptedOutcomes"
    Me.cbShowUnacceptedOutcomes.Size = New System.Drawing.Size(240, 17)
    Me.cbShowUnacceptedOutcomes.TabIndex = 8
    Me.cbShowUnacceptedOutcomes.Text = "Показывать неподтверждённые расходы"
    Me.cbShowUnacceptedOutcomes.UseVisualStyleBackColor = True
    '
    'cbShowForAllTime
    '
    Me.cbShowForAllTime.AutoSize = True
    Me.cbShowForAllTime.Checked = True
    Me.cbShowForAllTime.CheckState = System.Windows.Forms.CheckState.Checked
    Me.cbShowForAllTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.cbShowForAllTime.Location = New System.Drawing.Point(437, 109)
    Me.cbShowForAllTime.Name = "cbShowForAllTime"
    Me.cbShowForAllTime.Size = New System.Drawing.Size(90, 17)
    Me.cbShowForAllTime.TabIndex = 5
    Me.cbShowForAllTime.Text = "за всё время"
    Me.cbShowForAllTime.UseVisualStyleBackColor = True
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label3.Location = New System.Drawing.Point(271, 109)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(19, 13)
    Me.Label3.TabIndex = 4
    Me.Label3.Text = "по"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label2.Location = New System.Drawing.Point(32, 109)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(99, 13)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "Дата документа с"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label1.Location = New System.Drawing.Point(32, 59)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(355, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Показаны записи доходов и расходов удовлетворяющие условиям:"
    '
    'pnlBottom
    '
    Me.pnlBottom.BackColor = System.Drawing.SystemColors.Control
    Me.pnlBottom.Controls.Add(Me.pnlBorder)
    Me.pnlBottom.Controls.Add(Me.btnOk)
    Me.pnlBottom.Controls.Add(Me.btnCancel)
    Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlBottom.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.pnlBottom.Location = New System.Drawing.Point(0, 280)
    Me.pnlBottom.Name = "pnlBottom"
    Me.pnlBottom.Size = New System.Drawing.Size(541, 35)
    Me.pnlBottom.TabIndex = 2
    '
    'pnlBorder
    '
    Me.pnlBorder.BackColor = System.Drawing.Color.FromArgb(CType(CType(137, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(149, Byte), Integer))
    Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlBorder.Location = New System.Drawing.Point(0, 0)
    Me.pnlBorder.Name = "pnlBorder"
    Me.pnlBorder.Size = New System.Drawing.Size(541, 1)
    Me.pnlBorder.TabIndex = 2
    '
    'btnOk
    '
    Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.btnOk.Location = New System.Drawing.Point(361, 6)
    Me.btnOk.Name = "btnOk"
    Me.btnOk.Size = New System.Drawing.Size(75, 23)
    Me.btnOk.TabIndex = 1
    Me.btnOk.Text = "ОК"
    Me.btnOk.UseVisualStyleBackColor = True
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.btnCancel.Location = New System.Drawing.Point(453, 6)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 0
    Me.btnCancel.Text = "Отмена"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'datePickerEnd
    '
    Me.datePickerEnd.DateFormat = OBVEVO.Common.Util.DateFormat.INDIAN
    Me.datePickerEnd.Location = New System.Drawing.Point(405, 109)
    Me.datePickerEnd.Name = "datePickerEnd"
    Me.datePickerEnd.Size = New System.Drawing.Size(16, 16)
    Me.datePickerEnd.TabIndex = 16
    '
    'datePickerBegin
    '
    Me.datePickerBegin.DateFormat = OBVEVO.Common.Util.DateFormat.INDIAN
    Me.datePickerBegin.Location = New System.Drawing.Point(243, 109)
    Me.datePickerBegin.Name = "datePickerBegin"
    Me.datePickerBegin.Size = New System.Drawing.Size(16, 16)
    Me.datePickerBegin.TabIndex = 14
    '
    'pnlVisibleAccounts
    '
    Me.pnlVisibleAccounts.Controls.Add(Me.linkVisibleAccounts)
    Me.pnlVisibleAccounts.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlVisibleAccounts.Location = New System.Drawing.Point(0, 228)
    Me.pnlVisibleAccounts.Name = "pnlVisibleAccounts"
    Me.pnlVisibleAccounts.Padding = New System.Windows.Forms.Padding(10, 0, 10, 5)
    Me.pnlVisibleAccounts.Size = New System.Drawing.Size(541, 52)
    Me.pnlVisibleAccounts.TabIndex = 3
    '
    'FormAccountSummaryGridFilter
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(541, 315)
    Me.Controls.Add(Me.pnlVisibleAccounts)
    Me.Controls.Add(Me.pnlContent)
    Me.Controls.Add(Me.pnlBottom)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormAccountSummaryGridFilter"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Записи доходов и расходов"
    Me.pnlContent.ResumeLayout(False)
    Me.pnlContent.PerformLayout()
    Me.pnlSelectAll.ResumeLayout(False)
    Me.pnlSelectAll.PerformLayout()
    Me.pnlShowPayments.ResumeLayout(False)
    Me.pnlShowPayments.PerformLayout()
    Me.pnlBottom.ResumeLayout(False)
    Me.pnlVisibleAccounts.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pnlContent As System.Windows.Forms.Panel
  Friend WithEvents pnlBottom As System.Windows.Forms.Panel
  Friend WithEvents pnlShowPayments As System.Windows.Forms.Panel
  Friend WithEvents cbShowIncomes As System.Windows.Forms.CheckBox
  Friend WithEvents cbShowOutcomes As System.Windows.Forms.CheckBox
  Friend WithEvents cbShowUnacceptedOutcomes As System.Windows.Forms.CheckBox
  Friend WithEvents cbShowForAllTime As System.Windows.Forms.CheckBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents btnOk As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents datePickerEnd As OBVEVO.Common.DatePicker
  Friend WithEvents datePickerBegin As OBVEVO.Common.DatePicker
  Friend WithEvents pnlBorder As System.Windows.Forms.Panel
  Friend WithEvents cbShowFirst50Rows As System.Windows.Forms.CheckBox
  Friend WithEvents mtbDateEnd As System.Windows.Forms.MaskedTextBox
  Friend WithEvents mtbDateBegin As System.Windows.Forms.MaskedTextBox
  Friend WithEvents pnlSelectAll As System.Windows.Forms.Panel
  Friend WithEvents radSettings As System.Windows.Forms.RadioButton
  Friend WithEvents radShowAll As System.Windows.Forms.RadioButton
  Friend WithEvents linkVisibleAccounts As LinkLabel
  Friend WithEvents pnlVisibleAccounts As System.Windows.Forms.Panel
End Class

End Namespace
