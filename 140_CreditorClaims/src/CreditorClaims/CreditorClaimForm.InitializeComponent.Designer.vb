Namespace CreditorClaims
Partial Class CreditorClaimForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    '**NOTE: The following procedure is required by the Windows Form Designer
    '**Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me._components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreditorClaimForm))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tbpGeneral = New System.Windows.Forms.TabPage
        Me.linkEfrsbReceivingClaim = New System.Windows.Forms.LinkLabel
        Me.lnkInstruction = New System.Windows.Forms.LinkLabel
        Me.linkExclusionOfRequirement = New System.Windows.Forms.LinkLabel
        Me.linkMakingChanges = New System.Windows.Forms.LinkLabel
        Me.gbReview = New System.Windows.Forms.GroupBox
        Me.lblPromt = New System.Windows.Forms.Label
        Me.lnkReview = New System.Windows.Forms.LinkLabel
        Me.panTop = New System.Windows.Forms.Panel
        Me.pbClaimDateHelp = New System.Windows.Forms.PictureBox
        Me.mtbReceiptDate = New System.Windows.Forms.MaskedTextBox
        Me.mtbClaimDate = New System.Windows.Forms.MaskedTextBox
        Me.btnExtractFromEGRUL = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblReceiptDate = New System.Windows.Forms.Label
        Me.dtpReceiptDate = New OBVEVO.Common.DatePicker
        Me.gbClaimReason = New System.Windows.Forms.GroupBox
        Me.mtbClaimDocumentDate = New System.Windows.Forms.MaskedTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbClaimDocumentType = New System.Windows.Forms.ComboBox
        Me.lblClaimDocumentType = New System.Windows.Forms.Label
        Me.lblClaimDocumentNumber = New System.Windows.Forms.Label
        Me.lblClaimDocumentDate = New System.Windows.Forms.Label
        Me.txtClaimDocumentNumber = New System.Windows.Forms.TextBox
        Me.dtpClaimDocumentDate = New OBVEVO.Common.DatePicker
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblClaimSumKop = New System.Windows.Forms.Label
        Me.txtClaimSumKop = New System.Windows.Forms.TextBox
        Me.lblClaimProcedure = New System.Windows.Forms.Label
        Me.pawnCommitmentElementHost = New System.Windows.Forms.Integration.ElementHost
        Me._commitmentControl = New OBVEVO.UIBase.UI.UCCommitment
        Me.linkEditContact = New System.Windows.Forms.LinkLabel
        Me.txtPercRate = New System.Windows.Forms.TextBox
        Me.txtPercPeriod = New System.Windows.Forms.TextBox
        Me.lblCommitment = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.pvCreditor = New OBVEVO.Common.PointValidate
        Me.cmbCreditorPercent = New System.Windows.Forms.ComboBox
        Me.linkCreditor = New OBVEVO.UIBase.UCObjectPicker
        Me.lblCreditor = New System.Windows.Forms.Label
        Me.txtCreditor_no = New System.Windows.Forms.TextBox
        Me.txtNumberLineNext = New System.Windows.Forms.TextBox
        Me.lblNumberLineNext = New System.Windows.Forms.Label
        Me.txtClaimNo = New System.Windows.Forms.TextBox
        Me.lblClaimNo = New System.Windows.Forms.Label
        Me.txtNumberLine = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblClaimDate = New System.Windows.Forms.Label
        Me.DatePicker2 = New OBVEVO.Common.DatePicker
        Me.lblClaimSumTitle = New System.Windows.Forms.Label
        Me.txtClaimSumRub = New OBVEVO.Common.CurrencyTextBox
        Me.lblClaimSumRub = New System.Windows.Forms.Label
        Me.lblPercRate = New System.Windows.Forms.Label
        Me.lblDay = New System.Windows.Forms.Label
        Me.lblPercPeriod = New System.Windows.Forms.Label
        Me.btnPercCalculate = New System.Windows.Forms.Button
        Me.grpInclude = New System.Windows.Forms.GroupBox
        Me.linkEfrsbInclusionClaim = New System.Windows.Forms.LinkLabel
        Me.cbIsDenied = New System.Windows.Forms.CheckBox
        Me.mtbDateIn = New System.Windows.Forms.MaskedTextBox
        Me.mtbDateIncludeReason = New System.Windows.Forms.MaskedTextBox
        Me.chbClaimIsNotVote = New System.Windows.Forms.CheckBox
        Me.cbReason = New System.Windows.Forms.ComboBox
        Me.linkOpenReasonDoc = New System.Windows.Forms.LinkLabel
        Me.lblDateIncludeReason = New System.Windows.Forms.Label
        Me.cbInclude = New System.Windows.Forms.CheckBox
        Me.lblDateIn = New System.Windows.Forms.Label
        Me.dtpDateIn = New OBVEVO.Common.DatePicker
        Me.lblIncludeReason = New System.Windows.Forms.Label
        Me.dateIncludeReason = New OBVEVO.Common.DatePicker
        Me.tbpCreditor = New System.Windows.Forms.TabPage
        Me.UcCreditor1 = New ManagerProcedureForms.CreditorBrowserControl
        Me.tbpHistory = New System.Windows.Forms.TabPage
        Me.dgvHist = New System.Windows.Forms.DataGridView
        Me.numberLineCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dateInCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.paidDateCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.paidSumCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.restSumCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.accTransactionLinkCol = New System.Windows.Forms.DataGridViewLinkColumn
        Me.noteCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblRestSum = New System.Windows.Forms.Label
        Me.lblPaidSum = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblClaimSum = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.pnlHistInfoRestart = New System.Windows.Forms.Panel
        Me.Label11 = New System.Windows.Forms.Label
        Me.ctlToolBar = New System.Windows.Forms.ToolBar
        Me.btnAdd = New System.Windows.Forms.ToolBarButton
        Me.btnChange = New System.Windows.Forms.ToolBarButton
        Me.btnDel = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.btnSort = New System.Windows.Forms.ToolBarButton
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me._components)
        Me.tbpPawn = New System.Windows.Forms.TabPage
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.lblInfoAboutClaimPawn = New System.Windows.Forms.Label
        Me.lblInfoAboutItemInfo = New System.Windows.Forms.Label
        Me.dataGridInfoAboutCollateralObject = New SingleClickDataGrid
        Me.pnlPawnInfoRestart = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.ctlPawnGrid = New SingleClickDataGrid
        Me.ctlPawnToolBar = New System.Windows.Forms.ToolBar
        Me.btnAddPawn = New System.Windows.Forms.ToolBarButton
        Me.btnPawnProperties = New System.Windows.Forms.ToolBarButton
        Me.btnDelPawn = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.btnRefreshPawn = New System.Windows.Forms.ToolBarButton
        Me.btnSortPawn = New System.Windows.Forms.ToolBarButton
        Me.mnuSortPawnPopup = New System.Windows.Forms.ContextMenu
        Me.tbpCoOwners = New System.Windows.Forms.TabPage
        Me.ctlCoOwnersToolbar = New System.Windows.Forms.ToolBar
        Me.btnAddCoOwner = New System.Windows.Forms.ToolBarButton
        Me.btnDelCoOwner = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.lblCoOwnersHeading = New System.Windows.Forms.Label
        Me.lblMainCreditorName = New System.Windows.Forms.Label
        Me.lstCoOwners = New System.Windows.Forms.ListBox
        Me.tbpComment = New System.Windows.Forms.TabPage
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.mnuSortInfoPopup = New System.Windows.Forms.ContextMenu
        Me.panMain = New System.Windows.Forms.Panel
        Me.btnPenaltiesForm = New System.Windows.Forms.Button
        Me.btnAddCurrentCreditorClaim = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipForChbClaimIsNotVote = New System.Windows.Forms.ToolTip(Me._components)
        Me.Номер = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Наименование = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Группа = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Стоимость = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Описание = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.tabMain.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.gbReview.SuspendLayout()
        Me.panTop.SuspendLayout()
        CType(Me.pbClaimDateHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbClaimReason.SuspendLayout()
        Me.grpInclude.SuspendLayout()
        Me.tbpCreditor.SuspendLayout()
        Me.tbpHistory.SuspendLayout()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlHistInfoRestart.SuspendLayout()
        Me.tbpPawn.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataGridInfoAboutCollateralObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPawnInfoRestart.SuspendLayout()
        CType(Me.ctlPawnGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpCoOwners.SuspendLayout()
        Me.tbpComment.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpGeneral)
        Me.tabMain.Controls.Add(Me.tbpCreditor)
        Me.tabMain.Controls.Add(Me.tbpHistory)
        Me.tabMain.Controls.Add(Me.tbpPawn)
        Me.tabMain.Controls.Add(Me.tbpCoOwners)
        Me.tabMain.Controls.Add(Me.tbpComment)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(649, 532)
        Me.tabMain.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.linkEfrsbReceivingClaim)
        Me.tbpGeneral.Controls.Add(Me.lnkInstruction)
        Me.tbpGeneral.Controls.Add(Me.linkExclusionOfRequirement)
        Me.tbpGeneral.Controls.Add(Me.linkMakingChanges)
        Me.tbpGeneral.Controls.Add(Me.gbReview)
        Me.tbpGeneral.Controls.Add(Me.panTop)
        Me.tbpGeneral.Controls.Add(Me.grpInclude)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(641, 504)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = " Общее "
        '
        'linkEfrsbReceivingClaim
        '
        Me.linkEfrsbReceivingClaim.AutoSize = True
        Me.linkEfrsbReceivingClaim.LinkArea = New System.Windows.Forms.LinkArea(0, 500)
        Me.linkEfrsbReceivingClaim.Location = New System.Drawing.Point(11, 240)
        Me.linkEfrsbReceivingClaim.Margin = New System.Windows.Forms.Padding(2)
        Me.linkEfrsbReceivingClaim.Name = "linkEfrsbReceivingClaim"
        Me.linkEfrsbReceivingClaim.Size = New System.Drawing.Size(206, 18)
        Me.linkEfrsbReceivingClaim.TabIndex = 301
        Me.linkEfrsbReceivingClaim.TabStop = True
        Me.linkEfrsbReceivingClaim.Text = "Уведомление о получении требования"
        Me.linkEfrsbReceivingClaim.UseCompatibleTextRendering = True
        '
        'lnkInstruction
        '
        Me.lnkInstruction.AutoSize = True
        Me.lnkInstruction.Location = New System.Drawing.Point(562, 485)
        Me.lnkInstruction.Name = "lnkInstruction"
        Me.lnkInstruction.Size = New System.Drawing.Size(67, 13)
        Me.lnkInstruction.TabIndex = 306
        Me.lnkInstruction.TabStop = True
        Me.lnkInstruction.Text = "Инструкция"
        Me.lnkInstruction.Visible = False
        '
        'linkExclusionOfRequirement
        '
        Me.linkExclusionOfRequirement.Location = New System.Drawing.Point(13, 468)
        Me.linkExclusionOfRequirement.Name = "linkExclusionOfRequirement"
        Me.linkExclusionOfRequirement.Size = New System.Drawing.Size(615, 13)
        Me.linkExclusionOfRequirement.TabIndex = 305
        Me.linkExclusionOfRequirement.TabStop = True
        Me.linkExclusionOfRequirement.Text = "Кликните, чтобы исключить тербование из реестра кредиторов"
        '
        'linkMakingChanges
        '
        Me.linkMakingChanges.Location = New System.Drawing.Point(13, 448)
        Me.linkMakingChanges.Name = "linkMakingChanges"
        Me.linkMakingChanges.Size = New System.Drawing.Size(615, 13)
        Me.linkMakingChanges.TabIndex = 304
        Me.linkMakingChanges.TabStop = True
        Me.linkMakingChanges.Text = "Кликните, чтобы сохранить запись об изменении"
        '
        'gbReview
        '
        Me.gbReview.Controls.Add(Me.lblPromt)
        Me.gbReview.Controls.Add(Me.lnkReview)
        Me.gbReview.Location = New System.Drawing.Point(5, 260)
        Me.gbReview.Name = "gbReview"
        Me.gbReview.Size = New System.Drawing.Size(628, 41)
        Me.gbReview.TabIndex = 303
        Me.gbReview.TabStop = False
        Me.gbReview.Text = "Отзыв/Возражение"
        '
        'lblPromt
        '
        Me.lblPromt.AutoSize = True
        Me.lblPromt.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblPromt.Location = New System.Drawing.Point(113, 0)
        Me.lblPromt.Name = "lblPromt"
        Me.lblPromt.Size = New System.Drawing.Size(443, 13)
        Me.lblPromt.TabIndex = 10
        Me.lblPromt.Text = "(данные носят информативный характер и не попадают в печатную форму реестра)"
        '
        'lnkReview
        '
        Me.lnkReview.AutoSize = True
        Me.lnkReview.Location = New System.Drawing.Point(6, 17)
        Me.lnkReview.Name = "lnkReview"
        Me.lnkReview.Size = New System.Drawing.Size(440, 13)
        Me.lnkReview.TabIndex = 0
        Me.lnkReview.TabStop = True
        Me.lnkReview.Text = "Кликните, чтобы указать отметку об отзыве/возражении на требование кредитора"
        '
        'panTop
        '
        Me.panTop.Controls.Add(Me.pbClaimDateHelp)
        Me.panTop.Controls.Add(Me.mtbReceiptDate)
        Me.panTop.Controls.Add(Me.mtbClaimDate)
        Me.panTop.Controls.Add(Me.btnExtractFromEGRUL)
        Me.panTop.Controls.Add(Me.Label3)
        Me.panTop.Controls.Add(Me.lblReceiptDate)
        Me.panTop.Controls.Add(Me.dtpReceiptDate)
        Me.panTop.Controls.Add(Me.gbClaimReason)
        Me.panTop.Controls.Add(Me.Label1)
        Me.panTop.Controls.Add(Me.lblClaimSumKop)
        Me.panTop.Controls.Add(Me.txtClaimSumKop)
        Me.panTop.Controls.Add(Me.lblClaimProcedure)
        Me.panTop.Controls.Add(Me.pawnCommitmentElementHost)
        Me.panTop.Controls.Add(Me.linkEditContact)
        Me.panTop.Controls.Add(Me.txtPercRate)
        Me.panTop.Controls.Add(Me.txtPercPeriod)
        Me.panTop.Controls.Add(Me.lblCommitment)
        Me.panTop.Controls.Add(Me.Label8)
        Me.panTop.Controls.Add(Me.pvCreditor)
        Me.panTop.Controls.Add(Me.cmbCreditorPercent)
        Me.panTop.Controls.Add(Me.linkCreditor)
        Me.panTop.Controls.Add(Me.lblCreditor)
        Me.panTop.Controls.Add(Me.txtCreditor_no)
        Me.panTop.Controls.Add(Me.txtNumberLineNext)
        Me.panTop.Controls.Add(Me.lblNumberLineNext)
        Me.panTop.Controls.Add(Me.txtClaimNo)
        Me.panTop.Controls.Add(Me.lblClaimNo)
        Me.panTop.Controls.Add(Me.txtNumberLine)
        Me.panTop.Controls.Add(Me.Label9)
        Me.panTop.Controls.Add(Me.lblClaimDate)
        Me.panTop.Controls.Add(Me.DatePicker2)
        Me.panTop.Controls.Add(Me.lblClaimSumTitle)
        Me.panTop.Controls.Add(Me.txtClaimSumRub)
        Me.panTop.Controls.Add(Me.lblClaimSumRub)
        Me.panTop.Controls.Add(Me.lblPercRate)
        Me.panTop.Controls.Add(Me.lblDay)
        Me.panTop.Controls.Add(Me.lblPercPeriod)
        Me.panTop.Controls.Add(Me.btnPercCalculate)
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(633, 236)
        Me.panTop.TabIndex = 1
        '
        'pbClaimDateHelp
        '
        Me.pbClaimDateHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbClaimDateHelp.Location = New System.Drawing.Point(265, 81)
        Me.pbClaimDateHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.pbClaimDateHelp.Name = "pbClaimDateHelp"
        Me.pbClaimDateHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbClaimDateHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbClaimDateHelp.TabIndex = 40
        Me.pbClaimDateHelp.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbClaimDateHelp, "Дата возникновения требования не связана с датой вынесения" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "судебного акта о включении требования в реестр требований " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "кредиторов, укажите дату, исх" & _
                "одя из первичных документов.")
        '
        'mtbReceiptDate
        '
        Me.mtbReceiptDate.Location = New System.Drawing.Point(514, 80)
        Me.mtbReceiptDate.Mask = "00/00/0000"
        Me.mtbReceiptDate.Name = "mtbReceiptDate"
        Me.mtbReceiptDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbReceiptDate.TabIndex = 10
        Me.mtbReceiptDate.ValidatingType = GetType(Date)
        '
        'mtbClaimDate
        '
        Me.mtbClaimDate.Location = New System.Drawing.Point(144, 80)
        Me.mtbClaimDate.Mask = "00/00/0000"
        Me.mtbClaimDate.Name = "mtbClaimDate"
        Me.mtbClaimDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbClaimDate.TabIndex = 8
        Me.mtbClaimDate.ValidatingType = GetType(Date)
        '
        'btnExtractFromEGRUL
        '
        Me.btnExtractFromEGRUL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExtractFromEGRUL.Location = New System.Drawing.Point(471, 54)
        Me.btnExtractFromEGRUL.Name = "btnExtractFromEGRUL"
        Me.btnExtractFromEGRUL.Size = New System.Drawing.Size(152, 23)
        Me.btnExtractFromEGRUL.TabIndex = 39
        Me.btnExtractFromEGRUL.Text = "Cправка по предприятию"
        Me.btnExtractFromEGRUL.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label3.Location = New System.Drawing.Point(320, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(310, 13)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "(допускается в поле руб. вписывать сумму через запятую)"
        '
        'lblReceiptDate
        '
        Me.lblReceiptDate.AutoSize = True
        Me.lblReceiptDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblReceiptDate.Location = New System.Drawing.Point(353, 83)
        Me.lblReceiptDate.Name = "lblReceiptDate"
        Me.lblReceiptDate.Size = New System.Drawing.Size(157, 13)
        Me.lblReceiptDate.TabIndex = 38
        Me.lblReceiptDate.Text = "Дата получения требования:"
        '
        'dtpReceiptDate
        '
        Me.dtpReceiptDate.AutoSize = True
        Me.dtpReceiptDate.DateFormat = OBVEVO.Common.Util.DateFormat.Format1
        Me.dtpReceiptDate.Location = New System.Drawing.Point(610, 81)
        Me.dtpReceiptDate.Name = "dtpReceiptDate"
        Me.dtpReceiptDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpReceiptDate.TabIndex = 11
        '
        'gbClaimReason
        '
        Me.gbClaimReason.Controls.Add(Me.mtbClaimDocumentDate)
        Me.gbClaimReason.Controls.Add(Me.Label2)
        Me.gbClaimReason.Controls.Add(Me.cmbClaimDocumentType)
        Me.gbClaimReason.Controls.Add(Me.lblClaimDocumentType)
        Me.gbClaimReason.Controls.Add(Me.lblClaimDocumentNumber)
        Me.gbClaimReason.Controls.Add(Me.lblClaimDocumentDate)
        Me.gbClaimReason.Controls.Add(Me.txtClaimDocumentNumber)
        Me.gbClaimReason.Controls.Add(Me.dtpClaimDocumentDate)
        Me.gbClaimReason.Location = New System.Drawing.Point(5, 159)
        Me.gbClaimReason.Name = "gbClaimReason"
        Me.gbClaimReason.Size = New System.Drawing.Size(628, 73)
        Me.gbClaimReason.TabIndex = 20
        Me.gbClaimReason.TabStop = False
        Me.gbClaimReason.Text = "Основание возникновения"
        '
        'mtbClaimDocumentDate
        '
        Me.mtbClaimDocumentDate.Location = New System.Drawing.Point(512, 44)
        Me.mtbClaimDocumentDate.Mask = "00/00/0000"
        Me.mtbClaimDocumentDate.Name = "mtbClaimDocumentDate"
        Me.mtbClaimDocumentDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbClaimDocumentDate.TabIndex = 3
        Me.mtbClaimDocumentDate.ValidatingType = GetType(Date)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.Location = New System.Drawing.Point(147, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(386, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "(допускается в поле Вид документа вписывать договоры через запятую)"
        '
        'cmbClaimDocumentType
        '
        Me.cmbClaimDocumentType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbClaimDocumentType.FormattingEnabled = True
        Me.cmbClaimDocumentType.Location = New System.Drawing.Point(142, 20)
        Me.cmbClaimDocumentType.Name = "cmbClaimDocumentType"
        Me.cmbClaimDocumentType.Size = New System.Drawing.Size(482, 22)
        Me.cmbClaimDocumentType.TabIndex = 1
        '
        'lblClaimDocumentType
        '
        Me.lblClaimDocumentType.AutoSize = True
        Me.lblClaimDocumentType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDocumentType.Location = New System.Drawing.Point(6, 23)
        Me.lblClaimDocumentType.Name = "lblClaimDocumentType"
        Me.lblClaimDocumentType.Size = New System.Drawing.Size(88, 13)
        Me.lblClaimDocumentType.TabIndex = 27
        Me.lblClaimDocumentType.Text = "Вид документа:"
        '
        'lblClaimDocumentNumber
        '
        Me.lblClaimDocumentNumber.AutoSize = True
        Me.lblClaimDocumentNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDocumentNumber.Location = New System.Drawing.Point(6, 47)
        Me.lblClaimDocumentNumber.Name = "lblClaimDocumentNumber"
        Me.lblClaimDocumentNumber.Size = New System.Drawing.Size(100, 13)
        Me.lblClaimDocumentNumber.TabIndex = 37
        Me.lblClaimDocumentNumber.Text = "Номер документа:"
        '
        'lblClaimDocumentDate
        '
        Me.lblClaimDocumentDate.AutoSize = True
        Me.lblClaimDocumentDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDocumentDate.Location = New System.Drawing.Point(411, 47)
        Me.lblClaimDocumentDate.Name = "lblClaimDocumentDate"
        Me.lblClaimDocumentDate.Size = New System.Drawing.Size(95, 13)
        Me.lblClaimDocumentDate.TabIndex = 36
        Me.lblClaimDocumentDate.Text = "Дата документа:"
        '
        'txtClaimDocumentNumber
        '
        Me.txtClaimDocumentNumber.Location = New System.Drawing.Point(142, 44)
        Me.txtClaimDocumentNumber.Name = "txtClaimDocumentNumber"
        Me.txtClaimDocumentNumber.Size = New System.Drawing.Size(263, 21)
        Me.txtClaimDocumentNumber.TabIndex = 2
        '
        'dtpClaimDocumentDate
        '
        Me.dtpClaimDocumentDate.AutoSize = True
        Me.dtpClaimDocumentDate.DateFormat = OBVEVO.Common.Util.DateFormat.Format1
        Me.dtpClaimDocumentDate.Location = New System.Drawing.Point(609, 45)
        Me.dtpClaimDocumentDate.Name = "dtpClaimDocumentDate"
        Me.dtpClaimDocumentDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpClaimDocumentDate.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Location = New System.Drawing.Point(632, 110)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 35
        Me.Label1.Visible = False
        '
        'lblClaimSumKop
        '
        Me.lblClaimSumKop.AutoSize = True
        Me.lblClaimSumKop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumKop.Location = New System.Drawing.Point(294, 107)
        Me.lblClaimSumKop.Name = "lblClaimSumKop"
        Me.lblClaimSumKop.Size = New System.Drawing.Size(29, 13)
        Me.lblClaimSumKop.TabIndex = 31
        Me.lblClaimSumKop.Text = "коп."
        '
        'txtClaimSumKop
        '
        Me.txtClaimSumKop.Location = New System.Drawing.Point(270, 104)
        Me.txtClaimSumKop.MaxLength = 2
        Me.txtClaimSumKop.Name = "txtClaimSumKop"
        Me.txtClaimSumKop.Size = New System.Drawing.Size(19, 21)
        Me.txtClaimSumKop.TabIndex = 13
        Me.txtClaimSumKop.Text = "00"
        Me.txtClaimSumKop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblClaimProcedure
        '
        Me.lblClaimProcedure.AutoSize = True
        Me.lblClaimProcedure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimProcedure.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblClaimProcedure.Location = New System.Drawing.Point(262, 159)
        Me.lblClaimProcedure.Name = "lblClaimProcedure"
        Me.lblClaimProcedure.Size = New System.Drawing.Size(0, 13)
        Me.lblClaimProcedure.TabIndex = 29
        Me.lblClaimProcedure.Visible = False
        '
        'pawnCommitmentElementHost
        '
        Me.pawnCommitmentElementHost.Location = New System.Drawing.Point(144, 128)
        Me.pawnCommitmentElementHost.Name = "pawnCommitmentElementHost"
        Me.pawnCommitmentElementHost.Size = New System.Drawing.Size(484, 21)
        Me.pawnCommitmentElementHost.TabIndex = 14
        Me.pawnCommitmentElementHost.Child = Me._commitmentControl
        '
        'linkEditContact
        '
        Me.linkEditContact.AutoSize = True
        Me.linkEditContact.Location = New System.Drawing.Point(470, 32)
        Me.linkEditContact.Name = "linkEditContact"
        Me.linkEditContact.Size = New System.Drawing.Size(98, 13)
        Me.linkEditContact.TabIndex = 3
        Me.linkEditContact.TabStop = True
        Me.linkEditContact.Text = "Редактировать..."
        '
        'txtPercRate
        '
        Me.txtPercRate.Location = New System.Drawing.Point(144, 128)
        Me.txtPercRate.MaxLength = 8
        Me.txtPercRate.Name = "txtPercRate"
        Me.txtPercRate.Size = New System.Drawing.Size(92, 21)
        Me.txtPercRate.TabIndex = 14
        Me.txtPercRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPercPeriod
        '
        Me.txtPercPeriod.Location = New System.Drawing.Point(423, 128)
        Me.txtPercPeriod.MaxLength = 30
        Me.txtPercPeriod.Name = "txtPercPeriod"
        Me.txtPercPeriod.Size = New System.Drawing.Size(56, 21)
        Me.txtPercPeriod.TabIndex = 15
        Me.txtPercPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCommitment
        '
        Me.lblCommitment.AutoSize = True
        Me.lblCommitment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCommitment.Location = New System.Drawing.Point(8, 131)
        Me.lblCommitment.Name = "lblCommitment"
        Me.lblCommitment.Size = New System.Drawing.Size(109, 13)
        Me.lblCommitment.TabIndex = 25
        Me.lblCommitment.Text = "Вид обязательства:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label8.Location = New System.Drawing.Point(540, 11)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "№:"
        '
        'pvCreditor
        '
        Me.pvCreditor.Location = New System.Drawing.Point(129, 11)
        Me.pvCreditor.Name = "pvCreditor"
        Me.pvCreditor.Size = New System.Drawing.Size(11, 14)
        Me.pvCreditor.TabIndex = 1
        Me.pvCreditor.TabStop = False
        Me.pvCreditor.Visible = False
        '
        'cmbCreditorPercent
        '
        Me.cmbCreditorPercent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCreditorPercent.Location = New System.Drawing.Point(144, 8)
        Me.cmbCreditorPercent.Name = "cmbCreditorPercent"
        Me.cmbCreditorPercent.Size = New System.Drawing.Size(383, 21)
        Me.cmbCreditorPercent.TabIndex = 2
        Me.cmbCreditorPercent.Visible = False
        '
        'linkCreditor
        '
        Me.linkCreditor.BackColor = System.Drawing.Color.Transparent
        Me.linkCreditor.Location = New System.Drawing.Point(144, 8)
        Me.linkCreditor.Margin = New System.Windows.Forms.Padding(2)
        Me.linkCreditor.Name = "linkCreditor"
        Me.linkCreditor.Size = New System.Drawing.Size(383, 21)
        Me.linkCreditor.TabIndex = 2
        '
        'lblCreditor
        '
        Me.lblCreditor.AutoSize = True
        Me.lblCreditor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCreditor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCreditor.Location = New System.Drawing.Point(8, 11)
        Me.lblCreditor.Name = "lblCreditor"
        Me.lblCreditor.Size = New System.Drawing.Size(67, 13)
        Me.lblCreditor.TabIndex = 0
        Me.lblCreditor.Text = "Кредитор:"
        '
        'txtCreditor_no
        '
        Me.txtCreditor_no.Location = New System.Drawing.Point(569, 8)
        Me.txtCreditor_no.MaxLength = 8
        Me.txtCreditor_no.Name = "txtCreditor_no"
        Me.txtCreditor_no.ReadOnly = True
        Me.txtCreditor_no.Size = New System.Drawing.Size(58, 21)
        Me.txtCreditor_no.TabIndex = 4
        '
        'txtNumberLineNext
        '
        Me.txtNumberLineNext.Location = New System.Drawing.Point(527, 56)
        Me.txtNumberLineNext.MaxLength = 8
        Me.txtNumberLineNext.Name = "txtNumberLineNext"
        Me.txtNumberLineNext.Size = New System.Drawing.Size(100, 21)
        Me.txtNumberLineNext.TabIndex = 10
        '
        'lblNumberLineNext
        '
        Me.lblNumberLineNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNumberLineNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumberLineNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumberLineNext.Location = New System.Drawing.Point(315, 59)
        Me.lblNumberLineNext.Name = "lblNumberLineNext"
        Me.lblNumberLineNext.Size = New System.Drawing.Size(208, 13)
        Me.lblNumberLineNext.TabIndex = 9
        Me.lblNumberLineNext.Text = "№ п/п (номер измененной записи):"
        '
        'txtClaimNo
        '
        Me.txtClaimNo.Location = New System.Drawing.Point(144, 32)
        Me.txtClaimNo.MaxLength = 8
        Me.txtClaimNo.Name = "txtClaimNo"
        Me.txtClaimNo.Size = New System.Drawing.Size(92, 21)
        Me.txtClaimNo.TabIndex = 6
        '
        'lblClaimNo
        '
        Me.lblClaimNo.AutoSize = True
        Me.lblClaimNo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimNo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblClaimNo.Location = New System.Drawing.Point(8, 35)
        Me.lblClaimNo.Name = "lblClaimNo"
        Me.lblClaimNo.Size = New System.Drawing.Size(96, 13)
        Me.lblClaimNo.TabIndex = 5
        Me.lblClaimNo.Text = "№ требования:"
        '
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(144, 56)
        Me.txtNumberLine.MaxLength = 8
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.Size = New System.Drawing.Size(92, 21)
        Me.txtNumberLine.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 59)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(137, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "№ п/п (номер записи):"
        '
        'lblClaimDate
        '
        Me.lblClaimDate.AutoSize = True
        Me.lblClaimDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDate.Location = New System.Drawing.Point(8, 83)
        Me.lblClaimDate.Name = "lblClaimDate"
        Me.lblClaimDate.Size = New System.Drawing.Size(117, 13)
        Me.lblClaimDate.TabIndex = 11
        Me.lblClaimDate.Text = "Дата возникновения:"
        '
        'DatePicker2
        '
        Me.DatePicker2.AutoSize = True
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.Format1
        Me.DatePicker2.Location = New System.Drawing.Point(240, 81)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 9
        '
        'lblClaimSumTitle
        '
        Me.lblClaimSumTitle.AutoSize = True
        Me.lblClaimSumTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumTitle.Location = New System.Drawing.Point(8, 107)
        Me.lblClaimSumTitle.Name = "lblClaimSumTitle"
        Me.lblClaimSumTitle.Size = New System.Drawing.Size(109, 13)
        Me.lblClaimSumTitle.TabIndex = 14
        Me.lblClaimSumTitle.Text = "Размер требования:"
        '
        'txtClaimSumRub
        '
        Me.txtClaimSumRub.Location = New System.Drawing.Point(144, 104)
        Me.txtClaimSumRub.MaxLength = 18
        Me.txtClaimSumRub.Name = "txtClaimSumRub"
        Me.txtClaimSumRub.Size = New System.Drawing.Size(92, 21)
        Me.txtClaimSumRub.TabIndex = 12
        Me.txtClaimSumRub.Text = "0"
        Me.txtClaimSumRub.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblClaimSumRub
        '
        Me.lblClaimSumRub.AutoSize = True
        Me.lblClaimSumRub.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumRub.Location = New System.Drawing.Point(240, 107)
        Me.lblClaimSumRub.Name = "lblClaimSumRub"
        Me.lblClaimSumRub.Size = New System.Drawing.Size(29, 13)
        Me.lblClaimSumRub.TabIndex = 16
        Me.lblClaimSumRub.Text = "руб."
        '
        'lblPercRate
        '
        Me.lblPercRate.AutoSize = True
        Me.lblPercRate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPercRate.Location = New System.Drawing.Point(8, 131)
        Me.lblPercRate.Name = "lblPercRate"
        Me.lblPercRate.Size = New System.Drawing.Size(110, 13)
        Me.lblPercRate.TabIndex = 17
        Me.lblPercRate.Text = "Процентная ставка:"
        '
        'lblDay
        '
        Me.lblDay.AutoSize = True
        Me.lblDay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDay.Location = New System.Drawing.Point(482, 131)
        Me.lblDay.Name = "lblDay"
        Me.lblDay.Size = New System.Drawing.Size(24, 13)
        Me.lblDay.TabIndex = 21
        Me.lblDay.Text = "дн."
        '
        'lblPercPeriod
        '
        Me.lblPercPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercPeriod.AutoSize = True
        Me.lblPercPeriod.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPercPeriod.Location = New System.Drawing.Point(251, 131)
        Me.lblPercPeriod.Name = "lblPercPeriod"
        Me.lblPercPeriod.Size = New System.Drawing.Size(168, 13)
        Me.lblPercPeriod.TabIndex = 19
        Me.lblPercPeriod.Text = "Период начисления процентов:"
        '
        'btnPercCalculate
        '
        Me.btnPercCalculate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPercCalculate.Location = New System.Drawing.Point(506, 126)
        Me.btnPercCalculate.Name = "btnPercCalculate"
        Me.btnPercCalculate.Size = New System.Drawing.Size(122, 24)
        Me.btnPercCalculate.TabIndex = 16
        Me.btnPercCalculate.Text = "Начислить проценты"
        '
        'grpInclude
        '
        Me.grpInclude.Controls.Add(Me.linkEfrsbInclusionClaim)
        Me.grpInclude.Controls.Add(Me.cbIsDenied)
        Me.grpInclude.Controls.Add(Me.mtbDateIn)
        Me.grpInclude.Controls.Add(Me.mtbDateIncludeReason)
        Me.grpInclude.Controls.Add(Me.chbClaimIsNotVote)
        Me.grpInclude.Controls.Add(Me.cbReason)
        Me.grpInclude.Controls.Add(Me.linkOpenReasonDoc)
        Me.grpInclude.Controls.Add(Me.lblDateIncludeReason)
        Me.grpInclude.Controls.Add(Me.cbInclude)
        Me.grpInclude.Controls.Add(Me.lblDateIn)
        Me.grpInclude.Controls.Add(Me.dtpDateIn)
        Me.grpInclude.Controls.Add(Me.lblIncludeReason)
        Me.grpInclude.Controls.Add(Me.dateIncludeReason)
        Me.grpInclude.Location = New System.Drawing.Point(5, 307)
        Me.grpInclude.Name = "grpInclude"
        Me.grpInclude.Size = New System.Drawing.Size(628, 135)
        Me.grpInclude.TabIndex = 100
        Me.grpInclude.TabStop = False
        Me.grpInclude.Text = "Включение в реестр"
        '
        'linkEfrsbInclusionClaim
        '
        Me.linkEfrsbInclusionClaim.AutoSize = True
        Me.linkEfrsbInclusionClaim.Enabled = False
        Me.linkEfrsbInclusionClaim.LinkArea = New System.Windows.Forms.LinkArea(0, 500)
        Me.linkEfrsbInclusionClaim.Location = New System.Drawing.Point(7, 111)
        Me.linkEfrsbInclusionClaim.Margin = New System.Windows.Forms.Padding(2)
        Me.linkEfrsbInclusionClaim.Name = "linkEfrsbInclusionClaim"
        Me.linkEfrsbInclusionClaim.Size = New System.Drawing.Size(198, 18)
        Me.linkEfrsbInclusionClaim.TabIndex = 303
        Me.linkEfrsbInclusionClaim.TabStop = True
        Me.linkEfrsbInclusionClaim.Text = "Сообщение о включении требования"
        Me.linkEfrsbInclusionClaim.UseCompatibleTextRendering = True
        '
        'cbIsDenied
        '
        Me.cbIsDenied.AutoSize = True
        Me.cbIsDenied.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbIsDenied.Location = New System.Drawing.Point(8, 88)
        Me.cbIsDenied.Name = "cbIsDenied"
        Me.cbIsDenied.Size = New System.Drawing.Size(203, 18)
        Me.cbIsDenied.TabIndex = 11
        Me.cbIsDenied.Text = "Отказано во включении в реестр"
        '
        'mtbDateIn
        '
        Me.mtbDateIn.Location = New System.Drawing.Point(510, 62)
        Me.mtbDateIn.Mask = "00/00/0000"
        Me.mtbDateIn.Name = "mtbDateIn"
        Me.mtbDateIn.Size = New System.Drawing.Size(92, 21)
        Me.mtbDateIn.TabIndex = 5
        Me.mtbDateIn.ValidatingType = GetType(Date)
        '
        'mtbDateIncludeReason
        '
        Me.mtbDateIncludeReason.Location = New System.Drawing.Point(510, 38)
        Me.mtbDateIncludeReason.Mask = "00/00/0000"
        Me.mtbDateIncludeReason.Name = "mtbDateIncludeReason"
        Me.mtbDateIncludeReason.Size = New System.Drawing.Size(92, 21)
        Me.mtbDateIncludeReason.TabIndex = 2
        Me.mtbDateIncludeReason.ValidatingType = GetType(Date)
        '
        'chbClaimIsNotVote
        '
        Me.chbClaimIsNotVote.AutoSize = True
        Me.chbClaimIsNotVote.Location = New System.Drawing.Point(90, 63)
        Me.chbClaimIsNotVote.Name = "chbClaimIsNotVote"
        Me.chbClaimIsNotVote.Size = New System.Drawing.Size(242, 17)
        Me.chbClaimIsNotVote.TabIndex = 10
        Me.chbClaimIsNotVote.Text = "Без права голоса на собрании кредиторов"
        Me.chbClaimIsNotVote.UseVisualStyleBackColor = True
        '
        'cbReason
        '
        Me.cbReason.Location = New System.Drawing.Point(8, 38)
        Me.cbReason.Name = "cbReason"
        Me.cbReason.Size = New System.Drawing.Size(467, 21)
        Me.cbReason.TabIndex = 1
        '
        'linkOpenReasonDoc
        '
        Me.linkOpenReasonDoc.AutoSize = True
        Me.linkOpenReasonDoc.BackColor = System.Drawing.Color.Transparent
        Me.linkOpenReasonDoc.Location = New System.Drawing.Point(68, 21)
        Me.linkOpenReasonDoc.Name = "linkOpenReasonDoc"
        Me.linkOpenReasonDoc.Size = New System.Drawing.Size(59, 13)
        Me.linkOpenReasonDoc.TabIndex = 9
        Me.linkOpenReasonDoc.TabStop = True
        Me.linkOpenReasonDoc.Text = "(открыть)"
        '
        'lblDateIncludeReason
        '
        Me.lblDateIncludeReason.AutoSize = True
        Me.lblDateIncludeReason.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDateIncludeReason.Location = New System.Drawing.Point(484, 41)
        Me.lblDateIncludeReason.Name = "lblDateIncludeReason"
        Me.lblDateIncludeReason.Size = New System.Drawing.Size(19, 13)
        Me.lblDateIncludeReason.TabIndex = 8
        Me.lblDateIncludeReason.Text = "от"
        '
        'cbInclude
        '
        Me.cbInclude.AutoSize = True
        Me.cbInclude.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbInclude.Location = New System.Drawing.Point(8, 63)
        Me.cbInclude.Name = "cbInclude"
        Me.cbInclude.Size = New System.Drawing.Size(83, 18)
        Me.cbInclude.TabIndex = 4
        Me.cbInclude.Text = "Включено"
        '
        'lblDateIn
        '
        Me.lblDateIn.AutoSize = True
        Me.lblDateIn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDateIn.Location = New System.Drawing.Point(406, 65)
        Me.lblDateIn.Name = "lblDateIn"
        Me.lblDateIn.Size = New System.Drawing.Size(97, 13)
        Me.lblDateIn.TabIndex = 1
        Me.lblDateIn.Text = "Дата включения:"
        '
        'dtpDateIn
        '
        Me.dtpDateIn.AutoSize = True
        Me.dtpDateIn.DateFormat = OBVEVO.Common.Util.DateFormat.Format1
        Me.dtpDateIn.Location = New System.Drawing.Point(607, 63)
        Me.dtpDateIn.Name = "dtpDateIn"
        Me.dtpDateIn.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateIn.TabIndex = 6
        '
        'lblIncludeReason
        '
        Me.lblIncludeReason.AutoSize = True
        Me.lblIncludeReason.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblIncludeReason.Location = New System.Drawing.Point(8, 22)
        Me.lblIncludeReason.Name = "lblIncludeReason"
        Me.lblIncludeReason.Size = New System.Drawing.Size(69, 13)
        Me.lblIncludeReason.TabIndex = 4
        Me.lblIncludeReason.Text = "Основание: "
        '
        'dateIncludeReason
        '
        Me.dateIncludeReason.AutoSize = True
        Me.dateIncludeReason.DateFormat = OBVEVO.Common.Util.DateFormat.Format1
        Me.dateIncludeReason.Location = New System.Drawing.Point(607, 39)
        Me.dateIncludeReason.Name = "dateIncludeReason"
        Me.dateIncludeReason.Size = New System.Drawing.Size(16, 16)
        Me.dateIncludeReason.TabIndex = 3
        '
        'tbpCreditor
        '
        Me.tbpCreditor.BackColor = System.Drawing.SystemColors.Control
        Me.tbpCreditor.Controls.Add(Me.UcCreditor1)
        Me.tbpCreditor.Location = New System.Drawing.Point(4, 24)
        Me.tbpCreditor.Name = "tbpCreditor"
        Me.tbpCreditor.Size = New System.Drawing.Size(641, 504)
        Me.tbpCreditor.TabIndex = 3
        Me.tbpCreditor.Text = "Свойства кредитора"
        '
        'UcCreditor1
        '
        Me.UcCreditor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.UcCreditor1.Content = Nothing
        Me.UcCreditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcCreditor1.Location = New System.Drawing.Point(0, 0)
        Me.UcCreditor1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.UcCreditor1.Name = "UcCreditor1"
        Me.UcCreditor1.PathToIndex = Nothing
        Me.UcCreditor1.Size = New System.Drawing.Size(641, 504)
        Me.UcCreditor1.TabIndex = 0
        '
        'tbpHistory
        '
        Me.tbpHistory.Controls.Add(Me.dgvHist)
        Me.tbpHistory.Controls.Add(Me.Panel1)
        Me.tbpHistory.Controls.Add(Me.pnlHistInfoRestart)
        Me.tbpHistory.Controls.Add(Me.ctlToolBar)
        Me.tbpHistory.Location = New System.Drawing.Point(4, 24)
        Me.tbpHistory.Name = "tbpHistory"
        Me.tbpHistory.Size = New System.Drawing.Size(641, 504)
        Me.tbpHistory.TabIndex = 1
        Me.tbpHistory.Text = " Погашение "
        Me.tbpHistory.Visible = False
        '
        'dgvHist
        '
        Me.dgvHist.AllowUserToAddRows = False
        Me.dgvHist.AllowUserToDeleteRows = False
        Me.dgvHist.AllowUserToResizeRows = False
        Me.dgvHist.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvHist.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvHist.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHist.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.numberLineCol, Me.dateInCol, Me.paidDateCol, Me.paidSumCol, Me.restSumCol, Me.accTransactionLinkCol, Me.noteCol})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.DarkRed
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvHist.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvHist.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvHist.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvHist.EnableHeadersVisualStyles = False
        Me.dgvHist.Location = New System.Drawing.Point(0, 30)
        Me.dgvHist.MultiSelect = False
        Me.dgvHist.Name = "dgvHist"
        Me.dgvHist.ReadOnly = True
        Me.dgvHist.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvHist.RowHeadersVisible = False
        Me.dgvHist.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHist.Size = New System.Drawing.Size(641, 432)
        Me.dgvHist.TabIndex = 16
        '
        'numberLineCol
        '
        Me.numberLineCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.numberLineCol.DataPropertyName = "number_line"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.numberLineCol.DefaultCellStyle = DataGridViewCellStyle2
        Me.numberLineCol.FillWeight = 40.0!
        Me.numberLineCol.HeaderText = "№"
        Me.numberLineCol.Name = "numberLineCol"
        Me.numberLineCol.ReadOnly = True
        Me.numberLineCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.numberLineCol.Width = 40
        '
        'dateInCol
        '
        Me.dateInCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.dateInCol.DataPropertyName = "date_in"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.Format = "dd.MM.yyyy"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.dateInCol.DefaultCellStyle = DataGridViewCellStyle4
        Me.dateInCol.FillWeight = 75.0!
        Me.dateInCol.HeaderText = "Дата внесения"
        Me.dateInCol.Name = "dateInCol"
        Me.dateInCol.ReadOnly = True
        Me.dateInCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.dateInCol.Width = 75
        '
        'paidDateCol
        '
        Me.paidDateCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.paidDateCol.DataPropertyName = "date_paid"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "dd.MM.yyyy"
        Me.paidDateCol.DefaultCellStyle = DataGridViewCellStyle5
        Me.paidDateCol.FillWeight = 75.0!
        Me.paidDateCol.HeaderText = "Дата погашения"
        Me.paidDateCol.Name = "paidDateCol"
        Me.paidDateCol.ReadOnly = True
        Me.paidDateCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.paidDateCol.Width = 75
        '
        'paidSumCol
        '
        Me.paidSumCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.paidSumCol.DataPropertyName = "sum_paid"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N2"
        Me.paidSumCol.DefaultCellStyle = DataGridViewCellStyle6
        Me.paidSumCol.FillWeight = 115.0!
        Me.paidSumCol.HeaderText = "Сумма погашения"
        Me.paidSumCol.Name = "paidSumCol"
        Me.paidSumCol.ReadOnly = True
        Me.paidSumCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.paidSumCol.Width = 115
        '
        'restSumCol
        '
        Me.restSumCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.restSumCol.DataPropertyName = "sum_rest"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "N2"
        Me.restSumCol.DefaultCellStyle = DataGridViewCellStyle7
        Me.restSumCol.FillWeight = 125.0!
        Me.restSumCol.HeaderText = "Сумма к погашению"
        Me.restSumCol.Name = "restSumCol"
        Me.restSumCol.ReadOnly = True
        Me.restSumCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.restSumCol.Width = 125
        '
        'accTransactionLinkCol
        '
        Me.accTransactionLinkCol.ActiveLinkColor = System.Drawing.Color.Blue
        Me.accTransactionLinkCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.accTransactionLinkCol.DataPropertyName = "acc_transaction_link"
        Me.accTransactionLinkCol.FillWeight = 215.0!
        Me.accTransactionLinkCol.HeaderText = "Ссылка на расход"
        Me.accTransactionLinkCol.LinkColor = System.Drawing.Color.Blue
        Me.accTransactionLinkCol.Name = "accTransactionLinkCol"
        Me.accTransactionLinkCol.ReadOnly = True
        Me.accTransactionLinkCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.accTransactionLinkCol.TrackVisitedState = False
        Me.accTransactionLinkCol.VisitedLinkColor = System.Drawing.Color.Blue
        Me.accTransactionLinkCol.Width = 215
        '
        'noteCol
        '
        Me.noteCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.noteCol.DataPropertyName = "note"
        Me.noteCol.FillWeight = 160.0!
        Me.noteCol.HeaderText = "Отметка об изменении"
        Me.noteCol.Name = "noteCol"
        Me.noteCol.ReadOnly = True
        Me.noteCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.noteCol.Width = 160
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblRestSum)
        Me.Panel1.Controls.Add(Me.lblPaidSum)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.lblClaimSum)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 462)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(641, 24)
        Me.Panel1.TabIndex = 14
        '
        'lblRestSum
        '
        Me.lblRestSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblRestSum.Location = New System.Drawing.Point(512, 5)
        Me.lblRestSum.Name = "lblRestSum"
        Me.lblRestSum.Size = New System.Drawing.Size(100, 14)
        Me.lblRestSum.TabIndex = 5
        Me.lblRestSum.Text = "0,00"
        '
        'lblPaidSum
        '
        Me.lblPaidSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPaidSum.Location = New System.Drawing.Point(327, 5)
        Me.lblPaidSum.Name = "lblPaidSum"
        Me.lblPaidSum.Size = New System.Drawing.Size(100, 14)
        Me.lblPaidSum.TabIndex = 4
        Me.lblPaidSum.Text = "0,00"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label15.Location = New System.Drawing.Point(448, 5)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 18)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "Остаток:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(251, 5)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(76, 18)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Погашено:"
        '
        'lblClaimSum
        '
        Me.lblClaimSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSum.Location = New System.Drawing.Point(144, 5)
        Me.lblClaimSum.Name = "lblClaimSum"
        Me.lblClaimSum.Size = New System.Drawing.Size(100, 14)
        Me.lblClaimSum.TabIndex = 1
        Me.lblClaimSum.Text = "0,00"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 5)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(132, 18)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Сумма требования:"
        '
        'pnlHistInfoRestart
        '
        Me.pnlHistInfoRestart.Controls.Add(Me.Label11)
        Me.pnlHistInfoRestart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlHistInfoRestart.Location = New System.Drawing.Point(0, 486)
        Me.pnlHistInfoRestart.Name = "pnlHistInfoRestart"
        Me.pnlHistInfoRestart.Size = New System.Drawing.Size(641, 18)
        Me.pnlHistInfoRestart.TabIndex = 13
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Red
        Me.Label11.Location = New System.Drawing.Point(73, 0)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(519, 13)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Данные изменились, для просмотра остатка надо сохранить форму и открыть заново "
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAdd, Me.btnChange, Me.btnDel, Me.ToolBarButton7, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.ImageList = Me.ilsCommands
        Me.ctlToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(641, 30)
        Me.ctlToolBar.TabIndex = 12
        Me.ctlToolBar.Wrappable = False
        '
        'btnAdd
        '
        Me.btnAdd.ImageIndex = 2
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Tag = "AddRecord"
        Me.btnAdd.ToolTipText = "Добавить запись о погашении"
        '
        'btnChange
        '
        Me.btnChange.ImageIndex = 3
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Tag = "ChangeRecord"
        Me.btnChange.ToolTipText = "Редактировать запись о погашении"
        '
        'btnDel
        '
        Me.btnDel.ImageIndex = 4
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Tag = "DelRecord"
        Me.btnDel.ToolTipText = "Удалить запись о погашении"
        '
        'ToolBarButton7
        '
        Me.ToolBarButton7.Name = "ToolBarButton7"
        Me.ToolBarButton7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 0
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Tag = "Refresh"
        Me.btnRefresh.ToolTipText = "Обновить"
        '
        'btnSort
        '
        Me.btnSort.DropDownMenu = Me.mnuSortPopup
        Me.btnSort.ImageIndex = 1
        Me.btnSort.Name = "btnSort"
        Me.btnSort.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.btnSort.Tag = "Sort"
        Me.btnSort.ToolTipText = "Сортировка по"
        '
        'ilsCommands
        '
        Me.ilsCommands.ImageStream = CType(resources.GetObject("ilsCommands.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsCommands.TransparentColor = System.Drawing.Color.Magenta
        Me.ilsCommands.Images.SetKeyName(0, "")
        Me.ilsCommands.Images.SetKeyName(1, "")
        Me.ilsCommands.Images.SetKeyName(2, "")
        Me.ilsCommands.Images.SetKeyName(3, "")
        Me.ilsCommands.Images.SetKeyName(4, "")
        Me.ilsCommands.Images.SetKeyName(5, "")
        '
        'tbpPawn
        '
        Me.tbpPawn.BackColor = System.Drawing.SystemColors.Control
        Me.tbpPawn.Controls.Add(Me.DataGridView1)
        Me.tbpPawn.Controls.Add(Me.lblInfoAboutClaimPawn)
        Me.tbpPawn.Controls.Add(Me.lblInfoAboutItemInfo)
        Me.tbpPawn.Controls.Add(Me.dataGridInfoAboutCollateralObject)
        Me.tbpPawn.Controls.Add(Me.pnlPawnInfoRestart)
        Me.tbpPawn.Controls.Add(Me.ctlPawnGrid)
        Me.tbpPawn.Controls.Add(Me.ctlPawnToolBar)
        Me.tbpPawn.Location = New System.Drawing.Point(4, 24)
        Me.tbpPawn.Name = "tbpPawn"
        Me.tbpPawn.Size = New System.Drawing.Size(641, 504)
        Me.tbpPawn.TabIndex = 2
        Me.tbpPawn.Text = " Залоговые обязательства "
        '
        'DataGridView1
        '
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.ActiveBorder
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.Location = New System.Drawing.Point(0, 261)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(641, 211)
        Me.DataGridView1.TabIndex = 21
        '
        'lblInfoAboutClaimPawn
        '
        Me.lblInfoAboutClaimPawn.AutoSize = True
        Me.lblInfoAboutClaimPawn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfoAboutClaimPawn.Location = New System.Drawing.Point(7, 37)
        Me.lblInfoAboutClaimPawn.Name = "lblInfoAboutClaimPawn"
        Me.lblInfoAboutClaimPawn.Size = New System.Drawing.Size(257, 13)
        Me.lblInfoAboutClaimPawn.TabIndex = 20
        Me.lblInfoAboutClaimPawn.Text = "Информация о залоговых обязательствах"
        '
        'lblInfoAboutItemInfo
        '
        Me.lblInfoAboutItemInfo.AutoSize = True
        Me.lblInfoAboutItemInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfoAboutItemInfo.Location = New System.Drawing.Point(3, 234)
        Me.lblInfoAboutItemInfo.Name = "lblInfoAboutItemInfo"
        Me.lblInfoAboutItemInfo.Size = New System.Drawing.Size(202, 13)
        Me.lblInfoAboutItemInfo.TabIndex = 19
        Me.lblInfoAboutItemInfo.Text = "Информация об объектах залога"
        '
        'dataGridInfoAboutCollateralObject
        '
        Me.dataGridInfoAboutCollateralObject.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dataGridInfoAboutCollateralObject.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dataGridInfoAboutCollateralObject.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dataGridInfoAboutCollateralObject.CaptionVisible = False
        Me.dataGridInfoAboutCollateralObject.DataMember = ""
        Me.dataGridInfoAboutCollateralObject.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dataGridInfoAboutCollateralObject.Location = New System.Drawing.Point(0, 278)
        Me.dataGridInfoAboutCollateralObject.Name = "dataGridInfoAboutCollateralObject"
        Me.dataGridInfoAboutCollateralObject.ParentRowsVisible = False
        Me.dataGridInfoAboutCollateralObject.ReadOnly = True
        Me.dataGridInfoAboutCollateralObject.RowHeaderWidth = 10
        Me.dataGridInfoAboutCollateralObject.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.dataGridInfoAboutCollateralObject.Size = New System.Drawing.Size(638, 194)
        Me.dataGridInfoAboutCollateralObject.TabIndex = 18
        '
        'pnlPawnInfoRestart
        '
        Me.pnlPawnInfoRestart.Controls.Add(Me.Label10)
        Me.pnlPawnInfoRestart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPawnInfoRestart.Location = New System.Drawing.Point(0, 486)
        Me.pnlPawnInfoRestart.Name = "pnlPawnInfoRestart"
        Me.pnlPawnInfoRestart.Size = New System.Drawing.Size(641, 18)
        Me.pnlPawnInfoRestart.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(73, 0)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(535, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Данные изменились, для просмотра процентов надо сохранить форму и открыть заново "
        '
        'ctlPawnGrid
        '
        Me.ctlPawnGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlPawnGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlPawnGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlPawnGrid.CaptionVisible = False
        Me.ctlPawnGrid.DataMember = ""
        Me.ctlPawnGrid.FlatMode = True
        Me.ctlPawnGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlPawnGrid.Location = New System.Drawing.Point(0, 60)
        Me.ctlPawnGrid.Name = "ctlPawnGrid"
        Me.ctlPawnGrid.ParentRowsVisible = False
        Me.ctlPawnGrid.ReadOnly = True
        Me.ctlPawnGrid.RowHeaderWidth = 10
        Me.ctlPawnGrid.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.ctlPawnGrid.Size = New System.Drawing.Size(641, 155)
        Me.ctlPawnGrid.TabIndex = 16
        '
        'ctlPawnToolBar
        '
        Me.ctlPawnToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlPawnToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAddPawn, Me.btnPawnProperties, Me.btnDelPawn, Me.ToolBarButton4, Me.btnRefreshPawn, Me.btnSortPawn})
        Me.ctlPawnToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlPawnToolBar.Divider = False
        Me.ctlPawnToolBar.DropDownArrows = True
        Me.ctlPawnToolBar.ImageList = Me.ilsCommands
        Me.ctlPawnToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlPawnToolBar.Name = "ctlPawnToolBar"
        Me.ctlPawnToolBar.ShowToolTips = True
        Me.ctlPawnToolBar.Size = New System.Drawing.Size(641, 30)
        Me.ctlPawnToolBar.TabIndex = 13
        Me.ctlPawnToolBar.Wrappable = False
        '
        'btnAddPawn
        '
        Me.btnAddPawn.ImageIndex = 2
        Me.btnAddPawn.Name = "btnAddPawn"
        Me.btnAddPawn.Tag = "AddPawn"
        Me.btnAddPawn.ToolTipText = "Добавить залоговое обязательство"
        '
        'btnPawnProperties
        '
        Me.btnPawnProperties.ImageIndex = 3
        Me.btnPawnProperties.Name = "btnPawnProperties"
        Me.btnPawnProperties.Tag = "PawnProperties"
        Me.btnPawnProperties.ToolTipText = "Редактировать залоговое обязательство"
        '
        'btnDelPawn
        '
        Me.btnDelPawn.ImageIndex = 4
        Me.btnDelPawn.Name = "btnDelPawn"
        Me.btnDelPawn.Tag = "DelPawn"
        Me.btnDelPawn.ToolTipText = "Удалить залоговое обязательство"
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefreshPawn
        '
        Me.btnRefreshPawn.ImageIndex = 0
        Me.btnRefreshPawn.Name = "btnRefreshPawn"
        Me.btnRefreshPawn.Tag = "RefreshPawn"
        Me.btnRefreshPawn.ToolTipText = "Обновить"
        '
        'btnSortPawn
        '
        Me.btnSortPawn.DropDownMenu = Me.mnuSortPawnPopup
        Me.btnSortPawn.ImageIndex = 1
        Me.btnSortPawn.Name = "btnSortPawn"
        Me.btnSortPawn.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.btnSortPawn.Tag = "SortPawn"
        Me.btnSortPawn.ToolTipText = "Сортировка по"
        '
        'tbpCoOwners
        '
        Me.tbpCoOwners.Controls.Add(Me.ctlCoOwnersToolbar)
        Me.tbpCoOwners.Controls.Add(Me.lblCoOwnersHeading)
        Me.tbpCoOwners.Controls.Add(Me.lblMainCreditorName)
        Me.tbpCoOwners.Controls.Add(Me.lstCoOwners)
        Me.tbpCoOwners.Location = New System.Drawing.Point(4, 24)
        Me.tbpCoOwners.Name = "tbpCoOwners"
        Me.tbpCoOwners.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpCoOwners.Size = New System.Drawing.Size(641, 504)
        Me.tbpCoOwners.TabIndex = 3
        Me.tbpCoOwners.Text = "Сокредиторы"
        Me.tbpCoOwners.UseVisualStyleBackColor = True
        Me.tbpCoOwners.Visible = False
        '
        'ctlCoOwnersToolbar
        '
        Me.ctlCoOwnersToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlCoOwnersToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAddCoOwner, Me.btnDelCoOwner, Me.ToolBarButton5})
        Me.ctlCoOwnersToolbar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlCoOwnersToolbar.Divider = False
        Me.ctlCoOwnersToolbar.DropDownArrows = True
        Me.ctlCoOwnersToolbar.ImageList = Me.ilsCommands
        Me.ctlCoOwnersToolbar.Location = New System.Drawing.Point(3, 3)
        Me.ctlCoOwnersToolbar.Name = "ctlCoOwnersToolbar"
        Me.ctlCoOwnersToolbar.ShowToolTips = True
        Me.ctlCoOwnersToolbar.Size = New System.Drawing.Size(635, 30)
        Me.ctlCoOwnersToolbar.TabIndex = 14
        Me.ctlCoOwnersToolbar.Wrappable = False
        '
        'btnAddCoOwner
        '
        Me.btnAddCoOwner.ImageIndex = 2
        Me.btnAddCoOwner.Name = "btnAddCoOwner"
        Me.btnAddCoOwner.Tag = "AddCoOwner"
        Me.btnAddCoOwner.ToolTipText = "Добавить сокредитора"
        '
        'btnDelCoOwner
        '
        Me.btnDelCoOwner.ImageIndex = 4
        Me.btnDelCoOwner.Name = "btnDelCoOwner"
        Me.btnDelCoOwner.Tag = "DelCoOwner"
        Me.btnDelCoOwner.ToolTipText = "Удалить сокредитора"
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.Name = "ToolBarButton5"
        Me.ToolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'lblCoOwnersHeading
        '
        Me.lblCoOwnersHeading.AutoSize = True
        Me.lblCoOwnersHeading.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCoOwnersHeading.Location = New System.Drawing.Point(6, 58)
        Me.lblCoOwnersHeading.Name = "lblCoOwnersHeading"
        Me.lblCoOwnersHeading.Size = New System.Drawing.Size(347, 13)
        Me.lblCoOwnersHeading.TabIndex = 16
        Me.lblCoOwnersHeading.Text = "кредитор по данному требованию вместе со следующими лицами:"
        '
        'lblMainCreditorName
        '
        Me.lblMainCreditorName.AutoSize = True
        Me.lblMainCreditorName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMainCreditorName.Location = New System.Drawing.Point(6, 36)
        Me.lblMainCreditorName.Name = "lblMainCreditorName"
        Me.lblMainCreditorName.Size = New System.Drawing.Size(111, 14)
        Me.lblMainCreditorName.TabIndex = 15
        Me.lblMainCreditorName.Text = "Наименование - "
        '
        'lstCoOwners
        '
        Me.lstCoOwners.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCoOwners.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lstCoOwners.FormattingEnabled = True
        Me.lstCoOwners.ItemHeight = 16
        Me.lstCoOwners.Location = New System.Drawing.Point(0, 86)
        Me.lstCoOwners.Name = "lstCoOwners"
        Me.lstCoOwners.Size = New System.Drawing.Size(639, 420)
        Me.lstCoOwners.TabIndex = 0
        '
        'tbpComment
        '
        Me.tbpComment.Controls.Add(Me.txtComment)
        Me.tbpComment.Location = New System.Drawing.Point(4, 24)
        Me.tbpComment.Name = "tbpComment"
        Me.tbpComment.Size = New System.Drawing.Size(641, 504)
        Me.tbpComment.TabIndex = 4
        Me.tbpComment.Text = "Примечание"
        Me.tbpComment.UseVisualStyleBackColor = True
        '
        'txtComment
        '
        Me.txtComment.AcceptsReturn = True
        Me.txtComment.AcceptsTab = True
        Me.txtComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComment.Location = New System.Drawing.Point(0, 0)
        Me.txtComment.MaxLength = 0
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(641, 504)
        Me.txtComment.TabIndex = 33
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnPenaltiesForm)
        Me.panMain.Controls.Add(Me.btnAddCurrentCreditorClaim)
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 536)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(649, 36)
        Me.panMain.TabIndex = 1
        '
        'btnPenaltiesForm
        '
        Me.btnPenaltiesForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPenaltiesForm.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPenaltiesForm.Location = New System.Drawing.Point(6, 8)
        Me.btnPenaltiesForm.Name = "btnPenaltiesForm"
        Me.btnPenaltiesForm.Size = New System.Drawing.Size(79, 24)
        Me.btnPenaltiesForm.TabIndex = 5
        Me.btnPenaltiesForm.Text = "Штраф"
        Me.btnPenaltiesForm.Visible = False
        '
        'btnAddCurrentCreditorClaim
        '
        Me.btnAddCurrentCreditorClaim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddCurrentCreditorClaim.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddCurrentCreditorClaim.Location = New System.Drawing.Point(133, 8)
        Me.btnAddCurrentCreditorClaim.Name = "btnAddCurrentCreditorClaim"
        Me.btnAddCurrentCreditorClaim.Size = New System.Drawing.Size(304, 24)
        Me.btnAddCurrentCreditorClaim.TabIndex = 3
        Me.btnAddCurrentCreditorClaim.Text = "Сохранить и добавить требования того же кредитора"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(447, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(553, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'Номер
        '
        Me.Номер.HeaderText = "№"
        Me.Номер.Name = "Номер"
        Me.Номер.ReadOnly = True
        Me.Номер.Width = 25
        '
        'Наименование
        '
        Me.Наименование.HeaderText = "Наименование"
        Me.Наименование.Name = "Наименование"
        Me.Наименование.ReadOnly = True
        Me.Наименование.Width = 120
        '
        'Группа
        '
        Me.Группа.HeaderText = "Группа имущества"
        Me.Группа.Name = "Группа"
        Me.Группа.ReadOnly = True
        Me.Группа.Width = 120
        '
        'Стоимость
        '
        Me.Стоимость.HeaderText = "Стоимость, руб"
        Me.Стоимость.Name = "Стоимость"
        Me.Стоимость.ReadOnly = True
        Me.Стоимость.Width = 110
        '
        'Описание
        '
        Me.Описание.HeaderText = "Описание"
        Me.Описание.Name = "Описание"
        Me.Описание.ReadOnly = True
        Me.Описание.Width = 250
        '
        'ttHelp
        '
        Me.ttHelp.AutomaticDelay = 0
        Me.ttHelp.AutoPopDelay = 10000
        Me.ttHelp.InitialDelay = 0
        Me.ttHelp.ReshowDelay = 0
        '
        'FormCreditorClaimProps
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(657, 576)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(673, 538)
        Me.Name = "FormCreditorClaimProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Требование"
        Me.tabMain.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.gbReview.ResumeLayout(False)
        Me.gbReview.PerformLayout()
        Me.panTop.ResumeLayout(False)
        Me.panTop.PerformLayout()
        CType(Me.pbClaimDateHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbClaimReason.ResumeLayout(False)
        Me.gbClaimReason.PerformLayout()
        Me.grpInclude.ResumeLayout(False)
        Me.grpInclude.PerformLayout()
        Me.tbpCreditor.ResumeLayout(False)
        Me.tbpHistory.ResumeLayout(False)
        Me.tbpHistory.PerformLayout()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pnlHistInfoRestart.ResumeLayout(False)
        Me.pnlHistInfoRestart.PerformLayout()
        Me.tbpPawn.ResumeLayout(False)
        Me.tbpPawn.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataGridInfoAboutCollateralObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPawnInfoRestart.ResumeLayout(False)
        Me.pnlPawnInfoRestart.PerformLayout()
        CType(Me.ctlPawnGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpCoOwners.ResumeLayout(False)
        Me.tbpCoOwners.PerformLayout()
        Me.tbpComment.ResumeLayout(False)
        Me.tbpComment.PerformLayout()
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
