Namespace CreditorClaims
Partial Class RepresentativeForm
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmbReprStatus As System.Windows.Forms.ComboBox
    Friend WithEvents txtDoverenost As System.Windows.Forms.TextBox
    Friend WithEvents lDoverenost As System.Windows.Forms.Label
    Friend WithEvents txtPassport As System.Windows.Forms.TextBox
    Friend WithEvents lPassport As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lAddress As System.Windows.Forms.Label
    Friend WithEvents lFIO As System.Windows.Forms.Label
    Friend WithEvents lReprStatus As System.Windows.Forms.Label
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents LinkReprEmpty As System.Windows.Forms.LinkLabel
    Friend WithEvents pvReprStatus As OBVEVO.Common.PointValidate

#Region "Windows Form Designer generated code"
    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form. 
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.txtDoverenost = New System.Windows.Forms.TextBox
        Me.lDoverenost = New System.Windows.Forms.Label
        Me.txtPassport = New System.Windows.Forms.TextBox
        Me.lPassport = New System.Windows.Forms.Label
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lAddress = New System.Windows.Forms.Label
        Me.lFIO = New System.Windows.Forms.Label
        Me.lReprStatus = New System.Windows.Forms.Label
        Me.cmbReprStatus = New System.Windows.Forms.ComboBox
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkReprEmpty = New System.Windows.Forms.LinkLabel
        Me.pvReprStatus = New OBVEVO.Common.PointValidate
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(488, 198)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(384, 198)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 8
        Me.btnOk.Text = "ОК"
        '
        'txtDoverenost
        '
        Me.txtDoverenost.Location = New System.Drawing.Point(8, 116)
        Me.txtDoverenost.MaxLength = 255
        Me.txtDoverenost.Name = "txtDoverenost"
        Me.txtDoverenost.Size = New System.Drawing.Size(576, 21)
        Me.txtDoverenost.TabIndex = 3
        Me.txtDoverenost.WordWrap = False
        '
        'lDoverenost
        '
        Me.lDoverenost.AutoSize = True
        Me.lDoverenost.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lDoverenost.Location = New System.Drawing.Point(8, 100)
        Me.lDoverenost.Name = "lDoverenost"
        Me.lDoverenost.Size = New System.Drawing.Size(293, 13)
        Me.lDoverenost.TabIndex = 37
        Me.lDoverenost.Text = "Реквизиты документа, подтверждающего полномочия:"
        '
        'txtPassport
        '
        Me.txtPassport.Location = New System.Drawing.Point(140, 32)
        Me.txtPassport.MaxLength = 255
        Me.txtPassport.Name = "txtPassport"
        Me.txtPassport.Size = New System.Drawing.Size(444, 21)
        Me.txtPassport.TabIndex = 1
        Me.txtPassport.WordWrap = False
        '
        'lPassport
        '
        Me.lPassport.AutoSize = True
        Me.lPassport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lPassport.Location = New System.Drawing.Point(8, 36)
        Me.lPassport.Name = "lPassport"
        Me.lPassport.Size = New System.Drawing.Size(115, 13)
        Me.lPassport.TabIndex = 33
        Me.lPassport.Text = "Паспортные данные:"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(140, 56)
        Me.txtAddress.MaxLength = 255
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(444, 21)
        Me.txtAddress.TabIndex = 2
        Me.txtAddress.WordWrap = False
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(140, 8)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(444, 21)
        Me.txtName.TabIndex = 0
        Me.txtName.WordWrap = False
        '
        'lAddress
        '
        Me.lAddress.AutoSize = True
        Me.lAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lAddress.Location = New System.Drawing.Point(8, 60)
        Me.lAddress.Name = "lAddress"
        Me.lAddress.Size = New System.Drawing.Size(42, 13)
        Me.lAddress.TabIndex = 35
        Me.lAddress.Text = "Адрес:"
        '
        'lFIO
        '
        Me.lFIO.AutoSize = True
        Me.lFIO.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lFIO.Location = New System.Drawing.Point(8, 12)
        Me.lFIO.Name = "lFIO"
        Me.lFIO.Size = New System.Drawing.Size(46, 13)
        Me.lFIO.TabIndex = 31
        Me.lFIO.Text = "Ф.И.О.:"
        '
        'lReprStatus
        '
        Me.lReprStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lReprStatus.Location = New System.Drawing.Point(8, 148)
        Me.lReprStatus.Name = "lReprStatus"
        Me.lReprStatus.Size = New System.Drawing.Size(100, 23)
        Me.lReprStatus.TabIndex = 39
        Me.lReprStatus.Text = "Статус участника:"
        '
        'cmbReprStatus
        '
        Me.cmbReprStatus.AllowDrop = True
        Me.cmbReprStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbReprStatus.Location = New System.Drawing.Point(140, 148)
        Me.cmbReprStatus.MaxLength = 50
        Me.cmbReprStatus.Name = "cmbReprStatus"
        Me.cmbReprStatus.Size = New System.Drawing.Size(246, 21)
        Me.cmbReprStatus.TabIndex = 4
        '
        'LinkReprEmpty
        '
        Me.LinkReprEmpty.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkReprEmpty.Location = New System.Drawing.Point(380, 80)
        Me.LinkReprEmpty.Name = "LinkReprEmpty"
        Me.LinkReprEmpty.Size = New System.Drawing.Size(204, 16)
        Me.LinkReprEmpty.TabIndex = 46
        Me.LinkReprEmpty.TabStop = True
        Me.LinkReprEmpty.Text = "Пометить как неизвестного участника"
        Me.LinkReprEmpty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pvReprStatus
        '
        Me.pvReprStatus.Location = New System.Drawing.Point(125, 151)
        Me.pvReprStatus.Name = "pvReprStatus"
        Me.pvReprStatus.Size = New System.Drawing.Size(11, 14)
        Me.pvReprStatus.TabIndex = 1
        Me.pvReprStatus.Visible = False
        '
        'Form_Representative
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(594, 230)
        Me.Controls.Add(Me.pvReprStatus)
        Me.Controls.Add(Me.LinkReprEmpty)
        Me.Controls.Add(Me.txtDoverenost)
        Me.Controls.Add(Me.lDoverenost)
        Me.Controls.Add(Me.txtPassport)
        Me.Controls.Add(Me.lPassport)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lAddress)
        Me.Controls.Add(Me.lFIO)
        Me.Controls.Add(Me.cmbReprStatus)
        Me.Controls.Add(Me.lReprStatus)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRepresentative"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства представителя"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region


End Class
End Namespace
