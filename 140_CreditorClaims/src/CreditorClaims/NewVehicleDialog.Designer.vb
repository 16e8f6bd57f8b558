Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewVehicleDialog
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnContinue = New System.Windows.Forms.Button
        Me.txtOutDate = New System.Windows.Forms.TextBox
        Me.dtpOutDate = New OBVEVO.Common.DatePicker
        Me.txtRegistrationDate = New System.Windows.Forms.TextBox
        Me.dtpRegistrationDate = New OBVEVO.Common.DatePicker
        Me.txtModel = New System.Windows.Forms.TextBox
        Me.txtColor = New System.Windows.Forms.TextBox
        Me.txtMotor = New System.Windows.Forms.TextBox
        Me.txtPassrort = New System.Windows.Forms.TextBox
        Me.txtHorsepower = New System.Windows.Forms.TextBox
        Me.txtVIN = New System.Windows.Forms.TextBox
        Me.txtMadeYear = New System.Windows.Forms.TextBox
        Me.txtGamma = New System.Windows.Forms.TextBox
        Me.txtBodyNumber = New System.Windows.Forms.TextBox
        Me.txtCertificate = New System.Windows.Forms.TextBox
        Me.txtPowerKilowatt = New System.Windows.Forms.TextBox
        Me.txtRegistrationNo = New System.Windows.Forms.TextBox
        Me.txtChassis = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblVehicleNumber = New System.Windows.Forms.Label
        Me.txtVehicleNumber = New System.Windows.Forms.TextBox
        Me.gbDate = New System.Windows.Forms.GroupBox
        Me.gbModel = New System.Windows.Forms.GroupBox
        Me.gbColor = New System.Windows.Forms.GroupBox
        Me.gbMotor = New System.Windows.Forms.GroupBox
        Me.gbPassport = New System.Windows.Forms.GroupBox
        Me.gpPower = New System.Windows.Forms.GroupBox
        Me.Panel1.SuspendLayout()
        Me.gbDate.SuspendLayout()
        Me.gbModel.SuspendLayout()
        Me.gbColor.SuspendLayout()
        Me.gbMotor.SuspendLayout()
        Me.gbPassport.SuspendLayout()
        Me.gpPower.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(617, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 25
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Enabled = False
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(513, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 24
        Me.btnOk.Text = "ОК"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnContinue)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 340)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(717, 36)
        Me.Panel1.TabIndex = 202
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnContinue.Location = New System.Drawing.Point(362, 8)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(145, 24)
        Me.btnContinue.TabIndex = 23
        Me.btnContinue.Text = "Перейти к следующему"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'txtOutDate
        '
        Me.txtOutDate.Location = New System.Drawing.Point(108, 49)
        Me.txtOutDate.MaxLength = 10
        Me.txtOutDate.Name = "txtOutDate"
        Me.txtOutDate.Size = New System.Drawing.Size(110, 21)
        Me.txtOutDate.TabIndex = 3
        Me.txtOutDate.Tag = "1"
        '
        'dtpOutDate
        '
        Me.dtpOutDate.DateFormat = OBVEVO.Common.Util.DateFormat.dmy
        Me.dtpOutDate.Location = New System.Drawing.Point(220, 51)
        Me.dtpOutDate.Name = "dtpOutDate"
        Me.dtpOutDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpOutDate.TabIndex = 206
        Me.dtpOutDate.Tag = "1"
        '
        'txtRegistrationDate
        '
        Me.txtRegistrationDate.Location = New System.Drawing.Point(108, 17)
        Me.txtRegistrationDate.MaxLength = 10
        Me.txtRegistrationDate.Name = "txtRegistrationDate"
        Me.txtRegistrationDate.Size = New System.Drawing.Size(110, 21)
        Me.txtRegistrationDate.TabIndex = 2
        Me.txtRegistrationDate.Tag = "1"
        '
        'dtpRegistrationDate
        '
        Me.dtpRegistrationDate.DateFormat = OBVEVO.Common.Util.DateFormat.dmy
        Me.dtpRegistrationDate.Location = New System.Drawing.Point(220, 19)
        Me.dtpRegistrationDate.Name = "dtpRegistrationDate"
        Me.dtpRegistrationDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpRegistrationDate.TabIndex = 204
        Me.dtpRegistrationDate.Tag = "0"
        '
        'txtModel
        '
        Me.txtModel.Location = New System.Drawing.Point(108, 17)
        Me.txtModel.MaxLength = 50
        Me.txtModel.Name = "txtModel"
        Me.txtModel.Size = New System.Drawing.Size(230, 21)
        Me.txtModel.TabIndex = 6
        Me.txtModel.Tag = "1"
        '
        'txtColor
        '
        Me.txtColor.Location = New System.Drawing.Point(108, 19)
        Me.txtColor.MaxLength = 50
        Me.txtColor.Name = "txtColor"
        Me.txtColor.Size = New System.Drawing.Size(230, 21)
        Me.txtColor.TabIndex = 10
        Me.txtColor.Tag = "1"
        '
        'txtMotor
        '
        Me.txtMotor.Location = New System.Drawing.Point(109, 17)
        Me.txtMotor.MaxLength = 20
        Me.txtMotor.Name = "txtMotor"
        Me.txtMotor.Size = New System.Drawing.Size(230, 21)
        Me.txtMotor.TabIndex = 13
        Me.txtMotor.Tag = "1"
        '
        'txtPassrort
        '
        Me.txtPassrort.Location = New System.Drawing.Point(110, 17)
        Me.txtPassrort.MaxLength = 20
        Me.txtPassrort.Name = "txtPassrort"
        Me.txtPassrort.Size = New System.Drawing.Size(230, 21)
        Me.txtPassrort.TabIndex = 17
        Me.txtPassrort.Tag = "1"
        '
        'txtHorsepower
        '
        Me.txtHorsepower.Location = New System.Drawing.Point(110, 17)
        Me.txtHorsepower.MaxLength = 20
        Me.txtHorsepower.Name = "txtHorsepower"
        Me.txtHorsepower.Size = New System.Drawing.Size(230, 21)
        Me.txtHorsepower.TabIndex = 20
        Me.txtHorsepower.Tag = "1"
        '
        'txtVIN
        '
        Me.txtVIN.Location = New System.Drawing.Point(481, 296)
        Me.txtVIN.MaxLength = 17
        Me.txtVIN.Name = "txtVIN"
        Me.txtVIN.Size = New System.Drawing.Size(230, 21)
        Me.txtVIN.TabIndex = 22
        Me.txtVIN.Tag = "1"
        '
        'txtMadeYear
        '
        Me.txtMadeYear.Location = New System.Drawing.Point(109, 49)
        Me.txtMadeYear.MaxLength = 4
        Me.txtMadeYear.Name = "txtMadeYear"
        Me.txtMadeYear.Size = New System.Drawing.Size(109, 21)
        Me.txtMadeYear.TabIndex = 7
        Me.txtMadeYear.Tag = "1"
        '
        'txtGamma
        '
        Me.txtGamma.Location = New System.Drawing.Point(108, 51)
        Me.txtGamma.MaxLength = 50
        Me.txtGamma.Name = "txtGamma"
        Me.txtGamma.Size = New System.Drawing.Size(230, 21)
        Me.txtGamma.TabIndex = 11
        Me.txtGamma.Tag = "1"
        '
        'txtBodyNumber
        '
        Me.txtBodyNumber.Location = New System.Drawing.Point(110, 49)
        Me.txtBodyNumber.MaxLength = 20
        Me.txtBodyNumber.Name = "txtBodyNumber"
        Me.txtBodyNumber.Size = New System.Drawing.Size(230, 21)
        Me.txtBodyNumber.TabIndex = 14
        Me.txtBodyNumber.Tag = "1"
        '
        'txtCertificate
        '
        Me.txtCertificate.Location = New System.Drawing.Point(110, 49)
        Me.txtCertificate.MaxLength = 20
        Me.txtCertificate.Name = "txtCertificate"
        Me.txtCertificate.Size = New System.Drawing.Size(230, 21)
        Me.txtCertificate.TabIndex = 18
        Me.txtCertificate.Tag = "1"
        '
        'txtPowerKilowatt
        '
        Me.txtPowerKilowatt.Location = New System.Drawing.Point(110, 49)
        Me.txtPowerKilowatt.MaxLength = 20
        Me.txtPowerKilowatt.Name = "txtPowerKilowatt"
        Me.txtPowerKilowatt.Size = New System.Drawing.Size(230, 21)
        Me.txtPowerKilowatt.TabIndex = 21
        Me.txtPowerKilowatt.Tag = "1"
        '
        'txtRegistrationNo
        '
        Me.txtRegistrationNo.Location = New System.Drawing.Point(109, 81)
        Me.txtRegistrationNo.MaxLength = 20
        Me.txtRegistrationNo.Name = "txtRegistrationNo"
        Me.txtRegistrationNo.Size = New System.Drawing.Size(230, 21)
        Me.txtRegistrationNo.TabIndex = 8
        Me.txtRegistrationNo.Tag = "1"
        '
        'txtChassis
        '
        Me.txtChassis.Location = New System.Drawing.Point(110, 79)
        Me.txtChassis.MaxLength = 20
        Me.txtChassis.Name = "txtChassis"
        Me.txtChassis.Size = New System.Drawing.Size(230, 21)
        Me.txtChassis.TabIndex = 15
        Me.txtChassis.Tag = "1"
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(7, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 13)
        Me.Label4.TabIndex = 220
        Me.Label4.Text = "Дата учета:"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(7, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 221
        Me.Label1.Text = "Модель:"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(7, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 222
        Me.Label2.Text = "Цвет:"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(7, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 223
        Me.Label3.Text = "№ двигателя:"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(7, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 13)
        Me.Label5.TabIndex = 224
        Me.Label5.Text = "№ ПТС:"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(7, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 13)
        Me.Label6.TabIndex = 225
        Me.Label6.Text = "Мощность (л.с.):"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(378, 299)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 226
        Me.Label7.Text = "VIN:"
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(7, 52)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 13)
        Me.Label8.TabIndex = 227
        Me.Label8.Text = "Дата снятия:"
        '
        'Label9
        '
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(7, 52)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 13)
        Me.Label9.TabIndex = 228
        Me.Label9.Text = "Год выпуска:"
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(7, 54)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(41, 13)
        Me.Label10.TabIndex = 229
        Me.Label10.Text = "Гамма:"
        '
        'Label11
        '
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(7, 52)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 13)
        Me.Label11.TabIndex = 230
        Me.Label11.Text = "№ кузова:"
        '
        'Label12
        '
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(7, 52)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 13)
        Me.Label12.TabIndex = 231
        Me.Label12.Text = "№ свидетельства:"
        '
        'Label13
        '
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(7, 52)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(92, 13)
        Me.Label13.TabIndex = 232
        Me.Label13.Text = "Мощность (кВт):"
        '
        'Label14
        '
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(7, 84)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(65, 13)
        Me.Label14.TabIndex = 233
        Me.Label14.Text = "Рег. номер:"
        '
        'Label15
        '
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Location = New System.Drawing.Point(7, 82)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(57, 13)
        Me.Label15.TabIndex = 234
        Me.Label15.Text = "№ шасси:"
        '
        'lblVehicleNumber
        '
        Me.lblVehicleNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblVehicleNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblVehicleNumber.Location = New System.Drawing.Point(14, 13)
        Me.lblVehicleNumber.Name = "lblVehicleNumber"
        Me.lblVehicleNumber.Size = New System.Drawing.Size(101, 13)
        Me.lblVehicleNumber.TabIndex = 236
        Me.lblVehicleNumber.Text = "Номер объекта:"
        '
        'txtVehicleNumber
        '
        Me.txtVehicleNumber.Location = New System.Drawing.Point(115, 10)
        Me.txtVehicleNumber.MaxLength = 5
        Me.txtVehicleNumber.Name = "txtVehicleNumber"
        Me.txtVehicleNumber.Size = New System.Drawing.Size(110, 21)
        Me.txtVehicleNumber.TabIndex = 0
        Me.txtVehicleNumber.Tag = "1"
        '
        'gbDate
        '
        Me.gbDate.Controls.Add(Me.txtRegistrationDate)
        Me.gbDate.Controls.Add(Me.dtpRegistrationDate)
        Me.gbDate.Controls.Add(Me.dtpOutDate)
        Me.gbDate.Controls.Add(Me.txtOutDate)
        Me.gbDate.Controls.Add(Me.Label4)
        Me.gbDate.Controls.Add(Me.Label8)
        Me.gbDate.Location = New System.Drawing.Point(7, 37)
        Me.gbDate.Name = "gbDate"
        Me.gbDate.Size = New System.Drawing.Size(346, 80)
        Me.gbDate.TabIndex = 1
        Me.gbDate.TabStop = False
        '
        'gbModel
        '
        Me.gbModel.Controls.Add(Me.Label1)
        Me.gbModel.Controls.Add(Me.txtModel)
        Me.gbModel.Controls.Add(Me.Label9)
        Me.gbModel.Controls.Add(Me.txtMadeYear)
        Me.gbModel.Controls.Add(Me.txtRegistrationNo)
        Me.gbModel.Controls.Add(Me.Label14)
        Me.gbModel.Location = New System.Drawing.Point(7, 123)
        Me.gbModel.Name = "gbModel"
        Me.gbModel.Size = New System.Drawing.Size(346, 111)
        Me.gbModel.TabIndex = 5
        Me.gbModel.TabStop = False
        '
        'gbColor
        '
        Me.gbColor.Controls.Add(Me.Label2)
        Me.gbColor.Controls.Add(Me.txtColor)
        Me.gbColor.Controls.Add(Me.txtGamma)
        Me.gbColor.Controls.Add(Me.Label10)
        Me.gbColor.Location = New System.Drawing.Point(7, 240)
        Me.gbColor.Name = "gbColor"
        Me.gbColor.Size = New System.Drawing.Size(346, 83)
        Me.gbColor.TabIndex = 9
        Me.gbColor.TabStop = False
        Me.gbColor.Text = "Вид"
        '
        'gbMotor
        '
        Me.gbMotor.Controls.Add(Me.txtMotor)
        Me.gbMotor.Controls.Add(Me.Label3)
        Me.gbMotor.Controls.Add(Me.txtBodyNumber)
        Me.gbMotor.Controls.Add(Me.Label11)
        Me.gbMotor.Controls.Add(Me.txtChassis)
        Me.gbMotor.Controls.Add(Me.Label15)
        Me.gbMotor.Location = New System.Drawing.Point(372, 7)
        Me.gbMotor.Name = "gbMotor"
        Me.gbMotor.Size = New System.Drawing.Size(346, 109)
        Me.gbMotor.TabIndex = 12
        Me.gbMotor.TabStop = False
        '
        'gbPassport
        '
        Me.gbPassport.Controls.Add(Me.txtPassrort)
        Me.gbPassport.Controls.Add(Me.Label5)
        Me.gbPassport.Controls.Add(Me.txtCertificate)
        Me.gbPassport.Controls.Add(Me.Label12)
        Me.gbPassport.Location = New System.Drawing.Point(372, 124)
        Me.gbPassport.Name = "gbPassport"
        Me.gbPassport.Size = New System.Drawing.Size(346, 80)
        Me.gbPassport.TabIndex = 16
        Me.gbPassport.TabStop = False
        '
        'gpPower
        '
        Me.gpPower.Controls.Add(Me.txtHorsepower)
        Me.gpPower.Controls.Add(Me.Label6)
        Me.gpPower.Controls.Add(Me.txtPowerKilowatt)
        Me.gpPower.Controls.Add(Me.Label13)
        Me.gpPower.Location = New System.Drawing.Point(372, 210)
        Me.gpPower.Name = "gpPower"
        Me.gpPower.Size = New System.Drawing.Size(346, 80)
        Me.gpPower.TabIndex = 19
        Me.gpPower.TabStop = False
        '
        'FormMailVehicle
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(725, 380)
        Me.Controls.Add(Me.gpPower)
        Me.Controls.Add(Me.gbPassport)
        Me.Controls.Add(Me.gbMotor)
        Me.Controls.Add(Me.gbColor)
        Me.Controls.Add(Me.gbModel)
        Me.Controls.Add(Me.txtVehicleNumber)
        Me.Controls.Add(Me.lblVehicleNumber)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtVIN)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.gbDate)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailVehicle"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Новое транспортное средство"
        Me.Panel1.ResumeLayout(False)
        Me.gbDate.ResumeLayout(False)
        Me.gbDate.PerformLayout()
        Me.gbModel.ResumeLayout(False)
        Me.gbModel.PerformLayout()
        Me.gbColor.ResumeLayout(False)
        Me.gbColor.PerformLayout()
        Me.gbMotor.ResumeLayout(False)
        Me.gbMotor.PerformLayout()
        Me.gbPassport.ResumeLayout(False)
        Me.gbPassport.PerformLayout()
        Me.gpPower.ResumeLayout(False)
        Me.gpPower.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtOutDate As System.Windows.Forms.TextBox
    Friend WithEvents dtpOutDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtRegistrationDate As System.Windows.Forms.TextBox
    Friend WithEvents dtpRegistrationDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtModel As System.Windows.Forms.TextBox
    Friend WithEvents txtColor As System.Windows.Forms.TextBox
    Friend WithEvents txtMotor As System.Windows.Forms.TextBox
    Friend WithEvents txtPassrort As System.Windows.Forms.TextBox
    Friend WithEvents txtHorsepower As System.Windows.Forms.TextBox
    Friend WithEvents txtVIN As System.Windows.Forms.TextBox
    Friend WithEvents txtMadeYear As System.Windows.Forms.TextBox
    Friend WithEvents txtGamma As System.Windows.Forms.TextBox
    Friend WithEvents txtBodyNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtCertificate As System.Windows.Forms.TextBox
    Friend WithEvents txtPowerKilowatt As System.Windows.Forms.TextBox
    Friend WithEvents txtRegistrationNo As System.Windows.Forms.TextBox
    Friend WithEvents txtChassis As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblVehicleNumber As System.Windows.Forms.Label
    Friend WithEvents txtVehicleNumber As System.Windows.Forms.TextBox
    Friend WithEvents gbDate As System.Windows.Forms.GroupBox
    Friend WithEvents gbModel As System.Windows.Forms.GroupBox
    Friend WithEvents gbColor As System.Windows.Forms.GroupBox
    Friend WithEvents gbMotor As System.Windows.Forms.GroupBox
    Friend WithEvents gbPassport As System.Windows.Forms.GroupBox
    Friend WithEvents gpPower As System.Windows.Forms.GroupBox
End Class
End Namespace
