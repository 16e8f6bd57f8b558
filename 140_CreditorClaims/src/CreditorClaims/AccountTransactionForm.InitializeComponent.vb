Imports OBVEVO.Common

Namespace CreditorClaims
    Partial Public Class AccountTransactionForm
        Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

        <System.Diagnostics.DebuggerStepThrough()> Private Sub _
        InitializeComponent()
            Me._components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountTransactionForm))
            Me.tcProps = New System.Windows.Forms.TabControl()
            Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
            Me.tlpTabPropsGeneral = New System.Windows.Forms.TableLayoutPanel()
            Me.tlpClaimInfo = New System.Windows.Forms.TableLayoutPanel()
            Me.lblCurClaimsQueue = New System.Windows.Forms.Label()
            Me.cbOutcomeOnProcedure = New System.Windows.Forms.CheckBox()
            Me.lblHelpOutcomeOnProcedure = New System.Windows.Forms.Label()
            Me.cbOpenFormDialogCreateClaimCur = New System.Windows.Forms.CheckBox()
            Me.cmbCurClaimsQueue = New System.Windows.Forms.ComboBox()
            Me.pvCurClaim = New OBVEVO.Common.PointValidate()
            Me.lblFullNameClaimQuque = New System.Windows.Forms.Label()
            Me.linkOpenClaim = New System.Windows.Forms.LinkLabel()
            Me.tlpTransactionSource = New System.Windows.Forms.TableLayoutPanel()
            Me.tlpSubcategory = New System.Windows.Forms.TableLayoutPanel()
            Me.listDebit = New OBVEVO.UIBase.Lookup.ListLookup.UCListLookup()
            Me.tbSubcategory = New System.Windows.Forms.TextBox()
            Me.lblAmount = New System.Windows.Forms.Label()
            Me.tbAmount = New System.Windows.Forms.TextBox()
            Me.linkCalCulationOfAmount = New System.Windows.Forms.LinkLabel()
            Me.elCategory = New System.Windows.Forms.Integration.ElementHost()
            Me.cmbCategory = New OBVEVO.UIBase.Lookup.FilterableLookup.UCFilterableCombobox()
            Me.lblWarningAboutActualData = New System.Windows.Forms.Label()
            Me.lblSubcategory = New System.Windows.Forms.Label()
            Me.lblCategory = New System.Windows.Forms.Label()
            Me.gbBasing = New System.Windows.Forms.GroupBox()
            Me.tlpBasing = New System.Windows.Forms.TableLayoutPanel()
            Me.cbAutoBasing = New System.Windows.Forms.CheckBox()
            Me.tbPaymentBasing = New System.Windows.Forms.TextBox()
            Me.tlpTransactionInfo = New System.Windows.Forms.TableLayoutPanel()
            Me.lblTransactionDate = New System.Windows.Forms.Label()
            Me.mtbTransactionDate = New System.Windows.Forms.MaskedTextBox()
            Me.mtbPaymentDate = New System.Windows.Forms.MaskedTextBox()
            Me.dpTransactionDate = New OBVEVO.Common.DatePicker()
            Me.tbDocNum = New System.Windows.Forms.TextBox()
            Me.linkPayer = New System.Windows.Forms.LinkLabel()
            Me.lblDocNum = New System.Windows.Forms.Label()
            Me.tbPayer = New System.Windows.Forms.TextBox()
            Me.lblDocType = New System.Windows.Forms.Label()
            Me.tbDocType = New System.Windows.Forms.TextBox()
            Me.dpPaymentDate = New OBVEVO.Common.DatePicker()
            Me.lblPayer = New System.Windows.Forms.Label()
            Me.lblPaymentDate = New System.Windows.Forms.Label()
            Me.tlpConfirmed = New System.Windows.Forms.TableLayoutPanel()
            Me.pbConfirmedHelp = New System.Windows.Forms.PictureBox()
            Me.cbIsConfirmed = New System.Windows.Forms.CheckBox()
            Me.tlpNotes = New System.Windows.Forms.TableLayoutPanel()
            Me.tbNotes = New System.Windows.Forms.TextBox()
            Me.lblNotes = New System.Windows.Forms.Label()
            Me.tlpAccountInfo = New System.Windows.Forms.TableLayoutPanel()
            Me.lblAccountSourceText = New System.Windows.Forms.Label()
            Me.cmbAccountSource = New System.Windows.Forms.ComboBox()
            Me.lblAccountTargetText = New System.Windows.Forms.Label()
            Me.cmbAccountTarget = New System.Windows.Forms.ComboBox()
            Me.cmbDebtorAccountSource = New System.Windows.Forms.ComboBox()
            Me.lblDebtorAccountSource = New System.Windows.Forms.Label()
            Me.cmbDebtorAccountTarget = New System.Windows.Forms.ComboBox()
            Me.lblAccountSource = New System.Windows.Forms.Label()
            Me.pvAccountSource = New OBVEVO.Common.PointValidate()
            Me.lblAccountTarget = New System.Windows.Forms.Label()
            Me.pvAccountTarget = New OBVEVO.Common.PointValidate()
            Me.lblDebtorAccountTarget = New System.Windows.Forms.Label()
            Me.tlpMortgagedProperty = New System.Windows.Forms.TableLayoutPanel()
            Me.cbMortgagedProperty = New System.Windows.Forms.CheckBox()
            Me.lblMortgagedPropertyText = New System.Windows.Forms.Label()
            Me.linkMortgagedProperty = New System.Windows.Forms.LinkLabel()
            Me.pbMortgagedProperty = New System.Windows.Forms.PictureBox()
            Me.cbReportShown = New System.Windows.Forms.CheckBox()
            Me.tabAttacedFiles = New System.Windows.Forms.TabPage()
            Me.pnlPreview = New System.Windows.Forms.Panel()
            Me.pbAttachedFile = New System.Windows.Forms.PictureBox()
            Me.pnlFileList = New System.Windows.Forms.Panel()
            Me.lbAttachedFiles = New System.Windows.Forms.ListBox()
            Me.pnlControls = New System.Windows.Forms.Panel()
            Me.lblOpenAttachFolder = New System.Windows.Forms.Label()
            Me.lblPrintFile = New System.Windows.Forms.Label()
            Me.lblDelete = New System.Windows.Forms.Label()
            Me.lblAdd = New System.Windows.Forms.Label()
            Me.btnMoreAccountTransaction = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnOk = New System.Windows.Forms.Button()
            Me.ttValidation = New System.Windows.Forms.ToolTip(Me._components)
            Me.imglButton = New System.Windows.Forms.ImageList(Me._components)
            Me.ttCurClaimInfo = New System.Windows.Forms.ToolTip(Me._components)
            Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
            Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
            Me.ttHelp = New System.Windows.Forms.ToolTip(Me._components)
            Me.tcProps.SuspendLayout()
            Me.tabPropsGeneral.SuspendLayout()
            Me.tlpTabPropsGeneral.SuspendLayout()
            Me.tlpClaimInfo.SuspendLayout()
            Me.tlpTransactionSource.SuspendLayout()
            Me.tlpSubcategory.SuspendLayout()
            Me.gbBasing.SuspendLayout()
            Me.tlpBasing.SuspendLayout()
            Me.tlpTransactionInfo.SuspendLayout()
            Me.tlpConfirmed.SuspendLayout()
            CType(Me.pbConfirmedHelp, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.tlpNotes.SuspendLayout()
            Me.tlpAccountInfo.SuspendLayout()
            Me.tlpMortgagedProperty.SuspendLayout()
            CType(Me.pbMortgagedProperty, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.tabAttacedFiles.SuspendLayout()
            Me.pnlPreview.SuspendLayout()
            CType(Me.pbAttachedFile, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pnlFileList.SuspendLayout()
            Me.pnlControls.SuspendLayout()
            Me.tlpMain.SuspendLayout()
            Me.tlpButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'tcProps
            '
            Me.tcProps.Controls.Add(Me.tabPropsGeneral)
            Me.tcProps.Controls.Add(Me.tabAttacedFiles)
            Me.tcProps.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tcProps.ItemSize = New System.Drawing.Size(52, 20)
            Me.tcProps.Location = New System.Drawing.Point(3, 3)
            Me.tcProps.Name = "tcProps"
            Me.tcProps.SelectedIndex = 0
            Me.tcProps.Size = New System.Drawing.Size(762, 566)
            Me.tcProps.TabIndex = 0
            Me.tcProps.TabStop = False
            '
            'tabPropsGeneral
            '
            Me.tabPropsGeneral.Controls.Add(Me.tlpTabPropsGeneral)
            Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
            Me.tabPropsGeneral.Name = "tabPropsGeneral"
            Me.tabPropsGeneral.Size = New System.Drawing.Size(754, 538)
            Me.tabPropsGeneral.TabIndex = 0
            Me.tabPropsGeneral.Text = " Общие "
            '
            'tlpTabPropsGeneral
            '
            Me.tlpTabPropsGeneral.AutoSize = True
            Me.tlpTabPropsGeneral.ColumnCount = 1
            Me.tlpTabPropsGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpClaimInfo, 0, 5)
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpTransactionSource, 0, 2)
            Me.tlpTabPropsGeneral.Controls.Add(Me.gbBasing, 0, 3)
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpTransactionInfo, 0, 0)
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpNotes, 0, 4)
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpAccountInfo, 0, 1)
            Me.tlpTabPropsGeneral.Controls.Add(Me.tlpMortgagedProperty, 0, 6)
            Me.tlpTabPropsGeneral.Controls.Add(Me.cbReportShown, 0, 7)
            Me.tlpTabPropsGeneral.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpTabPropsGeneral.Location = New System.Drawing.Point(0, 0)
            Me.tlpTabPropsGeneral.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpTabPropsGeneral.Name = "tlpTabPropsGeneral"
            Me.tlpTabPropsGeneral.Padding = New System.Windows.Forms.Padding(6)
            Me.tlpTabPropsGeneral.RowCount = 8
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpTabPropsGeneral.Size = New System.Drawing.Size(754, 538)
            Me.tlpTabPropsGeneral.TabIndex = 16
            '
            'tlpClaimInfo
            '
            Me.tlpClaimInfo.AutoSize = True
            Me.tlpClaimInfo.ColumnCount = 5
            Me.tlpClaimInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpClaimInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpClaimInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpClaimInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpClaimInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpClaimInfo.Controls.Add(Me.lblCurClaimsQueue, 0, 1)
            Me.tlpClaimInfo.Controls.Add(Me.cbOutcomeOnProcedure, 0, 0)
            Me.tlpClaimInfo.Controls.Add(Me.lblHelpOutcomeOnProcedure, 1, 0)
            Me.tlpClaimInfo.Controls.Add(Me.cbOpenFormDialogCreateClaimCur, 4, 1)
            Me.tlpClaimInfo.Controls.Add(Me.cmbCurClaimsQueue, 3, 1)
            Me.tlpClaimInfo.Controls.Add(Me.pvCurClaim, 2, 1)
            Me.tlpClaimInfo.Controls.Add(Me.lblFullNameClaimQuque, 0, 2)
            Me.tlpClaimInfo.Controls.Add(Me.linkOpenClaim, 0, 3)
            Me.tlpClaimInfo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpClaimInfo.Location = New System.Drawing.Point(6, 493)
            Me.tlpClaimInfo.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpClaimInfo.Name = "tlpClaimInfo"
            Me.tlpClaimInfo.RowCount = 4
            Me.tlpClaimInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpClaimInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpClaimInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpClaimInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpClaimInfo.Size = New System.Drawing.Size(742, 84)
            Me.tlpClaimInfo.TabIndex = 92
            '
            'lblCurClaimsQueue
            '
            Me.lblCurClaimsQueue.AutoSize = True
            Me.tlpClaimInfo.SetColumnSpan(Me.lblCurClaimsQueue, 2)
            Me.lblCurClaimsQueue.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblCurClaimsQueue.Location = New System.Drawing.Point(2, 29)
            Me.lblCurClaimsQueue.Margin = New System.Windows.Forms.Padding(2)
            Me.lblCurClaimsQueue.Name = "lblCurClaimsQueue"
            Me.lblCurClaimsQueue.Size = New System.Drawing.Size(258, 24)
            Me.lblCurClaimsQueue.TabIndex = 93
            Me.lblCurClaimsQueue.Text = "Добавить расход в реестр текущих требований:"
            Me.lblCurClaimsQueue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cbOutcomeOnProcedure
            '
            Me.cbOutcomeOnProcedure.AutoSize = True
            Me.cbOutcomeOnProcedure.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cbOutcomeOnProcedure.Location = New System.Drawing.Point(5, 5)
            Me.cbOutcomeOnProcedure.Margin = New System.Windows.Forms.Padding(5)
            Me.cbOutcomeOnProcedure.Name = "cbOutcomeOnProcedure"
            Me.cbOutcomeOnProcedure.Size = New System.Drawing.Size(216, 17)
            Me.cbOutcomeOnProcedure.TabIndex = 22
            Me.cbOutcomeOnProcedure.Text = "Учитывать как расход на процедуру"
            Me.cbOutcomeOnProcedure.UseVisualStyleBackColor = True
            '
            'lblHelpOutcomeOnProcedure
            '
            Me.lblHelpOutcomeOnProcedure.AutoSize = True
            Me.tlpClaimInfo.SetColumnSpan(Me.lblHelpOutcomeOnProcedure, 4)
            Me.lblHelpOutcomeOnProcedure.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblHelpOutcomeOnProcedure.ForeColor = System.Drawing.SystemColors.GrayText
            Me.lblHelpOutcomeOnProcedure.Location = New System.Drawing.Point(228, 2)
            Me.lblHelpOutcomeOnProcedure.Margin = New System.Windows.Forms.Padding(2)
            Me.lblHelpOutcomeOnProcedure.Name = "lblHelpOutcomeOnProcedure"
            Me.lblHelpOutcomeOnProcedure.Size = New System.Drawing.Size(512, 23)
            Me.lblHelpOutcomeOnProcedure.TabIndex = 33
            Me.lblHelpOutcomeOnProcedure.Text = "(отражать в таблице расходов в отчете АУ)"
            Me.lblHelpOutcomeOnProcedure.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cbOpenFormDialogCreateClaimCur
            '
            Me.cbOpenFormDialogCreateClaimCur.AutoSize = True
            Me.cbOpenFormDialogCreateClaimCur.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cbOpenFormDialogCreateClaimCur.Location = New System.Drawing.Point(409, 30)
            Me.cbOpenFormDialogCreateClaimCur.Name = "cbOpenFormDialogCreateClaimCur"
            Me.cbOpenFormDialogCreateClaimCur.Size = New System.Drawing.Size(330, 22)
            Me.cbOpenFormDialogCreateClaimCur.TabIndex = 31
            Me.cbOpenFormDialogCreateClaimCur.Text = "без открытия окна создания текущего требования"
            Me.cbOpenFormDialogCreateClaimCur.UseVisualStyleBackColor = True
            '
            'cmbCurClaimsQueue
            '
            Me.cmbCurClaimsQueue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.cmbCurClaimsQueue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbCurClaimsQueue.DropDownWidth = 605
            Me.cmbCurClaimsQueue.IntegralHeight = False
            Me.cmbCurClaimsQueue.Location = New System.Drawing.Point(285, 30)
            Me.cmbCurClaimsQueue.MaxDropDownItems = 7
            Me.cmbCurClaimsQueue.Name = "cmbCurClaimsQueue"
            Me.cmbCurClaimsQueue.Size = New System.Drawing.Size(118, 22)
            Me.cmbCurClaimsQueue.TabIndex = 10
            '
            'pvCurClaim
            '
            Me.pvCurClaim.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.pvCurClaim.Location = New System.Drawing.Point(265, 34)
            Me.pvCurClaim.Name = "pvCurClaim"
            Me.pvCurClaim.Size = New System.Drawing.Size(14, 14)
            Me.pvCurClaim.TabIndex = 35
            '
            'lblFullNameClaimQuque
            '
            Me.lblFullNameClaimQuque.AutoSize = True
            Me.tlpClaimInfo.SetColumnSpan(Me.lblFullNameClaimQuque, 5)
            Me.lblFullNameClaimQuque.ForeColor = System.Drawing.SystemColors.GrayText
            Me.lblFullNameClaimQuque.Location = New System.Drawing.Point(30, 55)
            Me.lblFullNameClaimQuque.Margin = New System.Windows.Forms.Padding(30, 0, 3, 0)
            Me.lblFullNameClaimQuque.Name = "lblFullNameClaimQuque"
            Me.lblFullNameClaimQuque.Size = New System.Drawing.Size(117, 13)
            Me.lblFullNameClaimQuque.TabIndex = 32
            Me.lblFullNameClaimQuque.Text = "lblFullNameClaimQuque"
            '
            'linkOpenClaim
            '
            Me.tlpClaimInfo.SetColumnSpan(Me.linkOpenClaim, 4)
            Me.linkOpenClaim.Location = New System.Drawing.Point(3, 68)
            Me.linkOpenClaim.Name = "linkOpenClaim"
            Me.linkOpenClaim.Size = New System.Drawing.Size(390, 16)
            Me.linkOpenClaim.TabIndex = 15
            Me.linkOpenClaim.Visible = False
            '
            'tlpTransactionSource
            '
            Me.tlpTransactionSource.AutoSize = True
            Me.tlpTransactionSource.ColumnCount = 4
            Me.tlpTransactionSource.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
            Me.tlpTransactionSource.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionSource.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionSource.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpTransactionSource.Controls.Add(Me.tlpSubcategory, 1, 2)
            Me.tlpTransactionSource.Controls.Add(Me.lblAmount, 0, 0)
            Me.tlpTransactionSource.Controls.Add(Me.tbAmount, 1, 0)
            Me.tlpTransactionSource.Controls.Add(Me.linkCalCulationOfAmount, 2, 0)
            Me.tlpTransactionSource.Controls.Add(Me.elCategory, 1, 1)
            Me.tlpTransactionSource.Controls.Add(Me.lblWarningAboutActualData, 3, 0)
            Me.tlpTransactionSource.Controls.Add(Me.lblSubcategory, 0, 2)
            Me.tlpTransactionSource.Controls.Add(Me.lblCategory, 0, 1)
            Me.tlpTransactionSource.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpTransactionSource.Location = New System.Drawing.Point(6, 249)
            Me.tlpTransactionSource.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpTransactionSource.Name = "tlpTransactionSource"
            Me.tlpTransactionSource.RowCount = 3
            Me.tlpTransactionSource.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionSource.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionSource.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionSource.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpTransactionSource.Size = New System.Drawing.Size(742, 106)
            Me.tlpTransactionSource.TabIndex = 93
            '
            'tlpSubcategory
            '
            Me.tlpSubcategory.AutoSize = True
            Me.tlpSubcategory.ColumnCount = 1
            Me.tlpTransactionSource.SetColumnSpan(Me.tlpSubcategory, 3)
            Me.tlpSubcategory.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpSubcategory.Controls.Add(Me.listDebit, 0, 0)
            Me.tlpSubcategory.Controls.Add(Me.tbSubcategory, 0, 1)
            Me.tlpSubcategory.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpSubcategory.Location = New System.Drawing.Point(150, 52)
            Me.tlpSubcategory.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpSubcategory.Name = "tlpSubcategory"
            Me.tlpSubcategory.RowCount = 2
            Me.tlpSubcategory.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpSubcategory.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpSubcategory.Size = New System.Drawing.Size(592, 54)
            Me.tlpSubcategory.TabIndex = 94
            '
            'listDebit
            '
            Me.listDebit.Dock = System.Windows.Forms.DockStyle.Fill
            Me.listDebit.Location = New System.Drawing.Point(3, 3)
            Me.listDebit.Name = "listDebit"
            Me.listDebit.Size = New System.Drawing.Size(586, 21)
            Me.listDebit.TabIndex = 15
            Me.listDebit.Visible = False
            '
            'tbSubcategory
            '
            Me.tbSubcategory.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbSubcategory.Location = New System.Drawing.Point(3, 30)
            Me.tbSubcategory.MaxLength = 255
            Me.tbSubcategory.Name = "tbSubcategory"
            Me.tbSubcategory.Size = New System.Drawing.Size(586, 21)
            Me.tbSubcategory.TabIndex = 15
            Me.tbSubcategory.Visible = False
            Me.tbSubcategory.WordWrap = False
            '
            'lblAmount
            '
            Me.lblAmount.AutoSize = True
            Me.lblAmount.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblAmount.Location = New System.Drawing.Point(2, 2)
            Me.lblAmount.Margin = New System.Windows.Forms.Padding(2)
            Me.lblAmount.Name = "lblAmount"
            Me.lblAmount.Size = New System.Drawing.Size(146, 23)
            Me.lblAmount.TabIndex = 9
            Me.lblAmount.Text = "Сумма:"
            Me.lblAmount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tbAmount
            '
            Me.tbAmount.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbAmount.Location = New System.Drawing.Point(153, 3)
            Me.tbAmount.MaxLength = 12
            Me.tbAmount.Name = "tbAmount"
            Me.tbAmount.Size = New System.Drawing.Size(152, 21)
            Me.tbAmount.TabIndex = 13
            Me.tbAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.tbAmount.WordWrap = False
            '
            'linkCalCulationOfAmount
            '
            Me.linkCalCulationOfAmount.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.linkCalCulationOfAmount.AutoSize = True
            Me.linkCalCulationOfAmount.Location = New System.Drawing.Point(311, 7)
            Me.linkCalCulationOfAmount.Name = "linkCalCulationOfAmount"
            Me.linkCalCulationOfAmount.Size = New System.Drawing.Size(76, 13)
            Me.linkCalCulationOfAmount.TabIndex = 36
            Me.linkCalCulationOfAmount.TabStop = True
            Me.linkCalCulationOfAmount.Text = "Расчет суммы"
            Me.linkCalCulationOfAmount.Visible = False
            '
            'elCategory
            '
            Me.tlpTransactionSource.SetColumnSpan(Me.elCategory, 3)
            Me.elCategory.Dock = System.Windows.Forms.DockStyle.Fill
            Me.elCategory.Location = New System.Drawing.Point(153, 30)
            Me.elCategory.Name = "elCategory"
            Me.elCategory.Size = New System.Drawing.Size(586, 19)
            Me.elCategory.TabIndex = 14
            Me.elCategory.Child = Me.cmbCategory
            '
            'lblWarningAboutActualData
            '
            Me.lblWarningAboutActualData.AutoSize = True
            Me.lblWarningAboutActualData.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblWarningAboutActualData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblWarningAboutActualData.ForeColor = System.Drawing.Color.Red
            Me.lblWarningAboutActualData.Location = New System.Drawing.Point(393, 0)
            Me.lblWarningAboutActualData.Name = "lblWarningAboutActualData"
            Me.lblWarningAboutActualData.Size = New System.Drawing.Size(346, 27)
            Me.lblWarningAboutActualData.TabIndex = 37
            Me.lblWarningAboutActualData.Text = "Актуальные данные только при ТП"
            Me.lblWarningAboutActualData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblWarningAboutActualData.Visible = False
            '
            'lblSubcategory
            '
            Me.lblSubcategory.AutoSize = True
            Me.lblSubcategory.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblSubcategory.Location = New System.Drawing.Point(2, 54)
            Me.lblSubcategory.Margin = New System.Windows.Forms.Padding(2)
            Me.lblSubcategory.Name = "lblSubcategory"
            Me.lblSubcategory.Size = New System.Drawing.Size(146, 50)
            Me.lblSubcategory.TabIndex = 13
            Me.lblSubcategory.Text = "Подкатегория:"
            Me.lblSubcategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblCategory
            '
            Me.lblCategory.AutoSize = True
            Me.lblCategory.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblCategory.Location = New System.Drawing.Point(2, 29)
            Me.lblCategory.Margin = New System.Windows.Forms.Padding(2)
            Me.lblCategory.Name = "lblCategory"
            Me.lblCategory.Size = New System.Drawing.Size(146, 21)
            Me.lblCategory.TabIndex = 11
            Me.lblCategory.Text = "Источник поступления:"
            Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'gbBasing
            '
            Me.gbBasing.AutoSize = True
            Me.gbBasing.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.gbBasing.Controls.Add(Me.tlpBasing)
            Me.gbBasing.Dock = System.Windows.Forms.DockStyle.Fill
            Me.gbBasing.Location = New System.Drawing.Point(6, 355)
            Me.gbBasing.Margin = New System.Windows.Forms.Padding(0)
            Me.gbBasing.Name = "gbBasing"
            Me.gbBasing.Size = New System.Drawing.Size(742, 96)
            Me.gbBasing.TabIndex = 17
            Me.gbBasing.TabStop = False
            Me.gbBasing.Text = "Обоснование платежа"
            '
            'tlpBasing
            '
            Me.tlpBasing.AutoSize = True
            Me.tlpBasing.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.tlpBasing.ColumnCount = 2
            Me.tlpBasing.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 147.0!))
            Me.tlpBasing.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpBasing.Controls.Add(Me.cbAutoBasing, 0, 0)
            Me.tlpBasing.Controls.Add(Me.tbPaymentBasing, 1, 0)
            Me.tlpBasing.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpBasing.Location = New System.Drawing.Point(3, 17)
            Me.tlpBasing.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpBasing.Name = "tlpBasing"
            Me.tlpBasing.RowCount = 1
            Me.tlpBasing.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
            Me.tlpBasing.Size = New System.Drawing.Size(736, 76)
            Me.tlpBasing.TabIndex = 93
            '
            'cbAutoBasing
            '
            Me.cbAutoBasing.AutoSize = True
            Me.cbAutoBasing.Location = New System.Drawing.Point(6, 6)
            Me.cbAutoBasing.Margin = New System.Windows.Forms.Padding(6, 6, 3, 3)
            Me.cbAutoBasing.Name = "cbAutoBasing"
            Me.cbAutoBasing.Size = New System.Drawing.Size(99, 17)
            Me.cbAutoBasing.TabIndex = 5
            Me.cbAutoBasing.Text = "По умолчанию"
            Me.cbAutoBasing.UseVisualStyleBackColor = True
            '
            'tbPaymentBasing
            '
            Me.tbPaymentBasing.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbPaymentBasing.Location = New System.Drawing.Point(150, 3)
            Me.tbPaymentBasing.Multiline = True
            Me.tbPaymentBasing.Name = "tbPaymentBasing"
            Me.tbPaymentBasing.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.tbPaymentBasing.Size = New System.Drawing.Size(583, 70)
            Me.tbPaymentBasing.TabIndex = 4
            Me.tbPaymentBasing.Text = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
            '
            'tlpTransactionInfo
            '
            Me.tlpTransactionInfo.AutoSize = True
            Me.tlpTransactionInfo.ColumnCount = 7
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpTransactionInfo.Controls.Add(Me.lblTransactionDate, 0, 1)
            Me.tlpTransactionInfo.Controls.Add(Me.mtbTransactionDate, 1, 1)
            Me.tlpTransactionInfo.Controls.Add(Me.mtbPaymentDate, 1, 4)
            Me.tlpTransactionInfo.Controls.Add(Me.dpTransactionDate, 2, 1)
            Me.tlpTransactionInfo.Controls.Add(Me.tbDocNum, 6, 1)
            Me.tlpTransactionInfo.Controls.Add(Me.linkPayer, 5, 3)
            Me.tlpTransactionInfo.Controls.Add(Me.lblDocNum, 4, 1)
            Me.tlpTransactionInfo.Controls.Add(Me.tbPayer, 1, 3)
            Me.tlpTransactionInfo.Controls.Add(Me.lblDocType, 0, 2)
            Me.tlpTransactionInfo.Controls.Add(Me.tbDocType, 1, 2)
            Me.tlpTransactionInfo.Controls.Add(Me.dpPaymentDate, 2, 4)
            Me.tlpTransactionInfo.Controls.Add(Me.lblPayer, 0, 3)
            Me.tlpTransactionInfo.Controls.Add(Me.lblPaymentDate, 0, 4)
            Me.tlpTransactionInfo.Controls.Add(Me.tlpConfirmed, 0, 0)
            Me.tlpTransactionInfo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpTransactionInfo.Location = New System.Drawing.Point(6, 6)
            Me.tlpTransactionInfo.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpTransactionInfo.Name = "tlpTransactionInfo"
            Me.tlpTransactionInfo.RowCount = 5
            Me.tlpTransactionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpTransactionInfo.Size = New System.Drawing.Size(742, 135)
            Me.tlpTransactionInfo.TabIndex = 92
            '
            'lblTransactionDate
            '
            Me.lblTransactionDate.AutoSize = True
            Me.lblTransactionDate.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblTransactionDate.Location = New System.Drawing.Point(2, 29)
            Me.lblTransactionDate.Margin = New System.Windows.Forms.Padding(2)
            Me.lblTransactionDate.Name = "lblTransactionDate"
            Me.lblTransactionDate.Size = New System.Drawing.Size(146, 23)
            Me.lblTransactionDate.TabIndex = 0
            Me.lblTransactionDate.Text = "Дата документа:"
            Me.lblTransactionDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'mtbTransactionDate
            '
            Me.mtbTransactionDate.Dock = System.Windows.Forms.DockStyle.Fill
            Me.mtbTransactionDate.Location = New System.Drawing.Point(153, 30)
            Me.mtbTransactionDate.Mask = "00/00/0000"
            Me.mtbTransactionDate.Name = "mtbTransactionDate"
            Me.mtbTransactionDate.Size = New System.Drawing.Size(96, 21)
            Me.mtbTransactionDate.TabIndex = 1
            Me.mtbTransactionDate.ValidatingType = GetType(Date)
            '
            'mtbPaymentDate
            '
            Me.mtbPaymentDate.Dock = System.Windows.Forms.DockStyle.Fill
            Me.mtbPaymentDate.Location = New System.Drawing.Point(153, 111)
            Me.mtbPaymentDate.Mask = "00/00/0000"
            Me.mtbPaymentDate.Name = "mtbPaymentDate"
            Me.mtbPaymentDate.Size = New System.Drawing.Size(96, 21)
            Me.mtbPaymentDate.TabIndex = 7
            Me.mtbPaymentDate.ValidatingType = GetType(Date)
            '
            'dpTransactionDate
            '
            Me.dpTransactionDate.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.dpTransactionDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
            Me.dpTransactionDate.Location = New System.Drawing.Point(255, 32)
            Me.dpTransactionDate.Name = "dpTransactionDate"
            Me.dpTransactionDate.Size = New System.Drawing.Size(16, 16)
            Me.dpTransactionDate.TabIndex = 2
            '
            'tbDocNum
            '
            Me.tbDocNum.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbDocNum.Location = New System.Drawing.Point(643, 30)
            Me.tbDocNum.MaxLength = 50
            Me.tbDocNum.Name = "tbDocNum"
            Me.tbDocNum.Size = New System.Drawing.Size(96, 21)
            Me.tbDocNum.TabIndex = 3
            Me.tbDocNum.WordWrap = False
            '
            'linkPayer
            '
            Me.linkPayer.AutoSize = True
            Me.tlpTransactionInfo.SetColumnSpan(Me.linkPayer, 2)
            Me.linkPayer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.linkPayer.Location = New System.Drawing.Point(601, 83)
            Me.linkPayer.Margin = New System.Windows.Forms.Padding(2)
            Me.linkPayer.Name = "linkPayer"
            Me.linkPayer.Size = New System.Drawing.Size(139, 23)
            Me.linkPayer.TabIndex = 6
            Me.linkPayer.TabStop = True
            Me.linkPayer.Text = "Выбрать из контрагентов"
            Me.linkPayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblDocNum
            '
            Me.lblDocNum.AutoSize = True
            Me.tlpTransactionInfo.SetColumnSpan(Me.lblDocNum, 2)
            Me.lblDocNum.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblDocNum.Location = New System.Drawing.Point(538, 29)
            Me.lblDocNum.Margin = New System.Windows.Forms.Padding(2)
            Me.lblDocNum.Name = "lblDocNum"
            Me.lblDocNum.Size = New System.Drawing.Size(100, 23)
            Me.lblDocNum.TabIndex = 19
            Me.lblDocNum.Text = "Номер документа:"
            Me.lblDocNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tbPayer
            '
            Me.tlpTransactionInfo.SetColumnSpan(Me.tbPayer, 4)
            Me.tbPayer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbPayer.Location = New System.Drawing.Point(153, 84)
            Me.tbPayer.MaxLength = 255
            Me.tbPayer.Name = "tbPayer"
            Me.tbPayer.Size = New System.Drawing.Size(443, 21)
            Me.tbPayer.TabIndex = 5
            Me.tbPayer.WordWrap = False
            '
            'lblDocType
            '
            Me.lblDocType.AutoSize = True
            Me.lblDocType.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblDocType.Location = New System.Drawing.Point(2, 56)
            Me.lblDocType.Margin = New System.Windows.Forms.Padding(2)
            Me.lblDocType.Name = "lblDocType"
            Me.lblDocType.Size = New System.Drawing.Size(146, 23)
            Me.lblDocType.TabIndex = 21
            Me.lblDocType.Text = "Тип документа:"
            Me.lblDocType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tbDocType
            '
            Me.tlpTransactionInfo.SetColumnSpan(Me.tbDocType, 6)
            Me.tbDocType.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbDocType.Location = New System.Drawing.Point(153, 57)
            Me.tbDocType.MaxLength = 50
            Me.tbDocType.Name = "tbDocType"
            Me.tbDocType.Size = New System.Drawing.Size(586, 21)
            Me.tbDocType.TabIndex = 4
            Me.tbDocType.WordWrap = False
            '
            'dpPaymentDate
            '
            Me.dpPaymentDate.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.dpPaymentDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
            Me.dpPaymentDate.Location = New System.Drawing.Point(255, 113)
            Me.dpPaymentDate.Name = "dpPaymentDate"
            Me.dpPaymentDate.Size = New System.Drawing.Size(16, 16)
            Me.dpPaymentDate.TabIndex = 8
            '
            'lblPayer
            '
            Me.lblPayer.AutoSize = True
            Me.lblPayer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblPayer.Location = New System.Drawing.Point(2, 83)
            Me.lblPayer.Margin = New System.Windows.Forms.Padding(2)
            Me.lblPayer.Name = "lblPayer"
            Me.lblPayer.Size = New System.Drawing.Size(146, 23)
            Me.lblPayer.TabIndex = 30
            Me.lblPayer.Text = "Плательщик:"
            Me.lblPayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblPaymentDate
            '
            Me.lblPaymentDate.AutoSize = True
            Me.lblPaymentDate.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblPaymentDate.Location = New System.Drawing.Point(2, 110)
            Me.lblPaymentDate.Margin = New System.Windows.Forms.Padding(2)
            Me.lblPaymentDate.Name = "lblPaymentDate"
            Me.lblPaymentDate.Size = New System.Drawing.Size(146, 23)
            Me.lblPaymentDate.TabIndex = 25
            Me.lblPaymentDate.Text = "Дата платежа:"
            Me.lblPaymentDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tlpConfirmed
            '
            Me.tlpConfirmed.AutoSize = True
            Me.tlpConfirmed.ColumnCount = 3
            Me.tlpTransactionInfo.SetColumnSpan(Me.tlpConfirmed, 7)
            Me.tlpConfirmed.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpConfirmed.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpConfirmed.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpConfirmed.Controls.Add(Me.pbConfirmedHelp, 1, 0)
            Me.tlpConfirmed.Controls.Add(Me.cbIsConfirmed, 0, 0)
            Me.tlpConfirmed.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpConfirmed.Location = New System.Drawing.Point(0, 0)
            Me.tlpConfirmed.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpConfirmed.Name = "tlpConfirmed"
            Me.tlpConfirmed.RowCount = 1
            Me.tlpConfirmed.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpConfirmed.Size = New System.Drawing.Size(742, 27)
            Me.tlpConfirmed.TabIndex = 36
            '
            'pbConfirmedHelp
            '
            Me.pbConfirmedHelp.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.pbConfirmedHelp.Cursor = System.Windows.Forms.Cursors.Hand
            Me.pbConfirmedHelp.Location = New System.Drawing.Point(270, 5)
            Me.pbConfirmedHelp.Margin = New System.Windows.Forms.Padding(0)
            Me.pbConfirmedHelp.Name = "pbConfirmedHelp"
            Me.pbConfirmedHelp.Size = New System.Drawing.Size(16, 16)
            Me.pbConfirmedHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.pbConfirmedHelp.TabIndex = 35
            Me.pbConfirmedHelp.TabStop = False
            '
            'cbIsConfirmed
            '
            Me.cbIsConfirmed.AutoSize = True
            Me.cbIsConfirmed.Location = New System.Drawing.Point(5, 5)
            Me.cbIsConfirmed.Margin = New System.Windows.Forms.Padding(5)
            Me.cbIsConfirmed.Name = "cbIsConfirmed"
            Me.cbIsConfirmed.Size = New System.Drawing.Size(260, 17)
            Me.cbIsConfirmed.TabIndex = 34
            Me.cbIsConfirmed.Text = "Расход подтвержден платежным документом"
            Me.cbIsConfirmed.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
            Me.cbIsConfirmed.UseVisualStyleBackColor = True
            '
            'tlpNotes
            '
            Me.tlpNotes.AutoSize = True
            Me.tlpNotes.ColumnCount = 2
            Me.tlpNotes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
            Me.tlpNotes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpNotes.Controls.Add(Me.tbNotes, 1, 0)
            Me.tlpNotes.Controls.Add(Me.lblNotes, 0, 0)
            Me.tlpNotes.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpNotes.Location = New System.Drawing.Point(6, 451)
            Me.tlpNotes.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpNotes.Name = "tlpNotes"
            Me.tlpNotes.RowCount = 1
            Me.tlpNotes.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpNotes.Size = New System.Drawing.Size(742, 42)
            Me.tlpNotes.TabIndex = 92
            '
            'tbNotes
            '
            Me.tbNotes.AcceptsReturn = True
            Me.tbNotes.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tbNotes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.tbNotes.Location = New System.Drawing.Point(153, 3)
            Me.tbNotes.Multiline = True
            Me.tbNotes.Name = "tbNotes"
            Me.tbNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.tbNotes.Size = New System.Drawing.Size(586, 36)
            Me.tbNotes.TabIndex = 18
            '
            'lblNotes
            '
            Me.lblNotes.AutoSize = True
            Me.lblNotes.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblNotes.Location = New System.Drawing.Point(2, 2)
            Me.lblNotes.Margin = New System.Windows.Forms.Padding(2)
            Me.lblNotes.Name = "lblNotes"
            Me.lblNotes.Size = New System.Drawing.Size(146, 38)
            Me.lblNotes.TabIndex = 93
            Me.lblNotes.Text = "Примечание:"
            Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tlpAccountInfo
            '
            Me.tlpAccountInfo.AutoSize = True
            Me.tlpAccountInfo.ColumnCount = 4
            Me.tlpAccountInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
            Me.tlpAccountInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tlpAccountInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpAccountInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpAccountInfo.Controls.Add(Me.lblAccountSourceText, 3, 0)
            Me.tlpAccountInfo.Controls.Add(Me.cmbAccountSource, 2, 0)
            Me.tlpAccountInfo.Controls.Add(Me.lblAccountTargetText, 3, 2)
            Me.tlpAccountInfo.Controls.Add(Me.cmbAccountTarget, 2, 2)
            Me.tlpAccountInfo.Controls.Add(Me.cmbDebtorAccountSource, 2, 1)
            Me.tlpAccountInfo.Controls.Add(Me.lblDebtorAccountSource, 0, 1)
            Me.tlpAccountInfo.Controls.Add(Me.cmbDebtorAccountTarget, 2, 3)
            Me.tlpAccountInfo.Controls.Add(Me.lblAccountSource, 0, 0)
            Me.tlpAccountInfo.Controls.Add(Me.pvAccountSource, 1, 0)
            Me.tlpAccountInfo.Controls.Add(Me.lblAccountTarget, 0, 2)
            Me.tlpAccountInfo.Controls.Add(Me.pvAccountTarget, 1, 2)
            Me.tlpAccountInfo.Controls.Add(Me.lblDebtorAccountTarget, 0, 3)
            Me.tlpAccountInfo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpAccountInfo.Location = New System.Drawing.Point(6, 141)
            Me.tlpAccountInfo.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpAccountInfo.Name = "tlpAccountInfo"
            Me.tlpAccountInfo.RowCount = 4
            Me.tlpAccountInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpAccountInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpAccountInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpAccountInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpAccountInfo.Size = New System.Drawing.Size(742, 108)
            Me.tlpAccountInfo.TabIndex = 92
            '
            'lblAccountSourceText
            '
            Me.lblAccountSourceText.AutoSize = True
            Me.lblAccountSourceText.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblAccountSourceText.ForeColor = System.Drawing.SystemColors.GrayText
            Me.lblAccountSourceText.Location = New System.Drawing.Point(359, 3)
            Me.lblAccountSourceText.Margin = New System.Windows.Forms.Padding(3)
            Me.lblAccountSourceText.Name = "lblAccountSourceText"
            Me.lblAccountSourceText.Size = New System.Drawing.Size(380, 21)
            Me.lblAccountSourceText.TabIndex = 93
            Me.lblAccountSourceText.Text = "Откуда списываются средства"
            Me.lblAccountSourceText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblAccountSourceText.Visible = False
            '
            'cmbAccountSource
            '
            Me.cmbAccountSource.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cmbAccountSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbAccountSource.ItemHeight = 13
            Me.cmbAccountSource.Location = New System.Drawing.Point(153, 3)
            Me.cmbAccountSource.Name = "cmbAccountSource"
            Me.cmbAccountSource.Size = New System.Drawing.Size(200, 21)
            Me.cmbAccountSource.TabIndex = 10
            Me.cmbAccountSource.Visible = False
            '
            'lblAccountTargetText
            '
            Me.lblAccountTargetText.AutoSize = True
            Me.lblAccountTargetText.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblAccountTargetText.ForeColor = System.Drawing.SystemColors.GrayText
            Me.lblAccountTargetText.Location = New System.Drawing.Point(359, 57)
            Me.lblAccountTargetText.Margin = New System.Windows.Forms.Padding(3)
            Me.lblAccountTargetText.Name = "lblAccountTargetText"
            Me.lblAccountTargetText.Size = New System.Drawing.Size(380, 21)
            Me.lblAccountTargetText.TabIndex = 8
            Me.lblAccountTargetText.Text = "Куда зачисляются средства"
            Me.lblAccountTargetText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cmbAccountTarget
            '
            Me.cmbAccountTarget.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cmbAccountTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbAccountTarget.ItemHeight = 13
            Me.cmbAccountTarget.Location = New System.Drawing.Point(153, 57)
            Me.cmbAccountTarget.Name = "cmbAccountTarget"
            Me.cmbAccountTarget.Size = New System.Drawing.Size(200, 21)
            Me.cmbAccountTarget.TabIndex = 10
            '
            'cmbDebtorAccountSource
            '
            Me.tlpAccountInfo.SetColumnSpan(Me.cmbDebtorAccountSource, 2)
            Me.cmbDebtorAccountSource.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cmbDebtorAccountSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbDebtorAccountSource.ItemHeight = 13
            Me.cmbDebtorAccountSource.Location = New System.Drawing.Point(153, 30)
            Me.cmbDebtorAccountSource.Name = "cmbDebtorAccountSource"
            Me.cmbDebtorAccountSource.Size = New System.Drawing.Size(586, 21)
            Me.cmbDebtorAccountSource.TabIndex = 38
            Me.cmbDebtorAccountSource.Visible = False
            '
            'lblDebtorAccountSource
            '
            Me.lblDebtorAccountSource.AutoSize = True
            Me.lblDebtorAccountSource.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblDebtorAccountSource.Location = New System.Drawing.Point(2, 29)
            Me.lblDebtorAccountSource.Margin = New System.Windows.Forms.Padding(2)
            Me.lblDebtorAccountSource.Name = "lblDebtorAccountSource"
            Me.lblDebtorAccountSource.Size = New System.Drawing.Size(126, 23)
            Me.lblDebtorAccountSource.TabIndex = 39
            Me.lblDebtorAccountSource.Text = "Банковский счет:"
            Me.lblDebtorAccountSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblDebtorAccountSource.Visible = False
            '
            'cmbDebtorAccountTarget
            '
            Me.tlpAccountInfo.SetColumnSpan(Me.cmbDebtorAccountTarget, 2)
            Me.cmbDebtorAccountTarget.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cmbDebtorAccountTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbDebtorAccountTarget.ItemHeight = 13
            Me.cmbDebtorAccountTarget.Location = New System.Drawing.Point(153, 84)
            Me.cmbDebtorAccountTarget.Name = "cmbDebtorAccountTarget"
            Me.cmbDebtorAccountTarget.Size = New System.Drawing.Size(586, 21)
            Me.cmbDebtorAccountTarget.TabIndex = 3
            '
            'lblAccountSource
            '
            Me.lblAccountSource.AutoSize = True
            Me.lblAccountSource.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblAccountSource.Location = New System.Drawing.Point(2, 2)
            Me.lblAccountSource.Margin = New System.Windows.Forms.Padding(2)
            Me.lblAccountSource.Name = "lblAccountSource"
            Me.lblAccountSource.Size = New System.Drawing.Size(126, 23)
            Me.lblAccountSource.TabIndex = 3
            Me.lblAccountSource.Text = "Учётная группа: "
            Me.lblAccountSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblAccountSource.Visible = False
            '
            'pvAccountSource
            '
            Me.pvAccountSource.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.pvAccountSource.Location = New System.Drawing.Point(133, 6)
            Me.pvAccountSource.Name = "pvAccountSource"
            Me.pvAccountSource.Size = New System.Drawing.Size(14, 14)
            Me.pvAccountSource.TabIndex = 9
            Me.pvAccountSource.Visible = False
            '
            'lblAccountTarget
            '
            Me.lblAccountTarget.AutoSize = True
            Me.lblAccountTarget.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblAccountTarget.Location = New System.Drawing.Point(2, 56)
            Me.lblAccountTarget.Margin = New System.Windows.Forms.Padding(2)
            Me.lblAccountTarget.Name = "lblAccountTarget"
            Me.lblAccountTarget.Size = New System.Drawing.Size(126, 23)
            Me.lblAccountTarget.TabIndex = 6
            Me.lblAccountTarget.Text = "Учётная группа:"
            Me.lblAccountTarget.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'pvAccountTarget
            '
            Me.pvAccountTarget.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.pvAccountTarget.Location = New System.Drawing.Point(133, 60)
            Me.pvAccountTarget.Name = "pvAccountTarget"
            Me.pvAccountTarget.Size = New System.Drawing.Size(14, 14)
            Me.pvAccountTarget.TabIndex = 11
            Me.pvAccountTarget.Visible = False
            '
            'lblDebtorAccountTarget
            '
            Me.lblDebtorAccountTarget.AutoSize = True
            Me.lblDebtorAccountTarget.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblDebtorAccountTarget.Location = New System.Drawing.Point(2, 83)
            Me.lblDebtorAccountTarget.Margin = New System.Windows.Forms.Padding(2)
            Me.lblDebtorAccountTarget.Name = "lblDebtorAccountTarget"
            Me.lblDebtorAccountTarget.Size = New System.Drawing.Size(126, 23)
            Me.lblDebtorAccountTarget.TabIndex = 15
            Me.lblDebtorAccountTarget.Text = "Банковский счет:"
            Me.lblDebtorAccountTarget.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tlpMortgagedProperty
            '
            Me.tlpMortgagedProperty.AutoSize = True
            Me.tlpMortgagedProperty.ColumnCount = 4
            Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
            Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 256.0!))
            Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
            Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpMortgagedProperty.Controls.Add(Me.cbMortgagedProperty, 0, 0)
            Me.tlpMortgagedProperty.Controls.Add(Me.lblMortgagedPropertyText, 0, 1)
            Me.tlpMortgagedProperty.Controls.Add(Me.linkMortgagedProperty, 1, 1)
            Me.tlpMortgagedProperty.Controls.Add(Me.pbMortgagedProperty, 2, 0)
            Me.tlpMortgagedProperty.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpMortgagedProperty.Location = New System.Drawing.Point(6, 577)
            Me.tlpMortgagedProperty.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpMortgagedProperty.Name = "tlpMortgagedProperty"
            Me.tlpMortgagedProperty.RowCount = 2
            Me.tlpMortgagedProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
            Me.tlpMortgagedProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
            Me.tlpMortgagedProperty.Size = New System.Drawing.Size(742, 40)
            Me.tlpMortgagedProperty.TabIndex = 94
            '
            'cbMortgagedProperty
            '
            Me.cbMortgagedProperty.AutoSize = True
            Me.tlpMortgagedProperty.SetColumnSpan(Me.cbMortgagedProperty, 2)
            Me.cbMortgagedProperty.Dock = System.Windows.Forms.DockStyle.Fill
            Me.cbMortgagedProperty.Location = New System.Drawing.Point(5, 0)
            Me.cbMortgagedProperty.Margin = New System.Windows.Forms.Padding(5, 0, 0, 0)
            Me.cbMortgagedProperty.Name = "cbMortgagedProperty"
            Me.cbMortgagedProperty.Size = New System.Drawing.Size(344, 23)
            Me.cbMortgagedProperty.TabIndex = 0
            Me.cbMortgagedProperty.Text = "Учитывать как расход на реализацию залогового имущества"
            Me.cbMortgagedProperty.UseVisualStyleBackColor = True
            '
            'lblMortgagedPropertyText
            '
            Me.lblMortgagedPropertyText.AutoSize = True
            Me.lblMortgagedPropertyText.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblMortgagedPropertyText.Location = New System.Drawing.Point(3, 23)
            Me.lblMortgagedPropertyText.Name = "lblMortgagedPropertyText"
            Me.lblMortgagedPropertyText.Size = New System.Drawing.Size(87, 17)
            Me.lblMortgagedPropertyText.TabIndex = 2
            Me.lblMortgagedPropertyText.Text = "Объект залога:"
            Me.lblMortgagedPropertyText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'linkMortgagedProperty
            '
            Me.linkMortgagedProperty.AutoEllipsis = True
            Me.linkMortgagedProperty.Dock = System.Windows.Forms.DockStyle.Fill
            Me.linkMortgagedProperty.Enabled = False
            Me.linkMortgagedProperty.Location = New System.Drawing.Point(96, 23)
            Me.linkMortgagedProperty.Name = "linkMortgagedProperty"
            Me.linkMortgagedProperty.Size = New System.Drawing.Size(250, 17)
            Me.linkMortgagedProperty.TabIndex = 3
            Me.linkMortgagedProperty.TabStop = True
            Me.linkMortgagedProperty.Text = "Выбрать"
            Me.linkMortgagedProperty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'pbMortgagedProperty
            '
            Me.pbMortgagedProperty.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.pbMortgagedProperty.Cursor = System.Windows.Forms.Cursors.Hand
            Me.pbMortgagedProperty.Location = New System.Drawing.Point(349, 3)
            Me.pbMortgagedProperty.Margin = New System.Windows.Forms.Padding(0)
            Me.pbMortgagedProperty.Name = "pbMortgagedProperty"
            Me.pbMortgagedProperty.Size = New System.Drawing.Size(16, 16)
            Me.pbMortgagedProperty.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.pbMortgagedProperty.TabIndex = 1
            Me.pbMortgagedProperty.TabStop = False
            Me.ttHelp.SetToolTip(Me.pbMortgagedProperty, resources.GetString("pbMortgagedProperty.ToolTip"))
            '
            'cbReportShown
            '
            Me.cbReportShown.AutoSize = True
            Me.cbReportShown.Dock = System.Windows.Forms.DockStyle.Top
            Me.cbReportShown.Location = New System.Drawing.Point(11, 622)
            Me.cbReportShown.Margin = New System.Windows.Forms.Padding(5)
            Me.cbReportShown.Name = "cbReportShown"
            Me.cbReportShown.Size = New System.Drawing.Size(732, 1)
            Me.cbReportShown.TabIndex = 95
            Me.cbReportShown.Text = "Не отображать в отчете об использовании ДС"
            Me.cbReportShown.UseVisualStyleBackColor = True
            '
            'tabAttacedFiles
            '
            Me.tabAttacedFiles.BackColor = System.Drawing.SystemColors.Control
            Me.tabAttacedFiles.Controls.Add(Me.pnlPreview)
            Me.tabAttacedFiles.Controls.Add(Me.pnlFileList)
            Me.tabAttacedFiles.Controls.Add(Me.pnlControls)
            Me.tabAttacedFiles.Location = New System.Drawing.Point(4, 24)
            Me.tabAttacedFiles.Name = "tabAttacedFiles"
            Me.tabAttacedFiles.Padding = New System.Windows.Forms.Padding(3)
            Me.tabAttacedFiles.Size = New System.Drawing.Size(754, 538)
            Me.tabAttacedFiles.TabIndex = 1
            Me.tabAttacedFiles.Text = "Приложенные файлы"
            '
            'pnlPreview
            '
            Me.pnlPreview.Controls.Add(Me.pbAttachedFile)
            Me.pnlPreview.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlPreview.Location = New System.Drawing.Point(203, 36)
            Me.pnlPreview.Name = "pnlPreview"
            Me.pnlPreview.Size = New System.Drawing.Size(548, 499)
            Me.pnlPreview.TabIndex = 2
            '
            'pbAttachedFile
            '
            Me.pbAttachedFile.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pbAttachedFile.Location = New System.Drawing.Point(0, 0)
            Me.pbAttachedFile.Margin = New System.Windows.Forms.Padding(5)
            Me.pbAttachedFile.Name = "pbAttachedFile"
            Me.pbAttachedFile.Size = New System.Drawing.Size(548, 499)
            Me.pbAttachedFile.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            Me.pbAttachedFile.TabIndex = 4
            Me.pbAttachedFile.TabStop = False
            '
            'pnlFileList
            '
            Me.pnlFileList.Controls.Add(Me.lbAttachedFiles)
            Me.pnlFileList.Dock = System.Windows.Forms.DockStyle.Left
            Me.pnlFileList.Location = New System.Drawing.Point(3, 36)
            Me.pnlFileList.Name = "pnlFileList"
            Me.pnlFileList.Size = New System.Drawing.Size(200, 499)
            Me.pnlFileList.TabIndex = 1
            '
            'lbAttachedFiles
            '
            Me.lbAttachedFiles.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lbAttachedFiles.FormattingEnabled = True
            Me.lbAttachedFiles.Location = New System.Drawing.Point(0, 0)
            Me.lbAttachedFiles.Margin = New System.Windows.Forms.Padding(5)
            Me.lbAttachedFiles.Name = "lbAttachedFiles"
            Me.lbAttachedFiles.Size = New System.Drawing.Size(200, 499)
            Me.lbAttachedFiles.TabIndex = 0
            '
            'pnlControls
            '
            Me.pnlControls.Controls.Add(Me.lblOpenAttachFolder)
            Me.pnlControls.Controls.Add(Me.lblPrintFile)
            Me.pnlControls.Controls.Add(Me.lblDelete)
            Me.pnlControls.Controls.Add(Me.lblAdd)
            Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlControls.Location = New System.Drawing.Point(3, 3)
            Me.pnlControls.Name = "pnlControls"
            Me.pnlControls.Size = New System.Drawing.Size(748, 33)
            Me.pnlControls.TabIndex = 0
            '
            'lblOpenAttachFolder
            '
            Me.lblOpenAttachFolder.AutoSize = True
            Me.lblOpenAttachFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblOpenAttachFolder.Location = New System.Drawing.Point(208, 8)
            Me.lblOpenAttachFolder.Name = "lblOpenAttachFolder"
            Me.lblOpenAttachFolder.Size = New System.Drawing.Size(159, 13)
            Me.lblOpenAttachFolder.TabIndex = 5
            Me.lblOpenAttachFolder.Text = "      Открыть папку с файлами"
            Me.lblOpenAttachFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'lblPrintFile
            '
            Me.lblPrintFile.AutoSize = True
            Me.lblPrintFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblPrintFile.Location = New System.Drawing.Point(82, 8)
            Me.lblPrintFile.Name = "lblPrintFile"
            Me.lblPrintFile.Size = New System.Drawing.Size(120, 13)
            Me.lblPrintFile.TabIndex = 4
            Me.lblPrintFile.Text = "      Печать документа"
            Me.lblPrintFile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'lblDelete
            '
            Me.lblDelete.AutoSize = True
            Me.lblDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblDelete.Location = New System.Drawing.Point(559, 8)
            Me.lblDelete.Name = "lblDelete"
            Me.lblDelete.Size = New System.Drawing.Size(121, 13)
            Me.lblDelete.TabIndex = 3
            Me.lblDelete.Text = "      Удалить документ"
            Me.lblDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'lblAdd
            '
            Me.lblAdd.AutoSize = True
            Me.lblAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblAdd.Location = New System.Drawing.Point(3, 8)
            Me.lblAdd.Name = "lblAdd"
            Me.lblAdd.Size = New System.Drawing.Size(75, 13)
            Me.lblAdd.TabIndex = 2
            Me.lblAdd.Text = "      Добавить"
            Me.lblAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'btnMoreAccountTransaction
            '
            Me.btnMoreAccountTransaction.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnMoreAccountTransaction.Location = New System.Drawing.Point(10, 3)
            Me.btnMoreAccountTransaction.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
            Me.btnMoreAccountTransaction.Name = "btnMoreAccountTransaction"
            Me.btnMoreAccountTransaction.Size = New System.Drawing.Size(225, 24)
            Me.btnMoreAccountTransaction.TabIndex = 21
            Me.btnMoreAccountTransaction.Text = "Сохранить и добавить ещё"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(657, 3)
            Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 3, 15, 3)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(96, 24)
            Me.btnCancel.TabIndex = 20
            Me.btnCancel.Text = "Отмена"
            '
            'btnOk
            '
            Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(555, 3)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(96, 24)
            Me.btnOk.TabIndex = 19
            Me.btnOk.Text = "ОК"
            '
            'ttValidation
            '
            Me.ttValidation.AutoPopDelay = 5000
            Me.ttValidation.InitialDelay = 500
            Me.ttValidation.ReshowDelay = 500
            '
            'imglButton
            '
            Me.imglButton.ImageStream = CType(resources.GetObject("imglButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglButton.TransparentColor = System.Drawing.Color.Transparent
            Me.imglButton.Images.SetKeyName(0, "")
            Me.imglButton.Images.SetKeyName(1, "")
            '
            'tlpMain
            '
            Me.tlpMain.AutoScroll = True
            Me.tlpMain.ColumnCount = 1
            Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
            Me.tlpMain.Controls.Add(Me.tcProps, 0, 0)
            Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpMain.Location = New System.Drawing.Point(4, 4)
            Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpMain.Name = "tlpMain"
            Me.tlpMain.RowCount = 2
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpMain.Size = New System.Drawing.Size(768, 602)
            Me.tlpMain.TabIndex = 91
            '
            'tlpButtons
            '
            Me.tlpButtons.AutoSize = True
            Me.tlpButtons.ColumnCount = 4
            Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
            Me.tlpButtons.Controls.Add(Me.btnMoreAccountTransaction, 0, 0)
            Me.tlpButtons.Controls.Add(Me.btnCancel, 3, 0)
            Me.tlpButtons.Controls.Add(Me.btnOk, 2, 0)
            Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpButtons.Location = New System.Drawing.Point(0, 572)
            Me.tlpButtons.Margin = New System.Windows.Forms.Padding(0)
            Me.tlpButtons.Name = "tlpButtons"
            Me.tlpButtons.RowCount = 1
            Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tlpButtons.Size = New System.Drawing.Size(768, 30)
            Me.tlpButtons.TabIndex = 0
            '
            'ttHelp
            '
            Me.ttHelp.AutomaticDelay = 0
            Me.ttHelp.AutoPopDelay = 10000
            Me.ttHelp.InitialDelay = 0
            Me.ttHelp.ReshowDelay = 0
            '
            'FormAccountTransactionProps
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.AutoSize = True
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(776, 610)
            Me.Controls.Add(Me.tlpMain)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormAccountTransactionProps"
            Me.Padding = New System.Windows.Forms.Padding(4)
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Свойства операции "
            Me.tcProps.ResumeLayout(False)
            Me.tabPropsGeneral.ResumeLayout(False)
            Me.tabPropsGeneral.PerformLayout()
            Me.tlpTabPropsGeneral.ResumeLayout(False)
            Me.tlpTabPropsGeneral.PerformLayout()
            Me.tlpClaimInfo.ResumeLayout(False)
            Me.tlpClaimInfo.PerformLayout()
            Me.tlpTransactionSource.ResumeLayout(False)
            Me.tlpTransactionSource.PerformLayout()
            Me.tlpSubcategory.ResumeLayout(False)
            Me.tlpSubcategory.PerformLayout()
            Me.gbBasing.ResumeLayout(False)
            Me.gbBasing.PerformLayout()
            Me.tlpBasing.ResumeLayout(False)
            Me.tlpBasing.PerformLayout()
            Me.tlpTransactionInfo.ResumeLayout(False)
            Me.tlpTransactionInfo.PerformLayout()
            Me.tlpConfirmed.ResumeLayout(False)
            Me.tlpConfirmed.PerformLayout()
            CType(Me.pbConfirmedHelp, System.ComponentModel.ISupportInitialize).EndInit()
            Me.tlpNotes.ResumeLayout(False)
            Me.tlpNotes.PerformLayout()
            Me.tlpAccountInfo.ResumeLayout(False)
            Me.tlpAccountInfo.PerformLayout()
            Me.tlpMortgagedProperty.ResumeLayout(False)
            Me.tlpMortgagedProperty.PerformLayout()
            CType(Me.pbMortgagedProperty, System.ComponentModel.ISupportInitialize).EndInit()
            Me.tabAttacedFiles.ResumeLayout(False)
            Me.pnlPreview.ResumeLayout(False)
            CType(Me.pbAttachedFile, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pnlFileList.ResumeLayout(False)
            Me.pnlControls.ResumeLayout(False)
            Me.pnlControls.PerformLayout()
            Me.tlpMain.ResumeLayout(False)
            Me.tlpMain.PerformLayout()
            Me.tlpButtons.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
