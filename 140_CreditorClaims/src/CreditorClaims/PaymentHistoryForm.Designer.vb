Namespace CreditorClaims
Partial Class PaymentHistoryForm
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

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblSumRest As System.Windows.Forms.Label
    Friend WithEvents lblSumPaid As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblDatePaid As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents mtbDatePaid As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtSumRest As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents chkAddOutcome As System.Windows.Forms.CheckBox
    Friend WithEvents txtSumPaid As OBVEVO.Common.CurrencyTextBox

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lblSumRest = New System.Windows.Forms.Label()
        Me.lblSumPaid = New System.Windows.Forms.Label()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDatePaid = New System.Windows.Forms.Label()
        Me.mtbDatePaid = New System.Windows.Forms.MaskedTextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtSumRest = New OBVEVO.Common.CurrencyTextBox()
        Me.txtSumPaid = New OBVEVO.Common.CurrencyTextBox()
        Me.DatePicker2 = New OBVEVO.Common.DatePicker()
        Me.chkAddOutcome = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(332, 133)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 23
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(228, 133)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 22
        Me.btnOk.Text = "ОК"
        '
        'lblSumRest
        '
        Me.lblSumRest.AutoSize = True
        Me.lblSumRest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSumRest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSumRest.Location = New System.Drawing.Point(12, 35)
        Me.lblSumRest.Name = "lblSumRest"
        Me.lblSumRest.Size = New System.Drawing.Size(218, 13)
        Me.lblSumRest.TabIndex = 10
        Me.lblSumRest.Text = "Размер непогашенного требования:"
        '
        'lblSumPaid
        '
        Me.lblSumPaid.AutoSize = True
        Me.lblSumPaid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSumPaid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSumPaid.Location = New System.Drawing.Point(12, 60)
        Me.lblSumPaid.Name = "lblSumPaid"
        Me.lblSumPaid.Size = New System.Drawing.Size(113, 13)
        Me.lblSumPaid.TabIndex = 12
        Me.lblSumPaid.Text = "Сумма погашения:"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'lblDatePaid
        '
        Me.lblDatePaid.AutoSize = True
        Me.lblDatePaid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDatePaid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDatePaid.Location = New System.Drawing.Point(12, 9)
        Me.lblDatePaid.Name = "lblDatePaid"
        Me.lblDatePaid.Size = New System.Drawing.Size(107, 13)
        Me.lblDatePaid.TabIndex = 7
        Me.lblDatePaid.Text = "Дата погашения:"
        '
        'mtbDatePaid
        '
        Me.mtbDatePaid.Location = New System.Drawing.Point(240, 6)
        Me.mtbDatePaid.Mask = "00/00/0000"
        Me.mtbDatePaid.Name = "mtbDatePaid"
        Me.mtbDatePaid.Size = New System.Drawing.Size(96, 21)
        Me.mtbDatePaid.TabIndex = 8
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblComment.Location = New System.Drawing.Point(12, 86)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(180, 13)
        Me.lblComment.TabIndex = 17
        Me.lblComment.Text = "Реквизиты решения о погашении:"
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(12, 102)
        Me.txtComment.MaxLength = 255
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(416, 21)
        Me.txtComment.TabIndex = 18
        '
        'txtSumRest
        '
        Me.txtSumRest.Location = New System.Drawing.Point(240, 31)
        Me.txtSumRest.Name = "txtSumRest"
        Me.txtSumRest.ReadOnly = True
        Me.txtSumRest.Size = New System.Drawing.Size(188, 21)
        Me.txtSumRest.TabIndex = 11
        Me.txtSumRest.Text = "0,00"
        Me.txtSumRest.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSumPaid
        '
        Me.txtSumPaid.Location = New System.Drawing.Point(240, 56)
        Me.txtSumPaid.MaxLength = 25
        Me.txtSumPaid.Name = "txtSumPaid"
        Me.txtSumPaid.Size = New System.Drawing.Size(188, 21)
        Me.txtSumPaid.TabIndex = 13
        Me.txtSumPaid.Text = "0,00"
        Me.txtSumPaid.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker2.Location = New System.Drawing.Point(340, 6)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 9
        '
        'chkAddOutcome
        '
        Me.chkAddOutcome.AutoSize = True
        Me.chkAddOutcome.Checked = True
        Me.chkAddOutcome.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddOutcome.Location = New System.Drawing.Point(15, 133)
        Me.chkAddOutcome.Name = "chkAddOutcome"
        Me.chkAddOutcome.Size = New System.Drawing.Size(115, 17)
        Me.chkAddOutcome.TabIndex = 24
        Me.chkAddOutcome.Text = "Добавить расход"
        Me.chkAddOutcome.UseVisualStyleBackColor = True
        Me.chkAddOutcome.Visible = False
        '
        'FormCreditorClaimCurHistoryProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(438, 168)
        Me.Controls.Add(Me.chkAddOutcome)
        Me.Controls.Add(Me.lblSumPaid)
        Me.Controls.Add(Me.txtSumPaid)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.lblDatePaid)
        Me.Controls.Add(Me.mtbDatePaid)
        Me.Controls.Add(Me.lblSumRest)
        Me.Controls.Add(Me.txtSumRest)
        Me.Controls.Add(Me.DatePicker2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreditorClaimCurHistoryProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Погашение"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
