Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ProxySettingsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.buttonOk = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.pictureBoxLoad = New System.Windows.Forms.PictureBox()
        Me.labelLoad = New System.Windows.Forms.Label()
        Me.labelProxyServer = New System.Windows.Forms.Label()
        Me.labelProxyLogin = New System.Windows.Forms.Label()
        Me.labelProxyPort = New System.Windows.Forms.Label()
        Me.labelProxyPasssword = New System.Windows.Forms.Label()
        Me.textBoxProxyServer = New System.Windows.Forms.TextBox()
        Me.textBoxProxyLogin = New System.Windows.Forms.TextBox()
        Me.textBoxProxyPort = New System.Windows.Forms.TextBox()
        Me.textBoxProxyPassword = New System.Windows.Forms.TextBox()
        Me.rbManualProxy = New System.Windows.Forms.RadioButton()
        Me.rbNoProxy = New System.Windows.Forms.RadioButton()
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
        Me.buttonOk.Location = New System.Drawing.Point(167, 167)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(75, 23)
        Me.buttonOk.TabIndex = 24
        Me.buttonOk.Text = "OK"
        Me.buttonOk.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(248, 167)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 25
        Me.buttonCancel.Text = "Отмена"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'pictureBoxLoad
        '
        Me.pictureBoxLoad.Location = New System.Drawing.Point(14, 132)
        Me.pictureBoxLoad.Name = "pictureBoxLoad"
        Me.pictureBoxLoad.Size = New System.Drawing.Size(10, 10)
        Me.pictureBoxLoad.TabIndex = 12
        Me.pictureBoxLoad.TabStop = False
        '
        'labelLoad
        '
        Me.labelLoad.AutoSize = True
        Me.labelLoad.Location = New System.Drawing.Point(24, 132)
        Me.labelLoad.Name = "labelLoad"
        Me.labelLoad.Size = New System.Drawing.Size(154, 13)
        Me.labelLoad.TabIndex = 13
        Me.labelLoad.Text = "Ожидайте ответа от сервера"
        '
        'labelProxyServer
        '
        Me.labelProxyServer.AutoSize = True
        Me.labelProxyServer.Location = New System.Drawing.Point(36, 68)
        Me.labelProxyServer.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.labelProxyServer.Name = "labelProxyServer"
        Me.labelProxyServer.Size = New System.Drawing.Size(38, 13)
        Me.labelProxyServer.TabIndex = 16
        Me.labelProxyServer.Text = "Адрес"
        '
        'labelProxyLogin
        '
        Me.labelProxyLogin.AutoSize = True
        Me.labelProxyLogin.Location = New System.Drawing.Point(37, 94)
        Me.labelProxyLogin.Name = "labelProxyLogin"
        Me.labelProxyLogin.Size = New System.Drawing.Size(38, 13)
        Me.labelProxyLogin.TabIndex = 17
        Me.labelProxyLogin.Text = "Логин"
        '
        'labelProxyPort
        '
        Me.labelProxyPort.AutoSize = True
        Me.labelProxyPort.Location = New System.Drawing.Point(214, 68)
        Me.labelProxyPort.Name = "labelProxyPort"
        Me.labelProxyPort.Size = New System.Drawing.Size(32, 13)
        Me.labelProxyPort.TabIndex = 18
        Me.labelProxyPort.Text = "Порт"
        '
        'labelProxyPasssword
        '
        Me.labelProxyPasssword.AutoSize = True
        Me.labelProxyPasssword.Location = New System.Drawing.Point(201, 94)
        Me.labelProxyPasssword.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.labelProxyPasssword.Name = "labelProxyPasssword"
        Me.labelProxyPasssword.Size = New System.Drawing.Size(45, 13)
        Me.labelProxyPasssword.TabIndex = 19
        Me.labelProxyPasssword.Text = "Пароль"
        '
        'textBoxProxyServer
        '
        Me.textBoxProxyServer.Location = New System.Drawing.Point(72, 65)
        Me.textBoxProxyServer.MaxLength = 512
        Me.textBoxProxyServer.Name = "textBoxProxyServer"
        Me.textBoxProxyServer.Size = New System.Drawing.Size(120, 20)
        Me.textBoxProxyServer.TabIndex = 20
        '
        'textBoxProxyLogin
        '
        Me.textBoxProxyLogin.Location = New System.Drawing.Point(72, 91)
        Me.textBoxProxyLogin.MaxLength = 50
        Me.textBoxProxyLogin.Name = "textBoxProxyLogin"
        Me.textBoxProxyLogin.Size = New System.Drawing.Size(120, 20)
        Me.textBoxProxyLogin.TabIndex = 22
        '
        'textBoxProxyPort
        '
        Me.textBoxProxyPort.Location = New System.Drawing.Point(244, 65)
        Me.textBoxProxyPort.MaxLength = 6
        Me.textBoxProxyPort.Name = "textBoxProxyPort"
        Me.textBoxProxyPort.Size = New System.Drawing.Size(80, 20)
        Me.textBoxProxyPort.TabIndex = 21
        '
        'textBoxProxyPassword
        '
        Me.textBoxProxyPassword.Location = New System.Drawing.Point(244, 91)
        Me.textBoxProxyPassword.MaxLength = 50
        Me.textBoxProxyPassword.Name = "textBoxProxyPassword"
        Me.textBoxProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textBoxProxyPassword.Size = New System.Drawing.Size(80, 20)
        Me.textBoxProxyPassword.TabIndex = 23
        '
        'rbManualProxy
        '
        Me.rbManualProxy.AutoSize = True
        Me.rbManualProxy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManualProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbManualProxy.Location = New System.Drawing.Point(14, 36)
        Me.rbManualProxy.Name = "rbManualProxy"
        Me.rbManualProxy.Size = New System.Drawing.Size(206, 18)
        Me.rbManualProxy.TabIndex = 19
        Me.rbManualProxy.TabStop = True
        Me.rbManualProxy.Text = "Ручная настройка прокси-сервера"
        Me.rbManualProxy.UseVisualStyleBackColor = True
        '
        'rbNoProxy
        '
        Me.rbNoProxy.AutoSize = True
        Me.rbNoProxy.Checked = True
        Me.rbNoProxy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbNoProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbNoProxy.Location = New System.Drawing.Point(14, 12)
        Me.rbNoProxy.Name = "rbNoProxy"
        Me.rbNoProxy.Size = New System.Drawing.Size(86, 18)
        Me.rbNoProxy.TabIndex = 18
        Me.rbNoProxy.TabStop = True
        Me.rbNoProxy.Text = "Без прокси"
        Me.rbNoProxy.UseVisualStyleBackColor = True
        '
        'FormProxySettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(339, 201)
        Me.Controls.Add(Me.rbManualProxy)
        Me.Controls.Add(Me.rbNoProxy)
        Me.Controls.Add(Me.textBoxProxyPassword)
        Me.Controls.Add(Me.textBoxProxyPort)
        Me.Controls.Add(Me.textBoxProxyLogin)
        Me.Controls.Add(Me.textBoxProxyServer)
        Me.Controls.Add(Me.labelProxyPasssword)
        Me.Controls.Add(Me.labelProxyPort)
        Me.Controls.Add(Me.labelProxyLogin)
        Me.Controls.Add(Me.labelProxyServer)
        Me.Controls.Add(Me.labelLoad)
        Me.Controls.Add(Me.pictureBoxLoad)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProxySettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройка соединения"
        CType(Me.pictureBoxLoad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents buttonOk As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents pictureBoxLoad As System.Windows.Forms.PictureBox
    Friend WithEvents labelLoad As System.Windows.Forms.Label
    Friend WithEvents labelProxyServer As System.Windows.Forms.Label
    Friend WithEvents labelProxyLogin As System.Windows.Forms.Label
    Friend WithEvents labelProxyPort As System.Windows.Forms.Label
    Friend WithEvents labelProxyPasssword As System.Windows.Forms.Label
    Friend WithEvents textBoxProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents textBoxProxyLogin As System.Windows.Forms.TextBox
    Friend WithEvents textBoxProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents textBoxProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents rbManualProxy As System.Windows.Forms.RadioButton
    Friend WithEvents rbNoProxy As System.Windows.Forms.RadioButton
End Class
End Namespace
