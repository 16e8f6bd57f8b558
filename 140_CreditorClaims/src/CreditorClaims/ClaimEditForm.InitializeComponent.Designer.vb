Namespace CreditorClaims
Partial Class ClaimEditForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClaimEditForm))
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tbpGeneral = New System.Windows.Forms.TabPage
        Me.tlpMortgagedProperty = New System.Windows.Forms.TableLayoutPanel
        Me.cbMortgagedProperty = New System.Windows.Forms.CheckBox
        Me.linkMortgagedProperty = New System.Windows.Forms.LinkLabel
        Me.pbMortgagedProperty = New System.Windows.Forms.PictureBox
        Me.lblMortgagedPropertyText = New System.Windows.Forms.Label
        Me.dgvHist = New System.Windows.Forms.DataGridView
        Me.paidDateCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.paidSumCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.restSumCol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.accTransactionLinkCol = New System.Windows.Forms.DataGridViewLinkColumn
        Me.lblHistory = New System.Windows.Forms.Label
        Me.panTop = New System.Windows.Forms.Panel
        Me.linkAccountTransaction = New System.Windows.Forms.LinkLabel
        Me.linkSetManagerData = New System.Windows.Forms.LinkLabel
        Me.linkSetToday = New System.Windows.Forms.LinkLabel
        Me.lblClaimProcedure = New System.Windows.Forms.Label
        Me.linkEditContact = New System.Windows.Forms.LinkLabel
        Me.lblCommitment = New System.Windows.Forms.Label
        Me.pvCreditor = New OBVEVO.Common.PointValidate
        Me.lblCreditor = New System.Windows.Forms.Label
        Me.txtNumberLine = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblClaimDate = New System.Windows.Forms.Label
        Me.mtbClaimDate = New System.Windows.Forms.MaskedTextBox
        Me.DatePicker2 = New OBVEVO.Common.DatePicker
        Me.lblClaimSumTitle = New System.Windows.Forms.Label
        Me.txtClaimSum = New OBVEVO.Common.CurrencyTextBox
        Me.lblClaimSumUnits = New System.Windows.Forms.Label
        Me.tlpDontTakeInMassRepayment = New System.Windows.Forms.TableLayoutPanel
        Me.pbDontTakeInMassRepayment = New System.Windows.Forms.PictureBox
        Me.cbDontTakeInMassRepayment = New System.Windows.Forms.CheckBox
        Me.txtClaim = New System.Windows.Forms.TextBox
        Me.lblClaim = New System.Windows.Forms.Label
        Me.ctlToolBar = New System.Windows.Forms.ToolBar
        Me.btnAdd = New System.Windows.Forms.ToolBarButton
        Me.btnChange = New System.Windows.Forms.ToolBarButton
        Me.btnDel = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.btnSort = New System.Windows.Forms.ToolBarButton
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me._components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblRestSum = New System.Windows.Forms.Label
        Me.lblPaidSum = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblClaimSum = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.panMain = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.cbCommitment = New OBVEVO.UIBase.Lookup.ListLookup.UCListLookup
        Me.linkCreditor = New OBVEVO.UIBase.UCObjectPicker
        Me.tabMain.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.tlpMortgagedProperty.SuspendLayout()
        CType(Me.pbMortgagedProperty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panTop.SuspendLayout()
        Me.tlpDontTakeInMassRepayment.SuspendLayout()
        CType(Me.pbDontTakeInMassRepayment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpGeneral)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(674, 437)
        Me.tabMain.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.tlpMortgagedProperty)
        Me.tbpGeneral.Controls.Add(Me.dgvHist)
        Me.tbpGeneral.Controls.Add(Me.lblHistory)
        Me.tbpGeneral.Controls.Add(Me.panTop)
        Me.tbpGeneral.Controls.Add(Me.tlpDontTakeInMassRepayment)
        Me.tbpGeneral.Controls.Add(Me.txtClaim)
        Me.tbpGeneral.Controls.Add(Me.lblClaim)
        Me.tbpGeneral.Controls.Add(Me.ctlToolBar)
        Me.tbpGeneral.Controls.Add(Me.Panel1)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(666, 409)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = " Общее "
        '
        'tlpMortgagedProperty
        '
        Me.tlpMortgagedProperty.AutoSize = True
        Me.tlpMortgagedProperty.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMortgagedProperty.ColumnCount = 4
        Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 252.0!))
        Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.tlpMortgagedProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMortgagedProperty.Controls.Add(Me.cbMortgagedProperty, 0, 0)
        Me.tlpMortgagedProperty.Controls.Add(Me.linkMortgagedProperty, 1, 1)
        Me.tlpMortgagedProperty.Controls.Add(Me.pbMortgagedProperty, 2, 0)
        Me.tlpMortgagedProperty.Controls.Add(Me.lblMortgagedPropertyText, 0, 1)
        Me.tlpMortgagedProperty.Location = New System.Drawing.Point(5, 159)
        Me.tlpMortgagedProperty.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMortgagedProperty.Name = "tlpMortgagedProperty"
        Me.tlpMortgagedProperty.RowCount = 2
        Me.tlpMortgagedProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.tlpMortgagedProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.tlpMortgagedProperty.Size = New System.Drawing.Size(361, 40)
        Me.tlpMortgagedProperty.TabIndex = 36
        '
        'cbMortgagedProperty
        '
        Me.cbMortgagedProperty.AutoSize = True
        Me.tlpMortgagedProperty.SetColumnSpan(Me.cbMortgagedProperty, 2)
        Me.cbMortgagedProperty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbMortgagedProperty.Location = New System.Drawing.Point(3, 3)
        Me.cbMortgagedProperty.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cbMortgagedProperty.Name = "cbMortgagedProperty"
        Me.cbMortgagedProperty.Size = New System.Drawing.Size(342, 17)
        Me.cbMortgagedProperty.TabIndex = 31
        Me.cbMortgagedProperty.Text = "Учитывать как расход на реализацию залогового имущества"
        Me.cbMortgagedProperty.UseVisualStyleBackColor = True
        '
        'linkMortgagedProperty
        '
        Me.linkMortgagedProperty.AutoEllipsis = True
        Me.linkMortgagedProperty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkMortgagedProperty.Enabled = False
        Me.linkMortgagedProperty.Location = New System.Drawing.Point(96, 23)
        Me.linkMortgagedProperty.Name = "linkMortgagedProperty"
        Me.linkMortgagedProperty.Size = New System.Drawing.Size(246, 17)
        Me.linkMortgagedProperty.TabIndex = 34
        Me.linkMortgagedProperty.TabStop = True
        Me.linkMortgagedProperty.Text = "Выбрать"
        Me.linkMortgagedProperty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbMortgagedProperty
        '
        Me.pbMortgagedProperty.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbMortgagedProperty.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbMortgagedProperty.Location = New System.Drawing.Point(345, 3)
        Me.pbMortgagedProperty.Margin = New System.Windows.Forms.Padding(0)
        Me.pbMortgagedProperty.Name = "pbMortgagedProperty"
        Me.pbMortgagedProperty.Size = New System.Drawing.Size(16, 16)
        Me.pbMortgagedProperty.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbMortgagedProperty.TabIndex = 35
        Me.pbMortgagedProperty.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbMortgagedProperty, resources.GetString("pbMortgagedProperty.ToolTip"))
        '
        'lblMortgagedPropertyText
        '
        Me.lblMortgagedPropertyText.AutoSize = True
        Me.lblMortgagedPropertyText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMortgagedPropertyText.Location = New System.Drawing.Point(3, 23)
        Me.lblMortgagedPropertyText.Name = "lblMortgagedPropertyText"
        Me.lblMortgagedPropertyText.Size = New System.Drawing.Size(87, 17)
        Me.lblMortgagedPropertyText.TabIndex = 32
        Me.lblMortgagedPropertyText.Text = "Объект залога:"
        Me.lblMortgagedPropertyText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgvHist
        '
        Me.dgvHist.AllowUserToAddRows = False
        Me.dgvHist.AllowUserToDeleteRows = False
        Me.dgvHist.AllowUserToResizeColumns = False
        Me.dgvHist.AllowUserToResizeRows = False
        Me.dgvHist.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvHist.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvHist.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle25.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle25.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.dgvHist.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle25
        Me.dgvHist.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHist.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.paidDateCol, Me.paidSumCol, Me.restSumCol, Me.accTransactionLinkCol})
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle26.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle26.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle26.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle26.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle26.SelectionForeColor = System.Drawing.Color.DarkRed
        DataGridViewCellStyle26.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvHist.DefaultCellStyle = DataGridViewCellStyle26
        Me.dgvHist.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvHist.EnableHeadersVisualStyles = False
        Me.dgvHist.Location = New System.Drawing.Point(5, 260)
        Me.dgvHist.MultiSelect = False
        Me.dgvHist.Name = "dgvHist"
        Me.dgvHist.ReadOnly = True
        Me.dgvHist.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvHist.RowHeadersVisible = False
        Me.dgvHist.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvHist.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHist.Size = New System.Drawing.Size(655, 121)
        Me.dgvHist.TabIndex = 30
        '
        'paidDateCol
        '
        Me.paidDateCol.DataPropertyName = "date_paid"
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle27.Format = "dd.MM.yyyy"
        Me.paidDateCol.DefaultCellStyle = DataGridViewCellStyle27
        Me.paidDateCol.FillWeight = 20.0!
        Me.paidDateCol.HeaderText = "Дата погашения"
        Me.paidDateCol.Name = "paidDateCol"
        Me.paidDateCol.ReadOnly = True
        Me.paidDateCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'paidSumCol
        '
        Me.paidSumCol.DataPropertyName = "sum_paid"
        DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle28.Format = "N2"
        Me.paidSumCol.DefaultCellStyle = DataGridViewCellStyle28
        Me.paidSumCol.FillWeight = 22.0!
        Me.paidSumCol.HeaderText = "Сумма погашения"
        Me.paidSumCol.Name = "paidSumCol"
        Me.paidSumCol.ReadOnly = True
        Me.paidSumCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'restSumCol
        '
        Me.restSumCol.DataPropertyName = "sum_rest"
        DataGridViewCellStyle29.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle29.Format = "N2"
        Me.restSumCol.DefaultCellStyle = DataGridViewCellStyle29
        Me.restSumCol.FillWeight = 22.0!
        Me.restSumCol.HeaderText = "Сумма к погашению"
        Me.restSumCol.Name = "restSumCol"
        Me.restSumCol.ReadOnly = True
        Me.restSumCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'accTransactionLinkCol
        '
        Me.accTransactionLinkCol.ActiveLinkColor = System.Drawing.Color.Blue
        Me.accTransactionLinkCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.accTransactionLinkCol.DataPropertyName = "acc_transaction_link"
        DataGridViewCellStyle30.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.accTransactionLinkCol.DefaultCellStyle = DataGridViewCellStyle30
        Me.accTransactionLinkCol.FillWeight = 36.0!
        Me.accTransactionLinkCol.HeaderText = "Ссылка на расход"
        Me.accTransactionLinkCol.LinkColor = System.Drawing.Color.Blue
        Me.accTransactionLinkCol.Name = "accTransactionLinkCol"
        Me.accTransactionLinkCol.ReadOnly = True
        Me.accTransactionLinkCol.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.accTransactionLinkCol.TrackVisitedState = False
        Me.accTransactionLinkCol.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblHistory
        '
        Me.lblHistory.AutoSize = True
        Me.lblHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblHistory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblHistory.Location = New System.Drawing.Point(8, 209)
        Me.lblHistory.Name = "lblHistory"
        Me.lblHistory.Size = New System.Drawing.Size(71, 13)
        Me.lblHistory.TabIndex = 29
        Me.lblHistory.Text = "Погашение"
        '
        'panTop
        '
        Me.panTop.Controls.Add(Me.linkAccountTransaction)
        Me.panTop.Controls.Add(Me.linkSetManagerData)
        Me.panTop.Controls.Add(Me.linkSetToday)
        Me.panTop.Controls.Add(Me.lblClaimProcedure)
        Me.panTop.Controls.Add(Me.cbCommitment)
        Me.panTop.Controls.Add(Me.linkEditContact)
        Me.panTop.Controls.Add(Me.lblCommitment)
        Me.panTop.Controls.Add(Me.pvCreditor)
        Me.panTop.Controls.Add(Me.linkCreditor)
        Me.panTop.Controls.Add(Me.lblCreditor)
        Me.panTop.Controls.Add(Me.txtNumberLine)
        Me.panTop.Controls.Add(Me.Label9)
        Me.panTop.Controls.Add(Me.lblClaimDate)
        Me.panTop.Controls.Add(Me.mtbClaimDate)
        Me.panTop.Controls.Add(Me.DatePicker2)
        Me.panTop.Controls.Add(Me.lblClaimSumTitle)
        Me.panTop.Controls.Add(Me.txtClaimSum)
        Me.panTop.Controls.Add(Me.lblClaimSumUnits)
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(663, 130)
        Me.panTop.TabIndex = 1
        '
        'linkAccountTransaction
        '
        Me.linkAccountTransaction.AutoSize = True
        Me.linkAccountTransaction.Location = New System.Drawing.Point(277, 84)
        Me.linkAccountTransaction.Name = "linkAccountTransaction"
        Me.linkAccountTransaction.Size = New System.Drawing.Size(177, 13)
        Me.linkAccountTransaction.TabIndex = 33
        Me.linkAccountTransaction.TabStop = True
        Me.linkAccountTransaction.Text = "Связанный расход со средств АУ"
        '
        'linkSetManagerData
        '
        Me.linkSetManagerData.AutoSize = True
        Me.linkSetManagerData.Location = New System.Drawing.Point(534, 11)
        Me.linkSetManagerData.Name = "linkSetManagerData"
        Me.linkSetManagerData.Size = New System.Drawing.Size(126, 13)
        Me.linkSetManagerData.TabIndex = 32
        Me.linkSetManagerData.TabStop = True
        Me.linkSetManagerData.Text = "Заполнить данными АУ"
        '
        'linkSetToday
        '
        Me.linkSetToday.AutoSize = True
        Me.linkSetToday.Location = New System.Drawing.Point(269, 59)
        Me.linkSetToday.Name = "linkSetToday"
        Me.linkSetToday.Size = New System.Drawing.Size(50, 13)
        Me.linkSetToday.TabIndex = 30
        Me.linkSetToday.TabStop = True
        Me.linkSetToday.Text = "Сегодня"
        '
        'lblClaimProcedure
        '
        Me.lblClaimProcedure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClaimProcedure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimProcedure.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblClaimProcedure.Location = New System.Drawing.Point(325, 59)
        Me.lblClaimProcedure.Name = "lblClaimProcedure"
        Me.lblClaimProcedure.Size = New System.Drawing.Size(332, 13)
        Me.lblClaimProcedure.TabIndex = 29
        Me.lblClaimProcedure.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'linkEditContact
        '
        Me.linkEditContact.AutoSize = True
        Me.linkEditContact.Location = New System.Drawing.Point(470, 31)
        Me.linkEditContact.Name = "linkEditContact"
        Me.linkEditContact.Size = New System.Drawing.Size(98, 13)
        Me.linkEditContact.TabIndex = 3
        Me.linkEditContact.TabStop = True
        Me.linkEditContact.Text = "Редактировать..."
        '
        'lblCommitment
        '
        Me.lblCommitment.AutoSize = True
        Me.lblCommitment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCommitment.Location = New System.Drawing.Point(8, 107)
        Me.lblCommitment.Name = "lblCommitment"
        Me.lblCommitment.Size = New System.Drawing.Size(71, 13)
        Me.lblCommitment.TabIndex = 25
        Me.lblCommitment.Text = "Назначение:"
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
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(152, 32)
        Me.txtNumberLine.MaxLength = 8
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.ReadOnly = True
        Me.txtNumberLine.Size = New System.Drawing.Size(92, 21)
        Me.txtNumberLine.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 35)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(137, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "№ п/п (номер записи):"
        '
        'lblClaimDate
        '
        Me.lblClaimDate.AutoSize = True
        Me.lblClaimDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDate.Location = New System.Drawing.Point(8, 59)
        Me.lblClaimDate.Name = "lblClaimDate"
        Me.lblClaimDate.Size = New System.Drawing.Size(117, 13)
        Me.lblClaimDate.TabIndex = 11
        Me.lblClaimDate.Text = "Дата возникновения:"
        '
        'mtbClaimDate
        '
        Me.mtbClaimDate.Location = New System.Drawing.Point(152, 56)
        Me.mtbClaimDate.Mask = "00/00/0000"
        Me.mtbClaimDate.Name = "mtbClaimDate"
        Me.mtbClaimDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbClaimDate.TabIndex = 12
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.DateOnly
        Me.DatePicker2.Location = New System.Drawing.Point(248, 57)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 13
        '
        'lblClaimSumTitle
        '
        Me.lblClaimSumTitle.AutoSize = True
        Me.lblClaimSumTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumTitle.Location = New System.Drawing.Point(8, 83)
        Me.lblClaimSumTitle.Name = "lblClaimSumTitle"
        Me.lblClaimSumTitle.Size = New System.Drawing.Size(109, 13)
        Me.lblClaimSumTitle.TabIndex = 14
        Me.lblClaimSumTitle.Text = "Размер требования:"
        '
        'txtClaimSum
        '
        Me.txtClaimSum.Location = New System.Drawing.Point(152, 80)
        Me.txtClaimSum.MaxLength = 18
        Me.txtClaimSum.Name = "txtClaimSum"
        Me.txtClaimSum.Size = New System.Drawing.Size(92, 21)
        Me.txtClaimSum.TabIndex = 15
        Me.txtClaimSum.Text = "0,00"
        Me.txtClaimSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblClaimSumUnits
        '
        Me.lblClaimSumUnits.AutoSize = True
        Me.lblClaimSumUnits.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumUnits.Location = New System.Drawing.Point(248, 84)
        Me.lblClaimSumUnits.Name = "lblClaimSumUnits"
        Me.lblClaimSumUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblClaimSumUnits.TabIndex = 16
        Me.lblClaimSumUnits.Text = "руб."
        '
        'tlpDontTakeInMassRepayment
        '
        Me.tlpDontTakeInMassRepayment.AutoSize = True
        Me.tlpDontTakeInMassRepayment.ColumnCount = 2
        Me.tlpDontTakeInMassRepayment.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpDontTakeInMassRepayment.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDontTakeInMassRepayment.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDontTakeInMassRepayment.Controls.Add(Me.pbDontTakeInMassRepayment, 1, 0)
        Me.tlpDontTakeInMassRepayment.Controls.Add(Me.cbDontTakeInMassRepayment, 0, 0)
        Me.tlpDontTakeInMassRepayment.Location = New System.Drawing.Point(414, 230)
        Me.tlpDontTakeInMassRepayment.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpDontTakeInMassRepayment.Name = "tlpDontTakeInMassRepayment"
        Me.tlpDontTakeInMassRepayment.RowCount = 1
        Me.tlpDontTakeInMassRepayment.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDontTakeInMassRepayment.Size = New System.Drawing.Size(236, 23)
        Me.tlpDontTakeInMassRepayment.TabIndex = 36
        '
        'pbDontTakeInMassRepayment
        '
        Me.pbDontTakeInMassRepayment.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbDontTakeInMassRepayment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbDontTakeInMassRepayment.Location = New System.Drawing.Point(218, 3)
        Me.pbDontTakeInMassRepayment.Margin = New System.Windows.Forms.Padding(0)
        Me.pbDontTakeInMassRepayment.Name = "pbDontTakeInMassRepayment"
        Me.pbDontTakeInMassRepayment.Size = New System.Drawing.Size(16, 16)
        Me.pbDontTakeInMassRepayment.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbDontTakeInMassRepayment.TabIndex = 37
        Me.pbDontTakeInMassRepayment.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbDontTakeInMassRepayment, resources.GetString("pbDontTakeInMassRepayment.ToolTip"))
        '
        'cbDontTakeInMassRepayment
        '
        Me.cbDontTakeInMassRepayment.AutoSize = True
        Me.cbDontTakeInMassRepayment.Location = New System.Drawing.Point(3, 3)
        Me.cbDontTakeInMassRepayment.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cbDontTakeInMassRepayment.Name = "cbDontTakeInMassRepayment"
        Me.cbDontTakeInMassRepayment.Size = New System.Drawing.Size(214, 17)
        Me.cbDontTakeInMassRepayment.TabIndex = 36
        Me.cbDontTakeInMassRepayment.Text = "Не учитывать в массовом погашении"
        Me.cbDontTakeInMassRepayment.UseVisualStyleBackColor = True
        '
        'txtClaim
        '
        Me.txtClaim.Location = New System.Drawing.Point(152, 131)
        Me.txtClaim.Name = "txtClaim"
        Me.txtClaim.Size = New System.Drawing.Size(505, 21)
        Me.txtClaim.TabIndex = 28
        '
        'lblClaim
        '
        Me.lblClaim.AutoSize = True
        Me.lblClaim.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaim.Location = New System.Drawing.Point(8, 134)
        Me.lblClaim.Name = "lblClaim"
        Me.lblClaim.Size = New System.Drawing.Size(146, 13)
        Me.lblClaim.TabIndex = 27
        Me.lblClaim.Text = "Основание возникновения:"
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAdd, Me.btnChange, Me.btnDel, Me.ToolBarButton7, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.ImageList = Me.ilsCommands
        Me.ctlToolBar.Location = New System.Drawing.Point(5, 225)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(300, 30)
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
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblRestSum)
        Me.Panel1.Controls.Add(Me.lblPaidSum)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.lblClaimSum)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Location = New System.Drawing.Point(0, 385)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(666, 24)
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
        'ToolBarButton4
        '
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 441)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(674, 36)
        Me.panMain.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(472, 8)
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
        Me.btnCancel.Location = New System.Drawing.Point(578, 8)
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
        'ttHelp
        '
        Me.ttHelp.AutomaticDelay = 0
        Me.ttHelp.AutoPopDelay = 10000
        Me.ttHelp.InitialDelay = 0
        Me.ttHelp.ReshowDelay = 0
        '
        'cbCommitment
        '
        Me.cbCommitment.Location = New System.Drawing.Point(152, 104)
        Me.cbCommitment.Name = "cbCommitment"
        Me.cbCommitment.Size = New System.Drawing.Size(505, 21)
        Me.cbCommitment.TabIndex = 28
        '
        'linkCreditor
        '
        Me.linkCreditor.BackColor = System.Drawing.Color.Transparent
        Me.linkCreditor.Location = New System.Drawing.Point(152, 8)
        Me.linkCreditor.Margin = New System.Windows.Forms.Padding(2)
        Me.linkCreditor.Name = "linkCreditor"
        Me.linkCreditor.Size = New System.Drawing.Size(375, 21)
        Me.linkCreditor.TabIndex = 2
        '
        'FormCreditorClaimCurProps
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(682, 481)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreditorClaimCurProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Требование"
        Me.tabMain.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.tlpMortgagedProperty.ResumeLayout(False)
        Me.tlpMortgagedProperty.PerformLayout()
        CType(Me.pbMortgagedProperty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panTop.ResumeLayout(False)
        Me.panTop.PerformLayout()
        Me.tlpDontTakeInMassRepayment.ResumeLayout(False)
        Me.tlpDontTakeInMassRepayment.PerformLayout()
        CType(Me.pbDontTakeInMassRepayment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
