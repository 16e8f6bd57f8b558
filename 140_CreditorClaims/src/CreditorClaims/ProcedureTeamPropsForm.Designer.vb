Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcedureTeamPropsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtINN As System.Windows.Forms.TextBox
    Friend WithEvents chOrg As System.Windows.Forms.CheckBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtAccreditation As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMiddlename As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFirstname As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLastname As System.Windows.Forms.TextBox
    Friend WithEvents lblLastname As System.Windows.Forms.Label
    Friend WithEvents cmbPaymentType As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtContract As System.Windows.Forms.TextBox
    Friend WithEvents lblContract As System.Windows.Forms.Label
    Friend WithEvents cbEventKind As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents dtpDealDate As Global.OBVEVO.Common.DatePicker
    Friend WithEvents dtpDealFinalDate As Global.OBVEVO.Common.DatePicker
    Friend WithEvents mtbDealFinalDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDealStartDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents cmbEventDesc As System.Windows.Forms.ComboBox
    Friend WithEvents txtKind As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents dtpDateDogovor As Global.OBVEVO.Common.DatePicker
    Friend WithEvents mtbDealDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDealNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tabDogovor As System.Windows.Forms.TabPage
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lnkLblExtendContract As System.Windows.Forms.LinkLabel
    Friend WithEvents dpCourtDate As Global.OBVEVO.Common.DatePicker
    Friend WithEvents mtbCourtDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lbCourtDate As System.Windows.Forms.Label
    Friend WithEvents cbTerminated As System.Windows.Forms.CheckBox
    Friend WithEvents dtpTerminationDate As Global.OBVEVO.Common.DatePicker
    Friend WithEvents mtbTerminationDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lnkLblTermination As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlRewardCondition As System.Windows.Forms.Panel
    Friend WithEvents txtCreditorNames As TextBox
    Friend WithEvents lblCreditorsName As Label
    Friend WithEvents cmbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents lblInfoAboutCurClaim As System.Windows.Forms.Label
    Friend WithEvents cmbQueueName As System.Windows.Forms.ComboBox
    Friend WithEvents chbIsCreateCurClaim As System.Windows.Forms.CheckBox
    Friend WithEvents lblCategory As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents cmbSalarySource As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cmbHolidayPay As ComboBox
    Friend WithEvents Label18 As Label
    Friend WithEvents lblInfoPayment As Label
    Friend WithEvents dtpDateOnContractPay As Global.OBVEVO.Common.DatePicker
    Friend WithEvents mtbDateOnContractPay As MaskedTextBox
    Friend WithEvents cmbInfoPayment As ComboBox
    Friend WithEvents cmbDateOnContractPay As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents cbRegularity As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtSalary As Global.OBVEVO.Common.CurrencyTextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents tabNote As System.Windows.Forms.TabPage

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tabProps = New System.Windows.Forms.TabControl()
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
        Me.dpCourtDate = New Global.OBVEVO.Common.DatePicker()
        Me.mtbCourtDate = New System.Windows.Forms.MaskedTextBox()
        Me.lbCourtDate = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtINN = New System.Windows.Forms.TextBox()
        Me.chOrg = New System.Windows.Forms.CheckBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtAccreditation = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtMiddlename = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFirstname = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLastname = New System.Windows.Forms.TextBox()
        Me.lblLastname = New System.Windows.Forms.Label()
        Me.tabDogovor = New System.Windows.Forms.TabPage()
        Me.lnkLblTermination = New System.Windows.Forms.LinkLabel()
        Me.dtpTerminationDate = New Global.OBVEVO.Common.DatePicker()
        Me.mtbTerminationDate = New System.Windows.Forms.MaskedTextBox()
        Me.cbTerminated = New System.Windows.Forms.CheckBox()
        Me.lnkLblExtendContract = New System.Windows.Forms.LinkLabel()
        Me.cmbPaymentType = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtContract = New System.Windows.Forms.TextBox()
        Me.lblContract = New System.Windows.Forms.Label()
        Me.cbEventKind = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.dtpDealDate = New Global.OBVEVO.Common.DatePicker()
        Me.dtpDealFinalDate = New Global.OBVEVO.Common.DatePicker()
        Me.mtbDealFinalDate = New System.Windows.Forms.MaskedTextBox()
        Me.mtbDealStartDate = New System.Windows.Forms.MaskedTextBox()
        Me.cmbEventDesc = New System.Windows.Forms.ComboBox()
        Me.txtKind = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.dtpDateDogovor = New Global.OBVEVO.Common.DatePicker()
        Me.mtbDealDate = New System.Windows.Forms.MaskedTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtDealNumber = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tabNote = New System.Windows.Forms.TabPage()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlRewardCondition = New System.Windows.Forms.Panel()
        Me.txtCreditorNames = New System.Windows.Forms.TextBox()
        Me.lblCreditorsName = New System.Windows.Forms.Label()
        Me.cmbCategory = New System.Windows.Forms.ComboBox()
        Me.lblInfoAboutCurClaim = New System.Windows.Forms.Label()
        Me.cmbQueueName = New System.Windows.Forms.ComboBox()
        Me.chbIsCreateCurClaim = New System.Windows.Forms.CheckBox()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cmbSalarySource = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbHolidayPay = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblInfoPayment = New System.Windows.Forms.Label()
        Me.dtpDateOnContractPay = New Global.OBVEVO.Common.DatePicker()
        Me.mtbDateOnContractPay = New System.Windows.Forms.MaskedTextBox()
        Me.cmbInfoPayment = New System.Windows.Forms.ComboBox()
        Me.cmbDateOnContractPay = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cbRegularity = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSalary = New Global.OBVEVO.Common.CurrencyTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tabProps.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.tabDogovor.SuspendLayout()
        Me.tabNote.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlRewardCondition.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabProps
        '
        Me.tabProps.Controls.Add(Me.tabPropsGeneral)
        Me.tabProps.Controls.Add(Me.tabDogovor)
        Me.tabProps.Controls.Add(Me.tabNote)
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(633, 502)
        Me.tabProps.TabIndex = 0
        Me.tabProps.TabStop = False
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.dpCourtDate)
        Me.tabPropsGeneral.Controls.Add(Me.mtbCourtDate)
        Me.tabPropsGeneral.Controls.Add(Me.lbCourtDate)
        Me.tabPropsGeneral.Controls.Add(Me.Label14)
        Me.tabPropsGeneral.Controls.Add(Me.LinkLabel1)
        Me.tabPropsGeneral.Controls.Add(Me.Label8)
        Me.tabPropsGeneral.Controls.Add(Me.txtINN)
        Me.tabPropsGeneral.Controls.Add(Me.chOrg)
        Me.tabPropsGeneral.Controls.Add(Me.lblDescription)
        Me.tabPropsGeneral.Controls.Add(Me.txtDescription)
        Me.tabPropsGeneral.Controls.Add(Me.txtAccreditation)
        Me.tabPropsGeneral.Controls.Add(Me.Label6)
        Me.tabPropsGeneral.Controls.Add(Me.txtMiddlename)
        Me.tabPropsGeneral.Controls.Add(Me.Label2)
        Me.tabPropsGeneral.Controls.Add(Me.txtFirstname)
        Me.tabPropsGeneral.Controls.Add(Me.Label1)
        Me.tabPropsGeneral.Controls.Add(Me.txtLastname)
        Me.tabPropsGeneral.Controls.Add(Me.lblLastname)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(625, 474)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = " Общие "
        '
        'dpCourtDate
        '
        Me.dpCourtDate.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dpCourtDate.Location = New System.Drawing.Point(437, 198)
        Me.dpCourtDate.Name = "dpCourtDate"
        Me.dpCourtDate.Size = New System.Drawing.Size(16, 16)
        Me.dpCourtDate.TabIndex = 66
        '
        'mtbCourtDate
        '
        Me.mtbCourtDate.Location = New System.Drawing.Point(354, 196)
        Me.mtbCourtDate.Mask = "00/00/0000"
        Me.mtbCourtDate.Name = "mtbCourtDate"
        Me.mtbCourtDate.Size = New System.Drawing.Size(76, 21)
        Me.mtbCourtDate.TabIndex = 65
        '
        'lbCourtDate
        '
        Me.lbCourtDate.AutoSize = True
        Me.lbCourtDate.Location = New System.Drawing.Point(14, 200)
        Me.lbCourtDate.Name = "lbCourtDate"
        Me.lbCourtDate.Size = New System.Drawing.Size(335, 13)
        Me.lbCourtDate.TabIndex = 64
        Me.lbCourtDate.Text = "Дата судебного акта, на основании которого привлечено лицо:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(248, 16)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Привлеченный специалист/организация"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(256, 32)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(139, 13)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Выбрать из контрагентов"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(14, 128)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = " ИНН:"
        '
        'txtINN
        '
        Me.txtINN.Location = New System.Drawing.Point(164, 124)
        Me.txtINN.MaxLength = 12
        Me.txtINN.Name = "txtINN"
        Me.txtINN.Size = New System.Drawing.Size(168, 21)
        Me.txtINN.TabIndex = 5
        Me.txtINN.WordWrap = False
        '
        'chOrg
        '
        Me.chOrg.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chOrg.Location = New System.Drawing.Point(164, 28)
        Me.chOrg.Name = "chOrg"
        Me.chOrg.Size = New System.Drawing.Size(104, 20)
        Me.chOrg.TabIndex = 0
        Me.chOrg.Text = "Организация"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(14, 176)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(90, 13)
        Me.lblDescription.TabIndex = 10
        Me.lblDescription.Text = "Характер услуг:"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(164, 172)
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(453, 21)
        Me.txtDescription.TabIndex = 7
        '
        'txtAccreditation
        '
        Me.txtAccreditation.Location = New System.Drawing.Point(164, 148)
        Me.txtAccreditation.MaxLength = 100
        Me.txtAccreditation.Name = "txtAccreditation"
        Me.txtAccreditation.Size = New System.Drawing.Size(453, 21)
        Me.txtAccreditation.TabIndex = 6
        Me.txtAccreditation.WordWrap = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Сведения об аккредитации:"
        '
        'txtMiddlename
        '
        Me.txtMiddlename.Location = New System.Drawing.Point(164, 100)
        Me.txtMiddlename.MaxLength = 100
        Me.txtMiddlename.Name = "txtMiddlename"
        Me.txtMiddlename.Size = New System.Drawing.Size(168, 21)
        Me.txtMiddlename.TabIndex = 4
        Me.txtMiddlename.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Отчество:"
        '
        'txtFirstname
        '
        Me.txtFirstname.Location = New System.Drawing.Point(164, 76)
        Me.txtFirstname.MaxLength = 100
        Me.txtFirstname.Name = "txtFirstname"
        Me.txtFirstname.Size = New System.Drawing.Size(168, 21)
        Me.txtFirstname.TabIndex = 3
        Me.txtFirstname.WordWrap = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Имя:"
        '
        'txtLastname
        '
        Me.txtLastname.Location = New System.Drawing.Point(164, 52)
        Me.txtLastname.MaxLength = 255
        Me.txtLastname.Name = "txtLastname"
        Me.txtLastname.Size = New System.Drawing.Size(453, 21)
        Me.txtLastname.TabIndex = 2
        Me.txtLastname.WordWrap = False
        '
        'lblLastname
        '
        Me.lblLastname.AutoSize = True
        Me.lblLastname.Location = New System.Drawing.Point(14, 56)
        Me.lblLastname.Name = "lblLastname"
        Me.lblLastname.Size = New System.Drawing.Size(55, 13)
        Me.lblLastname.TabIndex = 1
        Me.lblLastname.Text = "Фамилия:"
        '
        'tabDogovor
        '
        Me.tabDogovor.Controls.Add(Me.pnlRewardCondition)
        Me.tabDogovor.Controls.Add(Me.lnkLblTermination)
        Me.tabDogovor.Controls.Add(Me.dtpTerminationDate)
        Me.tabDogovor.Controls.Add(Me.mtbTerminationDate)
        Me.tabDogovor.Controls.Add(Me.cbTerminated)
        Me.tabDogovor.Controls.Add(Me.lnkLblExtendContract)
        Me.tabDogovor.Controls.Add(Me.cmbPaymentType)
        Me.tabDogovor.Controls.Add(Me.Label17)
        Me.tabDogovor.Controls.Add(Me.Label19)
        Me.tabDogovor.Controls.Add(Me.txtContract)
        Me.tabDogovor.Controls.Add(Me.lblContract)
        Me.tabDogovor.Controls.Add(Me.cbEventKind)
        Me.tabDogovor.Controls.Add(Me.Label15)
        Me.tabDogovor.Controls.Add(Me.Label12)
        Me.tabDogovor.Controls.Add(Me.Label11)
        Me.tabDogovor.Controls.Add(Me.dtpDealDate)
        Me.tabDogovor.Controls.Add(Me.dtpDealFinalDate)
        Me.tabDogovor.Controls.Add(Me.mtbDealFinalDate)
        Me.tabDogovor.Controls.Add(Me.mtbDealStartDate)
        Me.tabDogovor.Controls.Add(Me.cmbEventDesc)
        Me.tabDogovor.Controls.Add(Me.txtKind)
        Me.tabDogovor.Controls.Add(Me.Label4)
        Me.tabDogovor.Controls.Add(Me.Label10)
        Me.tabDogovor.Controls.Add(Me.dtpDateDogovor)
        Me.tabDogovor.Controls.Add(Me.mtbDealDate)
        Me.tabDogovor.Controls.Add(Me.Label9)
        Me.tabDogovor.Controls.Add(Me.txtDealNumber)
        Me.tabDogovor.Controls.Add(Me.Label13)
        Me.tabDogovor.Location = New System.Drawing.Point(4, 24)
        Me.tabDogovor.Name = "tabDogovor"
        Me.tabDogovor.Size = New System.Drawing.Size(625, 474)
        Me.tabDogovor.TabIndex = 0
        Me.tabDogovor.Text = " Договор "
        '
        'lnkLblTermination
        '
        Me.lnkLblTermination.Location = New System.Drawing.Point(311, 165)
        Me.lnkLblTermination.Name = "lnkLblTermination"
        Me.lnkLblTermination.Size = New System.Drawing.Size(306, 28)
        Me.lnkLblTermination.TabIndex = 83
        Me.lnkLblTermination.TabStop = True
        Me.lnkLblTermination.Text = "Расторжение договора"
        Me.lnkLblTermination.Visible = False
        '
        'dtpTerminationDate
        '
        Me.dtpTerminationDate.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dtpTerminationDate.Location = New System.Drawing.Point(279, 161)
        Me.dtpTerminationDate.Name = "dtpTerminationDate"
        Me.dtpTerminationDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpTerminationDate.TabIndex = 82
        '
        'mtbTerminationDate
        '
        Me.mtbTerminationDate.Enabled = False
        Me.mtbTerminationDate.Location = New System.Drawing.Point(197, 159)
        Me.mtbTerminationDate.Mask = "00/00/0000"
        Me.mtbTerminationDate.Name = "mtbTerminationDate"
        Me.mtbTerminationDate.Size = New System.Drawing.Size(76, 21)
        Me.mtbTerminationDate.TabIndex = 81
        '
        'cbTerminated
        '
        Me.cbTerminated.AutoSize = True
        Me.cbTerminated.Location = New System.Drawing.Point(11, 161)
        Me.cbTerminated.Name = "cbTerminated"
        Me.cbTerminated.Size = New System.Drawing.Size(181, 17)
        Me.cbTerminated.TabIndex = 80
        Me.cbTerminated.Text = "Договор досрочно расторгнут"
        Me.cbTerminated.UseVisualStyleBackColor = True
        '
        'lnkLblExtendContract
        '
        Me.lnkLblExtendContract.AutoSize = True
        Me.lnkLblExtendContract.Location = New System.Drawing.Point(162, 132)
        Me.lnkLblExtendContract.Name = "lnkLblExtendContract"
        Me.lnkLblExtendContract.Size = New System.Drawing.Size(158, 13)
        Me.lnkLblExtendContract.TabIndex = 79
        Me.lnkLblExtendContract.TabStop = True
        Me.lnkLblExtendContract.Text = "Дополнительные соглашения"
        '
        'cmbPaymentType
        '
        Me.cmbPaymentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentType.FormattingEnabled = True
        Me.cmbPaymentType.Items.AddRange(New Object() {"Фиксированная сумма", "Почасовая плата", "В зависимости от выполненных работ, согласно актам", "в зависимости от оказанных услуг, согласно актам"})
        Me.cmbPaymentType.Location = New System.Drawing.Point(164, 215)
        Me.cmbPaymentType.Name = "cmbPaymentType"
        Me.cmbPaymentType.Size = New System.Drawing.Size(327, 21)
        Me.cmbPaymentType.TabIndex = 54
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(16, 223)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(70, 13)
        Me.Label17.TabIndex = 53
        Me.Label17.Text = "Тип оплаты:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label19.Location = New System.Drawing.Point(8, 196)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(159, 13)
        Me.Label19.TabIndex = 52
        Me.Label19.Text = "Условия вознаграждения"
        '
        'txtContract
        '
        Me.txtContract.Location = New System.Drawing.Point(164, 87)
        Me.txtContract.MaxLength = 1000
        Me.txtContract.Multiline = True
        Me.txtContract.Name = "txtContract"
        Me.txtContract.ReadOnly = True
        Me.txtContract.Size = New System.Drawing.Size(453, 42)
        Me.txtContract.TabIndex = 51
        Me.txtContract.TabStop = False
        '
        'lblContract
        '
        Me.lblContract.AutoSize = True
        Me.lblContract.Location = New System.Drawing.Point(16, 91)
        Me.lblContract.Name = "lblContract"
        Me.lblContract.Size = New System.Drawing.Size(108, 13)
        Me.lblContract.TabIndex = 50
        Me.lblContract.Text = "Графа в отчете АУ:"
        '
        'cbEventKind
        '
        Me.cbEventKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEventKind.Location = New System.Drawing.Point(301, 59)
        Me.cbEventKind.Name = "cbEventKind"
        Me.cbEventKind.Size = New System.Drawing.Size(90, 21)
        Me.cbEventKind.TabIndex = 43
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 63)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(87, 13)
        Me.Label15.TabIndex = 49
        Me.Label15.Text = "Срок действия:"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(280, 59)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(20, 21)
        Me.Label12.TabIndex = 48
        Me.Label12.Text = "по"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(162, 59)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(8, 21)
        Me.Label11.TabIndex = 47
        Me.Label11.Text = "c"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDealDate
        '
        Me.dtpDealDate.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dtpDealDate.Location = New System.Drawing.Point(258, 59)
        Me.dtpDealDate.Name = "dtpDealDate"
        Me.dtpDealDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpDealDate.TabIndex = 42
        '
        'dtpDealFinalDate
        '
        Me.dtpDealFinalDate.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dtpDealFinalDate.Location = New System.Drawing.Point(496, 59)
        Me.dtpDealFinalDate.Name = "dtpDealFinalDate"
        Me.dtpDealFinalDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpDealFinalDate.TabIndex = 46
        '
        'mtbDealFinalDate
        '
        Me.mtbDealFinalDate.Location = New System.Drawing.Point(423, 59)
        Me.mtbDealFinalDate.Mask = "00/00/0000"
        Me.mtbDealFinalDate.Name = "mtbDealFinalDate"
        Me.mtbDealFinalDate.Size = New System.Drawing.Size(68, 21)
        Me.mtbDealFinalDate.TabIndex = 44
        '
        'mtbDealStartDate
        '
        Me.mtbDealStartDate.Location = New System.Drawing.Point(174, 59)
        Me.mtbDealStartDate.Mask = "00/00/0000"
        Me.mtbDealStartDate.Name = "mtbDealStartDate"
        Me.mtbDealStartDate.Size = New System.Drawing.Size(76, 21)
        Me.mtbDealStartDate.TabIndex = 41
        '
        'cmbEventDesc
        '
        Me.cmbEventDesc.Items.AddRange(New Object() {"окончание процедуры"})
        Me.cmbEventDesc.Location = New System.Drawing.Point(406, 59)
        Me.cmbEventDesc.MaxLength = 100
        Me.cmbEventDesc.Name = "cmbEventDesc"
        Me.cmbEventDesc.Size = New System.Drawing.Size(207, 21)
        Me.cmbEventDesc.TabIndex = 45
        '
        'txtKind
        '
        Me.txtKind.Location = New System.Drawing.Point(164, 31)
        Me.txtKind.MaxLength = 100
        Me.txtKind.Name = "txtKind"
        Me.txtKind.Size = New System.Drawing.Size(232, 21)
        Me.txtKind.TabIndex = 34
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Наименование:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(492, 31)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 21)
        Me.Label10.TabIndex = 39
        Me.Label10.Text = "от"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateDogovor
        '
        Me.dtpDateDogovor.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dtpDateDogovor.Location = New System.Drawing.Point(591, 31)
        Me.dtpDateDogovor.Name = "dtpDateDogovor"
        Me.dtpDateDogovor.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateDogovor.TabIndex = 37
        '
        'mtbDealDate
        '
        Me.mtbDealDate.Location = New System.Drawing.Point(515, 31)
        Me.mtbDealDate.Mask = "00/00/0000"
        Me.mtbDealDate.Name = "mtbDealDate"
        Me.mtbDealDate.Size = New System.Drawing.Size(72, 21)
        Me.mtbDealDate.TabIndex = 36
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(405, 31)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(16, 21)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "№"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtDealNumber
        '
        Me.txtDealNumber.Location = New System.Drawing.Point(423, 31)
        Me.txtDealNumber.Name = "txtDealNumber"
        Me.txtDealNumber.Size = New System.Drawing.Size(68, 21)
        Me.txtDealNumber.TabIndex = 35
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(132, 16)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Реквизиты договора"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabNote
        '
        Me.tabNote.Controls.Add(Me.txtNotes)
        Me.tabNote.Controls.Add(Me.Label21)
        Me.tabNote.Location = New System.Drawing.Point(4, 24)
        Me.tabNote.Name = "tabNote"
        Me.tabNote.Size = New System.Drawing.Size(625, 474)
        Me.tabNote.TabIndex = 0
        Me.tabNote.Text = " Примечание "
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(8, 26)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(599, 401)
        Me.txtNotes.TabIndex = 1
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(8, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(299, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Данная информация не попадает в печатные документы"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 506)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(633, 36)
        Me.Panel1.TabIndex = 90
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(514, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 110
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(410, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 100
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'pnlRewardCondition
        '
        Me.pnlRewardCondition.Controls.Add(Me.txtCreditorNames)
        Me.pnlRewardCondition.Controls.Add(Me.lblCreditorsName)
        Me.pnlRewardCondition.Controls.Add(Me.cmbCategory)
        Me.pnlRewardCondition.Controls.Add(Me.lblInfoAboutCurClaim)
        Me.pnlRewardCondition.Controls.Add(Me.cmbQueueName)
        Me.pnlRewardCondition.Controls.Add(Me.chbIsCreateCurClaim)
        Me.pnlRewardCondition.Controls.Add(Me.lblCategory)
        Me.pnlRewardCondition.Controls.Add(Me.Label20)
        Me.pnlRewardCondition.Controls.Add(Me.cmbSalarySource)
        Me.pnlRewardCondition.Controls.Add(Me.Label3)
        Me.pnlRewardCondition.Controls.Add(Me.cmbHolidayPay)
        Me.pnlRewardCondition.Controls.Add(Me.Label18)
        Me.pnlRewardCondition.Controls.Add(Me.lblInfoPayment)
        Me.pnlRewardCondition.Controls.Add(Me.dtpDateOnContractPay)
        Me.pnlRewardCondition.Controls.Add(Me.mtbDateOnContractPay)
        Me.pnlRewardCondition.Controls.Add(Me.cmbInfoPayment)
        Me.pnlRewardCondition.Controls.Add(Me.cmbDateOnContractPay)
        Me.pnlRewardCondition.Controls.Add(Me.Label16)
        Me.pnlRewardCondition.Controls.Add(Me.cbRegularity)
        Me.pnlRewardCondition.Controls.Add(Me.Label5)
        Me.pnlRewardCondition.Controls.Add(Me.txtSalary)
        Me.pnlRewardCondition.Controls.Add(Me.Label7)
        Me.pnlRewardCondition.Location = New System.Drawing.Point(3, 242)
        Me.pnlRewardCondition.Name = "pnlRewardCondition"
        Me.pnlRewardCondition.Size = New System.Drawing.Size(619, 229)
        Me.pnlRewardCondition.TabIndex = 84
        '
        'txtCreditorNames
        '
        Me.txtCreditorNames.Location = New System.Drawing.Point(162, 120)
        Me.txtCreditorNames.Name = "txtCreditorNames"
        Me.txtCreditorNames.Size = New System.Drawing.Size(452, 21)
        Me.txtCreditorNames.TabIndex = 100
        '
        'lblCreditorsName
        '
        Me.lblCreditorsName.AutoSize = True
        Me.lblCreditorsName.Location = New System.Drawing.Point(13, 120)
        Me.lblCreditorsName.Name = "lblCreditorsName"
        Me.lblCreditorsName.Size = New System.Drawing.Size(80, 13)
        Me.lblCreditorsName.TabIndex = 99
        Me.lblCreditorsName.Text = "Наименование"
        '
        'cmbCategory
        '
        Me.cmbCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategory.FormattingEnabled = True
        Me.cmbCategory.Location = New System.Drawing.Point(161, 164)
        Me.cmbCategory.Name = "cmbCategory"
        Me.cmbCategory.Size = New System.Drawing.Size(448, 21)
        Me.cmbCategory.TabIndex = 98
        '
        'lblInfoAboutCurClaim
        '
        Me.lblInfoAboutCurClaim.ForeColor = System.Drawing.Color.Red
        Me.lblInfoAboutCurClaim.Location = New System.Drawing.Point(17, 194)
        Me.lblInfoAboutCurClaim.Name = "lblInfoAboutCurClaim"
        Me.lblInfoAboutCurClaim.Size = New System.Drawing.Size(562, 32)
        Me.lblInfoAboutCurClaim.TabIndex = 97
        Me.lblInfoAboutCurClaim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbQueueName
        '
        Me.cmbQueueName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbQueueName.FormattingEnabled = True
        Me.cmbQueueName.Location = New System.Drawing.Point(194, 191)
        Me.cmbQueueName.Name = "cmbQueueName"
        Me.cmbQueueName.Size = New System.Drawing.Size(416, 21)
        Me.cmbQueueName.TabIndex = 96
        '
        'chbIsCreateCurClaim
        '
        Me.chbIsCreateCurClaim.AutoSize = True
        Me.chbIsCreateCurClaim.Location = New System.Drawing.Point(4, 195)
        Me.chbIsCreateCurClaim.Name = "chbIsCreateCurClaim"
        Me.chbIsCreateCurClaim.Size = New System.Drawing.Size(192, 17)
        Me.chbIsCreateCurClaim.TabIndex = 95
        Me.chbIsCreateCurClaim.Text = "Создавать текущие требования"
        Me.chbIsCreateCurClaim.UseVisualStyleBackColor = True
        '
        'lblCategory
        '
        Me.lblCategory.AutoSize = True
        Me.lblCategory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCategory.Location = New System.Drawing.Point(12, 164)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(71, 13)
        Me.lblCategory.TabIndex = 94
        Me.lblCategory.Text = "Назначение:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label20.Location = New System.Drawing.Point(4, 145)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(161, 13)
        Me.Label20.TabIndex = 93
        Me.Label20.Text = "Учет текущих требований"
        '
        'cmbSalarySource
        '
        Me.cmbSalarySource.Items.AddRange(New Object() {"Средства должника", "Средства арбитражного управляющего", "Средства кредитора", "Средства кредиторов", "Средства заявителя", "Средства от реализации объекта залога"})
        Me.cmbSalarySource.Location = New System.Drawing.Point(161, 94)
        Me.cmbSalarySource.MaxLength = 100
        Me.cmbSalarySource.Name = "cmbSalarySource"
        Me.cmbSalarySource.Size = New System.Drawing.Size(453, 21)
        Me.cmbSalarySource.TabIndex = 92
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 98)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 13)
        Me.Label3.TabIndex = 91
        Me.Label3.Text = "Источник оплаты:"
        '
        'cmbHolidayPay
        '
        Me.cmbHolidayPay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHolidayPay.FormattingEnabled = True
        Me.cmbHolidayPay.Items.AddRange(New Object() {"", "до выходного/праздника", "после выходного/праздника", "день в день"})
        Me.cmbHolidayPay.Location = New System.Drawing.Point(434, 65)
        Me.cmbHolidayPay.Name = "cmbHolidayPay"
        Me.cmbHolidayPay.Size = New System.Drawing.Size(180, 21)
        Me.cmbHolidayPay.TabIndex = 89
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(13, 69)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(413, 13)
        Me.Label18.TabIndex = 90
        Me.Label18.Text = "Если дата оплаты выпадает на выходной или праздничный день, то платить: "
        '
        'lblInfoPayment
        '
        Me.lblInfoPayment.AutoSize = True
        Me.lblInfoPayment.Location = New System.Drawing.Point(312, 34)
        Me.lblInfoPayment.Name = "lblInfoPayment"
        Me.lblInfoPayment.Size = New System.Drawing.Size(288, 13)
        Me.lblInfoPayment.TabIndex = 88
        Me.lblInfoPayment.Text = "число месяца, следующего за месяцем оказания услуг "
        '
        'dtpDateOnContractPay
        '
        Me.dtpDateOnContractPay.DateFormat = Global.OBVEVO.Common.Util.DateFormat.Standard
        Me.dtpDateOnContractPay.Location = New System.Drawing.Point(244, 30)
        Me.dtpDateOnContractPay.Name = "dtpDateOnContractPay"
        Me.dtpDateOnContractPay.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateOnContractPay.TabIndex = 87
        '
        'mtbDateOnContractPay
        '
        Me.mtbDateOnContractPay.Location = New System.Drawing.Point(161, 30)
        Me.mtbDateOnContractPay.Mask = "00/00/0000"
        Me.mtbDateOnContractPay.Name = "mtbDateOnContractPay"
        Me.mtbDateOnContractPay.Size = New System.Drawing.Size(76, 21)
        Me.mtbDateOnContractPay.TabIndex = 86
        '
        'cmbInfoPayment
        '
        Me.cmbInfoPayment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInfoPayment.FormattingEnabled = True
        Me.cmbInfoPayment.Location = New System.Drawing.Point(311, 31)
        Me.cmbInfoPayment.Name = "cmbInfoPayment"
        Me.cmbInfoPayment.Size = New System.Drawing.Size(303, 21)
        Me.cmbInfoPayment.TabIndex = 85
        '
        'cmbDateOnContractPay
        '
        Me.cmbDateOnContractPay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateOnContractPay.FormattingEnabled = True
        Me.cmbDateOnContractPay.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31", "Последний день"})
        Me.cmbDateOnContractPay.Location = New System.Drawing.Point(161, 31)
        Me.cmbDateOnContractPay.Name = "cmbDateOnContractPay"
        Me.cmbDateOnContractPay.Size = New System.Drawing.Size(144, 21)
        Me.cmbDateOnContractPay.TabIndex = 83
        Me.cmbDateOnContractPay.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(13, 35)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(78, 13)
        Me.Label16.TabIndex = 84
        Me.Label16.Text = "Дата оплаты:"
        '
        'cbRegularity
        '
        Me.cbRegularity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRegularity.Location = New System.Drawing.Point(367, 3)
        Me.cbRegularity.Name = "cbRegularity"
        Me.cbRegularity.Size = New System.Drawing.Size(121, 21)
        Me.cbRegularity.TabIndex = 82
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(134, 13)
        Me.Label5.TabIndex = 79
        Me.Label5.Text = "Размер вознаграждения:"
        '
        'txtSalary
        '
        Me.txtSalary.Location = New System.Drawing.Point(161, 3)
        Me.txtSalary.MaxLength = 18
        Me.txtSalary.Name = "txtSalary"
        Me.txtSalary.Size = New System.Drawing.Size(144, 21)
        Me.txtSalary.TabIndex = 81
        Me.txtSalary.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(313, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 80
        Me.Label7.Text = "руб."
        '
        'ProcedureTeamPropsForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(641, 546)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerProcedureTeamProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства привлеченного специалиста"
        Me.tabProps.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPropsGeneral.PerformLayout()
        Me.tabDogovor.ResumeLayout(False)
        Me.tabDogovor.PerformLayout()
        Me.tabNote.ResumeLayout(False)
        Me.tabNote.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.pnlRewardCondition.ResumeLayout(False)
        Me.pnlRewardCondition.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
