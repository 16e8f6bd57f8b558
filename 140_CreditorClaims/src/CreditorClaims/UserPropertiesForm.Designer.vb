Namespace CreditorClaims
Partial Class UserPropertiesForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlAccessLevel As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbtAdmin As System.Windows.Forms.RadioButton
    Friend WithEvents rbtUser As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents txtPassword2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form. 
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnlAccessLevel = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.rbtAdmin = New System.Windows.Forms.RadioButton
        Me.rbtUser = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlPassword = New System.Windows.Forms.Panel
        Me.txtPassword2 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnChangePassword = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlAccessLevel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAccessLevel
        '
        Me.pnlAccessLevel.Controls.Add(Me.Label6)
        Me.pnlAccessLevel.Controls.Add(Me.Label5)
        Me.pnlAccessLevel.Controls.Add(Me.rbtAdmin)
        Me.pnlAccessLevel.Controls.Add(Me.rbtUser)
        Me.pnlAccessLevel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pnlAccessLevel.Location = New System.Drawing.Point(8, 104)
        Me.pnlAccessLevel.Name = "pnlAccessLevel"
        Me.pnlAccessLevel.Size = New System.Drawing.Size(304, 136)
        Me.pnlAccessLevel.TabIndex = 3
        Me.pnlAccessLevel.TabStop = False
        Me.pnlAccessLevel.Text = "Уровень доступа"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(24, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(264, 32)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Пользователям запрещено делать функциональные и системные изменения"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(24, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(264, 28)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Администратор имеет полные права на все функциональные возможности"
        '
        'rbtAdmin
        '
        Me.rbtAdmin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtAdmin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbtAdmin.Location = New System.Drawing.Point(8, 24)
        Me.rbtAdmin.Name = "rbtAdmin"
        Me.rbtAdmin.Size = New System.Drawing.Size(184, 20)
        Me.rbtAdmin.TabIndex = 1
        Me.rbtAdmin.Text = "Администратор"
        Me.rbtAdmin.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'rbtUser
        '
        Me.rbtUser.Checked = True
        Me.rbtUser.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbtUser.Location = New System.Drawing.Point(8, 72)
        Me.rbtUser.Name = "rbtUser"
        Me.rbtUser.Size = New System.Drawing.Size(184, 20)
        Me.rbtUser.TabIndex = 3
        Me.rbtUser.TabStop = True
        Me.rbtUser.Text = "Пользователь"
        Me.rbtUser.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Пользователь:"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(112, 6)
        Me.txtLogin.MaxLength = 15
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(192, 21)
        Me.txtLogin.TabIndex = 1
        Me.txtLogin.Text = ""
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.DockPadding.All = 4
        Me.Panel1.Location = New System.Drawing.Point(0, 243)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(317, 40)
        Me.Panel1.TabIndex = 10
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(128, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(224, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отменить"
        '
        'pnlPassword
        '
        Me.pnlPassword.Controls.Add(Me.txtPassword2)
        Me.pnlPassword.Controls.Add(Me.Label3)
        Me.pnlPassword.Controls.Add(Me.txtPassword)
        Me.pnlPassword.Controls.Add(Me.Label2)
        Me.pnlPassword.Location = New System.Drawing.Point(4, 34)
        Me.pnlPassword.Name = "pnlPassword"
        Me.pnlPassword.Size = New System.Drawing.Size(308, 60)
        Me.pnlPassword.TabIndex = 2
        '
        'txtPassword2
        '
        Me.txtPassword2.Location = New System.Drawing.Point(108, 32)
        Me.txtPassword2.MaxLength = 32
        Me.txtPassword2.Name = "txtPassword2"
        Me.txtPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword2.Size = New System.Drawing.Size(192, 21)
        Me.txtPassword2.TabIndex = 3
        Me.txtPassword2.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(8, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Подтвердите:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(108, 8)
        Me.txtPassword.MaxLength = 32
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(192, 21)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(8, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Новый пароль:"
        '
        'btnChangePassword
        '
        Me.btnChangePassword.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChangePassword.Location = New System.Drawing.Point(112, 42)
        Me.btnChangePassword.Name = "btnChangePassword"
        Me.btnChangePassword.Size = New System.Drawing.Size(192, 24)
        Me.btnChangePassword.TabIndex = 3
        Me.btnChangePassword.Text = "Изменить пароль"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'FormUserProps
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(317, 283)
        Me.Controls.Add(Me.pnlAccessLevel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLogin)
        Me.Controls.Add(Me.btnChangePassword)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlPassword)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormUserProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства пользователя"
        Me.pnlAccessLevel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.pnlPassword.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents btnChangePassword As System.Windows.Forms.Button
End Class
End Namespace
