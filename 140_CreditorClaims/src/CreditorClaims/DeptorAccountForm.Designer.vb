Namespace CreditorClaims
Partial Class DeptorAccountForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lnkEditBank As System.Windows.Forms.LinkLabel
    Friend WithEvents linkBanks As OBVEVO.UIBase.UCObjectPicker = New OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents txtAccount As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents chIs_close As System.Windows.Forms.CheckBox
    Friend WithEvents txtClose_date As System.Windows.Forms.TextBox
    Friend WithEvents lblIs_close As System.Windows.Forms.Label
    Friend WithEvents lblClose_date As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LblAccountPurpose As System.Windows.Forms.Label
    Friend WithEvents rbtnPrimaryAccount As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMakingsAccount As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMortgageAccount As System.Windows.Forms.RadioButton
    Friend WithEvents cmbAccountType As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnNotPurposeAccount As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lnkEditBank = New System.Windows.Forms.LinkLabel()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblIs_close = New System.Windows.Forms.Label()
        Me.chIs_close = New System.Windows.Forms.CheckBox()
        Me.lblClose_date = New System.Windows.Forms.Label()
        Me.txtClose_date = New System.Windows.Forms.TextBox()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LblAccountPurpose = New System.Windows.Forms.Label()
        Me.rbtnPrimaryAccount = New System.Windows.Forms.RadioButton()
        Me.rbtnMakingsAccount = New System.Windows.Forms.RadioButton()
        Me.rbtnMortgageAccount = New System.Windows.Forms.RadioButton()
        Me.rbtnNotPurposeAccount = New System.Windows.Forms.RadioButton()
        Me.cmbAccountType = New System.Windows.Forms.ComboBox()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.linkBanks = New OBVEVO.UIBase.UCObjectPicker()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 277)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 36)
        Me.Panel1.TabIndex = 200
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(340, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(236, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 20
        Me.btnOk.Text = "ОК"
        '
        'lnkEditBank
        '
        Me.lnkEditBank.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkEditBank.Location = New System.Drawing.Point(351, 41)
        Me.lnkEditBank.Name = "lnkEditBank"
        Me.lnkEditBank.Size = New System.Drawing.Size(95, 24)
        Me.lnkEditBank.TabIndex = 2
        Me.lnkEditBank.TabStop = True
        Me.lnkEditBank.Text = "Редактировать…"
        '
        'txtAccount
        '
        Me.txtAccount.Location = New System.Drawing.Point(120, 44)
        Me.txtAccount.MaxLength = 20
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(160, 21)
        Me.txtAccount.TabIndex = 4
        Me.txtAccount.WordWrap = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Номер счёта: "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(12, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Банк:"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'lblIs_close
        '
        Me.lblIs_close.Location = New System.Drawing.Point(270, 103)
        Me.lblIs_close.Name = "lblIs_close"
        Me.lblIs_close.Size = New System.Drawing.Size(88, 16)
        Me.lblIs_close.TabIndex = 201
        Me.lblIs_close.Text = "Счёт закрыт:"
        '
        'chIs_close
        '
        Me.chIs_close.Location = New System.Drawing.Point(344, 99)
        Me.chIs_close.Name = "chIs_close"
        Me.chIs_close.Size = New System.Drawing.Size(16, 24)
        Me.chIs_close.TabIndex = 202
        '
        'lblClose_date
        '
        Me.lblClose_date.Location = New System.Drawing.Point(8, 103)
        Me.lblClose_date.Name = "lblClose_date"
        Me.lblClose_date.Size = New System.Drawing.Size(100, 12)
        Me.lblClose_date.TabIndex = 203
        Me.lblClose_date.Text = "Дата закрытия:"
        '
        'txtClose_date
        '
        Me.txtClose_date.Location = New System.Drawing.Point(120, 99)
        Me.txtClose_date.MaxLength = 50
        Me.txtClose_date.Name = "txtClose_date"
        Me.txtClose_date.Size = New System.Drawing.Size(112, 21)
        Me.txtClose_date.TabIndex = 204
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(10, 242)
        Me.txtNote.MaxLength = 255
        Me.txtNote.Multiline = True
        Me.txtNote.Name = "txtNote"
        Me.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNote.Size = New System.Drawing.Size(428, 31)
        Me.txtNote.TabIndex = 206
        Me.txtNote.WordWrap = False
        '
        'lblNote
        '
        Me.lblNote.Location = New System.Drawing.Point(7, 222)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(76, 17)
        Me.lblNote.TabIndex = 207
        Me.lblNote.Text = "Примечания:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 12)
        Me.Label2.TabIndex = 208
        Me.Label2.Text = "Вид счёта:"
        '
        'LblAccountPurpose
        '
        Me.LblAccountPurpose.AutoSize = True
        Me.LblAccountPurpose.Location = New System.Drawing.Point(8, 129)
        Me.LblAccountPurpose.Name = "LblAccountPurpose"
        Me.LblAccountPurpose.Size = New System.Drawing.Size(99, 13)
        Me.LblAccountPurpose.TabIndex = 210
        Me.LblAccountPurpose.Text = "Назначение счёта"
        '
        'rbtnPrimaryAccount
        '
        Me.rbtnPrimaryAccount.AutoSize = True
        Me.rbtnPrimaryAccount.Checked = True
        Me.rbtnPrimaryAccount.Location = New System.Drawing.Point(120, 127)
        Me.rbtnPrimaryAccount.Name = "rbtnPrimaryAccount"
        Me.rbtnPrimaryAccount.Size = New System.Drawing.Size(74, 17)
        Me.rbtnPrimaryAccount.TabIndex = 211
        Me.rbtnPrimaryAccount.TabStop = True
        Me.rbtnPrimaryAccount.Text = "Основной"
        Me.rbtnPrimaryAccount.UseVisualStyleBackColor = True
        '
        'rbtnMakingsAccount
        '
        Me.rbtnMakingsAccount.AutoSize = True
        Me.rbtnMakingsAccount.Location = New System.Drawing.Point(120, 150)
        Me.rbtnMakingsAccount.Name = "rbtnMakingsAccount"
        Me.rbtnMakingsAccount.Size = New System.Drawing.Size(68, 17)
        Me.rbtnMakingsAccount.TabIndex = 212
        Me.rbtnMakingsAccount.TabStop = True
        Me.rbtnMakingsAccount.Text = "Задатки"
        Me.rbtnMakingsAccount.UseVisualStyleBackColor = True
        '
        'rbtnMortgageAccount
        '
        Me.rbtnMortgageAccount.AutoSize = True
        Me.rbtnMortgageAccount.Location = New System.Drawing.Point(120, 174)
        Me.rbtnMortgageAccount.Name = "rbtnMortgageAccount"
        Me.rbtnMortgageAccount.Size = New System.Drawing.Size(80, 17)
        Me.rbtnMortgageAccount.TabIndex = 213
        Me.rbtnMortgageAccount.TabStop = True
        Me.rbtnMortgageAccount.Text = "Залоговый"
        Me.rbtnMortgageAccount.UseVisualStyleBackColor = True
        '
        'rbtnNotPurposeAccount
        '
        Me.rbtnNotPurposeAccount.AutoSize = True
        Me.rbtnNotPurposeAccount.Location = New System.Drawing.Point(120, 197)
        Me.rbtnNotPurposeAccount.Name = "rbtnNotPurposeAccount"
        Me.rbtnNotPurposeAccount.Size = New System.Drawing.Size(104, 17)
        Me.rbtnNotPurposeAccount.TabIndex = 214
        Me.rbtnNotPurposeAccount.TabStop = True
        Me.rbtnNotPurposeAccount.Text = "Без назначения"
        Me.rbtnNotPurposeAccount.UseVisualStyleBackColor = True
        '
        'cmbAccountType
        '
        Me.cmbAccountType.FormattingEnabled = True
        Me.cmbAccountType.Items.AddRange(New Object() {"", "Расчетный", "Специальный"})
        Me.cmbAccountType.Location = New System.Drawing.Point(120, 72)
        Me.cmbAccountType.MaxLength = 50
        Me.cmbAccountType.Name = "cmbAccountType"
        Me.cmbAccountType.Size = New System.Drawing.Size(160, 21)
        Me.cmbAccountType.TabIndex = 215
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker1.Location = New System.Drawing.Point(236, 101)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 205
        '
        'linkBanks
        '
        Me.linkBanks.BackColor = System.Drawing.Color.Transparent
        Me.linkBanks.Location = New System.Drawing.Point(120, 16)
        Me.linkBanks.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBanks.Name = "linkBanks"
        Me.linkBanks.Size = New System.Drawing.Size(320, 21)
        Me.linkBanks.TabIndex = 1
        '
        'FormDeptorAccount
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(448, 317)
        Me.Controls.Add(Me.cmbAccountType)
        Me.Controls.Add(Me.rbtnNotPurposeAccount)
        Me.Controls.Add(Me.rbtnMortgageAccount)
        Me.Controls.Add(Me.rbtnMakingsAccount)
        Me.Controls.Add(Me.rbtnPrimaryAccount)
        Me.Controls.Add(Me.LblAccountPurpose)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.txtNote)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.txtClose_date)
        Me.Controls.Add(Me.lblClose_date)
        Me.Controls.Add(Me.chIs_close)
        Me.Controls.Add(Me.lblIs_close)
        Me.Controls.Add(Me.lnkEditBank)
        Me.Controls.Add(Me.linkBanks)
        Me.Controls.Add(Me.txtAccount)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeptorAccount"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.Text = "Свойства банковского счёта"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
