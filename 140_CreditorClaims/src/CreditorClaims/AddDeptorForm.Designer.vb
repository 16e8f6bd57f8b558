Option Strict On

Namespace CreditorClaims
    Partial Class AddDeptorForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        Friend WithEvents pnlTop As System.Windows.Forms.Panel
        Friend WithEvents lblStepDesc As System.Windows.Forms.Label
        Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
        Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
        Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
        Friend WithEvents pnlPage1 As System.Windows.Forms.Panel
        Friend WithEvents btnNext As System.Windows.Forms.Button
        Friend WithEvents btnBack As System.Windows.Forms.Button
        Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
        Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents pnlBottom As System.Windows.Forms.Panel
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents pnlPage2 As System.Windows.Forms.Panel
        Friend WithEvents pnlPage3 As System.Windows.Forms.Panel
        Friend WithEvents lblLicenseInfo As System.Windows.Forms.Label
        Friend WithEvents txtFullName As System.Windows.Forms.TextBox
        Friend WithEvents txtName As System.Windows.Forms.TextBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents lblName As System.Windows.Forms.Label
        Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
        Friend WithEvents lblDeptorInfo As System.Windows.Forms.Label
        Friend WithEvents txtINN As System.Windows.Forms.TextBox
        Friend WithEvents lblMName As System.Windows.Forms.Label
        Friend WithEvents txtINNCopy As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents txtFullNameCopy As System.Windows.Forms.TextBox
        Friend WithEvents txtNameCopy As System.Windows.Forms.TextBox
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents Label5 As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.pnlTop = New System.Windows.Forms.Panel
            Me.lblStepSubDesc = New System.Windows.Forms.Label
            Me.lblStepDesc = New System.Windows.Forms.Label
            Me.pbGrayTop = New System.Windows.Forms.PictureBox
            Me.pbWhiteTop = New System.Windows.Forms.PictureBox
            Me.pnlPage2 = New System.Windows.Forms.Panel
            Me.txtINN = New System.Windows.Forms.TextBox
            Me.lblMName = New System.Windows.Forms.Label
            Me.txtFullName = New System.Windows.Forms.TextBox
            Me.txtName = New System.Windows.Forms.TextBox
            Me.Label2 = New System.Windows.Forms.Label
            Me.lblName = New System.Windows.Forms.Label
            Me.pnlPage1 = New System.Windows.Forms.Panel
            Me.Label4 = New System.Windows.Forms.Label
            Me.lblLicenseInfo = New System.Windows.Forms.Label
            Me.pnlPage3 = New System.Windows.Forms.Panel
            Me.lblDeptorInfo = New System.Windows.Forms.Label
            Me.btnNext = New System.Windows.Forms.Button
            Me.btnBack = New System.Windows.Forms.Button
            Me.pbWhiteBottom = New System.Windows.Forms.PictureBox
            Me.pbGrayBottom = New System.Windows.Forms.PictureBox
            Me.btnCancel = New System.Windows.Forms.Button
            Me.pnlBottom = New System.Windows.Forms.Panel
            Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
            Me.txtINNCopy = New System.Windows.Forms.TextBox
            Me.Label1 = New System.Windows.Forms.Label
            Me.txtFullNameCopy = New System.Windows.Forms.TextBox
            Me.txtNameCopy = New System.Windows.Forms.TextBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.Label5 = New System.Windows.Forms.Label
            Me.pnlTop.SuspendLayout()
            Me.pnlPage2.SuspendLayout()
            Me.pnlPage1.SuspendLayout()
            Me.pnlPage3.SuspendLayout()
            Me.pnlBottom.SuspendLayout()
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
            Me.pnlPage2.Controls.Add(Me.txtINN)
            Me.pnlPage2.Controls.Add(Me.lblMName)
            Me.pnlPage2.Controls.Add(Me.txtFullName)
            Me.pnlPage2.Controls.Add(Me.txtName)
            Me.pnlPage2.Controls.Add(Me.Label2)
            Me.pnlPage2.Controls.Add(Me.lblName)
            Me.pnlPage2.DockPadding.All = 4
            Me.pnlPage2.Location = New System.Drawing.Point(0, 60)
            Me.pnlPage2.Name = "pnlPage2"
            Me.pnlPage2.Size = New System.Drawing.Size(605, 253)
            Me.pnlPage2.TabIndex = 5
            Me.pnlPage2.Visible = False
            '
            'txtINN
            '
            Me.txtINN.Location = New System.Drawing.Point(60, 140)
            Me.txtINN.MaxLength = 12
            Me.txtINN.Name = "txtINN"
            Me.txtINN.Size = New System.Drawing.Size(112, 21)
            Me.txtINN.TabIndex = 9
            Me.txtINN.Text = ""
            Me.txtINN.WordWrap = False
            '
            'lblMName
            '
            Me.lblMName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblMName.Location = New System.Drawing.Point(48, 124)
            Me.lblMName.Name = "lblMName"
            Me.lblMName.Size = New System.Drawing.Size(40, 14)
            Me.lblMName.TabIndex = 8
            Me.lblMName.Text = "ИНН: "
            Me.lblMName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtFullName
            '
            Me.txtFullName.Location = New System.Drawing.Point(60, 40)
            Me.txtFullName.MaxLength = 255
            Me.txtFullName.Name = "txtFullName"
            Me.txtFullName.Size = New System.Drawing.Size(528, 21)
            Me.txtFullName.TabIndex = 5
            Me.txtFullName.Text = ""
            Me.txtFullName.WordWrap = False
            '
            'txtName
            '
            Me.txtName.Location = New System.Drawing.Point(60, 88)
            Me.txtName.MaxLength = 255
            Me.txtName.Name = "txtName"
            Me.txtName.Size = New System.Drawing.Size(320, 21)
            Me.txtName.TabIndex = 7
            Me.txtName.Text = ""
            Me.txtName.WordWrap = False
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label2.Location = New System.Drawing.Point(56, 24)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(99, 17)
            Me.Label2.TabIndex = 4
            Me.Label2.Text = "Наименование: "
            '
            'lblName
            '
            Me.lblName.AutoSize = True
            Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblName.Location = New System.Drawing.Point(56, 72)
            Me.lblName.Name = "lblName"
            Me.lblName.Size = New System.Drawing.Size(182, 17)
            Me.lblName.TabIndex = 6
            Me.lblName.Text = "Сокращенное наименование: "
            '
            'pnlPage1
            '
            Me.pnlPage1.Controls.Add(Me.Label4)
            Me.pnlPage1.Controls.Add(Me.lblLicenseInfo)
            Me.pnlPage1.Location = New System.Drawing.Point(0, 60)
            Me.pnlPage1.Name = "pnlPage1"
            Me.pnlPage1.Size = New System.Drawing.Size(605, 253)
            Me.pnlPage1.TabIndex = 8
            Me.pnlPage1.Visible = False
            '
            'Label4
            '
            Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label4.Location = New System.Drawing.Point(56, 112)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(528, 32)
            Me.Label4.TabIndex = 25
            Me.Label4.Text = "ВНИМАНИЕ! Убедительная просьба тщательно подойти к указанию наименования предприят" & _
            "ия. После создания предприятия изменение названия будет ЗАПРЕЩЕНО!"
            '
            'lblLicenseInfo
            '
            Me.lblLicenseInfo.Location = New System.Drawing.Point(56, 24)
            Me.lblLicenseInfo.Name = "lblLicenseInfo"
            Me.lblLicenseInfo.Size = New System.Drawing.Size(528, 72)
            Me.lblLicenseInfo.TabIndex = 8
            '
            'pnlPage3
            '
            Me.pnlPage3.Controls.Add(Me.txtINNCopy)
            Me.pnlPage3.Controls.Add(Me.Label1)
            Me.pnlPage3.Controls.Add(Me.txtFullNameCopy)
            Me.pnlPage3.Controls.Add(Me.txtNameCopy)
            Me.pnlPage3.Controls.Add(Me.Label3)
            Me.pnlPage3.Controls.Add(Me.Label5)
            Me.pnlPage3.Controls.Add(Me.lblDeptorInfo)
            Me.pnlPage3.Location = New System.Drawing.Point(0, 60)
            Me.pnlPage3.Name = "pnlPage3"
            Me.pnlPage3.Size = New System.Drawing.Size(605, 312)
            Me.pnlPage3.TabIndex = 26
            Me.pnlPage3.Visible = False
            '
            'lblDeptorInfo
            '
            Me.lblDeptorInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblDeptorInfo.Location = New System.Drawing.Point(28, 32)
            Me.lblDeptorInfo.Name = "lblDeptorInfo"
            Me.lblDeptorInfo.Size = New System.Drawing.Size(528, 20)
            Me.lblDeptorInfo.TabIndex = 26
            Me.lblDeptorInfo.Text = "В базу данных будет добавлено новое предприятие"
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
            'txtINNCopy
            '
            Me.txtINNCopy.Enabled = False
            Me.txtINNCopy.Location = New System.Drawing.Point(44, 176)
            Me.txtINNCopy.MaxLength = 12
            Me.txtINNCopy.Name = "txtINNCopy"
            Me.txtINNCopy.Size = New System.Drawing.Size(112, 21)
            Me.txtINNCopy.TabIndex = 32
            Me.txtINNCopy.Text = ""
            Me.txtINNCopy.WordWrap = False
            '
            'Label1
            '
            Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label1.Location = New System.Drawing.Point(32, 160)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(40, 14)
            Me.Label1.TabIndex = 31
            Me.Label1.Text = "ИНН: "
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtFullNameCopy
            '
            Me.txtFullNameCopy.Enabled = False
            Me.txtFullNameCopy.Location = New System.Drawing.Point(44, 80)
            Me.txtFullNameCopy.MaxLength = 255
            Me.txtFullNameCopy.Name = "txtFullNameCopy"
            Me.txtFullNameCopy.Size = New System.Drawing.Size(528, 21)
            Me.txtFullNameCopy.TabIndex = 28
            Me.txtFullNameCopy.Text = ""
            Me.txtFullNameCopy.WordWrap = False
            '
            'txtNameCopy
            '
            Me.txtNameCopy.Enabled = False
            Me.txtNameCopy.Location = New System.Drawing.Point(44, 128)
            Me.txtNameCopy.MaxLength = 255
            Me.txtNameCopy.Name = "txtNameCopy"
            Me.txtNameCopy.Size = New System.Drawing.Size(320, 21)
            Me.txtNameCopy.TabIndex = 30
            Me.txtNameCopy.Text = ""
            Me.txtNameCopy.WordWrap = False
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label3.Location = New System.Drawing.Point(40, 64)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(99, 17)
            Me.Label3.TabIndex = 27
            Me.Label3.Text = "Наименование: "
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label5.Location = New System.Drawing.Point(40, 112)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(182, 17)
            Me.Label5.TabIndex = 29
            Me.Label5.Text = "Сокращенное наименование: "
            '
            'FormAddDeptor
            '
            Me.AcceptButton = Me.btnNext
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(604, 361)
            Me.Controls.Add(Me.pnlBottom)
            Me.Controls.Add(Me.pnlTop)
            Me.Controls.Add(Me.pnlPage3)
            Me.Controls.Add(Me.pnlPage1)
            Me.Controls.Add(Me.pnlPage2)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormAddDeptor"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Создание нового предприятия"
            Me.pnlTop.ResumeLayout(False)
            Me.pnlPage2.ResumeLayout(False)
            Me.pnlPage1.ResumeLayout(False)
            Me.pnlPage3.ResumeLayout(False)
            Me.pnlBottom.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
