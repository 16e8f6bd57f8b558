Namespace CreditorClaims
Partial Class DebtorForm
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DebtorForm))
        Dim PassportInfo1 As OBVEVO.Domain.PassportDocument.PassportInfo = New OBVEVO.Domain.PassportDocument.PassportInfo()
        Dim PassportInfo2 As OBVEVO.Domain.PassportDocument.PassportInfo = New OBVEVO.Domain.PassportDocument.PassportInfo()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnOldPacketRequest = New System.Windows.Forms.Button()
        Me.btnExtractFromEGRUL = New System.Windows.Forms.Button()
        Me.btnPackageSpousesWards = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.tipChangeCategory = New System.Windows.Forms.ToolTip(Me._components)
        Me.btnChangeCategory = New BuilderIconButton()
        Me.imglButton = New System.Windows.Forms.ImageList(Me._components)
        Me.tipPreviousNamesDocumentsLabel = New System.Windows.Forms.ToolTip(Me._components)
        Me.tabPreviousNames = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lnkPreviousPassport = New OBVEVO.Data.CS.PassportLinkLabel()
        Me.mtbBirthDate1 = New System.Windows.Forms.MaskedTextBox()
        Me.dpBirthDate2 = New OBVEVO.Common.DatePicker()
        Me.tbBirthPlace = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.previousBirthDate = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.panelPreviousNamesFields = New System.Windows.Forms.Panel()
        Me.ctlPreviousFIO5 = New PreviousFioPanel()
        Me.ctlPreviousFIO4 = New PreviousFioPanel()
        Me.ctlPreviousFIO3 = New PreviousFioPanel()
        Me.ctlPreviousFIO2 = New PreviousFioPanel()
        Me.ctlPreviousFIO1 = New PreviousFioPanel()
        Me.panelFormulationExample = New System.Windows.Forms.Panel()
        Me.txtFormulationExample = New System.Windows.Forms.TextBox()
        Me.lblFormulationExample = New System.Windows.Forms.Label()
        Me.tabPropsPhysical = New System.Windows.Forms.TabPage()
        Me.UcPhysicalProps1 = New ManagerProcedureForms.DebtorBrowserControl()
        Me.tabPropsGeneralPhysical = New System.Windows.Forms.TabPage()
        Me.lnkAll = New System.Windows.Forms.LinkLabel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lnkPassport = New OBVEVO.Data.CS.PassportLinkLabel()
        Me.lblPassport = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.linkCopyPassport = New System.Windows.Forms.LinkLabel()
        Me.lblPhysicalPasswordData = New System.Windows.Forms.Label()
        Me.pnlMailData = New System.Windows.Forms.Panel()
        Me.lnkPhysical = New System.Windows.Forms.LinkLabel()
        Me.lblPhysicalDateBirth = New System.Windows.Forms.Label()
        Me.tbPhysicalPlaceBirth = New System.Windows.Forms.TextBox()
        Me.dpPhysicalDateBirth = New OBVEVO.Common.DatePicker()
        Me.lblPhysicalInfo = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblPhysicalPlaceBirth = New System.Windows.Forms.Label()
        Me.mtbPhysicalDateBirth = New System.Windows.Forms.MaskedTextBox()
        Me.lblPhysicalINN = New System.Windows.Forms.Label()
        Me.tbPhysicalINN = New System.Windows.Forms.TextBox()
        Me.lblPhysicalOGRN = New System.Windows.Forms.Label()
        Me.tbPhysicalOGRN = New System.Windows.Forms.TextBox()
        Me.lblPhysicalSNILS = New System.Windows.Forms.Label()
        Me.mtbPhysicalSNILS = New System.Windows.Forms.MaskedTextBox()
        Me.lblPhysicalSex = New System.Windows.Forms.Label()
        Me.rbPhysicalMan = New System.Windows.Forms.RadioButton()
        Me.rbPhysicalWoman = New System.Windows.Forms.RadioButton()
        Me.lblPhysicalMiddleName = New System.Windows.Forms.Label()
        Me.tbPhysicalMiddlename = New System.Windows.Forms.TextBox()
        Me.lblPhysicalLastName = New System.Windows.Forms.Label()
        Me.tbPhysicalLastName = New System.Windows.Forms.TextBox()
        Me.lblPhysicalFirstName = New System.Windows.Forms.Label()
        Me.tbPhysicalFirstName = New System.Windows.Forms.TextBox()
        Me.lnkNameDeclension = New OBVEVO.NameDeclension.Forms.Controls.LinkNameDeclension()
        Me.pnlPhysicalStatus = New System.Windows.Forms.Panel()
        Me.lnkStatus = New System.Windows.Forms.LinkLabel()
        Me.lnStatus = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.PanelWithStatusPhysical = New System.Windows.Forms.Panel()
        Me.rbIsEmployable = New System.Windows.Forms.RadioButton()
        Me.rbIsPensioner = New System.Windows.Forms.RadioButton()
        Me.lblStatusPhysical = New System.Windows.Forms.Label()
        Me.pnlDeceasedInfo = New System.Windows.Forms.Panel()
        Me.lnkDeath = New System.Windows.Forms.LinkLabel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.dpGivenDate = New OBVEVO.Common.DatePicker()
        Me.mtbDeceasedInfoGivenDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtDeceasedInfoNumber = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtDeceasedInfoSeries = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.dpDeathDate = New OBVEVO.Common.DatePicker()
        Me.mtbDeathDate = New System.Windows.Forms.MaskedTextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.tabAccount = New System.Windows.Forms.TabPage()
        Me.UcDebtorAccountsTab1 = New OBVEVO.Data.CS.UCDebtorAccountsTab()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tabAddress = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtAddress2 = New System.Windows.Forms.TextBox()
        Me.lblAddress2 = New System.Windows.Forms.Label()
        Me.txtCity2 = New System.Windows.Forms.TextBox()
        Me.lblCity2 = New System.Windows.Forms.Label()
        Me.cmbRegion2 = New System.Windows.Forms.ComboBox()
        Me.lblRegion2 = New System.Windows.Forms.Label()
        Me.txtIndex2 = New System.Windows.Forms.TextBox()
        Me.lblIndex2 = New System.Windows.Forms.Label()
        Me.lnkCopyFullRealAddress = New System.Windows.Forms.LinkLabel()
        Me.chbCopy = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbDeregistered = New System.Windows.Forms.CheckBox()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.cmbRegion = New System.Windows.Forms.ComboBox()
        Me.lblRegion = New System.Windows.Forms.Label()
        Me.txtIndex = New System.Windows.Forms.TextBox()
        Me.lblIndex = New System.Windows.Forms.Label()
        Me.lnkCopyFullRegAddress = New System.Windows.Forms.LinkLabel()
        Me.ctlPhonePicker = New OBVEVO.Common.PhonePicker()
        Me.tabProps = New System.Windows.Forms.TabControl()
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
        Me.lnkCopyAll = New System.Windows.Forms.LinkLabel()
        Me.pnlDirector = New System.Windows.Forms.Panel()
        Me.lblDirector = New System.Windows.Forms.Label()
        Me.cbSecurityLevels = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.rbTypeUrlico = New System.Windows.Forms.RadioButton()
        Me.rbTypeFizlico = New System.Windows.Forms.RadioButton()
        Me.txtManagerMiddleName = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtManagerLastName = New System.Windows.Forms.TextBox()
        Me.txtManagerFirstName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbCategory = New System.Windows.Forms.ComboBox()
        Me.pnlEGRUL = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.txtTerritoryFactor = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtEmployer = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtEGRULExclusionNumber = New System.Windows.Forms.TextBox()
        Me.llDeptorWorker = New System.Windows.Forms.LinkLabel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.mtbEGRULExclusionDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtActivity = New System.Windows.Forms.TextBox()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.pnlMainJuridical = New System.Windows.Forms.Panel()
        Me.lblIFNS = New System.Windows.Forms.Label()
        Me.txtRegPFR = New System.Windows.Forms.TextBox()
        Me.txtFullName = New System.Windows.Forms.TextBox()
        Me.txtRegFSS = New System.Windows.Forms.TextBox()
        Me.txtOkved = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.linkIFNS = New OBVEVO.UIBase.UCObjectPicker()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtOkpo = New System.Windows.Forms.TextBox()
        Me.txtINN = New System.Windows.Forms.TextBox()
        Me.lblMName = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtOgrn = New System.Windows.Forms.TextBox()
        Me.txtKPP = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.label10 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabReceivingPayments = New System.Windows.Forms.TabPage()
        Me.UcReceivingPaymentsTab1 = New OBVEVO.Data.CS.UCReceivingPaymentsTab()
        Me.tabDocuments = New System.Windows.Forms.TabPage()
        Me.tipCopyData = New System.Windows.Forms.ToolTip(Me._components)
        Me.UcDocumentScansTab1 = New GARTARO.FileStore.Forms.UCDocumentScansTab()
        Me.Panel1.SuspendLayout()
        Me.tabPreviousNames.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.panelPreviousNamesFields.SuspendLayout()
        Me.panelFormulationExample.SuspendLayout()
        Me.tabPropsPhysical.SuspendLayout()
        Me.tabPropsGeneralPhysical.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.pnlMailData.SuspendLayout()
        Me.pnlPhysicalStatus.SuspendLayout()
        Me.PanelWithStatusPhysical.SuspendLayout()
        Me.pnlDeceasedInfo.SuspendLayout()
        Me.tabAccount.SuspendLayout()
        Me.tabAddress.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabProps.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.pnlDirector.SuspendLayout()
        Me.pnlEGRUL.SuspendLayout()
        Me.pnlMainJuridical.SuspendLayout()
        Me.tabReceivingPayments.SuspendLayout()
        Me.tabDocuments.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOldPacketRequest)
        Me.Panel1.Controls.Add(Me.btnExtractFromEGRUL)
        Me.Panel1.Controls.Add(Me.btnPackageSpousesWards)
        Me.Panel1.Controls.Add(Me.btnPrint)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 468)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(634, 36)
        Me.Panel1.TabIndex = 6
        '
        'btnOldPacketRequest
        '
        Me.btnOldPacketRequest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOldPacketRequest.BackColor = System.Drawing.SystemColors.Control
        Me.btnOldPacketRequest.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.btnOldPacketRequest.FlatAppearance.BorderSize = 0
        Me.btnOldPacketRequest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOldPacketRequest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOldPacketRequest.Location = New System.Drawing.Point(285, 7)
        Me.btnOldPacketRequest.Name = "btnOldPacketRequest"
        Me.btnOldPacketRequest.Size = New System.Drawing.Size(150, 24)
        Me.btnOldPacketRequest.TabIndex = 27
        Me.btnOldPacketRequest.Text = "Пакет запросов старый"
        Me.btnOldPacketRequest.UseVisualStyleBackColor = True
        Me.btnOldPacketRequest.Visible = False
        '
        'btnExtractFromEGRUL
        '
        Me.btnExtractFromEGRUL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExtractFromEGRUL.Location = New System.Drawing.Point(269, 8)
        Me.btnExtractFromEGRUL.Name = "btnExtractFromEGRUL"
        Me.btnExtractFromEGRUL.Size = New System.Drawing.Size(152, 23)
        Me.btnExtractFromEGRUL.TabIndex = 20
        Me.btnExtractFromEGRUL.Text = "Cправка по предприятию"
        Me.btnExtractFromEGRUL.UseVisualStyleBackColor = True
        '
        'btnPackageSpousesWards
        '
        Me.btnPackageSpousesWards.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPackageSpousesWards.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.btnPackageSpousesWards.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.btnPackageSpousesWards.FlatAppearance.BorderSize = 0
        Me.btnPackageSpousesWards.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPackageSpousesWards.ForeColor = System.Drawing.SystemColors.Control
        Me.btnPackageSpousesWards.Location = New System.Drawing.Point(18, 7)
        Me.btnPackageSpousesWards.Name = "btnPackageSpousesWards"
        Me.btnPackageSpousesWards.Size = New System.Drawing.Size(113, 24)
        Me.btnPackageSpousesWards.TabIndex = 26
        Me.btnPackageSpousesWards.Text = "Пакет запросов"
        Me.btnPackageSpousesWards.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnPackageSpousesWards.UseCompatibleTextRendering = True
        Me.btnPackageSpousesWards.UseVisualStyleBackColor = False
        Me.btnPackageSpousesWards.Visible = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(134, 7)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(96, 24)
        Me.btnPrint.TabIndex = 25
        Me.btnPrint.Text = "Печать"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(534, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 24
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(437, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 23
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'tipChangeCategory
        '
        Me.tipChangeCategory.AutoPopDelay = 5000
        Me.tipChangeCategory.InitialDelay = 500
        Me.tipChangeCategory.ReshowDelay = 500
        '
        'btnChangeCategory
        '
        Me.btnChangeCategory.Location = New System.Drawing.Point(534, 99)
        Me.btnChangeCategory.Name = "btnChangeCategory"
        Me.btnChangeCategory.Size = New System.Drawing.Size(26, 24)
        Me.btnChangeCategory.TabIndex = 22
        Me.tipChangeCategory.SetToolTip(Me.btnChangeCategory, "Установить/отменить категорию должника 'застройщик'")
        Me.btnChangeCategory.UseVisualStyleBackColor = True
        '
        'imglButton
        '
        Me.imglButton.ImageStream = CType(resources.GetObject("imglButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglButton.TransparentColor = System.Drawing.Color.Transparent
        Me.imglButton.Images.SetKeyName(0, "")
        Me.imglButton.Images.SetKeyName(1, "")
        '
        'tabPreviousNames
        '
        Me.tabPreviousNames.BackColor = System.Drawing.SystemColors.Control
        Me.tabPreviousNames.Controls.Add(Me.Panel2)
        Me.tabPreviousNames.Controls.Add(Me.panelPreviousNamesFields)
        Me.tabPreviousNames.Controls.Add(Me.panelFormulationExample)
        Me.tabPreviousNames.Location = New System.Drawing.Point(4, 24)
        Me.tabPreviousNames.Name = "tabPreviousNames"
        Me.tabPreviousNames.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPreviousNames.Size = New System.Drawing.Size(626, 436)
        Me.tabPreviousNames.TabIndex = 5
        Me.tabPreviousNames.Text = "Предыдущие данные ФЛ"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lnkPreviousPassport)
        Me.Panel2.Controls.Add(Me.mtbBirthDate1)
        Me.Panel2.Controls.Add(Me.dpBirthDate2)
        Me.Panel2.Controls.Add(Me.tbBirthPlace)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Controls.Add(Me.previousBirthDate)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Location = New System.Drawing.Point(4, 247)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(610, 132)
        Me.Panel2.TabIndex = 12
        '
        'lnkPreviousPassport
        '
        Me.lnkPreviousPassport.AutoSize = True
        Me.lnkPreviousPassport.FormPassportScanLinkText = Nothing
        Me.lnkPreviousPassport.IsShortMode = True
        Me.lnkPreviousPassport.Location = New System.Drawing.Point(11, 19)
        Me.lnkPreviousPassport.MaximumSize = New System.Drawing.Size(570, 26)
        Me.lnkPreviousPassport.Name = "lnkPreviousPassport"
        PassportInfo1.BirthDate = Nothing
        PassportInfo1.BirthPlace = ""
        PassportInfo1.GivenBy = ""
        PassportInfo1.GivenCode = ""
        PassportInfo1.GivenDate = Nothing
        PassportInfo1.Number = ""
        PassportInfo1.Serial = ""
        Me.lnkPreviousPassport.Passport = PassportInfo1
        Me.lnkPreviousPassport.ShowFormPassportScanLink = False
        Me.lnkPreviousPassport.Size = New System.Drawing.Size(181, 13)
        Me.lnkPreviousPassport.SupportIsActive = False
        Me.lnkPreviousPassport.TabIndex = 1
        Me.lnkPreviousPassport.TabStop = True
        Me.lnkPreviousPassport.Text = "Кликните, чтобы указать данные"
        Me.lnkPreviousPassport.Token = Nothing
        '
        'mtbBirthDate1
        '
        Me.mtbBirthDate1.Location = New System.Drawing.Point(110, 46)
        Me.mtbBirthDate1.Mask = "00/00/0000"
        Me.mtbBirthDate1.Name = "mtbBirthDate1"
        Me.mtbBirthDate1.Size = New System.Drawing.Size(100, 21)
        Me.mtbBirthDate1.TabIndex = 8
        Me.mtbBirthDate1.ValidatingType = GetType(Date)
        '
        'dpBirthDate2
        '
        Me.dpBirthDate2.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dpBirthDate2.Location = New System.Drawing.Point(216, 46)
        Me.dpBirthDate2.Name = "dpBirthDate2"
        Me.dpBirthDate2.Size = New System.Drawing.Size(16, 16)
        Me.dpBirthDate2.TabIndex = 11
        '
        'tbBirthPlace
        '
        Me.tbBirthPlace.Location = New System.Drawing.Point(110, 71)
        Me.tbBirthPlace.Name = "tbBirthPlace"
        Me.tbBirthPlace.Size = New System.Drawing.Size(485, 21)
        Me.tbBirthPlace.TabIndex = 10
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(8, 74)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(96, 13)
        Me.Label25.TabIndex = 9
        Me.Label25.Text = "Место рождения:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'previousBirthDate
        '
        Me.previousBirthDate.AutoSize = True
        Me.previousBirthDate.Location = New System.Drawing.Point(15, 49)
        Me.previousBirthDate.Name = "previousBirthDate"
        Me.previousBirthDate.Size = New System.Drawing.Size(91, 13)
        Me.previousBirthDate.TabIndex = 7
        Me.previousBirthDate.Text = "Дата рождения:"
        Me.previousBirthDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label21.Location = New System.Drawing.Point(11, 4)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(215, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Предыдущие паспортные данные:"
        '
        'panelPreviousNamesFields
        '
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO5)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO4)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO3)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO2)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO1)
        Me.panelPreviousNamesFields.Location = New System.Drawing.Point(6, 11)
        Me.panelPreviousNamesFields.Name = "panelPreviousNamesFields"
        Me.panelPreviousNamesFields.Size = New System.Drawing.Size(608, 125)
        Me.panelPreviousNamesFields.TabIndex = 11
        '
        'ctlPreviousFIO5
        '
        Me.ctlPreviousFIO5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO5.Location = New System.Drawing.Point(0, 96)
        Me.ctlPreviousFIO5.Name = "ctlPreviousFIO5"
        Me.ctlPreviousFIO5.PLastName = ""
        Me.ctlPreviousFIO5.PMiddleName = ""
        Me.ctlPreviousFIO5.PName = ""
        Me.ctlPreviousFIO5.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO5.TabIndex = 4
        '
        'ctlPreviousFIO4
        '
        Me.ctlPreviousFIO4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO4.Location = New System.Drawing.Point(0, 72)
        Me.ctlPreviousFIO4.Name = "ctlPreviousFIO4"
        Me.ctlPreviousFIO4.PLastName = ""
        Me.ctlPreviousFIO4.PMiddleName = ""
        Me.ctlPreviousFIO4.PName = ""
        Me.ctlPreviousFIO4.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO4.TabIndex = 3
        '
        'ctlPreviousFIO3
        '
        Me.ctlPreviousFIO3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO3.Location = New System.Drawing.Point(0, 48)
        Me.ctlPreviousFIO3.Name = "ctlPreviousFIO3"
        Me.ctlPreviousFIO3.PLastName = ""
        Me.ctlPreviousFIO3.PMiddleName = ""
        Me.ctlPreviousFIO3.PName = ""
        Me.ctlPreviousFIO3.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO3.TabIndex = 2
        '
        'ctlPreviousFIO2
        '
        Me.ctlPreviousFIO2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO2.Location = New System.Drawing.Point(0, 24)
        Me.ctlPreviousFIO2.Name = "ctlPreviousFIO2"
        Me.ctlPreviousFIO2.PLastName = ""
        Me.ctlPreviousFIO2.PMiddleName = ""
        Me.ctlPreviousFIO2.PName = ""
        Me.ctlPreviousFIO2.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO2.TabIndex = 1
        '
        'ctlPreviousFIO1
        '
        Me.ctlPreviousFIO1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO1.Location = New System.Drawing.Point(0, 0)
        Me.ctlPreviousFIO1.Name = "ctlPreviousFIO1"
        Me.ctlPreviousFIO1.PLastName = ""
        Me.ctlPreviousFIO1.PMiddleName = ""
        Me.ctlPreviousFIO1.PName = ""
        Me.ctlPreviousFIO1.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO1.TabIndex = 0
        '
        'panelFormulationExample
        '
        Me.panelFormulationExample.Controls.Add(Me.txtFormulationExample)
        Me.panelFormulationExample.Controls.Add(Me.lblFormulationExample)
        Me.panelFormulationExample.Location = New System.Drawing.Point(6, 140)
        Me.panelFormulationExample.Name = "panelFormulationExample"
        Me.panelFormulationExample.Size = New System.Drawing.Size(608, 100)
        Me.panelFormulationExample.TabIndex = 5
        '
        'txtFormulationExample
        '
        Me.txtFormulationExample.Location = New System.Drawing.Point(9, 21)
        Me.txtFormulationExample.Multiline = True
        Me.txtFormulationExample.Name = "txtFormulationExample"
        Me.txtFormulationExample.ReadOnly = True
        Me.txtFormulationExample.Size = New System.Drawing.Size(585, 67)
        Me.txtFormulationExample.TabIndex = 5
        '
        'lblFormulationExample
        '
        Me.lblFormulationExample.AutoSize = True
        Me.lblFormulationExample.Location = New System.Drawing.Point(6, 5)
        Me.lblFormulationExample.Name = "lblFormulationExample"
        Me.lblFormulationExample.Size = New System.Drawing.Size(280, 13)
        Me.lblFormulationExample.TabIndex = 4
        Me.lblFormulationExample.Text = "Пример формулировки, которая будет сформирована"
        '
        'tabPropsPhysical
        '
        Me.tabPropsPhysical.BackColor = System.Drawing.SystemColors.Control
        Me.tabPropsPhysical.Controls.Add(Me.UcPhysicalProps1)
        Me.tabPropsPhysical.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsPhysical.Name = "tabPropsPhysical"
        Me.tabPropsPhysical.Size = New System.Drawing.Size(626, 436)
        Me.tabPropsPhysical.TabIndex = 4
        Me.tabPropsPhysical.Text = "Данные по ФЛ"
        '
        'UcPhysicalProps1
        '
        Me.UcPhysicalProps1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.UcPhysicalProps1.Content = Nothing
        Me.UcPhysicalProps1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcPhysicalProps1.Location = New System.Drawing.Point(0, 0)
        Me.UcPhysicalProps1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.UcPhysicalProps1.Name = "UcPhysicalProps1"
        Me.UcPhysicalProps1.PathToIndex = Nothing
        Me.UcPhysicalProps1.Size = New System.Drawing.Size(626, 436)
        Me.UcPhysicalProps1.TabIndex = 0
        '
        'tabPropsGeneralPhysical
        '
        Me.tabPropsGeneralPhysical.BackColor = System.Drawing.SystemColors.Control
        Me.tabPropsGeneralPhysical.Controls.Add(Me.lnkAll)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.Panel4)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.pnlMailData)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.pnlPhysicalStatus)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.pnlDeceasedInfo)
        Me.tabPropsGeneralPhysical.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneralPhysical.Name = "tabPropsGeneralPhysical"
        Me.tabPropsGeneralPhysical.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPropsGeneralPhysical.Size = New System.Drawing.Size(626, 436)
        Me.tabPropsGeneralPhysical.TabIndex = 3
        Me.tabPropsGeneralPhysical.Text = "Общие"
        '
        'lnkAll
        '
        Me.lnkAll.AutoSize = True
        Me.lnkAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkAll.Location = New System.Drawing.Point(472, 409)
        Me.lnkAll.Name = "lnkAll"
        Me.lnkAll.Size = New System.Drawing.Size(156, 13)
        Me.lnkAll.TabIndex = 48
        Me.lnkAll.TabStop = True
        Me.lnkAll.Text = "Скопировать все данные"
        Me.tipCopyData.SetToolTip(Me.lnkAll, "Скопировать все данные")
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.lnkPassport)
        Me.Panel4.Controls.Add(Me.lblPassport)
        Me.Panel4.Controls.Add(Me.Label29)
        Me.Panel4.Controls.Add(Me.linkCopyPassport)
        Me.Panel4.Controls.Add(Me.lblPhysicalPasswordData)
        Me.Panel4.Location = New System.Drawing.Point(14, 218)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(606, 64)
        Me.Panel4.TabIndex = 47
        '
        'lnkPassport
        '
        Me.lnkPassport.FormPassportScanLinkText = Nothing
        Me.lnkPassport.IsShortMode = True
        Me.lnkPassport.Location = New System.Drawing.Point(129, 22)
        Me.lnkPassport.MaximumSize = New System.Drawing.Size(570, 40)
        Me.lnkPassport.Name = "lnkPassport"
        PassportInfo2.BirthDate = Nothing
        PassportInfo2.BirthPlace = ""
        PassportInfo2.GivenBy = ""
        PassportInfo2.GivenCode = ""
        PassportInfo2.GivenDate = Nothing
        PassportInfo2.Number = ""
        PassportInfo2.Serial = ""
        Me.lnkPassport.Passport = PassportInfo2
        Me.lnkPassport.ShowFormPassportScanLink = False
        Me.lnkPassport.Size = New System.Drawing.Size(442, 40)
        Me.lnkPassport.SupportIsActive = False
        Me.lnkPassport.TabIndex = 41
        Me.lnkPassport.TabStop = True
        Me.lnkPassport.Text = "Кликните, чтобы указать данные"
        Me.lnkPassport.Token = Nothing
        '
        'lblPassport
        '
        Me.lblPassport.AutoSize = True
        Me.lblPassport.Location = New System.Drawing.Point(0, 22)
        Me.lblPassport.Name = "lblPassport"
        Me.lblPassport.Size = New System.Drawing.Size(123, 13)
        Me.lblPassport.TabIndex = 49
        Me.lblPassport.Text = "Серия, №, кем выдан:"
        '
        'Label29
        '
        Me.Label29.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label29.Location = New System.Drawing.Point(141, 10)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(390, 2)
        Me.Label29.TabIndex = 48
        '
        'linkCopyPassport
        '
        Me.linkCopyPassport.AutoSize = True
        Me.linkCopyPassport.LinkColor = System.Drawing.Color.Blue
        Me.linkCopyPassport.Location = New System.Drawing.Point(534, 0)
        Me.linkCopyPassport.Name = "linkCopyPassport"
        Me.linkCopyPassport.Size = New System.Drawing.Size(74, 13)
        Me.linkCopyPassport.TabIndex = 28
        Me.linkCopyPassport.TabStop = True
        Me.linkCopyPassport.Text = "Скопировать"
        Me.tipCopyData.SetToolTip(Me.linkCopyPassport, "Скопировать паспортные данные")
        '
        'lblPhysicalPasswordData
        '
        Me.lblPhysicalPasswordData.AutoSize = True
        Me.lblPhysicalPasswordData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPhysicalPasswordData.Location = New System.Drawing.Point(8, 0)
        Me.lblPhysicalPasswordData.Name = "lblPhysicalPasswordData"
        Me.lblPhysicalPasswordData.Size = New System.Drawing.Size(130, 13)
        Me.lblPhysicalPasswordData.TabIndex = 27
        Me.lblPhysicalPasswordData.Text = "Паспортные данные"
        '
        'pnlMailData
        '
        Me.pnlMailData.Controls.Add(Me.lnkPhysical)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalDateBirth)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalPlaceBirth)
        Me.pnlMailData.Controls.Add(Me.dpPhysicalDateBirth)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalInfo)
        Me.pnlMailData.Controls.Add(Me.Label6)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalPlaceBirth)
        Me.pnlMailData.Controls.Add(Me.mtbPhysicalDateBirth)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalINN)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalINN)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalOGRN)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalOGRN)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalSNILS)
        Me.pnlMailData.Controls.Add(Me.mtbPhysicalSNILS)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalSex)
        Me.pnlMailData.Controls.Add(Me.rbPhysicalMan)
        Me.pnlMailData.Controls.Add(Me.rbPhysicalWoman)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalMiddleName)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalMiddlename)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalLastName)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalLastName)
        Me.pnlMailData.Controls.Add(Me.lblPhysicalFirstName)
        Me.pnlMailData.Controls.Add(Me.tbPhysicalFirstName)
        Me.pnlMailData.Controls.Add(Me.lnkNameDeclension)
        Me.pnlMailData.Location = New System.Drawing.Point(14, 3)
        Me.pnlMailData.Name = "pnlMailData"
        Me.pnlMailData.Size = New System.Drawing.Size(606, 219)
        Me.pnlMailData.TabIndex = 46
        '
        'lnkPhysical
        '
        Me.lnkPhysical.AutoSize = True
        Me.lnkPhysical.Location = New System.Drawing.Point(534, 0)
        Me.lnkPhysical.Name = "lnkPhysical"
        Me.lnkPhysical.Size = New System.Drawing.Size(74, 13)
        Me.lnkPhysical.TabIndex = 46
        Me.lnkPhysical.TabStop = True
        Me.lnkPhysical.Text = "Скопировать"
        Me.tipCopyData.SetToolTip(Me.lnkPhysical, "Скопировать основные данные")
        '
        'lblPhysicalDateBirth
        '
        Me.lblPhysicalDateBirth.AutoSize = True
        Me.lblPhysicalDateBirth.Location = New System.Drawing.Point(32, 166)
        Me.lblPhysicalDateBirth.Name = "lblPhysicalDateBirth"
        Me.lblPhysicalDateBirth.Size = New System.Drawing.Size(91, 13)
        Me.lblPhysicalDateBirth.TabIndex = 32
        Me.lblPhysicalDateBirth.Text = "Дата рождения:"
        Me.lblPhysicalDateBirth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhysicalPlaceBirth
        '
        Me.tbPhysicalPlaceBirth.Location = New System.Drawing.Point(129, 188)
        Me.tbPhysicalPlaceBirth.MaxLength = 255
        Me.tbPhysicalPlaceBirth.Multiline = True
        Me.tbPhysicalPlaceBirth.Name = "tbPhysicalPlaceBirth"
        Me.tbPhysicalPlaceBirth.Size = New System.Drawing.Size(467, 21)
        Me.tbPhysicalPlaceBirth.TabIndex = 18
        '
        'dpPhysicalDateBirth
        '
        Me.dpPhysicalDateBirth.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dpPhysicalDateBirth.Location = New System.Drawing.Point(237, 163)
        Me.dpPhysicalDateBirth.Name = "dpPhysicalDateBirth"
        Me.dpPhysicalDateBirth.Size = New System.Drawing.Size(16, 16)
        Me.dpPhysicalDateBirth.TabIndex = 17
        '
        'lblPhysicalInfo
        '
        Me.lblPhysicalInfo.AutoSize = True
        Me.lblPhysicalInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPhysicalInfo.Location = New System.Drawing.Point(8, 0)
        Me.lblPhysicalInfo.Name = "lblPhysicalInfo"
        Me.lblPhysicalInfo.Size = New System.Drawing.Size(132, 13)
        Me.lblPhysicalInfo.TabIndex = 44
        Me.lblPhysicalInfo.Text = "Данные гражданина"
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Location = New System.Drawing.Point(141, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(390, 2)
        Me.Label6.TabIndex = 45
        '
        'lblPhysicalPlaceBirth
        '
        Me.lblPhysicalPlaceBirth.AutoSize = True
        Me.lblPhysicalPlaceBirth.Location = New System.Drawing.Point(27, 191)
        Me.lblPhysicalPlaceBirth.Name = "lblPhysicalPlaceBirth"
        Me.lblPhysicalPlaceBirth.Size = New System.Drawing.Size(96, 13)
        Me.lblPhysicalPlaceBirth.TabIndex = 35
        Me.lblPhysicalPlaceBirth.Text = "Место рождения:"
        Me.lblPhysicalPlaceBirth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbPhysicalDateBirth
        '
        Me.mtbPhysicalDateBirth.Location = New System.Drawing.Point(129, 161)
        Me.mtbPhysicalDateBirth.Mask = "00/00/0000"
        Me.mtbPhysicalDateBirth.Name = "mtbPhysicalDateBirth"
        Me.mtbPhysicalDateBirth.Size = New System.Drawing.Size(105, 21)
        Me.mtbPhysicalDateBirth.TabIndex = 16
        Me.mtbPhysicalDateBirth.ValidatingType = GetType(Date)
        '
        'lblPhysicalINN
        '
        Me.lblPhysicalINN.AutoSize = True
        Me.lblPhysicalINN.Location = New System.Drawing.Point(88, 138)
        Me.lblPhysicalINN.Name = "lblPhysicalINN"
        Me.lblPhysicalINN.Size = New System.Drawing.Size(35, 13)
        Me.lblPhysicalINN.TabIndex = 19
        Me.lblPhysicalINN.Text = "ИНН: "
        Me.lblPhysicalINN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhysicalINN
        '
        Me.tbPhysicalINN.Location = New System.Drawing.Point(129, 135)
        Me.tbPhysicalINN.MaxLength = 12
        Me.tbPhysicalINN.Name = "tbPhysicalINN"
        Me.tbPhysicalINN.Size = New System.Drawing.Size(105, 21)
        Me.tbPhysicalINN.TabIndex = 9
        Me.tbPhysicalINN.WordWrap = False
        '
        'lblPhysicalOGRN
        '
        Me.lblPhysicalOGRN.AutoSize = True
        Me.lblPhysicalOGRN.Location = New System.Drawing.Point(398, 138)
        Me.lblPhysicalOGRN.Name = "lblPhysicalOGRN"
        Me.lblPhysicalOGRN.Size = New System.Drawing.Size(52, 13)
        Me.lblPhysicalOGRN.TabIndex = 23
        Me.lblPhysicalOGRN.Text = "ОГРНИП:"
        Me.lblPhysicalOGRN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhysicalOGRN
        '
        Me.tbPhysicalOGRN.Location = New System.Drawing.Point(458, 135)
        Me.tbPhysicalOGRN.MaxLength = 15
        Me.tbPhysicalOGRN.Name = "tbPhysicalOGRN"
        Me.tbPhysicalOGRN.Size = New System.Drawing.Size(95, 21)
        Me.tbPhysicalOGRN.TabIndex = 11
        Me.tbPhysicalOGRN.WordWrap = False
        '
        'lblPhysicalSNILS
        '
        Me.lblPhysicalSNILS.AutoSize = True
        Me.lblPhysicalSNILS.Location = New System.Drawing.Point(240, 138)
        Me.lblPhysicalSNILS.Name = "lblPhysicalSNILS"
        Me.lblPhysicalSNILS.Size = New System.Drawing.Size(46, 13)
        Me.lblPhysicalSNILS.TabIndex = 21
        Me.lblPhysicalSNILS.Text = "СНИЛС:"
        Me.lblPhysicalSNILS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbPhysicalSNILS
        '
        Me.mtbPhysicalSNILS.Location = New System.Drawing.Point(292, 135)
        Me.mtbPhysicalSNILS.Mask = "000-000-000 00"
        Me.mtbPhysicalSNILS.Name = "mtbPhysicalSNILS"
        Me.mtbPhysicalSNILS.Size = New System.Drawing.Size(100, 21)
        Me.mtbPhysicalSNILS.TabIndex = 10
        '
        'lblPhysicalSex
        '
        Me.lblPhysicalSex.AutoSize = True
        Me.lblPhysicalSex.Location = New System.Drawing.Point(90, 110)
        Me.lblPhysicalSex.Name = "lblPhysicalSex"
        Me.lblPhysicalSex.Size = New System.Drawing.Size(30, 13)
        Me.lblPhysicalSex.TabIndex = 7
        Me.lblPhysicalSex.Text = "Пол:"
        Me.lblPhysicalSex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbPhysicalMan
        '
        Me.rbPhysicalMan.AutoSize = True
        Me.rbPhysicalMan.Checked = True
        Me.rbPhysicalMan.Location = New System.Drawing.Point(129, 110)
        Me.rbPhysicalMan.Name = "rbPhysicalMan"
        Me.rbPhysicalMan.Size = New System.Drawing.Size(70, 17)
        Me.rbPhysicalMan.TabIndex = 7
        Me.rbPhysicalMan.TabStop = True
        Me.rbPhysicalMan.Text = "Мужской"
        Me.rbPhysicalMan.UseVisualStyleBackColor = True
        '
        'rbPhysicalWoman
        '
        Me.rbPhysicalWoman.AutoSize = True
        Me.rbPhysicalWoman.Location = New System.Drawing.Point(205, 110)
        Me.rbPhysicalWoman.Name = "rbPhysicalWoman"
        Me.rbPhysicalWoman.Size = New System.Drawing.Size(70, 17)
        Me.rbPhysicalWoman.TabIndex = 8
        Me.rbPhysicalWoman.Text = "Женский"
        Me.rbPhysicalWoman.UseVisualStyleBackColor = True
        '
        'lblPhysicalMiddleName
        '
        Me.lblPhysicalMiddleName.AutoSize = True
        Me.lblPhysicalMiddleName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPhysicalMiddleName.Location = New System.Drawing.Point(54, 86)
        Me.lblPhysicalMiddleName.Name = "lblPhysicalMiddleName"
        Me.lblPhysicalMiddleName.Size = New System.Drawing.Size(69, 13)
        Me.lblPhysicalMiddleName.TabIndex = 1
        Me.lblPhysicalMiddleName.Text = "Отчество: "
        '
        'tbPhysicalMiddlename
        '
        Me.tbPhysicalMiddlename.Location = New System.Drawing.Point(129, 83)
        Me.tbPhysicalMiddlename.MaxLength = 50
        Me.tbPhysicalMiddlename.Name = "tbPhysicalMiddlename"
        Me.tbPhysicalMiddlename.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalMiddlename.TabIndex = 6
        Me.tbPhysicalMiddlename.WordWrap = False
        '
        'lblPhysicalLastName
        '
        Me.lblPhysicalLastName.AutoSize = True
        Me.lblPhysicalLastName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPhysicalLastName.Location = New System.Drawing.Point(60, 30)
        Me.lblPhysicalLastName.Name = "lblPhysicalLastName"
        Me.lblPhysicalLastName.Size = New System.Drawing.Size(63, 13)
        Me.lblPhysicalLastName.TabIndex = 3
        Me.lblPhysicalLastName.Text = "Фамилия: "
        '
        'tbPhysicalLastName
        '
        Me.tbPhysicalLastName.Location = New System.Drawing.Point(129, 27)
        Me.tbPhysicalLastName.MaxLength = 50
        Me.tbPhysicalLastName.Name = "tbPhysicalLastName"
        Me.tbPhysicalLastName.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalLastName.TabIndex = 4
        Me.tbPhysicalLastName.WordWrap = False
        '
        'lblPhysicalFirstName
        '
        Me.lblPhysicalFirstName.AutoSize = True
        Me.lblPhysicalFirstName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPhysicalFirstName.Location = New System.Drawing.Point(87, 59)
        Me.lblPhysicalFirstName.Name = "lblPhysicalFirstName"
        Me.lblPhysicalFirstName.Size = New System.Drawing.Size(36, 13)
        Me.lblPhysicalFirstName.TabIndex = 2
        Me.lblPhysicalFirstName.Text = "Имя: "
        '
        'tbPhysicalFirstName
        '
        Me.tbPhysicalFirstName.Location = New System.Drawing.Point(129, 56)
        Me.tbPhysicalFirstName.MaxLength = 50
        Me.tbPhysicalFirstName.Name = "tbPhysicalFirstName"
        Me.tbPhysicalFirstName.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalFirstName.TabIndex = 5
        Me.tbPhysicalFirstName.WordWrap = False
        '
        'lnkNameDeclension
        '
        Me.lnkNameDeclension.AutoSize = True
        Me.lnkNameDeclension.DeclensionId = New System.Guid("00000000-0000-0000-0000-000000000000")
        Me.lnkNameDeclension.IsWomen = False
        Me.lnkNameDeclension.Location = New System.Drawing.Point(310, 30)
        Me.lnkNameDeclension.Name = "lnkNameDeclension"
        Me.lnkNameDeclension.Size = New System.Drawing.Size(88, 13)
        Me.lnkNameDeclension.TabIndex = 43
        Me.lnkNameDeclension.TabStop = True
        Me.lnkNameDeclension.Text = "Склонение ФИО"
        '
        'pnlPhysicalStatus
        '
        Me.pnlPhysicalStatus.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPhysicalStatus.Controls.Add(Me.lnkStatus)
        Me.pnlPhysicalStatus.Controls.Add(Me.lnStatus)
        Me.pnlPhysicalStatus.Controls.Add(Me.lblStatus)
        Me.pnlPhysicalStatus.Controls.Add(Me.PanelWithStatusPhysical)
        Me.pnlPhysicalStatus.Controls.Add(Me.lblStatusPhysical)
        Me.pnlPhysicalStatus.Location = New System.Drawing.Point(14, 283)
        Me.pnlPhysicalStatus.Name = "pnlPhysicalStatus"
        Me.pnlPhysicalStatus.Size = New System.Drawing.Size(606, 54)
        Me.pnlPhysicalStatus.TabIndex = 45
        '
        'lnkStatus
        '
        Me.lnkStatus.AutoSize = True
        Me.lnkStatus.Location = New System.Drawing.Point(534, 0)
        Me.lnkStatus.Name = "lnkStatus"
        Me.lnkStatus.Size = New System.Drawing.Size(74, 13)
        Me.lnkStatus.TabIndex = 47
        Me.lnkStatus.TabStop = True
        Me.lnkStatus.Text = "Скопировать"
        Me.tipCopyData.SetToolTip(Me.lnkStatus, "Скопировать статус гражданина")
        '
        'lnStatus
        '
        Me.lnStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lnStatus.Location = New System.Drawing.Point(136, 10)
        Me.lnStatus.Name = "lnStatus"
        Me.lnStatus.Size = New System.Drawing.Size(395, 2)
        Me.lnStatus.TabIndex = 46
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(48, 22)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(47, 13)
        Me.lblStatus.TabIndex = 41
        Me.lblStatus.Text = "Статус:"
        '
        'PanelWithStatusPhysical
        '
        Me.PanelWithStatusPhysical.Controls.Add(Me.rbIsEmployable)
        Me.PanelWithStatusPhysical.Controls.Add(Me.rbIsPensioner)
        Me.PanelWithStatusPhysical.Location = New System.Drawing.Point(104, 16)
        Me.PanelWithStatusPhysical.Margin = New System.Windows.Forms.Padding(101, 3, 3, 3)
        Me.PanelWithStatusPhysical.Name = "PanelWithStatusPhysical"
        Me.PanelWithStatusPhysical.Size = New System.Drawing.Size(224, 27)
        Me.PanelWithStatusPhysical.TabIndex = 40
        '
        'rbIsEmployable
        '
        Me.rbIsEmployable.AutoSize = True
        Me.rbIsEmployable.Location = New System.Drawing.Point(3, 4)
        Me.rbIsEmployable.Name = "rbIsEmployable"
        Me.rbIsEmployable.Size = New System.Drawing.Size(110, 17)
        Me.rbIsEmployable.TabIndex = 38
        Me.rbIsEmployable.TabStop = True
        Me.rbIsEmployable.Text = "Трудоспособный"
        Me.rbIsEmployable.UseVisualStyleBackColor = True
        '
        'rbIsPensioner
        '
        Me.rbIsPensioner.AutoSize = True
        Me.rbIsPensioner.Location = New System.Drawing.Point(131, 4)
        Me.rbIsPensioner.Name = "rbIsPensioner"
        Me.rbIsPensioner.Size = New System.Drawing.Size(79, 17)
        Me.rbIsPensioner.TabIndex = 39
        Me.rbIsPensioner.TabStop = True
        Me.rbIsPensioner.Text = "Пенсионер"
        Me.rbIsPensioner.UseVisualStyleBackColor = True
        '
        'lblStatusPhysical
        '
        Me.lblStatusPhysical.AutoSize = True
        Me.lblStatusPhysical.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStatusPhysical.Location = New System.Drawing.Point(8, 0)
        Me.lblStatusPhysical.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblStatusPhysical.Name = "lblStatusPhysical"
        Me.lblStatusPhysical.Size = New System.Drawing.Size(125, 13)
        Me.lblStatusPhysical.TabIndex = 27
        Me.lblStatusPhysical.Text = "Статус гражданина"
        '
        'pnlDeceasedInfo
        '
        Me.pnlDeceasedInfo.Controls.Add(Me.lnkDeath)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label28)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label27)
        Me.pnlDeceasedInfo.Controls.Add(Me.dpGivenDate)
        Me.pnlDeceasedInfo.Controls.Add(Me.mtbDeceasedInfoGivenDate)
        Me.pnlDeceasedInfo.Controls.Add(Me.txtDeceasedInfoNumber)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label26)
        Me.pnlDeceasedInfo.Controls.Add(Me.txtDeceasedInfoSeries)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label24)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label23)
        Me.pnlDeceasedInfo.Controls.Add(Me.dpDeathDate)
        Me.pnlDeceasedInfo.Controls.Add(Me.mtbDeathDate)
        Me.pnlDeceasedInfo.Controls.Add(Me.Label22)
        Me.pnlDeceasedInfo.Location = New System.Drawing.Point(14, 283)
        Me.pnlDeceasedInfo.Name = "pnlDeceasedInfo"
        Me.pnlDeceasedInfo.Size = New System.Drawing.Size(606, 80)
        Me.pnlDeceasedInfo.TabIndex = 44
        '
        'lnkDeath
        '
        Me.lnkDeath.AutoSize = True
        Me.lnkDeath.Location = New System.Drawing.Point(534, 0)
        Me.lnkDeath.Name = "lnkDeath"
        Me.lnkDeath.Size = New System.Drawing.Size(74, 13)
        Me.lnkDeath.TabIndex = 48
        Me.lnkDeath.TabStop = True
        Me.lnkDeath.Text = "Скопировать"
        Me.tipCopyData.SetToolTip(Me.lnkDeath, "Скопировать данные о смерти")
        '
        'Label28
        '
        Me.Label28.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label28.Location = New System.Drawing.Point(195, 10)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(336, 2)
        Me.Label28.TabIndex = 47
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(373, 55)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(79, 13)
        Me.Label27.TabIndex = 53
        Me.Label27.Text = "Дата выдачи:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dpGivenDate
        '
        Me.dpGivenDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dpGivenDate.Location = New System.Drawing.Point(565, 54)
        Me.dpGivenDate.Name = "dpGivenDate"
        Me.dpGivenDate.Size = New System.Drawing.Size(16, 16)
        Me.dpGivenDate.TabIndex = 52
        '
        'mtbDeceasedInfoGivenDate
        '
        Me.mtbDeceasedInfoGivenDate.Location = New System.Drawing.Point(458, 52)
        Me.mtbDeceasedInfoGivenDate.Mask = "00/00/0000"
        Me.mtbDeceasedInfoGivenDate.Name = "mtbDeceasedInfoGivenDate"
        Me.mtbDeceasedInfoGivenDate.Size = New System.Drawing.Size(105, 21)
        Me.mtbDeceasedInfoGivenDate.TabIndex = 51
        Me.mtbDeceasedInfoGivenDate.ValidatingType = GetType(Date)
        '
        'txtDeceasedInfoNumber
        '
        Me.txtDeceasedInfoNumber.Location = New System.Drawing.Point(262, 52)
        Me.txtDeceasedInfoNumber.MaxLength = 12
        Me.txtDeceasedInfoNumber.Name = "txtDeceasedInfoNumber"
        Me.txtDeceasedInfoNumber.Size = New System.Drawing.Size(105, 21)
        Me.txtDeceasedInfoNumber.TabIndex = 49
        Me.txtDeceasedInfoNumber.WordWrap = False
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(214, 55)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(42, 13)
        Me.Label26.TabIndex = 50
        Me.Label26.Text = "Номер:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDeceasedInfoSeries
        '
        Me.txtDeceasedInfoSeries.Location = New System.Drawing.Point(103, 52)
        Me.txtDeceasedInfoSeries.MaxLength = 12
        Me.txtDeceasedInfoSeries.Name = "txtDeceasedInfoSeries"
        Me.txtDeceasedInfoSeries.Size = New System.Drawing.Size(105, 21)
        Me.txtDeceasedInfoSeries.TabIndex = 47
        Me.txtDeceasedInfoSeries.WordWrap = False
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(55, 55)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(42, 13)
        Me.Label24.TabIndex = 48
        Me.Label24.Text = "Серия:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(28, 27)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(75, 13)
        Me.Label23.TabIndex = 35
        Me.Label23.Text = "Дата смерти:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dpDeathDate
        '
        Me.dpDeathDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dpDeathDate.Location = New System.Drawing.Point(209, 25)
        Me.dpDeathDate.Name = "dpDeathDate"
        Me.dpDeathDate.Size = New System.Drawing.Size(16, 16)
        Me.dpDeathDate.TabIndex = 34
        '
        'mtbDeathDate
        '
        Me.mtbDeathDate.Location = New System.Drawing.Point(103, 24)
        Me.mtbDeathDate.Mask = "00/00/0000"
        Me.mtbDeathDate.Name = "mtbDeathDate"
        Me.mtbDeathDate.Size = New System.Drawing.Size(105, 21)
        Me.mtbDeathDate.TabIndex = 33
        Me.mtbDeathDate.ValidatingType = GetType(Date)
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label22.Location = New System.Drawing.Point(8, 0)
        Me.Label22.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(186, 13)
        Me.Label22.TabIndex = 45
        Me.Label22.Text = "Данные о смерти гражданина"
        '
        'tabAccount
        '
        Me.tabAccount.Controls.Add(Me.UcDebtorAccountsTab1)
        Me.tabAccount.Location = New System.Drawing.Point(4, 24)
        Me.tabAccount.Margin = New System.Windows.Forms.Padding(0)
        Me.tabAccount.Name = "tabAccount"
        Me.tabAccount.Size = New System.Drawing.Size(626, 436)
        Me.tabAccount.TabIndex = 1
        Me.tabAccount.Text = " Счета "
        '
        'UcDebtorAccountsTab1
        '
        Me.UcDebtorAccountsTab1.AutoScroll = True
        Me.UcDebtorAccountsTab1.BankContactDS = Nothing
        Me.UcDebtorAccountsTab1.DebtorAccountDS = Nothing
        Me.UcDebtorAccountsTab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcDebtorAccountsTab1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.UcDebtorAccountsTab1.Location = New System.Drawing.Point(0, 0)
        Me.UcDebtorAccountsTab1.Margin = New System.Windows.Forms.Padding(0)
        Me.UcDebtorAccountsTab1.Name = "UcDebtorAccountsTab1"
        Me.UcDebtorAccountsTab1.Size = New System.Drawing.Size(626, 436)
        Me.UcDebtorAccountsTab1.TabIndex = 0
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Банк"
        Me.ColumnHeader1.Width = 220
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Номер счета"
        Me.ColumnHeader2.Width = 160
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Назначение"
        Me.ColumnHeader3.Width = 100
        '
        'tabAddress
        '
        Me.tabAddress.Controls.Add(Me.GroupBox3)
        Me.tabAddress.Controls.Add(Me.GroupBox1)
        Me.tabAddress.Controls.Add(Me.ctlPhonePicker)
        Me.tabAddress.Location = New System.Drawing.Point(4, 24)
        Me.tabAddress.Name = "tabAddress"
        Me.tabAddress.Size = New System.Drawing.Size(626, 436)
        Me.tabAddress.TabIndex = 2
        Me.tabAddress.Text = " Контактная информация "
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtAddress2)
        Me.GroupBox3.Controls.Add(Me.lblAddress2)
        Me.GroupBox3.Controls.Add(Me.txtCity2)
        Me.GroupBox3.Controls.Add(Me.lblCity2)
        Me.GroupBox3.Controls.Add(Me.cmbRegion2)
        Me.GroupBox3.Controls.Add(Me.lblRegion2)
        Me.GroupBox3.Controls.Add(Me.txtIndex2)
        Me.GroupBox3.Controls.Add(Me.lblIndex2)
        Me.GroupBox3.Controls.Add(Me.lnkCopyFullRealAddress)
        Me.GroupBox3.Controls.Add(Me.chbCopy)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(8, 150)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(600, 150)
        Me.GroupBox3.TabIndex = 40
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Фактический адрес "
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(137, 108)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(428, 21)
        Me.txtAddress2.TabIndex = 59
        '
        'lblAddress2
        '
        Me.lblAddress2.AutoSize = True
        Me.lblAddress2.Location = New System.Drawing.Point(43, 111)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(83, 13)
        Me.lblAddress2.TabIndex = 58
        Me.lblAddress2.Text = "Адрес (улица):"
        '
        'txtCity2
        '
        Me.txtCity2.Location = New System.Drawing.Point(137, 84)
        Me.txtCity2.Name = "txtCity2"
        Me.txtCity2.Size = New System.Drawing.Size(428, 21)
        Me.txtCity2.TabIndex = 57
        '
        'lblCity2
        '
        Me.lblCity2.AutoSize = True
        Me.lblCity2.Location = New System.Drawing.Point(20, 87)
        Me.lblCity2.Name = "lblCity2"
        Me.lblCity2.Size = New System.Drawing.Size(106, 13)
        Me.lblCity2.TabIndex = 56
        Me.lblCity2.Text = "Населенный пункт:"
        '
        'cmbRegion2
        '
        Me.cmbRegion2.FormattingEnabled = True
        Me.cmbRegion2.Location = New System.Drawing.Point(137, 60)
        Me.cmbRegion2.Name = "cmbRegion2"
        Me.cmbRegion2.Size = New System.Drawing.Size(428, 21)
        Me.cmbRegion2.TabIndex = 55
        '
        'lblRegion2
        '
        Me.lblRegion2.AutoSize = True
        Me.lblRegion2.Location = New System.Drawing.Point(54, 63)
        Me.lblRegion2.Name = "lblRegion2"
        Me.lblRegion2.Size = New System.Drawing.Size(72, 13)
        Me.lblRegion2.TabIndex = 54
        Me.lblRegion2.Text = "Субъект РФ:"
        '
        'txtIndex2
        '
        Me.txtIndex2.Location = New System.Drawing.Point(137, 36)
        Me.txtIndex2.Name = "txtIndex2"
        Me.txtIndex2.Size = New System.Drawing.Size(67, 21)
        Me.txtIndex2.TabIndex = 53
        '
        'lblIndex2
        '
        Me.lblIndex2.AutoSize = True
        Me.lblIndex2.Location = New System.Drawing.Point(78, 39)
        Me.lblIndex2.Name = "lblIndex2"
        Me.lblIndex2.Size = New System.Drawing.Size(48, 13)
        Me.lblIndex2.TabIndex = 52
        Me.lblIndex2.Text = "Индекс:"
        '
        'lnkCopyFullRealAddress
        '
        Me.lnkCopyFullRealAddress.AutoSize = True
        Me.lnkCopyFullRealAddress.Location = New System.Drawing.Point(417, 129)
        Me.lnkCopyFullRealAddress.Name = "lnkCopyFullRealAddress"
        Me.lnkCopyFullRealAddress.Size = New System.Drawing.Size(148, 13)
        Me.lnkCopyFullRealAddress.TabIndex = 22
        Me.lnkCopyFullRealAddress.TabStop = True
        Me.lnkCopyFullRealAddress.Text = "Скопировать полный адрес"
        '
        'chbCopy
        '
        Me.chbCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbCopy.Location = New System.Drawing.Point(137, 15)
        Me.chbCopy.Name = "chbCopy"
        Me.chbCopy.Size = New System.Drawing.Size(268, 15)
        Me.chbCopy.TabIndex = 51
        Me.chbCopy.Text = "Фактический адрес совпадает с юридическим"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbDeregistered)
        Me.GroupBox1.Controls.Add(Me.txtAddress)
        Me.GroupBox1.Controls.Add(Me.lblAddress)
        Me.GroupBox1.Controls.Add(Me.txtCity)
        Me.GroupBox1.Controls.Add(Me.lblCity)
        Me.GroupBox1.Controls.Add(Me.cmbRegion)
        Me.GroupBox1.Controls.Add(Me.lblRegion)
        Me.GroupBox1.Controls.Add(Me.txtIndex)
        Me.GroupBox1.Controls.Add(Me.lblIndex)
        Me.GroupBox1.Controls.Add(Me.lnkCopyFullRegAddress)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(600, 137)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Юридический адрес "
        '
        'cbDeregistered
        '
        Me.cbDeregistered.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbDeregistered.Location = New System.Drawing.Point(211, 21)
        Me.cbDeregistered.Name = "cbDeregistered"
        Me.cbDeregistered.Size = New System.Drawing.Size(268, 15)
        Me.cbDeregistered.TabIndex = 52
        Me.cbDeregistered.Text = "Снят с регистрации в связи со смертью"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(137, 90)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(428, 21)
        Me.txtAddress.TabIndex = 29
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Location = New System.Drawing.Point(43, 93)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(83, 13)
        Me.lblAddress.TabIndex = 28
        Me.lblAddress.Text = "Адрес (улица):"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(137, 66)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(428, 21)
        Me.txtCity.TabIndex = 27
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Location = New System.Drawing.Point(20, 69)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(106, 13)
        Me.lblCity.TabIndex = 26
        Me.lblCity.Text = "Населенный пункт:"
        '
        'cmbRegion
        '
        Me.cmbRegion.FormattingEnabled = True
        Me.cmbRegion.Location = New System.Drawing.Point(137, 42)
        Me.cmbRegion.Name = "cmbRegion"
        Me.cmbRegion.Size = New System.Drawing.Size(428, 21)
        Me.cmbRegion.TabIndex = 25
        '
        'lblRegion
        '
        Me.lblRegion.AutoSize = True
        Me.lblRegion.Location = New System.Drawing.Point(54, 45)
        Me.lblRegion.Name = "lblRegion"
        Me.lblRegion.Size = New System.Drawing.Size(72, 13)
        Me.lblRegion.TabIndex = 24
        Me.lblRegion.Text = "Субъект РФ:"
        '
        'txtIndex
        '
        Me.txtIndex.Location = New System.Drawing.Point(137, 18)
        Me.txtIndex.Name = "txtIndex"
        Me.txtIndex.Size = New System.Drawing.Size(67, 21)
        Me.txtIndex.TabIndex = 23
        '
        'lblIndex
        '
        Me.lblIndex.AutoSize = True
        Me.lblIndex.Location = New System.Drawing.Point(78, 21)
        Me.lblIndex.Name = "lblIndex"
        Me.lblIndex.Size = New System.Drawing.Size(48, 13)
        Me.lblIndex.TabIndex = 22
        Me.lblIndex.Text = "Индекс:"
        '
        'lnkCopyFullRegAddress
        '
        Me.lnkCopyFullRegAddress.AutoSize = True
        Me.lnkCopyFullRegAddress.Location = New System.Drawing.Point(417, 116)
        Me.lnkCopyFullRegAddress.Name = "lnkCopyFullRegAddress"
        Me.lnkCopyFullRegAddress.Size = New System.Drawing.Size(148, 13)
        Me.lnkCopyFullRegAddress.TabIndex = 21
        Me.lnkCopyFullRegAddress.TabStop = True
        Me.lnkCopyFullRegAddress.Text = "Скопировать полный адрес"
        '
        'ctlPhonePicker
        '
        Me.ctlPhonePicker.CellPhone = ""
        Me.ctlPhonePicker.Email = ""
        Me.ctlPhonePicker.Fax = ""
        Me.ctlPhonePicker.Location = New System.Drawing.Point(31, 304)
        Me.ctlPhonePicker.Name = "ctlPhonePicker"
        Me.ctlPhonePicker.Phone = ""
        Me.ctlPhonePicker.PhoneCode = ""
        Me.ctlPhonePicker.Size = New System.Drawing.Size(500, 76)
        Me.ctlPhonePicker.TabIndex = 60
        '
        'tabProps
        '
        Me.tabProps.Controls.Add(Me.tabPropsGeneral)
        Me.tabProps.Controls.Add(Me.tabAddress)
        Me.tabProps.Controls.Add(Me.tabAccount)
        Me.tabProps.Controls.Add(Me.tabPropsGeneralPhysical)
        Me.tabProps.Controls.Add(Me.tabPropsPhysical)
        Me.tabProps.Controls.Add(Me.tabPreviousNames)
        Me.tabProps.Controls.Add(Me.tabReceivingPayments)
        Me.tabProps.Controls.Add(Me.tabDocuments)
        Me.tabProps.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(634, 464)
        Me.tabProps.TabIndex = 5
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.lnkCopyAll)
        Me.tabPropsGeneral.Controls.Add(Me.pnlDirector)
        Me.tabPropsGeneral.Controls.Add(Me.cmbCategory)
        Me.tabPropsGeneral.Controls.Add(Me.pnlEGRUL)
        Me.tabPropsGeneral.Controls.Add(Me.pnlMainJuridical)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(626, 436)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = " Общие "
        '
        'lnkCopyAll
        '
        Me.lnkCopyAll.AutoSize = True
        Me.lnkCopyAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkCopyAll.Location = New System.Drawing.Point(472, 414)
        Me.lnkCopyAll.Name = "lnkCopyAll"
        Me.lnkCopyAll.Size = New System.Drawing.Size(156, 13)
        Me.lnkCopyAll.TabIndex = 40
        Me.lnkCopyAll.TabStop = True
        Me.lnkCopyAll.Text = "Скопировать все данные"
        Me.tipCopyData.SetToolTip(Me.lnkCopyAll, "Скопировать все данные юридического лица")
        '
        'pnlDirector
        '
        Me.pnlDirector.Controls.Add(Me.lblDirector)
        Me.pnlDirector.Controls.Add(Me.cbSecurityLevels)
        Me.pnlDirector.Controls.Add(Me.Label15)
        Me.pnlDirector.Controls.Add(Me.rbTypeUrlico)
        Me.pnlDirector.Controls.Add(Me.rbTypeFizlico)
        Me.pnlDirector.Controls.Add(Me.txtManagerMiddleName)
        Me.pnlDirector.Controls.Add(Me.Label12)
        Me.pnlDirector.Controls.Add(Me.txtManagerLastName)
        Me.pnlDirector.Controls.Add(Me.txtManagerFirstName)
        Me.pnlDirector.Controls.Add(Me.Label5)
        Me.pnlDirector.Controls.Add(Me.Label11)
        Me.pnlDirector.Location = New System.Drawing.Point(12, 295)
        Me.pnlDirector.Name = "pnlDirector"
        Me.pnlDirector.Size = New System.Drawing.Size(601, 116)
        Me.pnlDirector.TabIndex = 38
        '
        'lblDirector
        '
        Me.lblDirector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDirector.Location = New System.Drawing.Point(0, 0)
        Me.lblDirector.Name = "lblDirector"
        Me.lblDirector.Size = New System.Drawing.Size(256, 16)
        Me.lblDirector.TabIndex = 32
        Me.lblDirector.Text = "Руководитель предприятия:"
        '
        'cbSecurityLevels
        '
        Me.cbSecurityLevels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSecurityLevels.Location = New System.Drawing.Point(413, 15)
        Me.cbSecurityLevels.Name = "cbSecurityLevels"
        Me.cbSecurityLevels.Size = New System.Drawing.Size(188, 21)
        Me.cbSecurityLevels.TabIndex = 6
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(315, 14)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(92, 21)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "Форма допуска:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbTypeUrlico
        '
        Me.rbTypeUrlico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTypeUrlico.Location = New System.Drawing.Point(220, 13)
        Me.rbTypeUrlico.Name = "rbTypeUrlico"
        Me.rbTypeUrlico.Size = New System.Drawing.Size(96, 24)
        Me.rbTypeUrlico.TabIndex = 2
        Me.rbTypeUrlico.Text = "Юридич. лицо"
        '
        'rbTypeFizlico
        '
        Me.rbTypeFizlico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTypeFizlico.Location = New System.Drawing.Point(128, 13)
        Me.rbTypeFizlico.Name = "rbTypeFizlico"
        Me.rbTypeFizlico.Size = New System.Drawing.Size(84, 24)
        Me.rbTypeFizlico.TabIndex = 1
        Me.rbTypeFizlico.Text = "Физич. лицо"
        '
        'txtManagerMiddleName
        '
        Me.txtManagerMiddleName.Location = New System.Drawing.Point(128, 93)
        Me.txtManagerMiddleName.MaxLength = 50
        Me.txtManagerMiddleName.Name = "txtManagerMiddleName"
        Me.txtManagerMiddleName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerMiddleName.TabIndex = 5
        Me.txtManagerMiddleName.WordWrap = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(62, 96)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 14)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Отчество: "
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtManagerLastName
        '
        Me.txtManagerLastName.Location = New System.Drawing.Point(128, 39)
        Me.txtManagerLastName.MaxLength = 50
        Me.txtManagerLastName.Name = "txtManagerLastName"
        Me.txtManagerLastName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerLastName.TabIndex = 3
        Me.txtManagerLastName.WordWrap = False
        '
        'txtManagerFirstName
        '
        Me.txtManagerFirstName.Location = New System.Drawing.Point(128, 66)
        Me.txtManagerFirstName.MaxLength = 150
        Me.txtManagerFirstName.Name = "txtManagerFirstName"
        Me.txtManagerFirstName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerFirstName.TabIndex = 4
        Me.txtManagerFirstName.WordWrap = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(55, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Имя:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(64, 42)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 14)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Фамилия: "
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbCategory
        '
        Me.cmbCategory.Location = New System.Drawing.Point(140, 267)
        Me.cmbCategory.MaxLength = 100
        Me.cmbCategory.Name = "cmbCategory"
        Me.cmbCategory.Size = New System.Drawing.Size(400, 21)
        Me.cmbCategory.TabIndex = 21
        '
        'pnlEGRUL
        '
        Me.pnlEGRUL.Controls.Add(Me.Label7)
        Me.pnlEGRUL.Controls.Add(Me.lblNumber)
        Me.pnlEGRUL.Controls.Add(Me.btnChangeCategory)
        Me.pnlEGRUL.Controls.Add(Me.txtTerritoryFactor)
        Me.pnlEGRUL.Controls.Add(Me.Label14)
        Me.pnlEGRUL.Controls.Add(Me.Label3)
        Me.pnlEGRUL.Controls.Add(Me.txtEmployer)
        Me.pnlEGRUL.Controls.Add(Me.Label16)
        Me.pnlEGRUL.Controls.Add(Me.txtEGRULExclusionNumber)
        Me.pnlEGRUL.Controls.Add(Me.llDeptorWorker)
        Me.pnlEGRUL.Controls.Add(Me.Label18)
        Me.pnlEGRUL.Controls.Add(Me.mtbEGRULExclusionDate)
        Me.pnlEGRUL.Controls.Add(Me.txtActivity)
        Me.pnlEGRUL.Controls.Add(Me.DatePicker1)
        Me.pnlEGRUL.Controls.Add(Me.Label17)
        Me.pnlEGRUL.Location = New System.Drawing.Point(12, 166)
        Me.pnlEGRUL.Name = "pnlEGRUL"
        Me.pnlEGRUL.Size = New System.Drawing.Size(601, 128)
        Me.pnlEGRUL.TabIndex = 37
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(269, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Дата:"
        '
        'lblNumber
        '
        Me.lblNumber.AutoSize = True
        Me.lblNumber.Location = New System.Drawing.Point(82, 21)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(42, 13)
        Me.lblNumber.TabIndex = 25
        Me.lblNumber.Text = "Номер:"
        '
        'txtTerritoryFactor
        '
        Me.txtTerritoryFactor.Location = New System.Drawing.Point(496, 72)
        Me.txtTerritoryFactor.MaxLength = 50
        Me.txtTerritoryFactor.Name = "txtTerritoryFactor"
        Me.txtTerritoryFactor.Size = New System.Drawing.Size(105, 21)
        Me.txtTerritoryFactor.TabIndex = 20
        Me.txtTerritoryFactor.WordWrap = False
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(256, 16)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Свидетельство об исключении из ЕГРЮЛ:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(2, 105)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Категория должника:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEmployer
        '
        Me.txtEmployer.Location = New System.Drawing.Point(128, 72)
        Me.txtEmployer.MaxLength = 50
        Me.txtEmployer.Name = "txtEmployer"
        Me.txtEmployer.Size = New System.Drawing.Size(100, 21)
        Me.txtEmployer.TabIndex = 19
        Me.txtEmployer.WordWrap = False
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(384, 76)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(106, 14)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "Районный коэфф.:"
        '
        'txtEGRULExclusionNumber
        '
        Me.txtEGRULExclusionNumber.Location = New System.Drawing.Point(128, 18)
        Me.txtEGRULExclusionNumber.MaxLength = 20
        Me.txtEGRULExclusionNumber.Name = "txtEGRULExclusionNumber"
        Me.txtEGRULExclusionNumber.Size = New System.Drawing.Size(105, 21)
        Me.txtEGRULExclusionNumber.TabIndex = 15
        '
        'llDeptorWorker
        '
        Me.llDeptorWorker.AutoSize = True
        Me.llDeptorWorker.Location = New System.Drawing.Point(234, 75)
        Me.llDeptorWorker.Name = "llDeptorWorker"
        Me.llDeptorWorker.Size = New System.Drawing.Size(131, 13)
        Me.llDeptorWorker.TabIndex = 5
        Me.llDeptorWorker.TabStop = True
        Me.llDeptorWorker.Text = "Работники предприятия"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(10, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(114, 14)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "Виды деятельности: "
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbEGRULExclusionDate
        '
        Me.mtbEGRULExclusionDate.Location = New System.Drawing.Point(312, 18)
        Me.mtbEGRULExclusionDate.Mask = "00/00/0000"
        Me.mtbEGRULExclusionDate.Name = "mtbEGRULExclusionDate"
        Me.mtbEGRULExclusionDate.Size = New System.Drawing.Size(80, 21)
        Me.mtbEGRULExclusionDate.TabIndex = 16
        Me.mtbEGRULExclusionDate.ValidatingType = GetType(Date)
        '
        'txtActivity
        '
        Me.txtActivity.Location = New System.Drawing.Point(128, 45)
        Me.txtActivity.MaxLength = 255
        Me.txtActivity.Name = "txtActivity"
        Me.txtActivity.Size = New System.Drawing.Size(473, 21)
        Me.txtActivity.TabIndex = 18
        Me.txtActivity.WordWrap = False
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.DatePicker1.Location = New System.Drawing.Point(396, 20)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 17
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(13, 76)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(109, 14)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Кол-во работников: "
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlMainJuridical
        '
        Me.pnlMainJuridical.Controls.Add(Me.lblIFNS)
        Me.pnlMainJuridical.Controls.Add(Me.txtRegPFR)
        Me.pnlMainJuridical.Controls.Add(Me.txtFullName)
        Me.pnlMainJuridical.Controls.Add(Me.txtRegFSS)
        Me.pnlMainJuridical.Controls.Add(Me.txtOkved)
        Me.pnlMainJuridical.Controls.Add(Me.Label1)
        Me.pnlMainJuridical.Controls.Add(Me.lblName)
        Me.pnlMainJuridical.Controls.Add(Me.txtName)
        Me.pnlMainJuridical.Controls.Add(Me.linkIFNS)
        Me.pnlMainJuridical.Controls.Add(Me.Label19)
        Me.pnlMainJuridical.Controls.Add(Me.txtOkpo)
        Me.pnlMainJuridical.Controls.Add(Me.txtINN)
        Me.pnlMainJuridical.Controls.Add(Me.lblMName)
        Me.pnlMainJuridical.Controls.Add(Me.Label20)
        Me.pnlMainJuridical.Controls.Add(Me.txtOgrn)
        Me.pnlMainJuridical.Controls.Add(Me.txtKPP)
        Me.pnlMainJuridical.Controls.Add(Me.Label13)
        Me.pnlMainJuridical.Controls.Add(Me.label10)
        Me.pnlMainJuridical.Controls.Add(Me.Label2)
        Me.pnlMainJuridical.Controls.Add(Me.Label4)
        Me.pnlMainJuridical.Location = New System.Drawing.Point(12, 0)
        Me.pnlMainJuridical.Name = "pnlMainJuridical"
        Me.pnlMainJuridical.Size = New System.Drawing.Size(601, 165)
        Me.pnlMainJuridical.TabIndex = 36
        '
        'lblIFNS
        '
        Me.lblIFNS.AutoSize = True
        Me.lblIFNS.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblIFNS.Location = New System.Drawing.Point(80, 56)
        Me.lblIFNS.Name = "lblIFNS"
        Me.lblIFNS.Size = New System.Drawing.Size(42, 13)
        Me.lblIFNS.TabIndex = 8
        Me.lblIFNS.Text = "ИНФС:"
        '
        'txtRegPFR
        '
        Me.txtRegPFR.Location = New System.Drawing.Point(496, 108)
        Me.txtRegPFR.MaxLength = 50
        Me.txtRegPFR.Name = "txtRegPFR"
        Me.txtRegPFR.Size = New System.Drawing.Size(105, 21)
        Me.txtRegPFR.TabIndex = 13
        Me.txtRegPFR.WordWrap = False
        '
        'txtFullName
        '
        Me.txtFullName.Location = New System.Drawing.Point(130, 1)
        Me.txtFullName.MaxLength = 255
        Me.txtFullName.Name = "txtFullName"
        Me.txtFullName.Size = New System.Drawing.Size(339, 21)
        Me.txtFullName.TabIndex = 1
        Me.txtFullName.WordWrap = False
        '
        'txtRegFSS
        '
        Me.txtRegFSS.Location = New System.Drawing.Point(312, 108)
        Me.txtRegFSS.MaxLength = 15
        Me.txtRegFSS.Name = "txtRegFSS"
        Me.txtRegFSS.Size = New System.Drawing.Size(105, 21)
        Me.txtRegFSS.TabIndex = 12
        Me.txtRegFSS.WordWrap = False
        '
        'txtOkved
        '
        Me.txtOkved.AcceptsReturn = True
        Me.txtOkved.Location = New System.Drawing.Point(130, 138)
        Me.txtOkved.Multiline = True
        Me.txtOkved.Name = "txtOkved"
        Me.txtOkved.Size = New System.Drawing.Size(471, 21)
        Me.txtOkved.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(30, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Наименование: "
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblName.Location = New System.Drawing.Point(0, 29)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(130, 13)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Сокр. наименование: "
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(130, 26)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(339, 21)
        Me.txtName.TabIndex = 3
        Me.txtName.WordWrap = False
        '
        'linkIFNS
        '
        Me.linkIFNS.BackColor = System.Drawing.Color.Transparent
        Me.linkIFNS.Location = New System.Drawing.Point(130, 52)
        Me.linkIFNS.Margin = New System.Windows.Forms.Padding(2)
        Me.linkIFNS.Name = "linkIFNS"
        Me.linkIFNS.Size = New System.Drawing.Size(402, 21)
        Me.linkIFNS.TabIndex = 7
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(434, 111)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(56, 14)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "р.н. ПФР:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOkpo
        '
        Me.txtOkpo.Location = New System.Drawing.Point(130, 108)
        Me.txtOkpo.MaxLength = 32676
        Me.txtOkpo.Name = "txtOkpo"
        Me.txtOkpo.Size = New System.Drawing.Size(105, 21)
        Me.txtOkpo.TabIndex = 11
        Me.txtOkpo.WordWrap = False
        '
        'txtINN
        '
        Me.txtINN.Location = New System.Drawing.Point(130, 78)
        Me.txtINN.MaxLength = 12
        Me.txtINN.Name = "txtINN"
        Me.txtINN.Size = New System.Drawing.Size(105, 21)
        Me.txtINN.TabIndex = 8
        Me.txtINN.WordWrap = False
        '
        'lblMName
        '
        Me.lblMName.Location = New System.Drawing.Point(92, 81)
        Me.lblMName.Name = "lblMName"
        Me.lblMName.Size = New System.Drawing.Size(32, 14)
        Me.lblMName.TabIndex = 5
        Me.lblMName.Text = "ИНН: "
        Me.lblMName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(250, 111)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 14)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "р.н. ФСС:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOgrn
        '
        Me.txtOgrn.Location = New System.Drawing.Point(496, 78)
        Me.txtOgrn.MaxLength = 15
        Me.txtOgrn.Name = "txtOgrn"
        Me.txtOgrn.Size = New System.Drawing.Size(105, 21)
        Me.txtOgrn.TabIndex = 10
        Me.txtOgrn.WordWrap = False
        '
        'txtKPP
        '
        Me.txtKPP.Location = New System.Drawing.Point(312, 78)
        Me.txtKPP.MaxLength = 9
        Me.txtKPP.Name = "txtKPP"
        Me.txtKPP.Size = New System.Drawing.Size(105, 21)
        Me.txtKPP.TabIndex = 9
        Me.txtKPP.WordWrap = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(274, 81)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(32, 14)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "КПП: "
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(74, 140)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(48, 14)
        Me.label10.TabIndex = 15
        Me.label10.Text = "ОКВЭД: "
        Me.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(450, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 14)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "ОГРН:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(78, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 14)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "ОКПО:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabReceivingPayments
        '
        Me.tabReceivingPayments.BackColor = System.Drawing.SystemColors.Control
        Me.tabReceivingPayments.Controls.Add(Me.UcReceivingPaymentsTab1)
        Me.tabReceivingPayments.Location = New System.Drawing.Point(4, 24)
        Me.tabReceivingPayments.Name = "tabReceivingPayments"
        Me.tabReceivingPayments.Size = New System.Drawing.Size(626, 436)
        Me.tabReceivingPayments.TabIndex = 6
        Me.tabReceivingPayments.Text = "Выплаты ПМ"
        '
        'UcReceivingPaymentsTab1
        '
        Me.UcReceivingPaymentsTab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcReceivingPaymentsTab1.Location = New System.Drawing.Point(0, 0)
        Me.UcReceivingPaymentsTab1.Name = "UcReceivingPaymentsTab1"
        Me.UcReceivingPaymentsTab1.Size = New System.Drawing.Size(626, 436)
        Me.UcReceivingPaymentsTab1.TabIndex = 0
        '
        'tabDocuments
        '
        Me.tabDocuments.Controls.Add(Me.UcDocumentScansTab1)
        Me.tabDocuments.Location = New System.Drawing.Point(4, 24)
        Me.tabDocuments.Name = "tabDocuments"
        Me.tabDocuments.Size = New System.Drawing.Size(626, 436)
        Me.tabDocuments.TabIndex = 7
        Me.tabDocuments.Text = "Документы"
        Me.tabDocuments.UseVisualStyleBackColor = True
        '
        'UcDocumentScansTab1
        '
        Me.UcDocumentScansTab1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcDocumentScansTab1.Location = New System.Drawing.Point(0, 0)
        Me.UcDocumentScansTab1.Margin = New System.Windows.Forms.Padding(0)
        Me.UcDocumentScansTab1.Name = "UcDocumentScansTab1"
        Me.UcDocumentScansTab1.Size = New System.Drawing.Size(626, 436)
        Me.UcDocumentScansTab1.TabIndex = 0
        '
        'FormDeptorProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(642, 508)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeptorProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства предприятия"
        Me.Panel1.ResumeLayout(False)
        Me.tabPreviousNames.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.panelPreviousNamesFields.ResumeLayout(False)
        Me.panelFormulationExample.ResumeLayout(False)
        Me.panelFormulationExample.PerformLayout()
        Me.tabPropsPhysical.ResumeLayout(False)
        Me.tabPropsGeneralPhysical.ResumeLayout(False)
        Me.tabPropsGeneralPhysical.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.pnlMailData.ResumeLayout(False)
        Me.pnlMailData.PerformLayout()
        Me.pnlPhysicalStatus.ResumeLayout(False)
        Me.pnlPhysicalStatus.PerformLayout()
        Me.PanelWithStatusPhysical.ResumeLayout(False)
        Me.PanelWithStatusPhysical.PerformLayout()
        Me.pnlDeceasedInfo.ResumeLayout(False)
        Me.pnlDeceasedInfo.PerformLayout()
        Me.tabAccount.ResumeLayout(False)
        Me.tabAddress.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabProps.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPropsGeneral.PerformLayout()
        Me.pnlDirector.ResumeLayout(False)
        Me.pnlDirector.PerformLayout()
        Me.pnlEGRUL.ResumeLayout(False)
        Me.pnlEGRUL.PerformLayout()
        Me.pnlMainJuridical.ResumeLayout(False)
        Me.pnlMainJuridical.PerformLayout()
        Me.tabReceivingPayments.ResumeLayout(False)
        Me.tabDocuments.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
