Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClaimHistoryEditForm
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblSumRest As System.Windows.Forms.Label
    Friend WithEvents lblSumPaid As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents txtSumRest As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents chkCreateArch As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLineNext As System.Windows.Forms.Label
    Friend WithEvents txtNumberLineNext As System.Windows.Forms.TextBox
    Friend WithEvents gbChanges As System.Windows.Forms.GroupBox
    Friend WithEvents txtLinkToNext As System.Windows.Forms.TextBox
    Friend WithEvents lblLinkToNext As System.Windows.Forms.Label
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents txtPercent As System.Windows.Forms.TextBox
    Friend WithEvents lblPercentUnit As System.Windows.Forms.Label
    Friend WithEvents chkAddOutcomeOnClaimHistory As System.Windows.Forms.CheckBox
    Friend WithEvents mtbDateIn As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDatePaid As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtSumPaid As OBVEVO.Common.CurrencyTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lblSumRest = New System.Windows.Forms.Label()
        Me.lblSumPaid = New System.Windows.Forms.Label()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.txtSumRest = New OBVEVO.Common.CurrencyTextBox()
        Me.txtSumPaid = New OBVEVO.Common.CurrencyTextBox()
        Me.chkCreateArch = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNumberLine = New System.Windows.Forms.TextBox()
        Me.DatePicker2 = New OBVEVO.Common.DatePicker()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.lblNumberLineNext = New System.Windows.Forms.Label()
        Me.txtNumberLineNext = New System.Windows.Forms.TextBox()
        Me.gbChanges = New System.Windows.Forms.GroupBox()
        Me.txtLinkToNext = New System.Windows.Forms.TextBox()
        Me.lblLinkToNext = New System.Windows.Forms.Label()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.lblPercentUnit = New System.Windows.Forms.Label()
        Me.chkAddOutcomeOnClaimHistory = New System.Windows.Forms.CheckBox()
        Me.mtbDateIn = New System.Windows.Forms.MaskedTextBox()
        Me.mtbDatePaid = New System.Windows.Forms.MaskedTextBox()
        Me.gbChanges.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(332, 371)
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
        Me.btnOk.Location = New System.Drawing.Point(228, 371)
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
        Me.lblSumRest.Location = New System.Drawing.Point(12, 110)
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
        Me.lblSumPaid.Location = New System.Drawing.Point(12, 135)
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
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(193, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Дата внесения записи в реестр:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(107, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Дата погашения:"
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblComment.Location = New System.Drawing.Point(12, 185)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(180, 13)
        Me.lblComment.TabIndex = 17
        Me.lblComment.Text = "Реквизиты решения о погашении:"
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNote.Location = New System.Drawing.Point(8, 41)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(55, 13)
        Me.lblNote.TabIndex = 1
        Me.lblNote.Text = "Отметка:"
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(12, 201)
        Me.txtComment.MaxLength = 255
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(416, 21)
        Me.txtComment.TabIndex = 18
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(8, 57)
        Me.txtNote.MaxLength = 255
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(416, 21)
        Me.txtNote.TabIndex = 2
        '
        'txtSumRest
        '
        Me.txtSumRest.Location = New System.Drawing.Point(240, 106)
        Me.txtSumRest.Name = "txtSumRest"
        Me.txtSumRest.Size = New System.Drawing.Size(188, 21)
        Me.txtSumRest.TabIndex = 11
        Me.txtSumRest.Text = "0,00"
        Me.txtSumRest.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSumPaid
        '
        Me.txtSumPaid.Location = New System.Drawing.Point(240, 131)
        Me.txtSumPaid.MaxLength = 25
        Me.txtSumPaid.Name = "txtSumPaid"
        Me.txtSumPaid.Size = New System.Drawing.Size(188, 21)
        Me.txtSumPaid.TabIndex = 13
        Me.txtSumPaid.Text = "0,00"
        Me.txtSumPaid.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkCreateArch
        '
        Me.chkCreateArch.AutoSize = True
        Me.chkCreateArch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCreateArch.Location = New System.Drawing.Point(8, 20)
        Me.chkCreateArch.Name = "chkCreateArch"
        Me.chkCreateArch.Size = New System.Drawing.Size(195, 18)
        Me.chkCreateArch.TabIndex = 0
        Me.chkCreateArch.Text = "Сохранять запись об изменении"
        Me.chkCreateArch.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(137, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "№ п/п (номер записи):"
        '
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(240, 6)
        Me.txtNumberLine.MaxLength = 10
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.Size = New System.Drawing.Size(96, 21)
        Me.txtNumberLine.TabIndex = 1
        Me.txtNumberLine.WordWrap = False
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker2.Location = New System.Drawing.Point(340, 81)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 9
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker1.Location = New System.Drawing.Point(340, 57)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 6
        '
        'lblNumberLineNext
        '
        Me.lblNumberLineNext.AutoSize = True
        Me.lblNumberLineNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumberLineNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumberLineNext.Location = New System.Drawing.Point(12, 34)
        Me.lblNumberLineNext.Name = "lblNumberLineNext"
        Me.lblNumberLineNext.Size = New System.Drawing.Size(208, 13)
        Me.lblNumberLineNext.TabIndex = 2
        Me.lblNumberLineNext.Text = "№ п/п (номер измененной записи):"
        '
        'txtNumberLineNext
        '
        Me.txtNumberLineNext.Location = New System.Drawing.Point(240, 31)
        Me.txtNumberLineNext.MaxLength = 10
        Me.txtNumberLineNext.Name = "txtNumberLineNext"
        Me.txtNumberLineNext.Size = New System.Drawing.Size(96, 21)
        Me.txtNumberLineNext.TabIndex = 3
        Me.txtNumberLineNext.WordWrap = False
        '
        'gbChanges
        '
        Me.gbChanges.Controls.Add(Me.chkCreateArch)
        Me.gbChanges.Controls.Add(Me.lblNote)
        Me.gbChanges.Controls.Add(Me.txtNote)
        Me.gbChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbChanges.Location = New System.Drawing.Point(4, 277)
        Me.gbChanges.Name = "gbChanges"
        Me.gbChanges.Size = New System.Drawing.Size(430, 84)
        Me.gbChanges.TabIndex = 21
        Me.gbChanges.TabStop = False
        Me.gbChanges.Text = "Внесение изменений"
        '
        'txtLinkToNext
        '
        Me.txtLinkToNext.Location = New System.Drawing.Point(12, 248)
        Me.txtLinkToNext.MaxLength = 100
        Me.txtLinkToNext.Name = "txtLinkToNext"
        Me.txtLinkToNext.Size = New System.Drawing.Size(416, 21)
        Me.txtLinkToNext.TabIndex = 20
        '
        'lblLinkToNext
        '
        Me.lblLinkToNext.AutoSize = True
        Me.lblLinkToNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLinkToNext.Location = New System.Drawing.Point(12, 232)
        Me.lblLinkToNext.Name = "lblLinkToNext"
        Me.lblLinkToNext.Size = New System.Drawing.Size(405, 13)
        Me.lblLinkToNext.TabIndex = 19
        Me.lblLinkToNext.Text = "Ссылка на запись о следующем погашении (в случае частичного погашения):"
        '
        'lblPercent
        '
        Me.lblPercent.AutoSize = True
        Me.lblPercent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPercent.Location = New System.Drawing.Point(12, 160)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(228, 13)
        Me.lblPercent.TabIndex = 14
        Me.lblPercent.Text = "Отношение к сумме требований в очереди:"
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(240, 156)
        Me.txtPercent.MaxLength = 18
        Me.txtPercent.Name = "txtPercent"
        Me.txtPercent.Size = New System.Drawing.Size(96, 21)
        Me.txtPercent.TabIndex = 15
        Me.txtPercent.Text = "0,00"
        Me.txtPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPercentUnit
        '
        Me.lblPercentUnit.AutoSize = True
        Me.lblPercentUnit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPercentUnit.Location = New System.Drawing.Point(341, 160)
        Me.lblPercentUnit.Name = "lblPercentUnit"
        Me.lblPercentUnit.Size = New System.Drawing.Size(18, 13)
        Me.lblPercentUnit.TabIndex = 16
        Me.lblPercentUnit.Text = "%"
        '
        'chkAddOutcomeOnClaimHistory
        '
        Me.chkAddOutcomeOnClaimHistory.AutoSize = True
        Me.chkAddOutcomeOnClaimHistory.Checked = True
        Me.chkAddOutcomeOnClaimHistory.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddOutcomeOnClaimHistory.Location = New System.Drawing.Point(12, 371)
        Me.chkAddOutcomeOnClaimHistory.Name = "chkAddOutcomeOnClaimHistory"
        Me.chkAddOutcomeOnClaimHistory.Size = New System.Drawing.Size(115, 17)
        Me.chkAddOutcomeOnClaimHistory.TabIndex = 24
        Me.chkAddOutcomeOnClaimHistory.Text = "Добавить расход"
        Me.chkAddOutcomeOnClaimHistory.UseVisualStyleBackColor = True
        Me.chkAddOutcomeOnClaimHistory.Visible = False
        '
        'mtbDateIn
        '
        Me.mtbDateIn.Location = New System.Drawing.Point(240, 56)
        Me.mtbDateIn.Mask = "00/00/0000"
        Me.mtbDateIn.Name = "mtbDateIn"
        Me.mtbDateIn.Size = New System.Drawing.Size(96, 21)
        Me.mtbDateIn.TabIndex = 5
        Me.mtbDateIn.ValidatingType = GetType(System.DateTime)
        '
        'mtbDatePaid
        '
        Me.mtbDatePaid.Location = New System.Drawing.Point(240, 81)
        Me.mtbDatePaid.Mask = "00/00/0000"
        Me.mtbDatePaid.Name = "mtbDatePaid"
        Me.mtbDatePaid.Size = New System.Drawing.Size(96, 21)
        Me.mtbDatePaid.TabIndex = 8
        Me.mtbDatePaid.ValidatingType = GetType(System.DateTime)
        '
        'ClaimHistoryEditForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(438, 403)
        Me.Controls.Add(Me.mtbDatePaid)
        Me.Controls.Add(Me.mtbDateIn)
        Me.Controls.Add(Me.chkAddOutcomeOnClaimHistory)
        Me.Controls.Add(Me.lblSumPaid)
        Me.Controls.Add(Me.txtSumPaid)
        Me.Controls.Add(Me.lblPercentUnit)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.txtPercent)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.txtLinkToNext)
        Me.Controls.Add(Me.lblLinkToNext)
        Me.Controls.Add(Me.gbChanges)
        Me.Controls.Add(Me.lblNumberLineNext)
        Me.Controls.Add(Me.txtNumberLineNext)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNumberLine)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblSumRest)
        Me.Controls.Add(Me.txtSumRest)
        Me.Controls.Add(Me.DatePicker2)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblPercent)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreditorClaimHistoryProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Погашение"
        Me.gbChanges.ResumeLayout(False)
        Me.gbChanges.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
