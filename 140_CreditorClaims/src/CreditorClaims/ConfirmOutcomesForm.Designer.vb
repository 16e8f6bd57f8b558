Imports OBVEVO.Common
Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfirmOutcomesForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtDocType = New System.Windows.Forms.TextBox()
        Me.lblDocType = New System.Windows.Forms.Label()
        Me.txtDocNumber = New System.Windows.Forms.TextBox()
        Me.lblDocNum = New System.Windows.Forms.Label()
        Me.txtTransactionDate = New System.Windows.Forms.TextBox()
        Me.lblTransactionDate = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.btnConfirmOutcomes = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtDocType
        '
        Me.txtDocType.Location = New System.Drawing.Point(68, 12)
        Me.txtDocType.MaxLength = 50
        Me.txtDocType.Name = "txtDocType"
        Me.txtDocType.Size = New System.Drawing.Size(371, 20)
        Me.txtDocType.TabIndex = 1
        Me.txtDocType.WordWrap = False
        '
        'lblDocType
        '
        Me.lblDocType.AutoSize = True
        Me.lblDocType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDocType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDocType.Location = New System.Drawing.Point(12, 15)
        Me.lblDocType.Name = "lblDocType"
        Me.lblDocType.Size = New System.Drawing.Size(57, 13)
        Me.lblDocType.TabIndex = 28
        Me.lblDocType.Text = "Документ"
        '
        'txtDocNumber
        '
        Me.txtDocNumber.Location = New System.Drawing.Point(68, 38)
        Me.txtDocNumber.MaxLength = 50
        Me.txtDocNumber.Name = "txtDocNumber"
        Me.txtDocNumber.Size = New System.Drawing.Size(213, 20)
        Me.txtDocNumber.TabIndex = 2
        Me.txtDocNumber.WordWrap = False
        '
        'lblDocNum
        '
        Me.lblDocNum.AutoSize = True
        Me.lblDocNum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDocNum.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDocNum.Location = New System.Drawing.Point(39, 41)
        Me.lblDocNum.Name = "lblDocNum"
        Me.lblDocNum.Size = New System.Drawing.Size(20, 13)
        Me.lblDocNum.TabIndex = 27
        Me.lblDocNum.Text = "№"
        '
        'txtTransactionDate
        '
        Me.txtTransactionDate.Location = New System.Drawing.Point(323, 38)
        Me.txtTransactionDate.MaxLength = 50
        Me.txtTransactionDate.Name = "txtTransactionDate"
        Me.txtTransactionDate.Size = New System.Drawing.Size(96, 20)
        Me.txtTransactionDate.TabIndex = 3
        Me.txtTransactionDate.WordWrap = False
        '
        'lblTransactionDate
        '
        Me.lblTransactionDate.AutoSize = True
        Me.lblTransactionDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTransactionDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTransactionDate.Location = New System.Drawing.Point(298, 41)
        Me.lblTransactionDate.Name = "lblTransactionDate"
        Me.lblTransactionDate.Size = New System.Drawing.Size(19, 13)
        Me.lblTransactionDate.TabIndex = 22
        Me.lblTransactionDate.Text = "от"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.btnConfirmOutcomes)
        Me.pnlMain.Controls.Add(Me.btnCancel)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMain.Location = New System.Drawing.Point(0, 81)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(452, 32)
        Me.pnlMain.TabIndex = 10
        '
        'btnConfirmOutcomes
        '
        Me.btnConfirmOutcomes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfirmOutcomes.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(63, Byte), Integer))
        Me.btnConfirmOutcomes.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnConfirmOutcomes.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.btnConfirmOutcomes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConfirmOutcomes.ForeColor = System.Drawing.SystemColors.Control
        Me.btnConfirmOutcomes.Location = New System.Drawing.Point(183, 5)
        Me.btnConfirmOutcomes.Name = "btnConfirmOutcomes"
        Me.btnConfirmOutcomes.Size = New System.Drawing.Size(155, 24)
        Me.btnConfirmOutcomes.TabIndex = 1
        Me.btnConfirmOutcomes.Text = "Подтвердить расходы"
        Me.btnConfirmOutcomes.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(344, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.DatePicker1.Location = New System.Drawing.Point(423, 40)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 4
        '
        'FormConfirmOutcomes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 113)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.txtDocType)
        Me.Controls.Add(Me.lblDocType)
        Me.Controls.Add(Me.txtDocNumber)
        Me.Controls.Add(Me.lblDocNum)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.txtTransactionDate)
        Me.Controls.Add(Me.lblTransactionDate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConfirmOutcomes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Подтверждение расходов одним документом"
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDocType As System.Windows.Forms.TextBox
    Friend WithEvents lblDocType As System.Windows.Forms.Label
    Friend WithEvents txtDocNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblDocNum As System.Windows.Forms.Label
    Friend WithEvents DatePicker1 As DatePicker
    Friend WithEvents txtTransactionDate As System.Windows.Forms.TextBox
    Friend WithEvents lblTransactionDate As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConfirmOutcomes As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
End Class
End Namespace
