Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AuthorizationForm
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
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

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
    Me.buttonOk = New System.Windows.Forms.Button()
    Me.buttonCancel = New System.Windows.Forms.Button()
    Me.labelTittle1 = New System.Windows.Forms.Label()
    Me.textBoxContract = New System.Windows.Forms.TextBox()
    Me.checkBoxContract = New System.Windows.Forms.CheckBox()
    Me.textBoxPassword = New System.Windows.Forms.TextBox()
    Me.textBoxLogin = New System.Windows.Forms.TextBox()
    Me.labelLogin = New System.Windows.Forms.Label()
    Me.LabelContract = New System.Windows.Forms.Label()
    Me.labelPassword = New System.Windows.Forms.Label()
    Me.pictureBoxLoad = New System.Windows.Forms.PictureBox()
    Me.labelLoad = New System.Windows.Forms.Label()
    Me.linkLabelDordador = New System.Windows.Forms.LinkLabel()
    Me.checkBoxEnableProxy = New System.Windows.Forms.CheckBox()
    Me.labelProxyServer = New System.Windows.Forms.Label()
    Me.labelProxyLogin = New System.Windows.Forms.Label()
    Me.labelProxyPort = New System.Windows.Forms.Label()
    Me.labelProxyPasssword = New System.Windows.Forms.Label()
    Me.textBoxProxyServer = New System.Windows.Forms.TextBox()
    Me.textBoxProxyLogin = New System.Windows.Forms.TextBox()
    Me.textBoxProxyPort = New System.Windows.Forms.TextBox()
    Me.textBoxProxyPassword = New System.Windows.Forms.TextBox()
    Me.linkRecover = New System.Windows.Forms.LinkLabel()
    CType(Me.pictureBoxLoad, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'tipValidation
    '
    Me.tipValidation.AutoPopDelay = 5000
    Me.tipValidation.InitialDelay = 500
    Me.tipValidation.ReshowDelay = 500
    '
    'buttonOk
    '
    Me.buttonOk.Location = New System.Drawing.Point(84, 265)
    Me.buttonOk.Name = "buttonOk"
    Me.buttonOk.Size = New System.Drawing.Size(75, 23)
    Me.buttonOk.TabIndex = 4
    Me.buttonOk.Text = "OK"
    Me.buttonOk.UseVisualStyleBackColor = True
    '
    'buttonCancel
    '
    Me.buttonCancel.Location = New System.Drawing.Point(165, 265)
    Me.buttonCancel.Name = "buttonCancel"
    Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
    Me.buttonCancel.TabIndex = 5
    Me.buttonCancel.Text = "Отмена"
    Me.buttonCancel.UseVisualStyleBackColor = True
    '
    'labelTittle1
    '
    Me.labelTittle1.AutoSize = True
    Me.labelTittle1.Location = New System.Drawing.Point(15, 9)
    Me.labelTittle1.Name = "labelTittle1"
    Me.labelTittle1.Size = New System.Drawing.Size(182, 13)
    Me.labelTittle1.TabIndex = 6
    Me.labelTittle1.Text = "Введите данные для авторизации "
    '
    'textBoxContract
    '
    Me.textBoxContract.Location = New System.Drawing.Point(77, 123)
    Me.textBoxContract.MaxLength = 50
    Me.textBoxContract.Name = "textBoxContract"
    Me.textBoxContract.ReadOnly = True
    Me.textBoxContract.Size = New System.Drawing.Size(100, 20)
    Me.textBoxContract.TabIndex = 3
    '
    'checkBoxContract
    '
    Me.checkBoxContract.AutoSize = True
    Me.checkBoxContract.Checked = True
    Me.checkBoxContract.CheckState = System.Windows.Forms.CheckState.Checked
    Me.checkBoxContract.Location = New System.Drawing.Point(20, 100)
    Me.checkBoxContract.Name = "checkBoxContract"
    Me.checkBoxContract.Size = New System.Drawing.Size(221, 17)
    Me.checkBoxContract.TabIndex = 2
    Me.checkBoxContract.Text = "Номер договора совпадает с логином"
    Me.checkBoxContract.UseVisualStyleBackColor = True
    '
    'textBoxPassword
    '
    Me.textBoxPassword.Location = New System.Drawing.Point(77, 74)
    Me.textBoxPassword.MaxLength = 50
    Me.textBoxPassword.Name = "textBoxPassword"
    Me.textBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.textBoxPassword.Size = New System.Drawing.Size(100, 20)
    Me.textBoxPassword.TabIndex = 1
    '
    'textBoxLogin
    '
    Me.textBoxLogin.Location = New System.Drawing.Point(77, 48)
    Me.textBoxLogin.MaxLength = 50
    Me.textBoxLogin.Name = "textBoxLogin"
    Me.textBoxLogin.Size = New System.Drawing.Size(100, 20)
    Me.textBoxLogin.TabIndex = 0
    '
    'labelLogin
    '
    Me.labelLogin.AutoSize = True
    Me.labelLogin.Location = New System.Drawing.Point(17, 51)
    Me.labelLogin.Name = "labelLogin"
    Me.labelLogin.Size = New System.Drawing.Size(41, 13)
    Me.labelLogin.TabIndex = 7
    Me.labelLogin.Text = "Логин:"
    '
    'LabelContract
    '
    Me.LabelContract.AutoSize = True
    Me.LabelContract.Location = New System.Drawing.Point(17, 126)
    Me.LabelContract.Name = "LabelContract"
    Me.LabelContract.Size = New System.Drawing.Size(54, 13)
    Me.LabelContract.TabIndex = 8
    Me.LabelContract.Text = "Договор:"
    '
    'labelPassword
    '
    Me.labelPassword.AutoSize = True
    Me.labelPassword.Location = New System.Drawing.Point(17, 77)
    Me.labelPassword.Name = "labelPassword"
    Me.labelPassword.Size = New System.Drawing.Size(48, 13)
    Me.labelPassword.TabIndex = 9
    Me.labelPassword.Text = "Пароль:"
    '
    'pictureBoxLoad
    '
    Me.pictureBoxLoad.Location = New System.Drawing.Point(21, 161)
    Me.pictureBoxLoad.Name = "pictureBoxLoad"
    Me.pictureBoxLoad.Size = New System.Drawing.Size(10, 10)
    Me.pictureBoxLoad.TabIndex = 12
    Me.pictureBoxLoad.TabStop = False
    '
    'labelLoad
    '
    Me.labelLoad.AutoSize = True
    Me.labelLoad.Location = New System.Drawing.Point(31, 161)
    Me.labelLoad.Name = "labelLoad"
    Me.labelLoad.Size = New System.Drawing.Size(154, 13)
    Me.labelLoad.TabIndex = 13
    Me.labelLoad.Text = "Ожидайте ответа от сервера"
    '
    'linkLabelDordador
    '
    Me.linkLabelDordador.AutoSize = True
    Me.linkLabelDordador.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.linkLabelDordador.LinkArea = New System.Windows.Forms.LinkArea(28, 14)
    Me.linkLabelDordador.Location = New System.Drawing.Point(15, 22)
    Me.linkLabelDordador.Margin = New System.Windows.Forms.Padding(0)
    Me.linkLabelDordador.Name = "linkLabelDordador"
    Me.linkLabelDordador.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.linkLabelDordador.Size = New System.Drawing.Size(196, 17)
    Me.linkLabelDordador.TabIndex = 14
    Me.linkLabelDordador.TabStop = True
    Me.linkLabelDordador.Text = "к личному кабинету на сайте portal.example"
    Me.linkLabelDordador.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.linkLabelDordador.UseCompatibleTextRendering = True
    '
    'checkBoxEnableProxy
    '
    Me.checkBoxEnableProxy.AutoSize = True
    Me.checkBoxEnableProxy.Location = New System.Drawing.Point(20, 180)
    Me.checkBoxEnableProxy.Name = "checkBoxEnableProxy"
    Me.checkBoxEnableProxy.Size = New System.Drawing.Size(165, 17)
    Me.checkBoxEnableProxy.TabIndex = 15
    Me.checkBoxEnableProxy.Text = "Настройка прокси-сервера"
    Me.checkBoxEnableProxy.UseVisualStyleBackColor = True
    '
    'labelProxyServer
    '
    Me.labelProxyServer.AutoSize = True
    Me.labelProxyServer.Location = New System.Drawing.Point(16, 206)
    Me.labelProxyServer.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
    Me.labelProxyServer.Name = "labelProxyServer"
    Me.labelProxyServer.Size = New System.Drawing.Size(38, 13)
    Me.labelProxyServer.TabIndex = 16
    Me.labelProxyServer.Text = "Адрес"
    Me.labelProxyServer.Visible = False
    '
    'labelProxyLogin
    '
    Me.labelProxyLogin.AutoSize = True
    Me.labelProxyLogin.Location = New System.Drawing.Point(17, 232)
    Me.labelProxyLogin.Name = "labelProxyLogin"
    Me.labelProxyLogin.Size = New System.Drawing.Size(38, 13)
    Me.labelProxyLogin.TabIndex = 17
    Me.labelProxyLogin.Text = "Логин"
    Me.labelProxyLogin.Visible = False
    '
    'labelProxyPort
    '
    Me.labelProxyPort.AutoSize = True
    Me.labelProxyPort.Location = New System.Drawing.Point(135, 206)
    Me.labelProxyPort.Name = "labelProxyPort"
    Me.labelProxyPort.Size = New System.Drawing.Size(32, 13)
    Me.labelProxyPort.TabIndex = 18
    Me.labelProxyPort.Text = "Порт"
    Me.labelProxyPort.Visible = False
    '
    'labelProxyPasssword
    '
    Me.labelProxyPasssword.AutoSize = True
    Me.labelProxyPasssword.Location = New System.Drawing.Point(122, 232)
    Me.labelProxyPasssword.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
    Me.labelProxyPasssword.Name = "labelProxyPasssword"
    Me.labelProxyPasssword.Size = New System.Drawing.Size(45, 13)
    Me.labelProxyPasssword.TabIndex = 19
    Me.labelProxyPasssword.Text = "Пароль"
    Me.labelProxyPasssword.Visible = False
    '
    'textBoxProxyServer
    '
    Me.textBoxProxyServer.Location = New System.Drawing.Point(52, 203)
    Me.textBoxProxyServer.MaxLength = 512
    Me.textBoxProxyServer.Name = "textBoxProxyServer"
    Me.textBoxProxyServer.Size = New System.Drawing.Size(66, 20)
    Me.textBoxProxyServer.TabIndex = 20
    Me.textBoxProxyServer.Visible = False
    '
    'textBoxProxyLogin
    '
    Me.textBoxProxyLogin.Location = New System.Drawing.Point(52, 229)
    Me.textBoxProxyLogin.MaxLength = 50
    Me.textBoxProxyLogin.Name = "textBoxProxyLogin"
    Me.textBoxProxyLogin.Size = New System.Drawing.Size(66, 20)
    Me.textBoxProxyLogin.TabIndex = 21
    Me.textBoxProxyLogin.Visible = False
    '
    'textBoxProxyPort
    '
    Me.textBoxProxyPort.Location = New System.Drawing.Point(165, 203)
    Me.textBoxProxyPort.MaxLength = 6
    Me.textBoxProxyPort.Name = "textBoxProxyPort"
    Me.textBoxProxyPort.Size = New System.Drawing.Size(60, 20)
    Me.textBoxProxyPort.TabIndex = 22
    Me.textBoxProxyPort.Visible = False
    '
    'textBoxProxyPassword
    '
    Me.textBoxProxyPassword.Location = New System.Drawing.Point(165, 229)
    Me.textBoxProxyPassword.MaxLength = 50
    Me.textBoxProxyPassword.Name = "textBoxProxyPassword"
    Me.textBoxProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.textBoxProxyPassword.Size = New System.Drawing.Size(60, 20)
    Me.textBoxProxyPassword.TabIndex = 23
    Me.textBoxProxyPassword.Visible = False
    '
    'linkRecover
    '
    Me.linkRecover.AutoSize = True
    Me.linkRecover.Location = New System.Drawing.Point(75, 146)
    Me.linkRecover.Name = "linkRecover"
    Me.linkRecover.Size = New System.Drawing.Size(103, 13)
    Me.linkRecover.TabIndex = 24
    Me.linkRecover.TabStop = True
    Me.linkRecover.Text = "Напомнить пароль"
    '
    'AuthorizationForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(252, 298)
    Me.Controls.Add(Me.linkRecover)
    Me.Controls.Add(Me.textBoxProxyPassword)
    Me.Controls.Add(Me.textBoxProxyPort)
    Me.Controls.Add(Me.textBoxProxyLogin)
    Me.Controls.Add(Me.textBoxProxyServer)
    Me.Controls.Add(Me.labelProxyPasssword)
    Me.Controls.Add(Me.labelProxyPort)
    Me.Controls.Add(Me.labelProxyLogin)
    Me.Controls.Add(Me.labelProxyServer)
    Me.Controls.Add(Me.checkBoxEnableProxy)
    Me.Controls.Add(Me.linkLabelDordador)
    Me.Controls.Add(Me.labelLoad)
    Me.Controls.Add(Me.pictureBoxLoad)
    Me.Controls.Add(Me.labelPassword)
    Me.Controls.Add(Me.LabelContract)
    Me.Controls.Add(Me.labelLogin)
    Me.Controls.Add(Me.labelTittle1)
    Me.Controls.Add(Me.buttonCancel)
    Me.Controls.Add(Me.buttonOk)
    Me.Controls.Add(Me.textBoxLogin)
    Me.Controls.Add(Me.textBoxPassword)
    Me.Controls.Add(Me.checkBoxContract)
    Me.Controls.Add(Me.textBoxContract)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MaximumSize = New System.Drawing.Size(268, 337)
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(268, 269)
    Me.Name = "FormDataDordadorRu"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Данные для авторизации"
    CType(Me.pictureBoxLoad, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents buttonOk As System.Windows.Forms.Button
  Friend WithEvents buttonCancel As System.Windows.Forms.Button
  Friend WithEvents labelTittle1 As System.Windows.Forms.Label
  Friend WithEvents textBoxContract As System.Windows.Forms.TextBox
  Friend WithEvents checkBoxContract As System.Windows.Forms.CheckBox
  Friend WithEvents textBoxPassword As System.Windows.Forms.TextBox
  Friend WithEvents textBoxLogin As System.Windows.Forms.TextBox
  Friend WithEvents labelLogin As System.Windows.Forms.Label
  Friend WithEvents LabelContract As System.Windows.Forms.Label
  Friend WithEvents labelPassword As System.Windows.Forms.Label
  Friend WithEvents pictureBoxLoad As System.Windows.Forms.PictureBox
  Friend WithEvents labelLoad As System.Windows.Forms.Label
  Friend WithEvents linkLabelDordador As System.Windows.Forms.LinkLabel
  Friend WithEvents checkBoxEnableProxy As System.Windows.Forms.CheckBox
  Friend WithEvents labelProxyServer As System.Windows.Forms.Label
  Friend WithEvents labelProxyLogin As System.Windows.Forms.Label
  Friend WithEvents labelProxyPort As System.Windows.Forms.Label
  Friend WithEvents labelProxyPasssword As System.Windows.Forms.Label
  Friend WithEvents textBoxProxyServer As System.Windows.Forms.TextBox
  Friend WithEvents textBoxProxyLogin As System.Windows.Forms.TextBox
  Friend WithEvents textBoxProxyPort As System.Windows.Forms.TextBox
  Friend WithEvents textBoxProxyPassword As System.Windows.Forms.TextBox
  Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
  Friend WithEvents linkRecover As System.Windows.Forms.LinkLabel
End Class
End Namespace
