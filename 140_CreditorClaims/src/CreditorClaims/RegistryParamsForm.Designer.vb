Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistryParamsForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cbCheckSignCountForPercent = New System.Windows.Forms.CheckBox()
        Me.cbShowComments = New System.Windows.Forms.CheckBox()
        Me.cbCopyToStorage = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.mtbDocumentDate = New System.Windows.Forms.MaskedTextBox()
        Me.cbOldRegistryHolder = New System.Windows.Forms.CheckBox()
        Me.txtOldRegistryHolder = New System.Windows.Forms.TextBox()
        Me.cbPriorLiquidationQuota = New System.Windows.Forms.CheckBox()
        Me.cbQueueAll = New System.Windows.Forms.CheckBox()
        Me.cbOutOfRegistry = New System.Windows.Forms.CheckBox()
        Me.cbQueue3 = New System.Windows.Forms.CheckBox()
        Me.cbQueueB = New System.Windows.Forms.CheckBox()
        Me.cbQueue2 = New System.Windows.Forms.CheckBox()
        Me.cbQueue1 = New System.Windows.Forms.CheckBox()
        Me.cbAddManagerSign = New System.Windows.Forms.CheckBox()
        Me.cbRegistryExtract = New System.Windows.Forms.CheckBox()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpAdditionInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblRegistryExtract = New System.Windows.Forms.Label()
        Me.btnCreditorSelect = New System.Windows.Forms.Button()
        Me.tbCreditorName = New System.Windows.Forms.TextBox()
        Me.tplRegistryInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSetDocumentDate = New System.Windows.Forms.Label()
        Me.dpDocumentDate = New OBVEVO.Common.DatePicker()
        Me.tlpQueues = New System.Windows.Forms.TableLayoutPanel()
        Me.lblShowQueue = New System.Windows.Forms.Label()
        Me.tlpDocumentFormat = New System.Windows.Forms.TableLayoutPanel()
        Me.rbtnPdf = New System.Windows.Forms.RadioButton()
        Me.lblDocumentFormat = New System.Windows.Forms.Label()
        Me.rbtnWord = New System.Windows.Forms.RadioButton()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        Me.tlpAdditionInfo.SuspendLayout()
        Me.tplRegistryInfo.SuspendLayout()
        Me.tlpQueues.SuspendLayout()
        Me.tlpDocumentFormat.SuspendLayout()
        Me.tlpFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbCheckSignCountForPercent
        '
        Me.cbCheckSignCountForPercent.Checked = True
        Me.cbCheckSignCountForPercent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpAdditionInfo.SetColumnSpan(Me.cbCheckSignCountForPercent, 2)
        Me.cbCheckSignCountForPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbCheckSignCountForPercent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCheckSignCountForPercent.Location = New System.Drawing.Point(18, 69)
        Me.cbCheckSignCountForPercent.Name = "cbCheckSignCountForPercent"
        Me.cbCheckSignCountForPercent.Size = New System.Drawing.Size(381, 30)
        Me.cbCheckSignCountForPercent.TabIndex = 232
        Me.cbCheckSignCountForPercent.Text = "Отображать процентное отношение погашения требования" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "до первой знач" & _
    "ащей цифры после запятой"
        Me.cbCheckSignCountForPercent.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'cbShowComments
        '
        Me.tlpAdditionInfo.SetColumnSpan(Me.cbShowComments, 2)
        Me.cbShowComments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbShowComments.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbShowComments.Location = New System.Drawing.Point(18, 105)
        Me.cbShowComments.Name = "cbShowComments"
        Me.cbShowComments.Size = New System.Drawing.Size(381, 20)
        Me.cbShowComments.TabIndex = 231
        Me.cbShowComments.Text = "Отображать примечания"
        '
        'cbCopyToStorage
        '
        Me.tlpDocumentFormat.SetColumnSpan(Me.cbCopyToStorage, 3)
        Me.cbCopyToStorage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbCopyToStorage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCopyToStorage.Location = New System.Drawing.Point(18, 26)
        Me.cbCopyToStorage.Name = "cbCopyToStorage"
        Me.cbCopyToStorage.Size = New System.Drawing.Size(356, 30)
        Me.cbCopyToStorage.TabIndex = 0
        Me.cbCopyToStorage.Text = "Сохранить в файловом хранилище"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(311, 10)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(5, 10, 10, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 230
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(205, 10)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(5, 10, 5, 10)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 220
        Me.btnOk.Text = "ОК"
        '
        'mtbDocumentDate
        '
        Me.mtbDocumentDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDocumentDate.Location = New System.Drawing.Point(187, 8)
        Me.mtbDocumentDate.Mask = "00/00/0000"
        Me.mtbDocumentDate.Name = "mtbDocumentDate"
        Me.mtbDocumentDate.Size = New System.Drawing.Size(96, 21)
        Me.mtbDocumentDate.TabIndex = 7
        Me.mtbDocumentDate.ValidatingType = GetType(Date)
        '
        'cbOldRegistryHolder
        '
        Me.tplRegistryInfo.SetColumnSpan(Me.cbOldRegistryHolder, 3)
        Me.cbOldRegistryHolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbOldRegistryHolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbOldRegistryHolder.Location = New System.Drawing.Point(18, 35)
        Me.cbOldRegistryHolder.Name = "cbOldRegistryHolder"
        Me.cbOldRegistryHolder.Size = New System.Drawing.Size(381, 16)
        Me.cbOldRegistryHolder.TabIndex = 9
        Me.cbOldRegistryHolder.Text = "Добавить отметку о передаче реестра от:"
        '
        'txtOldRegistryHolder
        '
        Me.tplRegistryInfo.SetColumnSpan(Me.txtOldRegistryHolder, 3)
        Me.txtOldRegistryHolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOldRegistryHolder.Enabled = False
        Me.txtOldRegistryHolder.Location = New System.Drawing.Point(18, 57)
        Me.txtOldRegistryHolder.Name = "txtOldRegistryHolder"
        Me.txtOldRegistryHolder.Size = New System.Drawing.Size(381, 21)
        Me.txtOldRegistryHolder.TabIndex = 10
        '
        'cbPriorLiquidationQuota
        '
        Me.cbPriorLiquidationQuota.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbPriorLiquidationQuota.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbPriorLiquidationQuota.Location = New System.Drawing.Point(40, 151)
        Me.cbPriorLiquidationQuota.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbPriorLiquidationQuota.Name = "cbPriorLiquidationQuota"
        Me.cbPriorLiquidationQuota.Size = New System.Drawing.Size(359, 28)
        Me.cbPriorLiquidationQuota.TabIndex = 6
        Me.cbPriorLiquidationQuota.Text = "из очереди, предшествующей распределению " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ликвидационной квоты"
        Me.cbPriorLiquidationQuota.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'cbQueueAll
        '
        Me.cbQueueAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbQueueAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbQueueAll.Location = New System.Drawing.Point(18, 19)
        Me.cbQueueAll.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.cbQueueAll.Name = "cbQueueAll"
        Me.cbQueueAll.Size = New System.Drawing.Size(381, 16)
        Me.cbQueueAll.TabIndex = 5
        Me.cbQueueAll.Text = "из всех очередей"
        '
        'cbOutOfRegistry
        '
        Me.cbOutOfRegistry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbOutOfRegistry.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbOutOfRegistry.Location = New System.Drawing.Point(40, 129)
        Me.cbOutOfRegistry.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbOutOfRegistry.Name = "cbOutOfRegistry"
        Me.cbOutOfRegistry.Size = New System.Drawing.Size(359, 16)
        Me.cbOutOfRegistry.TabIndex = 3
        Me.cbOutOfRegistry.Text = "за реестром"
        '
        'cbQueue3
        '
        Me.cbQueue3.Checked = True
        Me.cbQueue3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbQueue3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbQueue3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbQueue3.Location = New System.Drawing.Point(40, 85)
        Me.cbQueue3.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbQueue3.Name = "cbQueue3"
        Me.cbQueue3.Size = New System.Drawing.Size(359, 16)
        Me.cbQueue3.TabIndex = 2
        Me.cbQueue3.Text = "третьей очереди"
        '
        'cbQueueB
        '
        Me.cbQueueB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbQueueB.Enabled = False
        Me.cbQueueB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbQueueB.Location = New System.Drawing.Point(40, 107)
        Me.cbQueueB.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbQueueB.Name = "cbQueueB"
        Me.cbQueueB.Size = New System.Drawing.Size(359, 16)
        Me.cbQueueB.TabIndex = 3
        Me.cbQueueB.Text = "четвертой очереди"
        '
        'cbQueue2
        '
        Me.cbQueue2.Checked = True
        Me.cbQueue2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbQueue2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbQueue2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbQueue2.Location = New System.Drawing.Point(40, 63)
        Me.cbQueue2.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbQueue2.Name = "cbQueue2"
        Me.cbQueue2.Size = New System.Drawing.Size(359, 16)
        Me.cbQueue2.TabIndex = 1
        Me.cbQueue2.Text = "второй очереди"
        '
        'cbQueue1
        '
        Me.cbQueue1.Checked = True
        Me.cbQueue1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbQueue1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbQueue1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbQueue1.Location = New System.Drawing.Point(40, 41)
        Me.cbQueue1.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbQueue1.Name = "cbQueue1"
        Me.cbQueue1.Size = New System.Drawing.Size(359, 16)
        Me.cbQueue1.TabIndex = 0
        Me.cbQueue1.Text = "первой очереди"
        '
        'cbAddManagerSign
        '
        Me.cbAddManagerSign.AutoSize = True
        Me.cbAddManagerSign.Checked = True
        Me.cbAddManagerSign.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpAdditionInfo.SetColumnSpan(Me.cbAddManagerSign, 2)
        Me.cbAddManagerSign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbAddManagerSign.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbAddManagerSign.Location = New System.Drawing.Point(18, 131)
        Me.cbAddManagerSign.Name = "cbAddManagerSign"
        Me.cbAddManagerSign.Size = New System.Drawing.Size(381, 17)
        Me.cbAddManagerSign.TabIndex = 44
        Me.cbAddManagerSign.Text = "Добавить подпись АУ"
        Me.cbAddManagerSign.UseVisualStyleBackColor = True
        '
        'cbRegistryExtract
        '
        Me.cbRegistryExtract.AutoSize = True
        Me.tlpAdditionInfo.SetColumnSpan(Me.cbRegistryExtract, 2)
        Me.cbRegistryExtract.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbRegistryExtract.Location = New System.Drawing.Point(18, 3)
        Me.cbRegistryExtract.Name = "cbRegistryExtract"
        Me.cbRegistryExtract.Size = New System.Drawing.Size(381, 17)
        Me.cbRegistryExtract.TabIndex = 0
        Me.cbRegistryExtract.Text = "Сформировать выписку из реестра для кредитора:"
        Me.cbRegistryExtract.UseVisualStyleBackColor = True
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'tlpMain
        '
        Me.tlpMain.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpDocumentFormat, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpFooter, 0, 2)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(419, 546)
        Me.tlpMain.TabIndex = 233
        '
        'tlpHeader
        '
        Me.tlpHeader.AutoSize = True
        Me.tlpHeader.BackColor = System.Drawing.SystemColors.Control
        Me.tlpHeader.ColumnCount = 1
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.Controls.Add(Me.tlpAdditionInfo, 0, 2)
        Me.tlpHeader.Controls.Add(Me.tplRegistryInfo, 0, 0)
        Me.tlpHeader.Controls.Add(Me.tlpQueues, 0, 1)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(1, 1)
        Me.tlpHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 3
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpHeader.Size = New System.Drawing.Size(417, 424)
        Me.tlpHeader.TabIndex = 1
        '
        'tlpAdditionInfo
        '
        Me.tlpAdditionInfo.AutoSize = True
        Me.tlpAdditionInfo.ColumnCount = 2
        Me.tlpAdditionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAdditionInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpAdditionInfo.Controls.Add(Me.cbRegistryExtract, 0, 0)
        Me.tlpAdditionInfo.Controls.Add(Me.cbAddManagerSign, 0, 5)
        Me.tlpAdditionInfo.Controls.Add(Me.cbShowComments, 0, 4)
        Me.tlpAdditionInfo.Controls.Add(Me.cbCheckSignCountForPercent, 0, 3)
        Me.tlpAdditionInfo.Controls.Add(Me.lblRegistryExtract, 0, 2)
        Me.tlpAdditionInfo.Controls.Add(Me.btnCreditorSelect, 1, 1)
        Me.tlpAdditionInfo.Controls.Add(Me.tbCreditorName, 0, 1)
        Me.tlpAdditionInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpAdditionInfo.Location = New System.Drawing.Point(0, 268)
        Me.tlpAdditionInfo.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.tlpAdditionInfo.Name = "tlpAdditionInfo"
        Me.tlpAdditionInfo.Padding = New System.Windows.Forms.Padding(15, 0, 15, 0)
        Me.tlpAdditionInfo.RowCount = 6
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAdditionInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpAdditionInfo.Size = New System.Drawing.Size(417, 151)
        Me.tlpAdditionInfo.TabIndex = 234
        '
        'lblRegistryExtract
        '
        Me.lblRegistryExtract.AutoSize = True
        Me.lblRegistryExtract.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRegistryExtract.Font = New System.Drawing.Font("Tahoma", 7.25!)
        Me.lblRegistryExtract.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblRegistryExtract.Location = New System.Drawing.Point(18, 51)
        Me.lblRegistryExtract.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblRegistryExtract.Name = "lblRegistryExtract"
        Me.lblRegistryExtract.Size = New System.Drawing.Size(302, 12)
        Me.lblRegistryExtract.TabIndex = 233
        Me.lblRegistryExtract.Text = "(в выписке будут отражены только требования кредитора)"
        '
        'btnCreditorSelect
        '
        Me.btnCreditorSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreditorSelect.Enabled = False
        Me.btnCreditorSelect.Location = New System.Drawing.Point(325, 25)
        Me.btnCreditorSelect.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCreditorSelect.Name = "btnCreditorSelect"
        Me.btnCreditorSelect.Size = New System.Drawing.Size(75, 24)
        Me.btnCreditorSelect.TabIndex = 234
        Me.btnCreditorSelect.Text = "Выбрать.."
        Me.btnCreditorSelect.UseVisualStyleBackColor = True
        '
        'tbCreditorName
        '
        Me.tbCreditorName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCreditorName.Location = New System.Drawing.Point(18, 26)
        Me.tbCreditorName.Name = "tbCreditorName"
        Me.tbCreditorName.ReadOnly = True
        Me.tbCreditorName.Size = New System.Drawing.Size(302, 21)
        Me.tbCreditorName.TabIndex = 235
        '
        'tplRegistryInfo
        '
        Me.tplRegistryInfo.AutoSize = True
        Me.tplRegistryInfo.ColumnCount = 3
        Me.tplRegistryInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tplRegistryInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tplRegistryInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tplRegistryInfo.Controls.Add(Me.mtbDocumentDate, 1, 0)
        Me.tplRegistryInfo.Controls.Add(Me.cbOldRegistryHolder, 0, 1)
        Me.tplRegistryInfo.Controls.Add(Me.txtOldRegistryHolder, 0, 2)
        Me.tplRegistryInfo.Controls.Add(Me.lblSetDocumentDate, 0, 0)
        Me.tplRegistryInfo.Controls.Add(Me.dpDocumentDate, 2, 0)
        Me.tplRegistryInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tplRegistryInfo.Location = New System.Drawing.Point(0, 0)
        Me.tplRegistryInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tplRegistryInfo.Name = "tplRegistryInfo"
        Me.tplRegistryInfo.Padding = New System.Windows.Forms.Padding(15, 5, 15, 5)
        Me.tplRegistryInfo.RowCount = 3
        Me.tplRegistryInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tplRegistryInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tplRegistryInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tplRegistryInfo.Size = New System.Drawing.Size(417, 86)
        Me.tplRegistryInfo.TabIndex = 234
        '
        'lblSetDocumentDate
        '
        Me.lblSetDocumentDate.AutoSize = True
        Me.lblSetDocumentDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSetDocumentDate.Location = New System.Drawing.Point(18, 8)
        Me.lblSetDocumentDate.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSetDocumentDate.Name = "lblSetDocumentDate"
        Me.lblSetDocumentDate.Size = New System.Drawing.Size(163, 21)
        Me.lblSetDocumentDate.TabIndex = 11
        Me.lblSetDocumentDate.Text = "Сформировать реестр на дату"
        Me.lblSetDocumentDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dpDocumentDate
        '
        Me.dpDocumentDate.DateFormat = OBVEVO.Common.Util.DateFormat.dot
        Me.dpDocumentDate.Location = New System.Drawing.Point(291, 10)
        Me.dpDocumentDate.Margin = New System.Windows.Forms.Padding(5)
        Me.dpDocumentDate.Name = "dpDocumentDate"
        Me.dpDocumentDate.Size = New System.Drawing.Size(16, 16)
        Me.dpDocumentDate.TabIndex = 12
        '
        'tlpQueues
        '
        Me.tlpQueues.AutoSize = True
        Me.tlpQueues.ColumnCount = 1
        Me.tlpQueues.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpQueues.Controls.Add(Me.cbQueue1, 0, 2)
        Me.tlpQueues.Controls.Add(Me.cbQueueAll, 0, 1)
        Me.tlpQueues.Controls.Add(Me.cbQueue2, 0, 3)
        Me.tlpQueues.Controls.Add(Me.cbQueueB, 0, 5)
        Me.tlpQueues.Controls.Add(Me.cbQueue3, 0, 4)
        Me.tlpQueues.Controls.Add(Me.lblShowQueue, 0, 0)
        Me.tlpQueues.Controls.Add(Me.cbPriorLiquidationQuota, 0, 7)
        Me.tlpQueues.Controls.Add(Me.cbOutOfRegistry, 0, 6)
        Me.tlpQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpQueues.Location = New System.Drawing.Point(0, 86)
        Me.tlpQueues.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpQueues.Name = "tlpQueues"
        Me.tlpQueues.Padding = New System.Windows.Forms.Padding(15, 0, 15, 0)
        Me.tlpQueues.RowCount = 8
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.Size = New System.Drawing.Size(417, 182)
        Me.tlpQueues.TabIndex = 234
        '
        'lblShowQueue
        '
        Me.lblShowQueue.AutoSize = True
        Me.lblShowQueue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblShowQueue.Location = New System.Drawing.Point(18, 3)
        Me.lblShowQueue.Margin = New System.Windows.Forms.Padding(3)
        Me.lblShowQueue.Name = "lblShowQueue"
        Me.lblShowQueue.Size = New System.Drawing.Size(381, 13)
        Me.lblShowQueue.TabIndex = 6
        Me.lblShowQueue.Text = "Показать в реестре требования:"
        '
        'tlpDocumentFormat
        '
        Me.tlpDocumentFormat.AutoSize = True
        Me.tlpDocumentFormat.ColumnCount = 3
        Me.tlpDocumentFormat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDocumentFormat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDocumentFormat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDocumentFormat.Controls.Add(Me.rbtnPdf, 2, 0)
        Me.tlpDocumentFormat.Controls.Add(Me.lblDocumentFormat, 0, 0)
        Me.tlpDocumentFormat.Controls.Add(Me.cbCopyToStorage, 0, 1)
        Me.tlpDocumentFormat.Controls.Add(Me.rbtnWord, 1, 0)
        Me.tlpDocumentFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDocumentFormat.Location = New System.Drawing.Point(1, 431)
        Me.tlpDocumentFormat.Margin = New System.Windows.Forms.Padding(0, 5, 0, 10)
        Me.tlpDocumentFormat.Name = "tlpDocumentFormat"
        Me.tlpDocumentFormat.Padding = New System.Windows.Forms.Padding(15, 0, 40, 0)
        Me.tlpDocumentFormat.RowCount = 2
        Me.tlpDocumentFormat.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDocumentFormat.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDocumentFormat.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDocumentFormat.Size = New System.Drawing.Size(417, 59)
        Me.tlpDocumentFormat.TabIndex = 235
        '
        'rbtnPdf
        '
        Me.rbtnPdf.AutoSize = True
        Me.rbtnPdf.Location = New System.Drawing.Point(330, 3)
        Me.rbtnPdf.Name = "rbtnPdf"
        Me.rbtnPdf.Size = New System.Drawing.Size(44, 17)
        Me.rbtnPdf.TabIndex = 2
        Me.rbtnPdf.Text = "PDF"
        Me.rbtnPdf.UseVisualStyleBackColor = True
        '
        'lblDocumentFormat
        '
        Me.lblDocumentFormat.AutoSize = True
        Me.lblDocumentFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDocumentFormat.Location = New System.Drawing.Point(18, 3)
        Me.lblDocumentFormat.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDocumentFormat.Name = "lblDocumentFormat"
        Me.lblDocumentFormat.Size = New System.Drawing.Size(232, 17)
        Me.lblDocumentFormat.TabIndex = 0
        Me.lblDocumentFormat.Text = "Создать документ в формате:"
        Me.lblDocumentFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbtnWord
        '
        Me.rbtnWord.AutoSize = True
        Me.rbtnWord.Checked = True
        Me.rbtnWord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rbtnWord.Location = New System.Drawing.Point(256, 3)
        Me.rbtnWord.Name = "rbtnWord"
        Me.rbtnWord.Size = New System.Drawing.Size(68, 17)
        Me.rbtnWord.TabIndex = 1
        Me.rbtnWord.TabStop = True
        Me.rbtnWord.Text = "MS Word"
        Me.rbtnWord.UseVisualStyleBackColor = True
        '
        'tlpFooter
        '
        Me.tlpFooter.AutoSize = True
        Me.tlpFooter.ColumnCount = 2
        Me.tlpFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFooter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFooter.Controls.Add(Me.btnOk, 0, 0)
        Me.tlpFooter.Controls.Add(Me.btnCancel, 1, 0)
        Me.tlpFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFooter.Location = New System.Drawing.Point(1, 501)
        Me.tlpFooter.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpFooter.Name = "tlpFooter"
        Me.tlpFooter.RowCount = 1
        Me.tlpFooter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFooter.Size = New System.Drawing.Size(417, 44)
        Me.tlpFooter.TabIndex = 236
        '
        'FormRegistryParam
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(419, 546)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRegistryParam"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Формирование реестра кредиторов"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        Me.tlpAdditionInfo.ResumeLayout(False)
        Me.tlpAdditionInfo.PerformLayout()
        Me.tplRegistryInfo.ResumeLayout(False)
        Me.tplRegistryInfo.PerformLayout()
        Me.tlpQueues.ResumeLayout(False)
        Me.tlpQueues.PerformLayout()
        Me.tlpDocumentFormat.ResumeLayout(False)
        Me.tlpDocumentFormat.PerformLayout()
        Me.tlpFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cbCopyToStorage As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents txtOldRegistryHolder As System.Windows.Forms.TextBox
    Friend WithEvents cbOldRegistryHolder As System.Windows.Forms.CheckBox
    Friend WithEvents cbQueue1 As System.Windows.Forms.CheckBox
    Friend WithEvents cbQueue2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbQueue3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbOutOfRegistry As System.Windows.Forms.CheckBox
    Friend WithEvents cbQueueB As System.Windows.Forms.CheckBox
    Friend WithEvents cbQueueAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbRegistryExtract As System.Windows.Forms.CheckBox
    Friend WithEvents cbShowComments As System.Windows.Forms.CheckBox
    Friend WithEvents cbPriorLiquidationQuota As System.Windows.Forms.CheckBox
    Friend WithEvents cbAddManagerSign As System.Windows.Forms.CheckBox
    Friend WithEvents cbCheckSignCountForPercent As System.Windows.Forms.CheckBox
    Friend WithEvents mtbDocumentDate As System.Windows.Forms.MaskedTextBox
	Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents tlpQueues As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblShowQueue As System.Windows.Forms.Label
    Friend WithEvents tlpHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tplRegistryInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSetDocumentDate As System.Windows.Forms.Label
    Friend WithEvents tlpAdditionInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblRegistryExtract As System.Windows.Forms.Label
    Friend WithEvents tlpDocumentFormat As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDocumentFormat As System.Windows.Forms.Label
    Friend WithEvents dpDocumentDate As OBVEVO.Common.DatePicker
    Friend WithEvents rbtnPdf As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnWord As System.Windows.Forms.RadioButton
    Friend WithEvents btnCreditorSelect As System.Windows.Forms.Button
    Friend WithEvents tbCreditorName As System.Windows.Forms.TextBox
    Friend WithEvents tlpFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
#End Region
End Class
End Namespace
