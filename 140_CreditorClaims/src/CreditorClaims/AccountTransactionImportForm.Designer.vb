Namespace CreditorClaims
Partial Class AccountTransactionImportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.dtpSendDate = New OBVEVO.Common.DatePicker()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.txtDateStart = New System.Windows.Forms.TextBox()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDateEnd = New System.Windows.Forms.TextBox()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxAccount1C = New System.Windows.Forms.ComboBox()
        Me.ComboBoxAccountAMA = New System.Windows.Forms.ComboBox()
        Me.ComboBoxBankAccount = New System.Windows.Forms.ComboBox()
        Me.pvAccount1C = New OBVEVO.Common.PointValidate()
        Me.pvAccountAMA = New OBVEVO.Common.PointValidate()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnOk)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(0, 224)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(446, 36)
        Me.panMain.TabIndex = 76
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(342, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(237, 5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "ОК"
        '
        'dtpSendDate
        '
        Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.dtpSendDate.Location = New System.Drawing.Point(116, 84)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 79
        '
        'lblSendDate
        '
        Me.lblSendDate.AutoSize = True
        Me.lblSendDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSendDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSendDate.Location = New System.Drawing.Point(14, 84)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(13, 17)
        Me.lblSendDate.TabIndex = 77
        Me.lblSendDate.Text = " с"
        '
        'txtDateStart
        '
        Me.txtDateStart.Location = New System.Drawing.Point(32, 84)
        Me.txtDateStart.MaxLength = 10
        Me.txtDateStart.Name = "txtDateStart"
        Me.txtDateStart.Size = New System.Drawing.Size(78, 21)
        Me.txtDateStart.TabIndex = 1
        Me.txtDateStart.Text = ""
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker1.Location = New System.Drawing.Point(248, 84)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 82
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(144, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 17)
        Me.Label1.TabIndex = 80
        Me.Label1.Text = "по"
        '
        'txtDateEnd
        '
        Me.txtDateEnd.Location = New System.Drawing.Point(164, 84)
        Me.txtDateEnd.MaxLength = 10
        Me.txtDateEnd.Name = "txtDateEnd"
        Me.txtDateEnd.Size = New System.Drawing.Size(78, 21)
        Me.txtDateEnd.TabIndex = 2
        Me.txtDateEnd.Text = ""
        '
        'Label2
        '
        Me.Label2.CausesValidation = False
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(238, 16)
        Me.Label2.TabIndex = 88
        Me.Label2.Text = "Cчет в разделе ""Доходы/расходы"":"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 20)
        Me.Label3.TabIndex = 89
        Me.Label3.Text = "Период выборки:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(142, 17)
        Me.Label4.TabIndex = 90
        Me.Label4.Text = "Счет в 1С для импорта:"
        '
        'Label5
        '
        Me.Label5.CausesValidation = False
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 164)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(288, 16)
        Me.Label5.TabIndex = 93
        Me.Label5.Text = "Привязать к расчетному счету Должника:"
        '
        'ComboBoxAccount1C
        '
        Me.ComboBoxAccount1C.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAccount1C.Items.AddRange(New Object() {"50.1 - Касса организации", "51 - Расчетный счет организации", "71 - Расчеты с подотчетными лицами"})
        Me.ComboBoxAccount1C.Location = New System.Drawing.Point(14, 32)
        Me.ComboBoxAccount1C.Name = "ComboBoxAccount1C"
        Me.ComboBoxAccount1C.Size = New System.Drawing.Size(422, 21)
        Me.ComboBoxAccount1C.TabIndex = 0
        '
        'ComboBoxAccountAMA
        '
        Me.ComboBoxAccountAMA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAccountAMA.Location = New System.Drawing.Point(14, 132)
        Me.ComboBoxAccountAMA.Name = "ComboBoxAccountAMA"
        Me.ComboBoxAccountAMA.Size = New System.Drawing.Size(426, 21)
        Me.ComboBoxAccountAMA.TabIndex = 3
        '
        'ComboBoxBankAccount
        '
        Me.ComboBoxBankAccount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxBankAccount.Location = New System.Drawing.Point(14, 184)
        Me.ComboBoxBankAccount.Name = "ComboBoxBankAccount"
        Me.ComboBoxBankAccount.Size = New System.Drawing.Size(426, 21)
        Me.ComboBoxBankAccount.TabIndex = 4
        '
        'pvAccount1C
        '
        Me.pvAccount1C.Location = New System.Drawing.Point(1, 34)
        Me.pvAccount1C.Name = "pvAccount1C"
        Me.pvAccount1C.Size = New System.Drawing.Size(11, 14)
        Me.pvAccount1C.TabIndex = 94
        Me.pvAccount1C.Visible = False
        '
        'pvAccountAMA
        '
        Me.pvAccountAMA.Location = New System.Drawing.Point(1, 134)
        Me.pvAccountAMA.Name = "pvAccountAMA"
        Me.pvAccountAMA.Size = New System.Drawing.Size(11, 14)
        Me.pvAccountAMA.TabIndex = 95
        Me.pvAccountAMA.Visible = False
        '
        'FormAccountTransactionImport1C
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(446, 260)
        Me.Controls.Add(Me.pvAccountAMA)
        Me.Controls.Add(Me.pvAccount1C)
        Me.Controls.Add(Me.ComboBoxBankAccount)
        Me.Controls.Add(Me.ComboBoxAccountAMA)
        Me.Controls.Add(Me.ComboBoxAccount1C)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDateEnd)
        Me.Controls.Add(Me.txtDateStart)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblSendDate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.dtpSendDate)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAccountTransactionImport1C"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт движения денежных средств из 1С"
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtDateStart As System.Windows.Forms.TextBox
    Friend WithEvents txtDateEnd As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxAccount1C As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxAccountAMA As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxBankAccount As System.Windows.Forms.ComboBox
    Friend WithEvents pvAccount1C As OBVEVO.Common.PointValidate
    Friend WithEvents pvAccountAMA As OBVEVO.Common.PointValidate
End Class
End Namespace
