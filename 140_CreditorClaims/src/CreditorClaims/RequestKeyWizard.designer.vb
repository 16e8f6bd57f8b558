Imports OBVEVO.Common
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Partial Class RequestKeyWizard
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

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
    Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPage2 As System.Windows.Forms.Panel
    Friend WithEvents pnlPage3 As System.Windows.Forms.Panel
    Friend WithEvents pnlPage4 As System.Windows.Forms.Panel
    Friend WithEvents pnlPage1 As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblImportTable As System.Windows.Forms.Label
    Friend WithEvents lblTables As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelWishes As System.Windows.Forms.Label
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblCongratulation As System.Windows.Forms.Label
    Friend WithEvents txtMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents btnCPToFile As System.Windows.Forms.Button
    Friend WithEvents btnCPToClipboard As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelKeyInfo As System.Windows.Forms.Label
    Friend WithEvents lnkEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents txtCustomerPackage As System.Windows.Forms.RichTextBox
    Friend WithEvents LabelStepZero As System.Windows.Forms.Label
    Friend WithEvents txtElrolorManagerNum As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lnkOpenElrolor As System.Windows.Forms.LinkLabel
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents rtbLoginPassInfo As System.Windows.Forms.RichTextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RequestKeyWizard))
        Me.pnlPage2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMiddleName = New System.Windows.Forms.TextBox()
        Me.txtFirstName = New System.Windows.Forms.TextBox()
        Me.txtLastName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblImportTable = New System.Windows.Forms.Label()
        Me.lblTables = New System.Windows.Forms.Label()
        Me.txtElrolorManagerNum = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lnkOpenElrolor = New System.Windows.Forms.LinkLabel()
        Me.LabelKeyInfo = New System.Windows.Forms.Label()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblStepSubDesc = New System.Windows.Forms.Label()
        Me.lblStepDesc = New System.Windows.Forms.Label()
        Me.pbGrayTop = New System.Windows.Forms.PictureBox()
        Me.pbWhiteTop = New System.Windows.Forms.PictureBox()
        Me.lblCongratulation = New System.Windows.Forms.Label()
        Me.pnlPage3 = New System.Windows.Forms.Panel()
        Me.txtCustomerPackage = New System.Windows.Forms.RichTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lnkEmail = New System.Windows.Forms.LinkLabel()
        Me.btnCPToClipboard = New System.Windows.Forms.Button()
        Me.btnCPToFile = New System.Windows.Forms.Button()
        Me.pnlPage4 = New System.Windows.Forms.Panel()
        Me.LabelWishes = New System.Windows.Forms.Label()
        Me.rtbLoginPassInfo = New System.Windows.Forms.RichTextBox()
        Me.pnlPage1 = New System.Windows.Forms.Panel()
        Me.LabelStepZero = New System.Windows.Forms.Label()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox()
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlPage2.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPage3.SuspendLayout()
        Me.pnlPage4.SuspendLayout()
        Me.pnlPage1.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlPage2
        '
        Me.pnlPage2.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPage2.Controls.Add(Me.Label2)
        Me.pnlPage2.Controls.Add(Me.Label3)
        Me.pnlPage2.Controls.Add(Me.txtMiddleName)
        Me.pnlPage2.Controls.Add(Me.txtFirstName)
        Me.pnlPage2.Controls.Add(Me.txtLastName)
        Me.pnlPage2.Controls.Add(Me.Label1)
        Me.pnlPage2.Controls.Add(Me.lblImportTable)
        Me.pnlPage2.Controls.Add(Me.lblTables)
        Me.pnlPage2.Controls.Add(Me.txtElrolorManagerNum)
        Me.pnlPage2.Controls.Add(Me.Label4)
        Me.pnlPage2.Controls.Add(Me.lnkOpenElrolor)
        Me.pnlPage2.Enabled = False
        Me.pnlPage2.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage2.Name = "pnlPage2"
        Me.pnlPage2.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage2.TabIndex = 3
        Me.pnlPage2.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(69, 146)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(496, 32)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Пожалуйста, указывайте фамилию, имя и отчество с заглавной буквы, строчными, например: Иванов Иван Иванович."
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(69, 186)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(496, 40)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Указанные фамилия, имя, отчество и номер в Росреестре будут «жестко прошиты» в программе и будут недоступны к изменениям. Внимательно заполняйте данные поля."
        '
        'txtMiddleName
        '
        Me.txtMiddleName.Location = New System.Drawing.Point(168, 76)
        Me.txtMiddleName.MaxLength = 50
        Me.txtMiddleName.Name = "txtMiddleName"
        Me.txtMiddleName.Size = New System.Drawing.Size(304, 21)
        Me.txtMiddleName.TabIndex = 22
        '
        'txtFirstName
        '
        Me.txtFirstName.Location = New System.Drawing.Point(168, 52)
        Me.txtFirstName.MaxLength = 50
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(304, 21)
        Me.txtFirstName.TabIndex = 21
        '
        'txtLastName
        '
        Me.txtLastName.Location = New System.Drawing.Point(168, 28)
        Me.txtLastName.MaxLength = 50
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(304, 21)
        Me.txtLastName.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(72, 79)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Отчество:"
        '
        'lblImportTable
        '
        Me.lblImportTable.AutoSize = True
        Me.lblImportTable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblImportTable.Location = New System.Drawing.Point(72, 29)
        Me.lblImportTable.Name = "lblImportTable"
        Me.lblImportTable.Size = New System.Drawing.Size(55, 13)
        Me.lblImportTable.TabIndex = 0
        Me.lblImportTable.Text = "Фамилия:"
        '
        'lblTables
        '
        Me.lblTables.AutoSize = True
        Me.lblTables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTables.Location = New System.Drawing.Point(72, 53)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(30, 13)
        Me.lblTables.TabIndex = 1
        Me.lblTables.Text = "Имя:"
        '
        'txtElrolorManagerNum
        '
        Me.txtElrolorManagerNum.Location = New System.Drawing.Point(168, 112)
        Me.txtElrolorManagerNum.MaxLength = 50
        Me.txtElrolorManagerNum.Name = "txtElrolorManagerNum"
        Me.txtElrolorManagerNum.Size = New System.Drawing.Size(135, 21)
        Me.txtElrolorManagerNum.TabIndex = 27
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(72, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Рег. № в Росреестре:"
        '
        'lnkOpenElrolor
        '
        Me.lnkOpenElrolor.AutoSize = True
        Me.lnkOpenElrolor.Location = New System.Drawing.Point(313, 115)
        Me.lnkOpenElrolor.Name = "lnkOpenElrolor"
        Me.lnkOpenElrolor.Size = New System.Drawing.Size(159, 13)
        Me.lnkOpenElrolor.TabIndex = 9
        Me.lnkOpenElrolor.TabStop = True
        Me.lnkOpenElrolor.Text = "Открыть реестр АУ на ЕФРСБ"
        '
        'LabelKeyInfo
        '
        Me.LabelKeyInfo.Location = New System.Drawing.Point(58, 40)
        Me.LabelKeyInfo.Name = "LabelKeyInfo"
        Me.LabelKeyInfo.Size = New System.Drawing.Size(528, 32)
        Me.LabelKeyInfo.TabIndex = 0
        Me.LabelKeyInfo.Text = "Ключ регистрации успешно применен."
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
        'pnlPage3
        '
        Me.pnlPage3.Controls.Add(Me.txtCustomerPackage)
        Me.pnlPage3.Controls.Add(Me.Label7)
        Me.pnlPage3.Controls.Add(Me.lnkEmail)
        Me.pnlPage3.Controls.Add(Me.btnCPToClipboard)
        Me.pnlPage3.Controls.Add(Me.btnCPToFile)
        Me.pnlPage3.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage3.Name = "pnlPage3"
        Me.pnlPage3.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage3.TabIndex = 7
        '
        'txtCustomerPackage
        '
        Me.txtCustomerPackage.BackColor = System.Drawing.SystemColors.Control
        Me.txtCustomerPackage.Location = New System.Drawing.Point(56, 8)
        Me.txtCustomerPackage.Name = "txtCustomerPackage"
        Me.txtCustomerPackage.ReadOnly = True
        Me.txtCustomerPackage.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtCustomerPackage.Size = New System.Drawing.Size(536, 160)
        Me.txtCustomerPackage.TabIndex = 0
        Me.txtCustomerPackage.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(58, 203)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(526, 46)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Данный код является цифровой подписью вашего компьютера. Сохраните его на диске или скопируйте в буфер и пошлите его в Сервисный Центр на адрес электронной почты:"
        '
        'lnkEmail
        '
        Me.lnkEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkEmail.Location = New System.Drawing.Point(104, 231)
        Me.lnkEmail.Name = "lnkEmail"
        Me.lnkEmail.Size = New System.Drawing.Size(112, 16)
        Me.lnkEmail.TabIndex = 6
        Me.lnkEmail.TabStop = True
        Me.lnkEmail.Text = Settings.Instance.SupportEmail
        '
        'btnCPToClipboard
        '
        Me.btnCPToClipboard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCPToClipboard.Location = New System.Drawing.Point(328, 175)
        Me.btnCPToClipboard.Name = "btnCPToClipboard"
        Me.btnCPToClipboard.Size = New System.Drawing.Size(262, 23)
        Me.btnCPToClipboard.TabIndex = 4
        Me.btnCPToClipboard.Text = "Скопировать в буфер"
        Me.btnCPToClipboard.Visible = False
        '
        'btnCPToFile
        '
        Me.btnCPToFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCPToFile.Location = New System.Drawing.Point(58, 175)
        Me.btnCPToFile.Name = "btnCPToFile"
        Me.btnCPToFile.Size = New System.Drawing.Size(264, 23)
        Me.btnCPToFile.TabIndex = 1
        Me.btnCPToFile.Text = "Сохранить в файл…"
        '
        'pnlPage4
        '
        Me.pnlPage4.Controls.Add(Me.LabelKeyInfo)
        Me.pnlPage4.Controls.Add(Me.LabelWishes)
        Me.pnlPage4.Controls.Add(Me.lblCongratulation)
        Me.pnlPage4.Controls.Add(Me.rtbLoginPassInfo)
        Me.pnlPage4.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage4.Name = "pnlPage4"
        Me.pnlPage4.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage4.TabIndex = 7
        '
        'LabelWishes
        '
        Me.LabelWishes.AutoSize = True
        Me.LabelWishes.Location = New System.Drawing.Point(58, 80)
        Me.LabelWishes.Name = "LabelWishes"
        Me.LabelWishes.Size = New System.Drawing.Size(143, 13)
        Me.LabelWishes.TabIndex = 2
        Me.LabelWishes.Text = "Желаем приятной работы!"
        '
        'rtbLoginPassInfo
        '
        Me.rtbLoginPassInfo.Location = New System.Drawing.Point(58, 112)
        Me.rtbLoginPassInfo.Name = "rtbLoginPassInfo"
        Me.rtbLoginPassInfo.ReadOnly = True
        Me.rtbLoginPassInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbLoginPassInfo.Size = New System.Drawing.Size(528, 128)
        Me.rtbLoginPassInfo.TabIndex = 4
        Me.rtbLoginPassInfo.Text = ""
        Me.rtbLoginPassInfo.Visible = False
        '
        'pnlPage1
        '
        Me.pnlPage1.Controls.Add(Me.LabelStepZero)
        Me.pnlPage1.Location = New System.Drawing.Point(-1, 59)
        Me.pnlPage1.Name = "pnlPage1"
        Me.pnlPage1.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage1.TabIndex = 8
        Me.pnlPage1.Visible = False
        '
        'LabelStepZero
        '
        Me.LabelStepZero.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelStepZero.Location = New System.Drawing.Point(56, 24)
        Me.LabelStepZero.Name = "LabelStepZero"
        Me.LabelStepZero.Size = New System.Drawing.Size(528, 94)
        Me.LabelStepZero.TabIndex = 8
        Me.LabelStepZero.Text = resources.GetString("LabelStepZero.Text")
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
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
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
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "txt"
        Me.SaveFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
        Me.SaveFileDialog.RestoreDirectory = True
        Me.SaveFileDialog.Title = "Сохранить в файле"
        '
        'RequestKeyWizard
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(604, 361)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlPage1)
        Me.Controls.Add(Me.pnlPage2)
        Me.Controls.Add(Me.pnlPage3)
        Me.Controls.Add(Me.pnlPage4)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRequestKeyWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Регистрация программы"
        Me.pnlPage2.ResumeLayout(False)
        Me.pnlPage2.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPage3.ResumeLayout(False)
        Me.pnlPage4.ResumeLayout(False)
        Me.pnlPage4.PerformLayout()
        Me.pnlPage1.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
