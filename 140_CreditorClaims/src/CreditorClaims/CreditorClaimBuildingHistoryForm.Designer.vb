Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreditorClaimBuildingHistoryForm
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form. 
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtDateIn = New System.Windows.Forms.MaskedTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDatePaid = New System.Windows.Forms.MaskedTextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.chkCreateArch = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNumberLine = New System.Windows.Forms.TextBox()
        Me.DatePicker2 = New OBVEVO.Common.DatePicker()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.lblNumberLineNext = New System.Windows.Forms.Label()
        Me.txtNumberLineNext = New System.Windows.Forms.TextBox()
        Me.gbChanges = New System.Windows.Forms.GroupBox()
        Me.gbChanges.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(332, 245)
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
        Me.btnOk.Location = New System.Drawing.Point(228, 245)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 22
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'txtDateIn
        '
        Me.txtDateIn.Location = New System.Drawing.Point(240, 56)
        Me.txtDateIn.Mask = "00/00/0000"
        Me.txtDateIn.Name = "txtDateIn"
        Me.txtDateIn.Size = New System.Drawing.Size(96, 21)
        Me.txtDateIn.TabIndex = 5
        Me.txtDateIn.ValidatingType = GetType(Date)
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
        'txtDatePaid
        '
        Me.txtDatePaid.Location = New System.Drawing.Point(240, 81)
        Me.txtDatePaid.Mask = "00/00/0000"
        Me.txtDatePaid.Name = "txtDatePaid"
        Me.txtDatePaid.Size = New System.Drawing.Size(96, 21)
        Me.txtDatePaid.TabIndex = 8
        Me.txtDatePaid.ValidatingType = GetType(Date)
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblComment.Location = New System.Drawing.Point(12, 109)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(262, 13)
        Me.lblComment.TabIndex = 17
        Me.lblComment.Text = "Информация о погашении требования кредитора:"
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNote.Location = New System.Drawing.Point(8, 41)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(153, 13)
        Me.lblNote.TabIndex = 1
        Me.lblNote.Text = "Основание и дата внесения:"
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(12, 125)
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
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.DatePicker2.Location = New System.Drawing.Point(340, 81)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 9
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.Short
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
        Me.gbChanges.Location = New System.Drawing.Point(4, 151)
        Me.gbChanges.Name = "gbChanges"
        Me.gbChanges.Size = New System.Drawing.Size(430, 84)
        Me.gbChanges.TabIndex = 21
        Me.gbChanges.TabStop = False
        Me.gbChanges.Text = "Внесение изменений"
        '
        'FormCreditorClaimBuildingHistoryProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(438, 277)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.gbChanges)
        Me.Controls.Add(Me.lblNumberLineNext)
        Me.Controls.Add(Me.txtNumberLineNext)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNumberLine)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDatePaid)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDateIn)
        Me.Controls.Add(Me.DatePicker2)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreditorClaimBuildingHistoryProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Погашение - застройщики."
        Me.gbChanges.ResumeLayout(False)
        Me.gbChanges.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents txtDateIn As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtDatePaid As System.Windows.Forms.MaskedTextBox
    Friend WithEvents chkCreateArch As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLineNext As System.Windows.Forms.Label
    Friend WithEvents txtNumberLineNext As System.Windows.Forms.TextBox
    Friend WithEvents gbChanges As System.Windows.Forms.GroupBox
End Class
End Namespace
