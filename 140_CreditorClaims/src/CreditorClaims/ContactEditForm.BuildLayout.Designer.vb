Namespace CreditorClaims
Partial Class ContactEditForm
	Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub BuildLayout()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContactEditForm))
        Me.tabProps = New System.Windows.Forms.TabControl()
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
        Me.tlpPropsGeneral = New System.Windows.Forms.TableLayoutPanel()
        Me.cbIsAccredited = New System.Windows.Forms.CheckBox()
        Me.chLinkCurrentDebtor = New System.Windows.Forms.CheckBox()
        Me.DeptorBindingList = New DebtorBindingList()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbTypes = New System.Windows.Forms.ComboBox()
        Me.tlpPersonalInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSex = New System.Windows.Forms.Label()
        Me.lblLName = New System.Windows.Forms.Label()
        Me.tbLastName = New System.Windows.Forms.TextBox()
        Me.lblFName = New System.Windows.Forms.Label()
        Me.tbFirstName = New System.Windows.Forms.TextBox()
        Me.tbMiddleName = New System.Windows.Forms.TextBox()
        Me.lblMName = New System.Windows.Forms.Label()
        Me.rMale = New System.Windows.Forms.RadioButton()
        Me.rFemale = New System.Windows.Forms.RadioButton()
        Me.tlpCompanyInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.txtDirector = New System.Windows.Forms.TextBox()
        Me.txtBIK = New System.Windows.Forms.TextBox()
        Me.tbShortName = New System.Windows.Forms.TextBox()
        Me.lblFullName = New System.Windows.Forms.Label()
        Me.lblKod = New System.Windows.Forms.Label()
        Me.txtFullName = New System.Windows.Forms.TextBox()
        Me.txtKod = New System.Windows.Forms.TextBox()
        Me.lblBIK = New System.Windows.Forms.Label()
        Me.lblShortName = New System.Windows.Forms.Label()
        Me.lblDirector = New System.Windows.Forms.Label()
        Me.tlpGeneralInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPassport = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtPassportGiven = New System.Windows.Forms.TextBox()
        Me.cbPassport = New System.Windows.Forms.ComboBox()
        Me.txtPassportNumber = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPassportSeries = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblOgrn = New System.Windows.Forms.Label()
        Me.txtOgrn = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtINN = New System.Windows.Forms.TextBox()
        Me.lblContactKpp = New System.Windows.Forms.Label()
        Me.txtKPP = New System.Windows.Forms.TextBox()
        Me.tabContactInfo = New System.Windows.Forms.TabPage()
        Me.tlpContactInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpContactNumberInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.tbEmail = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.tbPhoneNumber = New System.Windows.Forms.TextBox()
        Me.tbMobile = New System.Windows.Forms.TextBox()
        Me.lblPhoneNumber = New System.Windows.Forms.Label()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.tbFax = New System.Windows.Forms.TextBox()
        Me.lblFax = New System.Windows.Forms.Label()
        Me.tbPhoneCode = New System.Windows.Forms.TextBox()
        Me.lblPhoneCode = New System.Windows.Forms.Label()
        Me.gbRegAddress = New System.Windows.Forms.GroupBox()
        Me.tlpRegAddress = New System.Windows.Forms.TableLayoutPanel()
        Me.tbPostIndex = New System.Windows.Forms.TextBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.lblPostIndex = New System.Windows.Forms.Label()
        Me.lnkCopyFullRegAddress = New System.Windows.Forms.LinkLabel()
        Me.tbAddress = New System.Windows.Forms.TextBox()
        Me.lblRegion = New System.Windows.Forms.Label()
        Me.tbCity = New System.Windows.Forms.TextBox()
        Me.tbCountry = New System.Windows.Forms.TextBox()
        Me.btnFill = New System.Windows.Forms.Button()
        Me.cbRegion = New System.Windows.Forms.ComboBox()
        Me.gbPostAddress = New System.Windows.Forms.GroupBox()
        Me.tlpPostAddress = New System.Windows.Forms.TableLayoutPanel()
        Me.chbCopy = New System.Windows.Forms.CheckBox()
        Me.lnkCopyFullPostAddress = New System.Windows.Forms.LinkLabel()
        Me.lblAddress2 = New System.Windows.Forms.Label()
        Me.tbPostIndex2 = New System.Windows.Forms.TextBox()
        Me.tbAddress2 = New System.Windows.Forms.TextBox()
        Me.lblCity2 = New System.Windows.Forms.Label()
        Me.tbCountry2 = New System.Windows.Forms.TextBox()
        Me.lblPostIndex2 = New System.Windows.Forms.Label()
        Me.tbCity2 = New System.Windows.Forms.TextBox()
        Me.lblCountry2 = New System.Windows.Forms.Label()
        Me.cbRegion2 = New System.Windows.Forms.ComboBox()
        Me.lblRegion2 = New System.Windows.Forms.Label()
        Me.tabBankInfo = New System.Windows.Forms.TabPage()
        Me.tlpBankInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.rbBankStructured = New System.Windows.Forms.RadioButton()
        Me.tbBankRequisites = New System.Windows.Forms.TextBox()
        Me.rbBankNotStructured = New System.Windows.Forms.RadioButton()
        Me.tlpBankStructured = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBankLicschet = New System.Windows.Forms.Label()
        Me.lblBankSchet = New System.Windows.Forms.Label()
        Me.lblBankBIK = New System.Windows.Forms.Label()
        Me.lblBankKorrschet = New System.Windows.Forms.Label()
        Me.lblBankBranchName = New System.Windows.Forms.Label()
        Me.tbBankLicschet = New System.Windows.Forms.TextBox()
        Me.tbBankBranchName = New System.Windows.Forms.TextBox()
        Me.tbBankKorrschet = New System.Windows.Forms.TextBox()
        Me.lnkBank = New System.Windows.Forms.LinkLabel()
        Me.LinkSearchBank = New OBVEVO.UIBase.UCObjectPicker()
        Me.tbBankSchet = New System.Windows.Forms.TextBox()
        Me.tbBankBIK = New System.Windows.Forms.TextBox()
        Me.lblBank = New System.Windows.Forms.Label()
        Me.tabMemo = New System.Windows.Forms.TabPage()
        Me.tbDescription = New System.Windows.Forms.TextBox()
        Me.tabAnalytics = New System.Windows.Forms.TabPage()
        Me.tblAnalyticsQueries = New OBVEVO.UIBase.BaseXceedListControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnExtractFromEGRUL = New System.Windows.Forms.Button()
        Me.btnCreateAnalyticsRequest = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.imglButton = New System.Windows.Forms.ImageList(Me._components)
        Me.cmDeptors = New System.Windows.Forms.ContextMenu()
        Me.tabProps.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.tlpPropsGeneral.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tlpPersonalInfo.SuspendLayout()
        Me.tlpCompanyInfo.SuspendLayout()
        Me.tlpGeneralInfo.SuspendLayout()
        Me.grpPassport.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabContactInfo.SuspendLayout()
        Me.tlpContactInfo.SuspendLayout()
        Me.tlpContactNumberInfo.SuspendLayout()
        Me.gbRegAddress.SuspendLayout()
        Me.tlpRegAddress.SuspendLayout()
        Me.gbPostAddress.SuspendLayout()
        Me.tlpPostAddress.SuspendLayout()
        Me.tabBankInfo.SuspendLayout()
        Me.tlpBankInfo.SuspendLayout()
        Me.tlpBankStructured.SuspendLayout()
        Me.tabMemo.SuspendLayout()
        Me.tabAnalytics.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabProps
        '
        Me.tabProps.Controls.Add(Me.tabPropsGeneral)
        Me.tabProps.Controls.Add(Me.tabContactInfo)
        Me.tabProps.Controls.Add(Me.tabBankInfo)
        Me.tabProps.Controls.Add(Me.tabMemo)
        Me.tabProps.Controls.Add(Me.tabAnalytics)
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(620, 548)
        Me.tabProps.TabIndex = 0
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.tlpPropsGeneral)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(612, 520)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = " Общие "
        '
        'tlpPropsGeneral
        '
        Me.tlpPropsGeneral.AutoSize = True
        Me.tlpPropsGeneral.ColumnCount = 1
        Me.tlpPropsGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPropsGeneral.Controls.Add(Me.cbIsAccredited, 0, 4)
        Me.tlpPropsGeneral.Controls.Add(Me.chLinkCurrentDebtor, 0, 5)
        Me.tlpPropsGeneral.Controls.Add(Me.DeptorBindingList, 0, 6)
        Me.tlpPropsGeneral.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.tlpPropsGeneral.Controls.Add(Me.tlpPersonalInfo, 0, 1)
        Me.tlpPropsGeneral.Controls.Add(Me.tlpCompanyInfo, 0, 2)
        Me.tlpPropsGeneral.Controls.Add(Me.tlpGeneralInfo, 0, 3)
        Me.tlpPropsGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPropsGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tlpPropsGeneral.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPropsGeneral.Name = "tlpPropsGeneral"
        Me.tlpPropsGeneral.Padding = New System.Windows.Forms.Padding(5)
        Me.tlpPropsGeneral.RowCount = 8
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPropsGeneral.Size = New System.Drawing.Size(612, 520)
        Me.tlpPropsGeneral.TabIndex = 29
        '
        'cbIsAccredited
        '
        Me.cbIsAccredited.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbIsAccredited.Location = New System.Drawing.Point(8, 353)
        Me.cbIsAccredited.Name = "cbIsAccredited"
        Me.cbIsAccredited.Size = New System.Drawing.Size(188, 24)
        Me.cbIsAccredited.TabIndex = 12
        Me.cbIsAccredited.Text = "Аккредитованная организация"
        '
        'chLinkCurrentDebtor
        '
        Me.chLinkCurrentDebtor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chLinkCurrentDebtor.Location = New System.Drawing.Point(8, 383)
        Me.chLinkCurrentDebtor.Name = "chLinkCurrentDebtor"
        Me.chLinkCurrentDebtor.Size = New System.Drawing.Size(200, 24)
        Me.chLinkCurrentDebtor.TabIndex = 24
        Me.chLinkCurrentDebtor.Text = "Привязать к текущей процедуре"
        '
        'DeptorBindingList
        '
        Me.DeptorBindingList.AutoScroll = True
        Me.DeptorBindingList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeptorBindingList.Location = New System.Drawing.Point(8, 413)
        Me.DeptorBindingList.Name = "DeptorBindingList"
        Me.DeptorBindingList.Size = New System.Drawing.Size(596, 90)
        Me.DeptorBindingList.TabIndex = 13
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbTypes, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(602, 27)
        Me.TableLayoutPanel2.TabIndex = 25
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 3)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 21)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Тип:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTypes
        '
        Me.cmbTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypes.ItemHeight = 13
        Me.cmbTypes.Location = New System.Drawing.Point(113, 3)
        Me.cmbTypes.Name = "cmbTypes"
        Me.cmbTypes.Size = New System.Drawing.Size(240, 21)
        Me.cmbTypes.TabIndex = 1
        '
        'tlpPersonalInfo
        '
        Me.tlpPersonalInfo.AutoSize = True
        Me.tlpPersonalInfo.ColumnCount = 3
        Me.tlpPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tlpPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPersonalInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPersonalInfo.Controls.Add(Me.lblSex, 0, 3)
        Me.tlpPersonalInfo.Controls.Add(Me.lblLName, 0, 0)
        Me.tlpPersonalInfo.Controls.Add(Me.tbLastName, 1, 0)
        Me.tlpPersonalInfo.Controls.Add(Me.lblFName, 0, 1)
        Me.tlpPersonalInfo.Controls.Add(Me.tbFirstName, 1, 1)
        Me.tlpPersonalInfo.Controls.Add(Me.tbMiddleName, 1, 2)
        Me.tlpPersonalInfo.Controls.Add(Me.lblMName, 0, 2)
        Me.tlpPersonalInfo.Controls.Add(Me.rMale, 1, 3)
        Me.tlpPersonalInfo.Controls.Add(Me.rFemale, 2, 3)
        Me.tlpPersonalInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPersonalInfo.Location = New System.Drawing.Point(5, 32)
        Me.tlpPersonalInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPersonalInfo.Name = "tlpPersonalInfo"
        Me.tlpPersonalInfo.RowCount = 4
        Me.tlpPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPersonalInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPersonalInfo.Size = New System.Drawing.Size(602, 103)
        Me.tlpPersonalInfo.TabIndex = 26
        '
        'lblSex
        '
        Me.lblSex.AutoSize = True
        Me.lblSex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSex.Location = New System.Drawing.Point(3, 84)
        Me.lblSex.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSex.Name = "lblSex"
        Me.lblSex.Size = New System.Drawing.Size(104, 16)
        Me.lblSex.TabIndex = 18
        Me.lblSex.Text = "Пол:"
        Me.lblSex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLName
        '
        Me.lblLName.AutoSize = True
        Me.lblLName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblLName.Location = New System.Drawing.Point(3, 3)
        Me.lblLName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblLName.Name = "lblLName"
        Me.lblLName.Size = New System.Drawing.Size(104, 21)
        Me.lblLName.TabIndex = 2
        Me.lblLName.Text = "Фамилия:"
        Me.lblLName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbLastName
        '
        Me.tlpPersonalInfo.SetColumnSpan(Me.tbLastName, 2)
        Me.tbLastName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLastName.Location = New System.Drawing.Point(113, 3)
        Me.tbLastName.MaxLength = 255
        Me.tbLastName.Name = "tbLastName"
        Me.tbLastName.Size = New System.Drawing.Size(486, 21)
        Me.tbLastName.TabIndex = 2
        Me.tbLastName.WordWrap = False
        '
        'lblFName
        '
        Me.lblFName.AutoSize = True
        Me.lblFName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblFName.Location = New System.Drawing.Point(3, 30)
        Me.lblFName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblFName.Name = "lblFName"
        Me.lblFName.Size = New System.Drawing.Size(104, 21)
        Me.lblFName.TabIndex = 6
        Me.lblFName.Text = "Имя:"
        Me.lblFName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbFirstName
        '
        Me.tlpPersonalInfo.SetColumnSpan(Me.tbFirstName, 2)
        Me.tbFirstName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFirstName.Location = New System.Drawing.Point(113, 30)
        Me.tbFirstName.MaxLength = 50
        Me.tbFirstName.Name = "tbFirstName"
        Me.tbFirstName.Size = New System.Drawing.Size(486, 21)
        Me.tbFirstName.TabIndex = 3
        Me.tbFirstName.WordWrap = False
        '
        'tbMiddleName
        '
        Me.tlpPersonalInfo.SetColumnSpan(Me.tbMiddleName, 2)
        Me.tbMiddleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMiddleName.Location = New System.Drawing.Point(113, 57)
        Me.tbMiddleName.MaxLength = 50
        Me.tbMiddleName.Name = "tbMiddleName"
        Me.tbMiddleName.Size = New System.Drawing.Size(486, 21)
        Me.tbMiddleName.TabIndex = 4
        Me.tbMiddleName.WordWrap = False
        '
        'lblMName
        '
        Me.lblMName.AutoSize = True
        Me.lblMName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMName.Location = New System.Drawing.Point(3, 57)
        Me.lblMName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMName.Name = "lblMName"
        Me.lblMName.Size = New System.Drawing.Size(104, 21)
        Me.lblMName.TabIndex = 11
        Me.lblMName.Text = "Отчество:"
        Me.lblMName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rMale
        '
        Me.rMale.Checked = True
        Me.rMale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rMale.Location = New System.Drawing.Point(113, 84)
        Me.rMale.Name = "rMale"
        Me.rMale.Size = New System.Drawing.Size(80, 16)
        Me.rMale.TabIndex = 5
        Me.rMale.TabStop = True
        Me.rMale.Text = "Мужской"
        '
        'rFemale
        '
        Me.rFemale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rFemale.Location = New System.Drawing.Point(199, 84)
        Me.rFemale.Name = "rFemale"
        Me.rFemale.Size = New System.Drawing.Size(80, 16)
        Me.rFemale.TabIndex = 6
        Me.rFemale.Text = "Женский"
        '
        'tlpCompanyInfo
        '
        Me.tlpCompanyInfo.AutoSize = True
        Me.tlpCompanyInfo.ColumnCount = 6
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCompanyInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCompanyInfo.Controls.Add(Me.txtDirector, 1, 3)
        Me.tlpCompanyInfo.Controls.Add(Me.txtBIK, 5, 2)
        Me.tlpCompanyInfo.Controls.Add(Me.tbShortName, 2, 0)
        Me.tlpCompanyInfo.Controls.Add(Me.lblFullName, 0, 1)
        Me.tlpCompanyInfo.Controls.Add(Me.lblKod, 0, 2)
        Me.tlpCompanyInfo.Controls.Add(Me.txtFullName, 1, 1)
        Me.tlpCompanyInfo.Controls.Add(Me.txtKod, 1, 2)
        Me.tlpCompanyInfo.Controls.Add(Me.lblBIK, 4, 2)
        Me.tlpCompanyInfo.Controls.Add(Me.lblShortName, 0, 0)
        Me.tlpCompanyInfo.Controls.Add(Me.lblDirector, 0, 3)
        Me.tlpCompanyInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCompanyInfo.Location = New System.Drawing.Point(5, 135)
        Me.tlpCompanyInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpCompanyInfo.Name = "tlpCompanyInfo"
        Me.tlpCompanyInfo.RowCount = 4
        Me.tlpCompanyInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCompanyInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCompanyInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCompanyInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCompanyInfo.Size = New System.Drawing.Size(602, 108)
        Me.tlpCompanyInfo.TabIndex = 27
        '
        'txtDirector
        '
        Me.tlpCompanyInfo.SetColumnSpan(Me.txtDirector, 5)
        Me.txtDirector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDirector.Location = New System.Drawing.Point(113, 84)
        Me.txtDirector.MaxLength = 255
        Me.txtDirector.Name = "txtDirector"
        Me.txtDirector.Size = New System.Drawing.Size(486, 21)
        Me.txtDirector.TabIndex = 7
        Me.txtDirector.WordWrap = False
        '
        'txtBIK
        '
        Me.txtBIK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBIK.Location = New System.Drawing.Point(439, 57)
        Me.txtBIK.MaxLength = 255
        Me.txtBIK.Name = "txtBIK"
        Me.txtBIK.Size = New System.Drawing.Size(160, 21)
        Me.txtBIK.TabIndex = 28
        Me.txtBIK.WordWrap = False
        '
        'tbShortName
        '
        Me.tlpCompanyInfo.SetColumnSpan(Me.tbShortName, 4)
        Me.tbShortName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbShortName.Location = New System.Drawing.Point(193, 3)
        Me.tbShortName.MaxLength = 255
        Me.tbShortName.Name = "tbShortName"
        Me.tbShortName.Size = New System.Drawing.Size(406, 21)
        Me.tbShortName.TabIndex = 2
        Me.tbShortName.WordWrap = False
        '
        'lblFullName
        '
        Me.lblFullName.AutoSize = True
        Me.lblFullName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFullName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblFullName.Location = New System.Drawing.Point(3, 30)
        Me.lblFullName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblFullName.Name = "lblFullName"
        Me.lblFullName.Size = New System.Drawing.Size(104, 21)
        Me.lblFullName.TabIndex = 2
        Me.lblFullName.Text = "Наименование:"
        Me.lblFullName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKod
        '
        Me.lblKod.AutoSize = True
        Me.lblKod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKod.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblKod.Location = New System.Drawing.Point(3, 57)
        Me.lblKod.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKod.Name = "lblKod"
        Me.lblKod.Size = New System.Drawing.Size(104, 21)
        Me.lblKod.TabIndex = 25
        Me.lblKod.Text = "Кор. счет:"
        Me.lblKod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFullName
        '
        Me.tlpCompanyInfo.SetColumnSpan(Me.txtFullName, 5)
        Me.txtFullName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFullName.Location = New System.Drawing.Point(113, 30)
        Me.txtFullName.MaxLength = 255
        Me.txtFullName.Name = "txtFullName"
        Me.txtFullName.Size = New System.Drawing.Size(486, 21)
        Me.txtFullName.TabIndex = 2
        Me.txtFullName.WordWrap = False
        '
        'txtKod
        '
        Me.tlpCompanyInfo.SetColumnSpan(Me.txtKod, 2)
        Me.txtKod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtKod.Location = New System.Drawing.Point(113, 57)
        Me.txtKod.MaxLength = 255
        Me.txtKod.Name = "txtKod"
        Me.txtKod.Size = New System.Drawing.Size(200, 21)
        Me.txtKod.TabIndex = 26
        Me.txtKod.WordWrap = False
        '
        'lblBIK
        '
        Me.lblBIK.AutoSize = True
        Me.lblBIK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBIK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblBIK.Location = New System.Drawing.Point(401, 57)
        Me.lblBIK.Margin = New System.Windows.Forms.Padding(3)
        Me.lblBIK.Name = "lblBIK"
        Me.lblBIK.Size = New System.Drawing.Size(32, 21)
        Me.lblBIK.TabIndex = 27
        Me.lblBIK.Text = "БИК:"
        Me.lblBIK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShortName
        '
        Me.lblShortName.AutoSize = True
        Me.tlpCompanyInfo.SetColumnSpan(Me.lblShortName, 2)
        Me.lblShortName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblShortName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShortName.Location = New System.Drawing.Point(3, 3)
        Me.lblShortName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblShortName.Name = "lblShortName"
        Me.lblShortName.Size = New System.Drawing.Size(184, 21)
        Me.lblShortName.TabIndex = 2
        Me.lblShortName.Text = "Сокращенное наименование:"
        Me.lblShortName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDirector
        '
        Me.lblDirector.AutoSize = True
        Me.lblDirector.BackColor = System.Drawing.Color.Transparent
        Me.lblDirector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDirector.Location = New System.Drawing.Point(3, 84)
        Me.lblDirector.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDirector.Name = "lblDirector"
        Me.lblDirector.Size = New System.Drawing.Size(104, 21)
        Me.lblDirector.TabIndex = 29
        Me.lblDirector.Text = "Руководитель:"
        Me.lblDirector.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpGeneralInfo
        '
        Me.tlpGeneralInfo.AutoSize = True
        Me.tlpGeneralInfo.ColumnCount = 6
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGeneralInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpGeneralInfo.Controls.Add(Me.grpPassport, 0, 1)
        Me.tlpGeneralInfo.Controls.Add(Me.lblOgrn, 4, 0)
        Me.tlpGeneralInfo.Controls.Add(Me.txtOgrn, 5, 0)
        Me.tlpGeneralInfo.Controls.Add(Me.Label5, 0, 0)
        Me.tlpGeneralInfo.Controls.Add(Me.txtINN, 1, 0)
        Me.tlpGeneralInfo.Controls.Add(Me.lblContactKpp, 2, 0)
        Me.tlpGeneralInfo.Controls.Add(Me.txtKPP, 3, 0)
        Me.tlpGeneralInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpGeneralInfo.Location = New System.Drawing.Point(5, 243)
        Me.tlpGeneralInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpGeneralInfo.Name = "tlpGeneralInfo"
        Me.tlpGeneralInfo.RowCount = 1
        Me.tlpGeneralInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGeneralInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGeneralInfo.Size = New System.Drawing.Size(602, 107)
        Me.tlpGeneralInfo.TabIndex = 28
        '
        'grpPassport
        '
        Me.grpPassport.AutoSize = True
        Me.tlpGeneralInfo.SetColumnSpan(Me.grpPassport, 6)
        Me.grpPassport.Controls.Add(Me.TableLayoutPanel1)
        Me.grpPassport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPassport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpPassport.Location = New System.Drawing.Point(3, 30)
        Me.grpPassport.Name = "grpPassport"
        Me.grpPassport.Size = New System.Drawing.Size(596, 74)
        Me.grpPassport.TabIndex = 11
        Me.grpPassport.TabStop = False
        Me.grpPassport.Text = "Документ, удостоверяющий личность физического лица"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassportGiven, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cbPassport, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassportNumber, 5, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassportSeries, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(590, 54)
        Me.TableLayoutPanel1.TabIndex = 29
        '
        'txtPassportGiven
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtPassportGiven, 5)
        Me.txtPassportGiven.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassportGiven.Location = New System.Drawing.Point(53, 30)
        Me.txtPassportGiven.MaxLength = 255
        Me.txtPassportGiven.Name = "txtPassportGiven"
        Me.txtPassportGiven.Size = New System.Drawing.Size(534, 21)
        Me.txtPassportGiven.TabIndex = 4
        '
        'cbPassport
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cbPassport, 2)
        Me.cbPassport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbPassport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPassport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbPassport.FormattingEnabled = True
        Me.cbPassport.ItemHeight = 13
        Me.cbPassport.Location = New System.Drawing.Point(3, 3)
        Me.cbPassport.Name = "cbPassport"
        Me.cbPassport.Size = New System.Drawing.Size(315, 21)
        Me.cbPassport.TabIndex = 1
        '
        'txtPassportNumber
        '
        Me.txtPassportNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassportNumber.Location = New System.Drawing.Point(474, 3)
        Me.txtPassportNumber.MaxLength = 6
        Me.txtPassportNumber.Name = "txtPassportNumber"
        Me.txtPassportNumber.Size = New System.Drawing.Size(113, 21)
        Me.txtPassportNumber.TabIndex = 3
        Me.txtPassportNumber.WordWrap = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(426, 3)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(42, 21)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Номер:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(3, 30)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 21)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Выдан:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPassportSeries
        '
        Me.txtPassportSeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassportSeries.Location = New System.Drawing.Point(372, 3)
        Me.txtPassportSeries.MaxLength = 4
        Me.txtPassportSeries.Name = "txtPassportSeries"
        Me.txtPassportSeries.Size = New System.Drawing.Size(48, 21)
        Me.txtPassportSeries.TabIndex = 2
        Me.txtPassportSeries.WordWrap = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(324, 3)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(42, 21)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Серия:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOgrn
        '
        Me.lblOgrn.AutoSize = True
        Me.lblOgrn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblOgrn.Location = New System.Drawing.Point(363, 3)
        Me.lblOgrn.Margin = New System.Windows.Forms.Padding(3)
        Me.lblOgrn.Name = "lblOgrn"
        Me.lblOgrn.Size = New System.Drawing.Size(38, 21)
        Me.lblOgrn.TabIndex = 19
        Me.lblOgrn.Text = "ОГРН:"
        Me.lblOgrn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOgrn
        '
        Me.txtOgrn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOgrn.Location = New System.Drawing.Point(407, 3)
        Me.txtOgrn.MaxLength = 15
        Me.txtOgrn.Name = "txtOgrn"
        Me.txtOgrn.Size = New System.Drawing.Size(192, 21)
        Me.txtOgrn.TabIndex = 10
        Me.txtOgrn.WordWrap = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Location = New System.Drawing.Point(3, 3)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 21)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "ИНН:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtINN
        '
        Me.txtINN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtINN.Location = New System.Drawing.Point(41, 3)
        Me.txtINN.MaxLength = 12
        Me.txtINN.Name = "txtINN"
        Me.txtINN.Size = New System.Drawing.Size(136, 21)
        Me.txtINN.TabIndex = 8
        Me.txtINN.WordWrap = False
        '
        'lblContactKpp
        '
        Me.lblContactKpp.AutoSize = True
        Me.lblContactKpp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblContactKpp.Location = New System.Drawing.Point(183, 3)
        Me.lblContactKpp.Margin = New System.Windows.Forms.Padding(3)
        Me.lblContactKpp.Name = "lblContactKpp"
        Me.lblContactKpp.Size = New System.Drawing.Size(32, 21)
        Me.lblContactKpp.TabIndex = 17
        Me.lblContactKpp.Text = "КПП:"
        Me.lblContactKpp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKPP
        '
        Me.txtKPP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtKPP.Location = New System.Drawing.Point(221, 3)
        Me.txtKPP.MaxLength = 9
        Me.txtKPP.Name = "txtKPP"
        Me.txtKPP.Size = New System.Drawing.Size(136, 21)
        Me.txtKPP.TabIndex = 9
        Me.txtKPP.WordWrap = False
        '
        'tabContactInfo
        '
        Me.tabContactInfo.Controls.Add(Me.tlpContactInfo)
        Me.tabContactInfo.Location = New System.Drawing.Point(4, 24)
        Me.tabContactInfo.Name = "tabContactInfo"
        Me.tabContactInfo.Size = New System.Drawing.Size(612, 520)
        Me.tabContactInfo.TabIndex = 2
        Me.tabContactInfo.Text = " Контактная информация "
        '
        'tlpContactInfo
        '
        Me.tlpContactInfo.AutoSize = True
        Me.tlpContactInfo.ColumnCount = 1
        Me.tlpContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpContactInfo.Controls.Add(Me.tlpContactNumberInfo, 0, 2)
        Me.tlpContactInfo.Controls.Add(Me.gbRegAddress, 0, 0)
        Me.tlpContactInfo.Controls.Add(Me.gbPostAddress, 0, 1)
        Me.tlpContactInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpContactInfo.Location = New System.Drawing.Point(0, 0)
        Me.tlpContactInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpContactInfo.Name = "tlpContactInfo"
        Me.tlpContactInfo.RowCount = 3
        Me.tlpContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpContactInfo.Size = New System.Drawing.Size(612, 520)
        Me.tlpContactInfo.TabIndex = 4
        '
        'tlpContactNumberInfo
        '
        Me.tlpContactNumberInfo.AutoSize = True
        Me.tlpContactNumberInfo.ColumnCount = 6
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpContactNumberInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpContactNumberInfo.Controls.Add(Me.tbEmail, 1, 2)
        Me.tlpContactNumberInfo.Controls.Add(Me.lblEmail, 0, 2)
        Me.tlpContactNumberInfo.Controls.Add(Me.tbPhoneNumber, 1, 1)
        Me.tlpContactNumberInfo.Controls.Add(Me.tbMobile, 4, 1)
        Me.tlpContactNumberInfo.Controls.Add(Me.lblPhoneNumber, 0, 1)
        Me.tlpContactNumberInfo.Controls.Add(Me.lblMobile, 3, 1)
        Me.tlpContactNumberInfo.Controls.Add(Me.tbFax, 4, 0)
        Me.tlpContactNumberInfo.Controls.Add(Me.lblFax, 3, 0)
        Me.tlpContactNumberInfo.Controls.Add(Me.tbPhoneCode, 1, 0)
        Me.tlpContactNumberInfo.Controls.Add(Me.lblPhoneCode, 0, 0)
        Me.tlpContactNumberInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpContactNumberInfo.Location = New System.Drawing.Point(5, 356)
        Me.tlpContactNumberInfo.Margin = New System.Windows.Forms.Padding(5, 0, 5, 5)
        Me.tlpContactNumberInfo.Name = "tlpContactNumberInfo"
        Me.tlpContactNumberInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tlpContactNumberInfo.RowCount = 4
        Me.tlpContactNumberInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpContactNumberInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpContactNumberInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpContactNumberInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpContactNumberInfo.Size = New System.Drawing.Size(602, 159)
        Me.tlpContactNumberInfo.TabIndex = 20
        '
        'tbEmail
        '
        Me.tbEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbEmail.Location = New System.Drawing.Point(133, 55)
        Me.tbEmail.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbEmail.MaxLength = 100
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(136, 21)
        Me.tbEmail.TabIndex = 7
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEmail.Location = New System.Drawing.Point(5, 55)
        Me.lblEmail.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(123, 21)
        Me.lblEmail.TabIndex = 27
        Me.lblEmail.Text = "Эл. почта:"
        Me.lblEmail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhoneNumber
        '
        Me.tbPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPhoneNumber.Location = New System.Drawing.Point(133, 30)
        Me.tbPhoneNumber.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbPhoneNumber.MaxLength = 100
        Me.tbPhoneNumber.Name = "tbPhoneNumber"
        Me.tbPhoneNumber.Size = New System.Drawing.Size(136, 21)
        Me.tbPhoneNumber.TabIndex = 5
        '
        'tbMobile
        '
        Me.tbMobile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMobile.Location = New System.Drawing.Point(395, 30)
        Me.tbMobile.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbMobile.MaxLength = 25
        Me.tbMobile.Name = "tbMobile"
        Me.tbMobile.Size = New System.Drawing.Size(136, 21)
        Me.tbMobile.TabIndex = 6
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.AutoSize = True
        Me.lblPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPhoneNumber.Location = New System.Drawing.Point(5, 30)
        Me.lblPhoneNumber.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.Size = New System.Drawing.Size(123, 21)
        Me.lblPhoneNumber.TabIndex = 24
        Me.lblPhoneNumber.Text = "Телефон:"
        Me.lblPhoneNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMobile
        '
        Me.lblMobile.AutoSize = True
        Me.lblMobile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMobile.Location = New System.Drawing.Point(321, 30)
        Me.lblMobile.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(69, 21)
        Me.lblMobile.TabIndex = 23
        Me.lblMobile.Text = "Мобильный:"
        Me.lblMobile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbFax
        '
        Me.tbFax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFax.Location = New System.Drawing.Point(395, 5)
        Me.tbFax.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbFax.MaxLength = 25
        Me.tbFax.Name = "tbFax"
        Me.tbFax.Size = New System.Drawing.Size(136, 21)
        Me.tbFax.TabIndex = 4
        '
        'lblFax
        '
        Me.lblFax.AutoSize = True
        Me.lblFax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFax.Location = New System.Drawing.Point(321, 5)
        Me.lblFax.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Size = New System.Drawing.Size(69, 21)
        Me.lblFax.TabIndex = 21
        Me.lblFax.Text = "Факс:"
        Me.lblFax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhoneCode
        '
        Me.tbPhoneCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPhoneCode.Location = New System.Drawing.Point(133, 5)
        Me.tbPhoneCode.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbPhoneCode.MaxLength = 10
        Me.tbPhoneCode.Name = "tbPhoneCode"
        Me.tbPhoneCode.Size = New System.Drawing.Size(136, 21)
        Me.tbPhoneCode.TabIndex = 3
        '
        'lblPhoneCode
        '
        Me.lblPhoneCode.AutoSize = True
        Me.lblPhoneCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPhoneCode.Location = New System.Drawing.Point(5, 5)
        Me.lblPhoneCode.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblPhoneCode.Name = "lblPhoneCode"
        Me.lblPhoneCode.Size = New System.Drawing.Size(123, 21)
        Me.lblPhoneCode.TabIndex = 16
        Me.lblPhoneCode.Text = "Телефонный код:"
        Me.lblPhoneCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbRegAddress
        '
        Me.gbRegAddress.AutoSize = True
        Me.gbRegAddress.Controls.Add(Me.tlpRegAddress)
        Me.gbRegAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRegAddress.Location = New System.Drawing.Point(5, 5)
        Me.gbRegAddress.Margin = New System.Windows.Forms.Padding(5)
        Me.gbRegAddress.Name = "gbRegAddress"
        Me.gbRegAddress.Size = New System.Drawing.Size(602, 162)
        Me.gbRegAddress.TabIndex = 1
        Me.gbRegAddress.TabStop = False
        Me.gbRegAddress.Text = "Адрес местонахождения / регистрации"
        '
        'tlpRegAddress
        '
        Me.tlpRegAddress.AutoSize = True
        Me.tlpRegAddress.ColumnCount = 4
        Me.tlpRegAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tlpRegAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpRegAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpRegAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpRegAddress.Controls.Add(Me.tbPostIndex, 1, 0)
        Me.tlpRegAddress.Controls.Add(Me.lblAddress, 0, 4)
        Me.tlpRegAddress.Controls.Add(Me.lblCountry, 0, 1)
        Me.tlpRegAddress.Controls.Add(Me.lblCity, 0, 3)
        Me.tlpRegAddress.Controls.Add(Me.lblPostIndex, 0, 0)
        Me.tlpRegAddress.Controls.Add(Me.lnkCopyFullRegAddress, 0, 5)
        Me.tlpRegAddress.Controls.Add(Me.tbAddress, 1, 4)
        Me.tlpRegAddress.Controls.Add(Me.lblRegion, 0, 2)
        Me.tlpRegAddress.Controls.Add(Me.tbCity, 1, 3)
        Me.tlpRegAddress.Controls.Add(Me.tbCountry, 1, 1)
        Me.tlpRegAddress.Controls.Add(Me.btnFill, 3, 0)
        Me.tlpRegAddress.Controls.Add(Me.cbRegion, 1, 2)
        Me.tlpRegAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpRegAddress.Location = New System.Drawing.Point(3, 17)
        Me.tlpRegAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpRegAddress.Name = "tlpRegAddress"
        Me.tlpRegAddress.Padding = New System.Windows.Forms.Padding(0, 0, 30, 0)
        Me.tlpRegAddress.RowCount = 6
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpRegAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpRegAddress.Size = New System.Drawing.Size(596, 142)
        Me.tlpRegAddress.TabIndex = 29
        '
        'tbPostIndex
        '
        Me.tbPostIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPostIndex.Location = New System.Drawing.Point(130, 2)
        Me.tbPostIndex.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbPostIndex.Name = "tbPostIndex"
        Me.tbPostIndex.Size = New System.Drawing.Size(100, 21)
        Me.tbPostIndex.TabIndex = 2
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAddress.Location = New System.Drawing.Point(2, 102)
        Me.lblAddress.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(123, 21)
        Me.lblAddress.TabIndex = 26
        Me.lblAddress.Text = "Адрес (улица):"
        Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCountry
        '
        Me.lblCountry.AutoSize = True
        Me.lblCountry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCountry.Location = New System.Drawing.Point(2, 27)
        Me.lblCountry.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(123, 21)
        Me.lblCountry.TabIndex = 28
        Me.lblCountry.Text = "Страна:"
        Me.lblCountry.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCity.Location = New System.Drawing.Point(2, 77)
        Me.lblCity.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(123, 21)
        Me.lblCity.TabIndex = 25
        Me.lblCity.Text = "Населенный пункт:"
        Me.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPostIndex
        '
        Me.lblPostIndex.AutoSize = True
        Me.lblPostIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPostIndex.Location = New System.Drawing.Point(2, 2)
        Me.lblPostIndex.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblPostIndex.Name = "lblPostIndex"
        Me.lblPostIndex.Size = New System.Drawing.Size(123, 21)
        Me.lblPostIndex.TabIndex = 23
        Me.lblPostIndex.Text = "Индекс:"
        Me.lblPostIndex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lnkCopyFullRegAddress
        '
        Me.lnkCopyFullRegAddress.AutoSize = True
        Me.tlpRegAddress.SetColumnSpan(Me.lnkCopyFullRegAddress, 4)
        Me.lnkCopyFullRegAddress.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkCopyFullRegAddress.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkCopyFullRegAddress.Location = New System.Drawing.Point(418, 127)
        Me.lnkCopyFullRegAddress.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.lnkCopyFullRegAddress.Name = "lnkCopyFullRegAddress"
        Me.lnkCopyFullRegAddress.Size = New System.Drawing.Size(148, 13)
        Me.lnkCopyFullRegAddress.TabIndex = 7
        Me.lnkCopyFullRegAddress.TabStop = True
        Me.lnkCopyFullRegAddress.Text = "Скопировать полный адрес"
        Me.lnkCopyFullRegAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbAddress
        '
        Me.tlpRegAddress.SetColumnSpan(Me.tbAddress, 3)
        Me.tbAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbAddress.Location = New System.Drawing.Point(130, 102)
        Me.tbAddress.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbAddress.Name = "tbAddress"
        Me.tbAddress.Size = New System.Drawing.Size(436, 21)
        Me.tbAddress.TabIndex = 6
        '
        'lblRegion
        '
        Me.lblRegion.AutoSize = True
        Me.lblRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRegion.Location = New System.Drawing.Point(2, 52)
        Me.lblRegion.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblRegion.Name = "lblRegion"
        Me.lblRegion.Size = New System.Drawing.Size(123, 21)
        Me.lblRegion.TabIndex = 24
        Me.lblRegion.Text = "Субъект РФ:"
        Me.lblRegion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbCity
        '
        Me.tlpRegAddress.SetColumnSpan(Me.tbCity, 3)
        Me.tbCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCity.Location = New System.Drawing.Point(130, 77)
        Me.tbCity.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbCity.Name = "tbCity"
        Me.tbCity.Size = New System.Drawing.Size(436, 21)
        Me.tbCity.TabIndex = 5
        '
        'tbCountry
        '
        Me.tlpRegAddress.SetColumnSpan(Me.tbCountry, 3)
        Me.tbCountry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCountry.Location = New System.Drawing.Point(130, 27)
        Me.tbCountry.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbCountry.MaxLength = 100
        Me.tbCountry.Name = "tbCountry"
        Me.tbCountry.Size = New System.Drawing.Size(436, 21)
        Me.tbCountry.TabIndex = 3
        '
        'btnFill
        '
        Me.btnFill.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFill.Location = New System.Drawing.Point(366, 0)
        Me.btnFill.Margin = New System.Windows.Forms.Padding(0)
        Me.btnFill.Name = "btnFill"
        Me.btnFill.Size = New System.Drawing.Size(200, 25)
        Me.btnFill.TabIndex = 1
        Me.btnFill.Text = "Заполнить из адреса предприятия"
        '
        'cbRegion
        '
        Me.tlpRegAddress.SetColumnSpan(Me.cbRegion, 3)
        Me.cbRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbRegion.FormattingEnabled = True
        Me.cbRegion.Location = New System.Drawing.Point(130, 52)
        Me.cbRegion.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.cbRegion.Name = "cbRegion"
        Me.cbRegion.Size = New System.Drawing.Size(436, 21)
        Me.cbRegion.TabIndex = 4
        '
        'gbPostAddress
        '
        Me.gbPostAddress.AutoSize = True
        Me.gbPostAddress.Controls.Add(Me.tlpPostAddress)
        Me.gbPostAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbPostAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbPostAddress.Location = New System.Drawing.Point(5, 172)
        Me.gbPostAddress.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.gbPostAddress.Name = "gbPostAddress"
        Me.gbPostAddress.Size = New System.Drawing.Size(602, 184)
        Me.gbPostAddress.TabIndex = 2
        Me.gbPostAddress.TabStop = False
        Me.gbPostAddress.Text = "Адрес для почтовых уведомлений"
        '
        'tlpPostAddress
        '
        Me.tlpPostAddress.AutoSize = True
        Me.tlpPostAddress.ColumnCount = 4
        Me.tlpPostAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tlpPostAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPostAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPostAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPostAddress.Controls.Add(Me.chbCopy, 1, 0)
        Me.tlpPostAddress.Controls.Add(Me.lnkCopyFullPostAddress, 0, 6)
        Me.tlpPostAddress.Controls.Add(Me.lblAddress2, 0, 5)
        Me.tlpPostAddress.Controls.Add(Me.tbPostIndex2, 1, 1)
        Me.tlpPostAddress.Controls.Add(Me.tbAddress2, 1, 5)
        Me.tlpPostAddress.Controls.Add(Me.lblCity2, 0, 4)
        Me.tlpPostAddress.Controls.Add(Me.tbCountry2, 1, 2)
        Me.tlpPostAddress.Controls.Add(Me.lblPostIndex2, 0, 1)
        Me.tlpPostAddress.Controls.Add(Me.tbCity2, 1, 4)
        Me.tlpPostAddress.Controls.Add(Me.lblCountry2, 0, 2)
        Me.tlpPostAddress.Controls.Add(Me.cbRegion2, 1, 3)
        Me.tlpPostAddress.Controls.Add(Me.lblRegion2, 0, 3)
        Me.tlpPostAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPostAddress.Location = New System.Drawing.Point(3, 17)
        Me.tlpPostAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPostAddress.Name = "tlpPostAddress"
        Me.tlpPostAddress.Padding = New System.Windows.Forms.Padding(0, 0, 30, 0)
        Me.tlpPostAddress.RowCount = 7
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPostAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpPostAddress.Size = New System.Drawing.Size(596, 164)
        Me.tlpPostAddress.TabIndex = 21
        '
        'chbCopy
        '
        Me.tlpPostAddress.SetColumnSpan(Me.chbCopy, 3)
        Me.chbCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chbCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbCopy.Location = New System.Drawing.Point(130, 3)
        Me.chbCopy.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.chbCopy.Name = "chbCopy"
        Me.chbCopy.Size = New System.Drawing.Size(433, 16)
        Me.chbCopy.TabIndex = 1
        Me.chbCopy.Text = "Адрес совпадает с адресом регистрации"
        '
        'lnkCopyFullPostAddress
        '
        Me.lnkCopyFullPostAddress.AutoSize = True
        Me.tlpPostAddress.SetColumnSpan(Me.lnkCopyFullPostAddress, 4)
        Me.lnkCopyFullPostAddress.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkCopyFullPostAddress.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkCopyFullPostAddress.Location = New System.Drawing.Point(418, 149)
        Me.lnkCopyFullPostAddress.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.lnkCopyFullPostAddress.Name = "lnkCopyFullPostAddress"
        Me.lnkCopyFullPostAddress.Size = New System.Drawing.Size(148, 13)
        Me.lnkCopyFullPostAddress.TabIndex = 7
        Me.lnkCopyFullPostAddress.TabStop = True
        Me.lnkCopyFullPostAddress.Text = "Скопировать полный адрес"
        Me.lnkCopyFullPostAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAddress2
        '
        Me.lblAddress2.AutoSize = True
        Me.lblAddress2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAddress2.Location = New System.Drawing.Point(2, 124)
        Me.lblAddress2.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(123, 21)
        Me.lblAddress2.TabIndex = 18
        Me.lblAddress2.Text = "Адрес (улица):"
        Me.lblAddress2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPostIndex2
        '
        Me.tbPostIndex2.Location = New System.Drawing.Point(130, 24)
        Me.tbPostIndex2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbPostIndex2.Name = "tbPostIndex2"
        Me.tbPostIndex2.Size = New System.Drawing.Size(100, 21)
        Me.tbPostIndex2.TabIndex = 2
        '
        'tbAddress2
        '
        Me.tlpPostAddress.SetColumnSpan(Me.tbAddress2, 3)
        Me.tbAddress2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbAddress2.Location = New System.Drawing.Point(130, 124)
        Me.tbAddress2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbAddress2.Name = "tbAddress2"
        Me.tbAddress2.Size = New System.Drawing.Size(436, 21)
        Me.tbAddress2.TabIndex = 6
        '
        'lblCity2
        '
        Me.lblCity2.AutoSize = True
        Me.lblCity2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCity2.Location = New System.Drawing.Point(2, 99)
        Me.lblCity2.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblCity2.Name = "lblCity2"
        Me.lblCity2.Size = New System.Drawing.Size(123, 21)
        Me.lblCity2.TabIndex = 17
        Me.lblCity2.Text = "Населенный пункт:"
        Me.lblCity2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbCountry2
        '
        Me.tlpPostAddress.SetColumnSpan(Me.tbCountry2, 3)
        Me.tbCountry2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCountry2.Location = New System.Drawing.Point(130, 49)
        Me.tbCountry2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbCountry2.MaxLength = 100
        Me.tbCountry2.Name = "tbCountry2"
        Me.tbCountry2.Size = New System.Drawing.Size(436, 21)
        Me.tbCountry2.TabIndex = 3
        '
        'lblPostIndex2
        '
        Me.lblPostIndex2.AutoSize = True
        Me.lblPostIndex2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPostIndex2.Location = New System.Drawing.Point(2, 24)
        Me.lblPostIndex2.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblPostIndex2.Name = "lblPostIndex2"
        Me.lblPostIndex2.Size = New System.Drawing.Size(123, 21)
        Me.lblPostIndex2.TabIndex = 15
        Me.lblPostIndex2.Text = "Индекс:"
        Me.lblPostIndex2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbCity2
        '
        Me.tlpPostAddress.SetColumnSpan(Me.tbCity2, 3)
        Me.tbCity2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCity2.Location = New System.Drawing.Point(130, 99)
        Me.tbCity2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tbCity2.Name = "tbCity2"
        Me.tbCity2.Size = New System.Drawing.Size(436, 21)
        Me.tbCity2.TabIndex = 5
        '
        'lblCountry2
        '
        Me.lblCountry2.AutoSize = True
        Me.lblCountry2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCountry2.Location = New System.Drawing.Point(2, 49)
        Me.lblCountry2.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblCountry2.Name = "lblCountry2"
        Me.lblCountry2.Size = New System.Drawing.Size(123, 21)
        Me.lblCountry2.TabIndex = 20
        Me.lblCountry2.Text = "Страна:"
        Me.lblCountry2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbRegion2
        '
        Me.tlpPostAddress.SetColumnSpan(Me.cbRegion2, 3)
        Me.cbRegion2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbRegion2.FormattingEnabled = True
        Me.cbRegion2.Location = New System.Drawing.Point(130, 74)
        Me.cbRegion2.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.cbRegion2.Name = "cbRegion2"
        Me.cbRegion2.Size = New System.Drawing.Size(436, 21)
        Me.cbRegion2.TabIndex = 4
        '
        'lblRegion2
        '
        Me.lblRegion2.AutoSize = True
        Me.lblRegion2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRegion2.Location = New System.Drawing.Point(2, 74)
        Me.lblRegion2.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblRegion2.Name = "lblRegion2"
        Me.lblRegion2.Size = New System.Drawing.Size(123, 21)
        Me.lblRegion2.TabIndex = 16
        Me.lblRegion2.Text = "Субъект РФ:"
        Me.lblRegion2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabBankInfo
        '
        Me.tabBankInfo.Controls.Add(Me.tlpBankInfo)
        Me.tabBankInfo.Location = New System.Drawing.Point(4, 24)
        Me.tabBankInfo.Name = "tabBankInfo"
        Me.tabBankInfo.Size = New System.Drawing.Size(612, 520)
        Me.tabBankInfo.TabIndex = 3
        Me.tabBankInfo.Text = "Банковские реквизиты"
        '
        'tlpBankInfo
        '
        Me.tlpBankInfo.AutoSize = True
        Me.tlpBankInfo.ColumnCount = 1
        Me.tlpBankInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBankInfo.Controls.Add(Me.rbBankStructured, 0, 0)
        Me.tlpBankInfo.Controls.Add(Me.tbBankRequisites, 0, 3)
        Me.tlpBankInfo.Controls.Add(Me.rbBankNotStructured, 0, 2)
        Me.tlpBankInfo.Controls.Add(Me.tlpBankStructured, 0, 1)
        Me.tlpBankInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBankInfo.Location = New System.Drawing.Point(0, 0)
        Me.tlpBankInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBankInfo.Name = "tlpBankInfo"
        Me.tlpBankInfo.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.tlpBankInfo.RowCount = 5
        Me.tlpBankInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBankInfo.Size = New System.Drawing.Size(612, 520)
        Me.tlpBankInfo.TabIndex = 5
        '
        'rbBankStructured
        '
        Me.rbBankStructured.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbBankStructured.Location = New System.Drawing.Point(10, 5)
        Me.rbBankStructured.Margin = New System.Windows.Forms.Padding(5, 5, 5, 0)
        Me.rbBankStructured.Name = "rbBankStructured"
        Me.rbBankStructured.Size = New System.Drawing.Size(152, 24)
        Me.rbBankStructured.TabIndex = 1
        Me.rbBankStructured.Text = "Структурированные"
        '
        'tbBankRequisites
        '
        Me.tbBankRequisites.AcceptsReturn = True
        Me.tbBankRequisites.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbBankRequisites.Location = New System.Drawing.Point(20, 153)
        Me.tbBankRequisites.Margin = New System.Windows.Forms.Padding(15, 0, 20, 0)
        Me.tbBankRequisites.MaxLength = 255
        Me.tbBankRequisites.Multiline = True
        Me.tbBankRequisites.Name = "tbBankRequisites"
        Me.tbBankRequisites.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbBankRequisites.Size = New System.Drawing.Size(572, 87)
        Me.tbBankRequisites.TabIndex = 4
        '
        'rbBankNotStructured
        '
        Me.rbBankNotStructured.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbBankNotStructured.Location = New System.Drawing.Point(10, 129)
        Me.rbBankNotStructured.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.rbBankNotStructured.Name = "rbBankNotStructured"
        Me.rbBankNotStructured.Size = New System.Drawing.Size(152, 24)
        Me.rbBankNotStructured.TabIndex = 3
        Me.rbBankNotStructured.Text = "Неструктурированные"
        '
        'tlpBankStructured
        '
        Me.tlpBankStructured.AutoSize = True
        Me.tlpBankStructured.ColumnCount = 5
        Me.tlpBankStructured.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpBankStructured.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBankStructured.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBankStructured.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpBankStructured.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBankStructured.Controls.Add(Me.lblBankLicschet, 3, 3)
        Me.tlpBankStructured.Controls.Add(Me.lblBankSchet, 3, 2)
        Me.tlpBankStructured.Controls.Add(Me.lblBankBIK, 3, 1)
        Me.tlpBankStructured.Controls.Add(Me.lblBankKorrschet, 0, 2)
        Me.tlpBankStructured.Controls.Add(Me.lblBankBranchName, 0, 1)
        Me.tlpBankStructured.Controls.Add(Me.tbBankLicschet, 4, 3)
        Me.tlpBankStructured.Controls.Add(Me.tbBankBranchName, 1, 1)
        Me.tlpBankStructured.Controls.Add(Me.tbBankKorrschet, 1, 2)
        Me.tlpBankStructured.Controls.Add(Me.lnkBank, 4, 0)
        Me.tlpBankStructured.Controls.Add(Me.LinkSearchBank, 1, 0)
        Me.tlpBankStructured.Controls.Add(Me.tbBankSchet, 4, 2)
        Me.tlpBankStructured.Controls.Add(Me.tbBankBIK, 4, 1)
        Me.tlpBankStructured.Controls.Add(Me.lblBank, 0, 0)
        Me.tlpBankStructured.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBankStructured.Location = New System.Drawing.Point(20, 29)
        Me.tlpBankStructured.Margin = New System.Windows.Forms.Padding(15, 0, 20, 0)
        Me.tlpBankStructured.Name = "tlpBankStructured"
        Me.tlpBankStructured.RowCount = 4
        Me.tlpBankStructured.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpBankStructured.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankStructured.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBankStructured.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBankStructured.Size = New System.Drawing.Size(572, 100)
        Me.tlpBankStructured.TabIndex = 5
        '
        'lblBankLicschet
        '
        Me.lblBankLicschet.AutoSize = True
        Me.lblBankLicschet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBankLicschet.Location = New System.Drawing.Point(292, 77)
        Me.lblBankLicschet.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBankLicschet.Name = "lblBankLicschet"
        Me.lblBankLicschet.Size = New System.Drawing.Size(113, 21)
        Me.lblBankLicschet.TabIndex = 29
        Me.lblBankLicschet.Text = "Лицевой счет:"
        Me.lblBankLicschet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBankSchet
        '
        Me.lblBankSchet.AutoSize = True
        Me.lblBankSchet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBankSchet.Location = New System.Drawing.Point(292, 52)
        Me.lblBankSchet.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBankSchet.Name = "lblBankSchet"
        Me.lblBankSchet.Size = New System.Drawing.Size(113, 21)
        Me.lblBankSchet.TabIndex = 28
        Me.lblBankSchet.Text = "Расчетный счет:"
        Me.lblBankSchet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBankBIK
        '
        Me.lblBankBIK.AutoSize = True
        Me.lblBankBIK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBankBIK.Location = New System.Drawing.Point(292, 27)
        Me.lblBankBIK.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBankBIK.Name = "lblBankBIK"
        Me.lblBankBIK.Size = New System.Drawing.Size(113, 21)
        Me.lblBankBIK.TabIndex = 27
        Me.lblBankBIK.Text = "БИК:"
        Me.lblBankBIK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBankKorrschet
        '
        Me.lblBankKorrschet.AutoSize = True
        Me.lblBankKorrschet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBankKorrschet.Location = New System.Drawing.Point(2, 52)
        Me.lblBankKorrschet.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBankKorrschet.Name = "lblBankKorrschet"
        Me.lblBankKorrschet.Size = New System.Drawing.Size(113, 21)
        Me.lblBankKorrschet.TabIndex = 26
        Me.lblBankKorrschet.Text = "Корр/счет:"
        Me.lblBankKorrschet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBankBranchName
        '
        Me.lblBankBranchName.AutoSize = True
        Me.lblBankBranchName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBankBranchName.Location = New System.Drawing.Point(2, 27)
        Me.lblBankBranchName.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBankBranchName.Name = "lblBankBranchName"
        Me.lblBankBranchName.Size = New System.Drawing.Size(113, 21)
        Me.lblBankBranchName.TabIndex = 25
        Me.lblBankBranchName.Text = "Отделение банка:"
        Me.lblBankBranchName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbBankLicschet
        '
        Me.tbBankLicschet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbBankLicschet.Location = New System.Drawing.Point(412, 77)
        Me.tbBankLicschet.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.tbBankLicschet.MaxLength = 22
        Me.tbBankLicschet.Name = "tbBankLicschet"
        Me.tbBankLicschet.Size = New System.Drawing.Size(160, 21)
        Me.tbBankLicschet.TabIndex = 7
        Me.tbBankLicschet.WordWrap = False
        '
        'tbBankBranchName
        '
        Me.tbBankBranchName.Location = New System.Drawing.Point(122, 27)
        Me.tbBankBranchName.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.tbBankBranchName.MaxLength = 255
        Me.tbBankBranchName.Name = "tbBankBranchName"
        Me.tbBankBranchName.Size = New System.Drawing.Size(160, 21)
        Me.tbBankBranchName.TabIndex = 3
        Me.tbBankBranchName.WordWrap = False
        '
        'tbBankKorrschet
        '
        Me.tbBankKorrschet.Location = New System.Drawing.Point(122, 52)
        Me.tbBankKorrschet.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.tbBankKorrschet.MaxLength = 20
        Me.tbBankKorrschet.Name = "tbBankKorrschet"
        Me.tbBankKorrschet.Size = New System.Drawing.Size(160, 21)
        Me.tbBankKorrschet.TabIndex = 4
        Me.tbBankKorrschet.WordWrap = False
        '
        'lnkBank
        '
        Me.lnkBank.AutoSize = True
        Me.lnkBank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkBank.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkBank.Location = New System.Drawing.Point(410, 2)
        Me.lnkBank.Margin = New System.Windows.Forms.Padding(0, 2, 5, 2)
        Me.lnkBank.Name = "lnkBank"
        Me.lnkBank.Size = New System.Drawing.Size(157, 21)
        Me.lnkBank.TabIndex = 2
        Me.lnkBank.TabStop = True
        Me.lnkBank.Text = "Карта банка"
        Me.lnkBank.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LinkSearchBank
        '
        Me.LinkSearchBank.AutoSize = True
        Me.LinkSearchBank.BackColor = System.Drawing.Color.Transparent
        Me.tlpBankStructured.SetColumnSpan(Me.LinkSearchBank, 3)
        Me.LinkSearchBank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkSearchBank.Location = New System.Drawing.Point(122, 2)
        Me.LinkSearchBank.Margin = New System.Windows.Forms.Padding(2, 2, 68, 2)
        Me.LinkSearchBank.Name = "LinkSearchBank"
        Me.LinkSearchBank.Size = New System.Drawing.Size(220, 21)
        Me.LinkSearchBank.TabIndex = 1
        '
        'tbBankSchet
        '
        Me.tbBankSchet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbBankSchet.Location = New System.Drawing.Point(412, 52)
        Me.tbBankSchet.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.tbBankSchet.MaxLength = 20
        Me.tbBankSchet.Name = "tbBankSchet"
        Me.tbBankSchet.Size = New System.Drawing.Size(160, 21)
        Me.tbBankSchet.TabIndex = 6
        Me.tbBankSchet.WordWrap = False
        '
        'tbBankBIK
        '
        Me.tbBankBIK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbBankBIK.Location = New System.Drawing.Point(412, 27)
        Me.tbBankBIK.Margin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.tbBankBIK.MaxLength = 20
        Me.tbBankBIK.Name = "tbBankBIK"
        Me.tbBankBIK.Size = New System.Drawing.Size(160, 21)
        Me.tbBankBIK.TabIndex = 5
        Me.tbBankBIK.WordWrap = False
        '
        'lblBank
        '
        Me.lblBank.AutoSize = True
        Me.lblBank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBank.Location = New System.Drawing.Point(2, 2)
        Me.lblBank.Margin = New System.Windows.Forms.Padding(2, 2, 5, 2)
        Me.lblBank.Name = "lblBank"
        Me.lblBank.Size = New System.Drawing.Size(113, 21)
        Me.lblBank.TabIndex = 24
        Me.lblBank.Text = "Банк:"
        Me.lblBank.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabMemo
        '
        Me.tabMemo.Controls.Add(Me.tbDescription)
        Me.tabMemo.Location = New System.Drawing.Point(4, 24)
        Me.tabMemo.Name = "tabMemo"
        Me.tabMemo.Padding = New System.Windows.Forms.Padding(4)
        Me.tabMemo.Size = New System.Drawing.Size(612, 520)
        Me.tabMemo.TabIndex = 1
        Me.tabMemo.Text = " Примечание "
        '
        'tbDescription
        '
        Me.tbDescription.AcceptsReturn = True
        Me.tbDescription.AcceptsTab = True
        Me.tbDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbDescription.Location = New System.Drawing.Point(4, 4)
        Me.tbDescription.MaxLength = 65535
        Me.tbDescription.Multiline = True
        Me.tbDescription.Name = "tbDescription"
        Me.tbDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbDescription.Size = New System.Drawing.Size(604, 512)
        Me.tbDescription.TabIndex = 0
        '
        'tabAnalytics
        '
        Me.tabAnalytics.Controls.Add(Me.tblAnalyticsQueries)
        Me.tabAnalytics.Location = New System.Drawing.Point(4, 24)
        Me.tabAnalytics.Name = "tabAnalytics"
        Me.tabAnalytics.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAnalytics.Size = New System.Drawing.Size(612, 520)
        Me.tabAnalytics.TabIndex = 4
        Me.tabAnalytics.Text = "Аналитикс"
        Me.tabAnalytics.UseVisualStyleBackColor = True
        '
        'tblAnalyticsQueries
        '
        Me.tblAnalyticsQueries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblAnalyticsQueries.Location = New System.Drawing.Point(3, 3)
        Me.tblAnalyticsQueries.Margin = New System.Windows.Forms.Padding(4)
        Me.tblAnalyticsQueries.Name = "tblAnalyticsQueries"
        Me.tblAnalyticsQueries.Size = New System.Drawing.Size(606, 514)
        Me.tblAnalyticsQueries.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnExtractFromEGRUL)
        Me.Panel1.Controls.Add(Me.btnCreateAnalyticsRequest)
        Me.Panel1.Controls.Add(Me.btnPrint)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 552)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(620, 35)
        Me.Panel1.TabIndex = 4
        '
        'btnExtractFromEGRUL
        '
        Me.btnExtractFromEGRUL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExtractFromEGRUL.Location = New System.Drawing.Point(243, 8)
        Me.btnExtractFromEGRUL.Name = "btnExtractFromEGRUL"
        Me.btnExtractFromEGRUL.Size = New System.Drawing.Size(152, 23)
        Me.btnExtractFromEGRUL.TabIndex = 19
        Me.btnExtractFromEGRUL.Text = "Cправка по предприятию"
        Me.btnExtractFromEGRUL.UseVisualStyleBackColor = True
        '
        'btnCreateAnalyticsRequest
        '
        Me.btnCreateAnalyticsRequest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreateAnalyticsRequest.Location = New System.Drawing.Point(106, 8)
        Me.btnCreateAnalyticsRequest.Name = "btnCreateAnalyticsRequest"
        Me.btnCreateAnalyticsRequest.Size = New System.Drawing.Size(109, 23)
        Me.btnCreateAnalyticsRequest.TabIndex = 18
        Me.btnCreateAnalyticsRequest.Text = "Создать запрос"
        Me.btnCreateAnalyticsRequest.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(1, 8)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(96, 24)
        Me.btnPrint.TabIndex = 17
        Me.btnPrint.Text = "Печать"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(524, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(420, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 15
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'imglButton
        '
        Me.imglButton.ImageStream = CType(resources.GetObject("imglButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglButton.TransparentColor = System.Drawing.Color.Transparent
        Me.imglButton.Images.SetKeyName(0, "")
        Me.imglButton.Images.SetKeyName(1, "")
        '
        'ContactEditForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(628, 591)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormContactProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства контрагента"
        Me.tabProps.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPropsGeneral.PerformLayout()
        Me.tlpPropsGeneral.ResumeLayout(False)
        Me.tlpPropsGeneral.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.tlpPersonalInfo.ResumeLayout(False)
        Me.tlpPersonalInfo.PerformLayout()
        Me.tlpCompanyInfo.ResumeLayout(False)
        Me.tlpCompanyInfo.PerformLayout()
        Me.tlpGeneralInfo.ResumeLayout(False)
        Me.tlpGeneralInfo.PerformLayout()
        Me.grpPassport.ResumeLayout(False)
        Me.grpPassport.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tabContactInfo.ResumeLayout(False)
        Me.tabContactInfo.PerformLayout()
        Me.tlpContactInfo.ResumeLayout(False)
        Me.tlpContactInfo.PerformLayout()
        Me.tlpContactNumberInfo.ResumeLayout(False)
        Me.tlpContactNumberInfo.PerformLayout()
        Me.gbRegAddress.ResumeLayout(False)
        Me.gbRegAddress.PerformLayout()
        Me.tlpRegAddress.ResumeLayout(False)
        Me.tlpRegAddress.PerformLayout()
        Me.gbPostAddress.ResumeLayout(False)
        Me.gbPostAddress.PerformLayout()
        Me.tlpPostAddress.ResumeLayout(False)
        Me.tlpPostAddress.PerformLayout()
        Me.tabBankInfo.ResumeLayout(False)
        Me.tabBankInfo.PerformLayout()
        Me.tlpBankInfo.ResumeLayout(False)
        Me.tlpBankInfo.PerformLayout()
        Me.tlpBankStructured.ResumeLayout(False)
        Me.tlpBankStructured.PerformLayout()
        Me.tabMemo.ResumeLayout(False)
        Me.tabMemo.PerformLayout()
        Me.tabAnalytics.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
