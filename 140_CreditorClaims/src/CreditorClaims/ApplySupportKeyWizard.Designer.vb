Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ApplySupportKeyWizard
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPage1 As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnDPFromClipboard As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblCongratulation As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlPage2 As System.Windows.Forms.Panel
    Friend WithEvents pnlPage3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtMaskedSupportKey As System.Windows.Forms.MaskedTextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblStepSubDesc = New System.Windows.Forms.Label()
        Me.lblStepDesc = New System.Windows.Forms.Label()
        Me.pbGrayTop = New System.Windows.Forms.PictureBox()
        Me.pbWhiteTop = New System.Windows.Forms.PictureBox()
        Me.pnlPage2 = New System.Windows.Forms.Panel()
        Me.txtMaskedSupportKey = New System.Windows.Forms.MaskedTextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnDPFromClipboard = New System.Windows.Forms.Button()
        Me.pnlPage1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox()
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pnlPage3 = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblCongratulation = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlTop.SuspendLayout()
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPage2.SuspendLayout()
        Me.pnlPage1.SuspendLayout()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.pnlPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTop.Controls.Add(Me.lblStepSubDesc)
        Me.pnlTop.Controls.Add(Me.lblStepDesc)
        Me.pnlTop.Controls.Add(Me.pbGrayTop)
        Me.pnlTop.Controls.Add(Me.pbWhiteTop)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(604, 60)
        Me.pnlTop.TabIndex = 4
        '
        'lblStepSubDesc
        '
        Me.lblStepSubDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepSubDesc.Location = New System.Drawing.Point(58, 28)
        Me.lblStepSubDesc.Name = "lblStepSubDesc"
        Me.lblStepSubDesc.Size = New System.Drawing.Size(518, 28)
        Me.lblStepSubDesc.TabIndex = 6
        Me.lblStepSubDesc.Text = "[Описание шага]"
        Me.lblStepSubDesc.UseMnemonic = False
        '
        'lblStepDesc
        '
        Me.lblStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStepDesc.Location = New System.Drawing.Point(29, 12)
        Me.lblStepDesc.Name = "lblStepDesc"
        Me.lblStepDesc.Size = New System.Drawing.Size(456, 16)
        Me.lblStepDesc.TabIndex = 5
        Me.lblStepDesc.Text = "[Описание шага]"
        Me.lblStepDesc.UseMnemonic = False
        '
        'pbGrayTop
        '
        Me.pbGrayTop.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbGrayTop.Location = New System.Drawing.Point(0, 58)
        Me.pbGrayTop.Name = "pbGrayTop"
        Me.pbGrayTop.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayTop.TabIndex = 3
        Me.pbGrayTop.TabStop = False
        '
        'pbWhiteTop
        '
        Me.pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbWhiteTop.Location = New System.Drawing.Point(0, 59)
        Me.pbWhiteTop.Name = "pbWhiteTop"
        Me.pbWhiteTop.Size = New System.Drawing.Size(604, 1)
        Me.pbWhiteTop.TabIndex = 2
        Me.pbWhiteTop.TabStop = False
        '
        'pnlPage2
        '
        Me.pnlPage2.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPage2.Controls.Add(Me.txtMaskedSupportKey)
        Me.pnlPage2.Controls.Add(Me.Label8)
        Me.pnlPage2.Controls.Add(Me.btnDPFromClipboard)
        Me.pnlPage2.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage2.Name = "pnlPage2"
        Me.pnlPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.pnlPage2.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage2.TabIndex = 5
        Me.pnlPage2.Visible = False
        '
        'txtMaskedSupportKey
        '
        Me.txtMaskedSupportKey.AsciiOnly = True
        Me.txtMaskedSupportKey.Location = New System.Drawing.Point(186, 77)
        Me.txtMaskedSupportKey.Mask = "000-000-0000"
        Me.txtMaskedSupportKey.Name = "txtMaskedSupportKey"
        Me.txtMaskedSupportKey.Size = New System.Drawing.Size(256, 21)
        Me.txtMaskedSupportKey.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(58, 200)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(537, 48)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Введите ключ, полученный Вами из Сервисного Центра (десять чисел)."
        '
        'btnDPFromClipboard
        '
        Me.btnDPFromClipboard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDPFromClipboard.Location = New System.Drawing.Point(185, 102)
        Me.btnDPFromClipboard.Name = "btnDPFromClipboard"
        Me.btnDPFromClipboard.Size = New System.Drawing.Size(259, 23)
        Me.btnDPFromClipboard.TabIndex = 7
        Me.btnDPFromClipboard.Text = "Копировать из буфера"
        '
        'pnlPage1
        '
        Me.pnlPage1.Controls.Add(Me.Label4)
        Me.pnlPage1.Controls.Add(Me.Label5)
        Me.pnlPage1.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage1.Name = "pnlPage1"
        Me.pnlPage1.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage1.TabIndex = 8
        Me.pnlPage1.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(56, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(528, 32)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "По всем вопросам защиты и авторизации обращайтесь в Сервисный Центр компании Пример Софт."
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(56, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(528, 72)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Сейчас будет произведено обновление регистрационного ключа программы."
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.DefaultExt = "txt"
        Me.OpenFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
        Me.OpenFileDialog.Title = "Выбрать файл для загрузки"
        '
        'btnNext
        '
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Location = New System.Drawing.Point(394, 16)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(91, 23)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "&Далее >"
        '
        'btnBack
        '
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBack.Location = New System.Drawing.Point(302, 16)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(92, 23)
        Me.btnBack.TabIndex = 2
        Me.btnBack.Text = "< &Назад"
        '
        'pbWhiteBottom
        '
        Me.pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbWhiteBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbWhiteBottom.Location = New System.Drawing.Point(0, 1)
        Me.pbWhiteBottom.Name = "pbWhiteBottom"
        Me.pbWhiteBottom.Size = New System.Drawing.Size(604, 1)
        Me.pbWhiteBottom.TabIndex = 1
        Me.pbWhiteBottom.TabStop = False
        '
        'pbGrayBottom
        '
        Me.pbGrayBottom.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbGrayBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbGrayBottom.Location = New System.Drawing.Point(0, 0)
        Me.pbGrayBottom.Name = "pbGrayBottom"
        Me.pbGrayBottom.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayBottom.TabIndex = 0
        Me.pbGrayBottom.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(499, 16)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Отмена"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnNext)
        Me.pnlBottom.Controls.Add(Me.btnBack)
        Me.pnlBottom.Controls.Add(Me.pbWhiteBottom)
        Me.pnlBottom.Controls.Add(Me.pbGrayBottom)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 313)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(604, 48)
        Me.pnlBottom.TabIndex = 0
        '
        'pnlPage3
        '
        Me.pnlPage3.Controls.Add(Me.TextBox1)
        Me.pnlPage3.Controls.Add(Me.Label1)
        Me.pnlPage3.Controls.Add(Me.Label10)
        Me.pnlPage3.Controls.Add(Me.lblCongratulation)
        Me.pnlPage3.Controls.Add(Me.Label2)
        Me.pnlPage3.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage3.Name = "pnlPage3"
        Me.pnlPage3.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage3.TabIndex = 9
        Me.pnlPage3.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(58, 112)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(528, 128)
        Me.TextBox1.TabIndex = 4
        Me.TextBox1.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(58, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(528, 56)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Label1"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(58, 80)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(143, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Желаем приятной работы!"
        '
        'lblCongratulation
        '
        Me.lblCongratulation.AutoSize = True
        Me.lblCongratulation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCongratulation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCongratulation.Location = New System.Drawing.Point(58, 16)
        Me.lblCongratulation.Name = "lblCongratulation"
        Me.lblCongratulation.Size = New System.Drawing.Size(93, 13)
        Me.lblCongratulation.TabIndex = 1
        Me.lblCongratulation.Text = "Поздравляем! "
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(58, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(528, 32)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Ключ регистрации успешно применен."
        '
        'ApplySupportKeyWizard
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(604, 361)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlPage2)
        Me.Controls.Add(Me.pnlPage3)
        Me.Controls.Add(Me.pnlPage1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormApplySupportKeyWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Применение ключа активации техподдержки"
        Me.pnlTop.ResumeLayout(False)
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPage2.ResumeLayout(False)
        Me.pnlPage2.PerformLayout()
        Me.pnlPage1.ResumeLayout(False)
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlPage3.ResumeLayout(False)
        Me.pnlPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
