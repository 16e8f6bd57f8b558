Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContractAddendumForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpAllInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpNotes = New System.Windows.Forms.TableLayoutPanel()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtNameContract = New System.Windows.Forms.TextBox()
        Me.txtNumber = New System.Windows.Forms.TextBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.mtbDateStart = New System.Windows.Forms.MaskedTextBox()
        Me.lblDateStart = New System.Windows.Forms.Label()
        Me.mtbDateFinish = New System.Windows.Forms.MaskedTextBox()
        Me.mtbDateContract = New System.Windows.Forms.MaskedTextBox()
        Me.lblDateFinish = New System.Windows.Forms.Label()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.tlpPay = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpDatePay = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbDateOnContractPay = New System.Windows.Forms.ComboBox()
        Me.mtbDateOnContractPay = New System.Windows.Forms.MaskedTextBox()
        Me.cmbRegularity = New System.Windows.Forms.ComboBox()
        Me.lblPaymentType = New System.Windows.Forms.Label()
        Me.cmbPaymentType = New System.Windows.Forms.ComboBox()
        Me.tlpPayDay = New System.Windows.Forms.TableLayoutPanel()
        Me.lblInfoPayment = New System.Windows.Forms.Label()
        Me.cmbInfoPayment = New System.Windows.Forms.ComboBox()
        Me.lblAmount = New System.Windows.Forms.Label()
        Me.lblDatePay = New System.Windows.Forms.Label()
        Me.lblAmountRub = New System.Windows.Forms.Label()
        Me.tlpInfoAboutPay = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbHolidayPay = New System.Windows.Forms.ComboBox()
        Me.lblInfoAboutHolidayPay = New System.Windows.Forms.Label()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.dpDateStart = New OBVEVO.Common.DatePicker()
        Me.dpDateFinish = New OBVEVO.Common.DatePicker()
        Me.dpDateContract = New OBVEVO.Common.DatePicker()
        Me.dpDateOnContractPay = New OBVEVO.Common.DatePicker()
        Me.txtSalary = New OBVEVO.Common.CurrencyTextBox()
        Me.tlpMain.SuspendLayout()
        Me.tlpAllInfo.SuspendLayout()
        Me.tlpNotes.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        Me.tlpPay.SuspendLayout()
        Me.tlpDatePay.SuspendLayout()
        Me.tlpPayDay.SuspendLayout()
        Me.tlpInfoAboutPay.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(579, 10)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(10, 10, 15, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(484, 10)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "ОК"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpAllInfo, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(669, 323)
        Me.tlpMain.TabIndex = 1
        '
        'tlpAllInfo
        '
        Me.tlpAllInfo.AutoSize = True
        Me.tlpAllInfo.ColumnCount = 1
        Me.tlpAllInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAllInfo.Controls.Add(Me.tlpNotes, 0, 3)
        Me.tlpAllInfo.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpAllInfo.Controls.Add(Me.tlpPay, 0, 1)
        Me.tlpAllInfo.Controls.Add(Me.tlpInfoAboutPay, 0, 2)
        Me.tlpAllInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpAllInfo.Location = New System.Drawing.Point(5, 5)
        Me.tlpAllInfo.Margin = New System.Windows.Forms.Padding(5)
        Me.tlpAllInfo.Name = "tlpAllInfo"
        Me.tlpAllInfo.RowCount = 5
        Me.tlpAllInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAllInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAllInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAllInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAllInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAllInfo.Size = New System.Drawing.Size(659, 270)
        Me.tlpAllInfo.TabIndex = 2
        '
        'tlpNotes
        '
        Me.tlpNotes.AutoSize = True
        Me.tlpNotes.ColumnCount = 2
        Me.tlpNotes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpNotes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpNotes.Controls.Add(Me.lblNote, 0, 0)
        Me.tlpNotes.Controls.Add(Me.txtNote, 1, 0)
        Me.tlpNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpNotes.Location = New System.Drawing.Point(0, 203)
        Me.tlpNotes.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpNotes.Name = "tlpNotes"
        Me.tlpNotes.RowCount = 1
        Me.tlpNotes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNotes.Size = New System.Drawing.Size(659, 61)
        Me.tlpNotes.TabIndex = 84
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNote.Location = New System.Drawing.Point(2, 2)
        Me.lblNote.Margin = New System.Windows.Forms.Padding(2)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(146, 57)
        Me.lblNote.TabIndex = 79
        Me.lblNote.Text = "Примечание:"
        Me.lblNote.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtNote
        '
        Me.txtNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNote.Location = New System.Drawing.Point(153, 3)
        Me.txtNote.Multiline = True
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(503, 55)
        Me.txtNote.TabIndex = 80
        '
        'tlpHeader
        '
        Me.tlpHeader.AutoSize = True
        Me.tlpHeader.ColumnCount = 9
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.Controls.Add(Me.lblInfo, 0, 0)
        Me.tlpHeader.Controls.Add(Me.lblName, 0, 1)
        Me.tlpHeader.Controls.Add(Me.txtNameContract, 1, 1)
        Me.tlpHeader.Controls.Add(Me.txtNumber, 5, 1)
        Me.tlpHeader.Controls.Add(Me.lblFrom, 6, 1)
        Me.tlpHeader.Controls.Add(Me.mtbDateStart, 1, 2)
        Me.tlpHeader.Controls.Add(Me.dpDateStart, 2, 2)
        Me.tlpHeader.Controls.Add(Me.dpDateFinish, 8, 2)
        Me.tlpHeader.Controls.Add(Me.lblDateStart, 0, 2)
        Me.tlpHeader.Controls.Add(Me.dpDateContract, 8, 1)
        Me.tlpHeader.Controls.Add(Me.mtbDateFinish, 7, 2)
        Me.tlpHeader.Controls.Add(Me.mtbDateContract, 7, 1)
        Me.tlpHeader.Controls.Add(Me.lblDateFinish, 5, 2)
        Me.tlpHeader.Controls.Add(Me.lblNumber, 4, 1)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(3, 3)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 3
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.Size = New System.Drawing.Size(653, 65)
        Me.tlpHeader.TabIndex = 82
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.tlpHeader.SetColumnSpan(Me.lblInfo, 9)
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(3, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(647, 13)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Дополнительное соглашение к договору:"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblName.Location = New System.Drawing.Point(2, 15)
        Me.lblName.Margin = New System.Windows.Forms.Padding(2)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(146, 22)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "Наименование:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNameContract
        '
        Me.tlpHeader.SetColumnSpan(Me.txtNameContract, 3)
        Me.txtNameContract.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNameContract.Location = New System.Drawing.Point(153, 16)
        Me.txtNameContract.Name = "txtNameContract"
        Me.txtNameContract.Size = New System.Drawing.Size(256, 20)
        Me.txtNameContract.TabIndex = 2
        '
        'txtNumber
        '
        Me.txtNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNumber.Location = New System.Drawing.Point(437, 16)
        Me.txtNumber.Name = "txtNumber"
        Me.txtNumber.Size = New System.Drawing.Size(94, 20)
        Me.txtNumber.TabIndex = 4
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFrom.Location = New System.Drawing.Point(536, 15)
        Me.lblFrom.Margin = New System.Windows.Forms.Padding(2)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(18, 22)
        Me.lblFrom.TabIndex = 5
        Me.lblFrom.Text = "от"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbDateStart
        '
        Me.mtbDateStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDateStart.Location = New System.Drawing.Point(153, 42)
        Me.mtbDateStart.Mask = "00/00/0000"
        Me.mtbDateStart.Name = "mtbDateStart"
        Me.mtbDateStart.Size = New System.Drawing.Size(69, 20)
        Me.mtbDateStart.TabIndex = 9
        '
        'lblDateStart
        '
        Me.lblDateStart.AutoSize = True
        Me.lblDateStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDateStart.Location = New System.Drawing.Point(2, 41)
        Me.lblDateStart.Margin = New System.Windows.Forms.Padding(2)
        Me.lblDateStart.Name = "lblDateStart"
        Me.lblDateStart.Size = New System.Drawing.Size(146, 22)
        Me.lblDateStart.TabIndex = 8
        Me.lblDateStart.Text = "Дата вступления в силу:"
        Me.lblDateStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbDateFinish
        '
        Me.mtbDateFinish.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDateFinish.Location = New System.Drawing.Point(559, 42)
        Me.mtbDateFinish.Mask = "00/00/0000"
        Me.mtbDateFinish.Name = "mtbDateFinish"
        Me.mtbDateFinish.Size = New System.Drawing.Size(75, 20)
        Me.mtbDateFinish.TabIndex = 12
        '
        'mtbDateContract
        '
        Me.mtbDateContract.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDateContract.Location = New System.Drawing.Point(559, 16)
        Me.mtbDateContract.Mask = "00/00/0000"
        Me.mtbDateContract.Name = "mtbDateContract"
        Me.mtbDateContract.Size = New System.Drawing.Size(75, 20)
        Me.mtbDateContract.TabIndex = 6
        '
        'lblDateFinish
        '
        Me.lblDateFinish.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblDateFinish.AutoSize = True
        Me.tlpHeader.SetColumnSpan(Me.lblDateFinish, 2)
        Me.lblDateFinish.Location = New System.Drawing.Point(439, 45)
        Me.lblDateFinish.Name = "lblDateFinish"
        Me.lblDateFinish.Size = New System.Drawing.Size(114, 13)
        Me.lblDateFinish.TabIndex = 11
        Me.lblDateFinish.Text = "Договор продлен до:"
        '
        'lblNumber
        '
        Me.lblNumber.AutoSize = True
        Me.lblNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNumber.Location = New System.Drawing.Point(414, 15)
        Me.lblNumber.Margin = New System.Windows.Forms.Padding(2)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(18, 22)
        Me.lblNumber.TabIndex = 3
        Me.lblNumber.Text = "№"
        Me.lblNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tlpPay
        '
        Me.tlpPay.AutoSize = True
        Me.tlpPay.ColumnCount = 5
        Me.tlpPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPay.Controls.Add(Me.tlpDatePay, 1, 2)
        Me.tlpPay.Controls.Add(Me.cmbRegularity, 3, 1)
        Me.tlpPay.Controls.Add(Me.lblPaymentType, 0, 0)
        Me.tlpPay.Controls.Add(Me.cmbPaymentType, 1, 0)
        Me.tlpPay.Controls.Add(Me.tlpPayDay, 3, 2)
        Me.tlpPay.Controls.Add(Me.lblAmount, 0, 1)
        Me.tlpPay.Controls.Add(Me.txtSalary, 1, 1)
        Me.tlpPay.Controls.Add(Me.lblDatePay, 0, 2)
        Me.tlpPay.Controls.Add(Me.lblAmountRub, 2, 1)
        Me.tlpPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPay.Location = New System.Drawing.Point(0, 71)
        Me.tlpPay.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPay.Name = "tlpPay"
        Me.tlpPay.RowCount = 3
        Me.tlpPay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPay.Size = New System.Drawing.Size(659, 107)
        Me.tlpPay.TabIndex = 83
        '
        'tlpDatePay
        '
        Me.tlpDatePay.AutoSize = True
        Me.tlpDatePay.ColumnCount = 2
        Me.tlpDatePay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDatePay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDatePay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDatePay.Controls.Add(Me.cmbDateOnContractPay, 0, 0)
        Me.tlpDatePay.Controls.Add(Me.mtbDateOnContractPay, 0, 1)
        Me.tlpDatePay.Controls.Add(Me.dpDateOnContractPay, 1, 1)
        Me.tlpDatePay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDatePay.Location = New System.Drawing.Point(150, 54)
        Me.tlpDatePay.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpDatePay.Name = "tlpDatePay"
        Me.tlpDatePay.RowCount = 2
        Me.tlpDatePay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDatePay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDatePay.Size = New System.Drawing.Size(156, 53)
        Me.tlpDatePay.TabIndex = 84
        '
        'cmbDateOnContractPay
        '
        Me.tlpDatePay.SetColumnSpan(Me.cmbDateOnContractPay, 2)
        Me.cmbDateOnContractPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDateOnContractPay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateOnContractPay.FormattingEnabled = True
        Me.cmbDateOnContractPay.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31", "Последний день"})
        Me.cmbDateOnContractPay.Location = New System.Drawing.Point(3, 3)
        Me.cmbDateOnContractPay.Name = "cmbDateOnContractPay"
        Me.cmbDateOnContractPay.Size = New System.Drawing.Size(150, 21)
        Me.cmbDateOnContractPay.TabIndex = 71
        Me.cmbDateOnContractPay.Visible = False
        '
        'mtbDateOnContractPay
        '
        Me.mtbDateOnContractPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDateOnContractPay.Location = New System.Drawing.Point(3, 30)
        Me.mtbDateOnContractPay.Mask = "00/00/0000"
        Me.mtbDateOnContractPay.Name = "mtbDateOnContractPay"
        Me.mtbDateOnContractPay.Size = New System.Drawing.Size(71, 20)
        Me.mtbDateOnContractPay.TabIndex = 74
        '
        'cmbRegularity
        '
        Me.cmbRegularity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbRegularity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegularity.Location = New System.Drawing.Point(340, 30)
        Me.cmbRegularity.Name = "cmbRegularity"
        Me.cmbRegularity.Size = New System.Drawing.Size(150, 21)
        Me.cmbRegularity.TabIndex = 70
        Me.cmbRegularity.Visible = False
        '
        'lblPaymentType
        '
        Me.lblPaymentType.AutoSize = True
        Me.lblPaymentType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPaymentType.Location = New System.Drawing.Point(2, 2)
        Me.lblPaymentType.Margin = New System.Windows.Forms.Padding(2)
        Me.lblPaymentType.Name = "lblPaymentType"
        Me.lblPaymentType.Size = New System.Drawing.Size(146, 23)
        Me.lblPaymentType.TabIndex = 14
        Me.lblPaymentType.Text = "Тип оплаты:"
        Me.lblPaymentType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbPaymentType
        '
        Me.tlpPay.SetColumnSpan(Me.cmbPaymentType, 4)
        Me.cmbPaymentType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPaymentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentType.FormattingEnabled = True
        Me.cmbPaymentType.Items.AddRange(New Object() {"Фиксированная сумма", "Почасовая плата", "В зависимости от выполненных работ, согласно актам", "в зависимости от оказанных услуг, согласно актам"})
        Me.cmbPaymentType.Location = New System.Drawing.Point(153, 3)
        Me.cmbPaymentType.Name = "cmbPaymentType"
        Me.cmbPaymentType.Size = New System.Drawing.Size(503, 21)
        Me.cmbPaymentType.TabIndex = 15
        '
        'tlpPayDay
        '
        Me.tlpPayDay.AutoSize = True
        Me.tlpPayDay.ColumnCount = 1
        Me.tlpPay.SetColumnSpan(Me.tlpPayDay, 2)
        Me.tlpPayDay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPayDay.Controls.Add(Me.lblInfoPayment, 0, 1)
        Me.tlpPayDay.Controls.Add(Me.cmbInfoPayment, 0, 0)
        Me.tlpPayDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPayDay.Location = New System.Drawing.Point(337, 54)
        Me.tlpPayDay.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPayDay.Name = "tlpPayDay"
        Me.tlpPayDay.RowCount = 2
        Me.tlpPayDay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPayDay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPayDay.Size = New System.Drawing.Size(322, 53)
        Me.tlpPayDay.TabIndex = 84
        '
        'lblInfoPayment
        '
        Me.lblInfoPayment.AutoSize = True
        Me.lblInfoPayment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfoPayment.Location = New System.Drawing.Point(2, 29)
        Me.lblInfoPayment.Margin = New System.Windows.Forms.Padding(2)
        Me.lblInfoPayment.Name = "lblInfoPayment"
        Me.lblInfoPayment.Size = New System.Drawing.Size(318, 22)
        Me.lblInfoPayment.TabIndex = 76
        Me.lblInfoPayment.Text = "число месяца, следующего за месяцем оказания услуг "
        Me.lblInfoPayment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbInfoPayment
        '
        Me.cmbInfoPayment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbInfoPayment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInfoPayment.FormattingEnabled = True
        Me.cmbInfoPayment.Location = New System.Drawing.Point(3, 3)
        Me.cmbInfoPayment.Name = "cmbInfoPayment"
        Me.cmbInfoPayment.Size = New System.Drawing.Size(316, 21)
        Me.cmbInfoPayment.TabIndex = 73
        '
        'lblAmount
        '
        Me.lblAmount.AutoSize = True
        Me.lblAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAmount.Location = New System.Drawing.Point(2, 29)
        Me.lblAmount.Margin = New System.Windows.Forms.Padding(2)
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Size = New System.Drawing.Size(146, 23)
        Me.lblAmount.TabIndex = 67
        Me.lblAmount.Text = "Размер вознаграждения:"
        Me.lblAmount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDatePay
        '
        Me.lblDatePay.AutoSize = True
        Me.lblDatePay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDatePay.Location = New System.Drawing.Point(2, 56)
        Me.lblDatePay.Margin = New System.Windows.Forms.Padding(2)
        Me.lblDatePay.Name = "lblDatePay"
        Me.lblDatePay.Size = New System.Drawing.Size(146, 49)
        Me.lblDatePay.TabIndex = 72
        Me.lblDatePay.Text = "Дата оплаты:"
        Me.lblDatePay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAmountRub
        '
        Me.lblAmountRub.AutoSize = True
        Me.lblAmountRub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAmountRub.Location = New System.Drawing.Point(308, 29)
        Me.lblAmountRub.Margin = New System.Windows.Forms.Padding(2)
        Me.lblAmountRub.Name = "lblAmountRub"
        Me.lblAmountRub.Size = New System.Drawing.Size(27, 23)
        Me.lblAmountRub.TabIndex = 85
        Me.lblAmountRub.Text = "руб."
        Me.lblAmountRub.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpInfoAboutPay
        '
        Me.tlpInfoAboutPay.AutoSize = True
        Me.tlpInfoAboutPay.ColumnCount = 2
        Me.tlpInfoAboutPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpInfoAboutPay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpInfoAboutPay.Controls.Add(Me.cmbHolidayPay, 1, 0)
        Me.tlpInfoAboutPay.Controls.Add(Me.lblInfoAboutHolidayPay, 0, 0)
        Me.tlpInfoAboutPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpInfoAboutPay.Location = New System.Drawing.Point(0, 178)
        Me.tlpInfoAboutPay.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpInfoAboutPay.Name = "tlpInfoAboutPay"
        Me.tlpInfoAboutPay.RowCount = 1
        Me.tlpInfoAboutPay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpInfoAboutPay.Size = New System.Drawing.Size(659, 25)
        Me.tlpInfoAboutPay.TabIndex = 85
        '
        'cmbHolidayPay
        '
        Me.cmbHolidayPay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHolidayPay.FormattingEnabled = True
        Me.cmbHolidayPay.Items.AddRange(New Object() {"", "до выходного/праздника", "после выходного/праздника", "день в день"})
        Me.cmbHolidayPay.Location = New System.Drawing.Point(406, 2)
        Me.cmbHolidayPay.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbHolidayPay.Name = "cmbHolidayPay"
        Me.cmbHolidayPay.Size = New System.Drawing.Size(203, 21)
        Me.cmbHolidayPay.TabIndex = 0
        '
        'lblInfoAboutHolidayPay
        '
        Me.lblInfoAboutHolidayPay.AutoSize = True
        Me.lblInfoAboutHolidayPay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfoAboutHolidayPay.Location = New System.Drawing.Point(3, 0)
        Me.lblInfoAboutHolidayPay.Name = "lblInfoAboutHolidayPay"
        Me.lblInfoAboutHolidayPay.Size = New System.Drawing.Size(398, 25)
        Me.lblInfoAboutHolidayPay.TabIndex = 1
        Me.lblInfoAboutHolidayPay.Text = "Если дата оплаты выпадает на выходной или праздничный день, то платить:"
        Me.lblInfoAboutHolidayPay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 3
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpButtons.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Location = New System.Drawing.Point(0, 280)
        Me.tlpButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(669, 43)
        Me.tlpButtons.TabIndex = 1
        '
        'dpDateStart
        '
        Me.dpDateStart.DateFormat = OBVEVO.Common.Util.DateFormat.DD_MM_YYYY_dots
        Me.dpDateStart.Location = New System.Drawing.Point(230, 44)
        Me.dpDateStart.Margin = New System.Windows.Forms.Padding(5)
        Me.dpDateStart.Name = "dpDateStart"
        Me.dpDateStart.Size = New System.Drawing.Size(16, 16)
        Me.dpDateStart.TabIndex = 10
        '
        'dpDateFinish
        '
        Me.dpDateFinish.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.dpDateFinish.DateFormat = OBVEVO.Common.Util.DateFormat.DD_MM_YYYY_dots
        Me.dpDateFinish.Location = New System.Drawing.Point(637, 44)
        Me.dpDateFinish.Margin = New System.Windows.Forms.Padding(0)
        Me.dpDateFinish.Name = "dpDateFinish"
        Me.dpDateFinish.Size = New System.Drawing.Size(16, 16)
        Me.dpDateFinish.TabIndex = 13
        '
        'dpDateContract
        '
        Me.dpDateContract.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.dpDateContract.DateFormat = OBVEVO.Common.Util.DateFormat.DD_MM_YYYY_dots
        Me.dpDateContract.Location = New System.Drawing.Point(637, 18)
        Me.dpDateContract.Margin = New System.Windows.Forms.Padding(0)
        Me.dpDateContract.Name = "dpDateContract"
        Me.dpDateContract.Size = New System.Drawing.Size(16, 16)
        Me.dpDateContract.TabIndex = 7
        '
        'dpDateOnContractPay
        '
        Me.dpDateOnContractPay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.dpDateOnContractPay.DateFormat = OBVEVO.Common.Util.DateFormat.DD_MM_YYYY_dots
        Me.dpDateOnContractPay.Location = New System.Drawing.Point(77, 32)
        Me.dpDateOnContractPay.Margin = New System.Windows.Forms.Padding(0)
        Me.dpDateOnContractPay.Name = "dpDateOnContractPay"
        Me.dpDateOnContractPay.Size = New System.Drawing.Size(16, 16)
        Me.dpDateOnContractPay.TabIndex = 75
        '
        'txtSalary
        '
        Me.txtSalary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSalary.Location = New System.Drawing.Point(153, 30)
        Me.txtSalary.MaxLength = 18
        Me.txtSalary.Name = "txtSalary"
        Me.txtSalary.Size = New System.Drawing.Size(150, 20)
        Me.txtSalary.TabIndex = 69
        Me.txtSalary.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormAddNewContractForManProcTeam
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(669, 323)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAddNewContractForManProcTeam"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Дополнительное соглашение к договору на оказание услуг"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpAllInfo.ResumeLayout(False)
        Me.tlpAllInfo.PerformLayout()
        Me.tlpNotes.ResumeLayout(False)
        Me.tlpNotes.PerformLayout()
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        Me.tlpPay.ResumeLayout(False)
        Me.tlpPay.PerformLayout()
        Me.tlpDatePay.ResumeLayout(False)
        Me.tlpDatePay.PerformLayout()
        Me.tlpPayDay.ResumeLayout(False)
        Me.tlpPayDay.PerformLayout()
        Me.tlpInfoAboutPay.ResumeLayout(False)
        Me.tlpInfoAboutPay.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents cmbPaymentType As ComboBox
    Friend WithEvents lblPaymentType As Label
    Friend WithEvents dpDateFinish As OBVEVO.Common.DatePicker
    Friend WithEvents mtbDateFinish As MaskedTextBox
    Friend WithEvents lblDateFinish As Label
    Friend WithEvents dpDateStart As OBVEVO.Common.DatePicker
    Friend WithEvents mtbDateStart As MaskedTextBox
    Friend WithEvents lblDateStart As Label
    Friend WithEvents txtNote As TextBox
    Friend WithEvents lblNote As Label
    Friend WithEvents lblInfoPayment As Label
    Friend WithEvents dpDateOnContractPay As OBVEVO.Common.DatePicker
    Friend WithEvents mtbDateOnContractPay As MaskedTextBox
    Friend WithEvents cmbInfoPayment As ComboBox
    Friend WithEvents cmbDateOnContractPay As ComboBox
    Friend WithEvents lblDatePay As Label
    Friend WithEvents cmbRegularity As ComboBox
    Friend WithEvents lblAmount As Label
    Friend WithEvents txtSalary As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents tipValidation As ToolTip
    Friend WithEvents lblInfo As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtNameContract As TextBox
    Friend WithEvents lblNumber As Label
    Friend WithEvents txtNumber As TextBox
    Friend WithEvents lblFrom As Label
    Friend WithEvents mtbDateContract As MaskedTextBox
    Friend WithEvents dpDateContract As OBVEVO.Common.DatePicker
    Friend WithEvents tlpDatePay As TableLayoutPanel
    Friend WithEvents tlpPay As TableLayoutPanel
    Friend WithEvents tlpHeader As TableLayoutPanel
    Friend WithEvents tlpNotes As TableLayoutPanel
    Friend WithEvents tlpPayDay As TableLayoutPanel
    Friend WithEvents lblAmountRub As Label
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpAllInfo As TableLayoutPanel
    Friend WithEvents tlpInfoAboutPay As TableLayoutPanel
    Friend WithEvents cmbHolidayPay As ComboBox
    Friend WithEvents lblInfoAboutHolidayPay As Label
End Class
End Namespace
