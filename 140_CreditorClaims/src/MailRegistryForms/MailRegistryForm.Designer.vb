Namespace MailRegistryForms
Partial Class MailRegistryForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailRegistryForm))
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.btnGeneratePrMail = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpMain = New System.Windows.Forms.TabPage()
        Me.pnlRegistryAttach = New System.Windows.Forms.Panel()
        Me.btnGetPostalNumbers = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblDeclaredValue = New System.Windows.Forms.Label()
        Me.lblTotalWeight = New System.Windows.Forms.Label()
        Me.lblRecipientsCount = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblShippingNameValueEmpty = New System.Windows.Forms.Label()
        Me.lblShippingNameValue = New System.Windows.Forms.LinkLabel()
        Me.lblShippingAmountValue = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.mail_number = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sender = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.post_track_number = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.weight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.declared_amount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.type_envelope = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.lblShippingName = New System.Windows.Forms.Label()
        Me.lblShippingAmount = New System.Windows.Forms.Label()
        Me.pnlAttachControls = New System.Windows.Forms.Panel()
        Me.cbSaveInFileStorage = New System.Windows.Forms.CheckBox()
        Me.tlbRegistryControls = New System.Windows.Forms.ToolStrip()
        Me.btnEditMailOut = New System.Windows.Forms.ToolStripButton()
        Me.btnDeleteMailOut = New System.Windows.Forms.ToolStripButton()
        Me.btnPrintRegistry = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuPrintRegistryForm1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintRegistryForm2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintRegistryForm103 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintRegistryForm103xls = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnF103 = New System.Windows.Forms.Button()
        Me.btnEnvelopes = New System.Windows.Forms.Button()
        Me.btnNotifications = New System.Windows.Forms.Button()
        Me.pnlMailRegistryProps = New System.Windows.Forms.Panel()
        Me.lblTypeMail = New System.Windows.Forms.Label()
        Me.cmbTypeMail = New System.Windows.Forms.ComboBox()
        Me.pbNoReturn = New System.Windows.Forms.PictureBox()
        Me.lblNoReturn = New System.Windows.Forms.Label()
        Me.labelGram = New System.Windows.Forms.Label()
        Me.txtWeightType = New System.Windows.Forms.TextBox()
        Me.lblWeightType = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbOps = New System.Windows.Forms.ComboBox()
        Me.txtTypeEnvelopeReadOnly = New System.Windows.Forms.TextBox()
        Me.lblTypeEnvelope = New System.Windows.Forms.Label()
        Me.cmbTypeEnvelope = New System.Windows.Forms.ComboBox()
        Me.lblTypePayment = New System.Windows.Forms.Label()
        Me.cmbTypePayment = New System.Windows.Forms.ComboBox()
        Me.txtTypePaymentReadOnly = New System.Windows.Forms.TextBox()
        Me.lblTypeNotice = New System.Windows.Forms.Label()
        Me.linkPostTransaction = New System.Windows.Forms.LinkLabel()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.mtbSendDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.lblRegistryNumber = New System.Windows.Forms.Label()
        Me.txtRegistryNumber = New System.Windows.Forms.TextBox()
        Me.txtTypeMailReadonly = New System.Windows.Forms.TextBox()
        Me.cmbTypeNotice = New System.Windows.Forms.ComboBox()
        Me.txtTypeNoticeReadOnly = New System.Windows.Forms.TextBox()
        Me.cmbNoReturn = New System.Windows.Forms.ComboBox()
        Me.txtNoReturnReadonly = New System.Windows.Forms.TextBox()
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.dtpSendDate = New OBVEVO.Common.DatePicker()
        Me.pnlControls.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpMain.SuspendLayout()
        Me.pnlRegistryAttach.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAttachControls.SuspendLayout()
        Me.tlbRegistryControls.SuspendLayout()
        Me.pnlMailRegistryProps.SuspendLayout()
        CType(Me.pbNoReturn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnGeneratePrMail)
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOk)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(3, 599)
        Me.pnlControls.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(854, 28)
        Me.pnlControls.TabIndex = 1
        '
        'btnGeneratePrMail
        '
        Me.btnGeneratePrMail.Location = New System.Drawing.Point(3, 3)
        Me.btnGeneratePrMail.Name = "btnGeneratePrMail"
        Me.btnGeneratePrMail.Size = New System.Drawing.Size(493, 23)
        Me.btnGeneratePrMail.TabIndex = 23
        Me.btnGeneratePrMail.Text = "Создать файл для загрузки на сайт Почты России, сохранить реестр писем и закрыть " & _
            "окно"
        Me.btnGeneratePrMail.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(771, 3)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(77, 23)
        Me.btnCancel.TabIndex = 22
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(689, 3)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(77, 23)
        Me.btnOk.TabIndex = 21
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpMain)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(3, 3)
        Me.tabMain.Margin = New System.Windows.Forms.Padding(2)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(854, 596)
        Me.tabMain.TabIndex = 2
        '
        'tbpMain
        '
        Me.tbpMain.BackColor = System.Drawing.SystemColors.Control
        Me.tbpMain.Controls.Add(Me.pnlRegistryAttach)
        Me.tbpMain.Controls.Add(Me.pnlMailRegistryProps)
        Me.tbpMain.Location = New System.Drawing.Point(4, 24)
        Me.tbpMain.Margin = New System.Windows.Forms.Padding(2)
        Me.tbpMain.Name = "tbpMain"
        Me.tbpMain.Size = New System.Drawing.Size(846, 568)
        Me.tbpMain.TabIndex = 0
        Me.tbpMain.Text = "Общие"
        '
        'pnlRegistryAttach
        '
        Me.pnlRegistryAttach.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlRegistryAttach.Controls.Add(Me.btnGetPostalNumbers)
        Me.pnlRegistryAttach.Controls.Add(Me.Panel1)
        Me.pnlRegistryAttach.Controls.Add(Me.lblShippingNameValueEmpty)
        Me.pnlRegistryAttach.Controls.Add(Me.lblShippingNameValue)
        Me.pnlRegistryAttach.Controls.Add(Me.lblShippingAmountValue)
        Me.pnlRegistryAttach.Controls.Add(Me.DataGridView1)
        Me.pnlRegistryAttach.Controls.Add(Me.lblShippingName)
        Me.pnlRegistryAttach.Controls.Add(Me.lblShippingAmount)
        Me.pnlRegistryAttach.Controls.Add(Me.pnlAttachControls)
        Me.pnlRegistryAttach.Controls.Add(Me.btnF103)
        Me.pnlRegistryAttach.Controls.Add(Me.btnEnvelopes)
        Me.pnlRegistryAttach.Controls.Add(Me.btnNotifications)
        Me.pnlRegistryAttach.Location = New System.Drawing.Point(0, 240)
        Me.pnlRegistryAttach.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlRegistryAttach.Name = "pnlRegistryAttach"
        Me.pnlRegistryAttach.Size = New System.Drawing.Size(839, 328)
        Me.pnlRegistryAttach.TabIndex = 24
        '
        'btnGetPostalNumbers
        '
        Me.btnGetPostalNumbers.Location = New System.Drawing.Point(532, 283)
        Me.btnGetPostalNumbers.Name = "btnGetPostalNumbers"
        Me.btnGetPostalNumbers.Size = New System.Drawing.Size(307, 23)
        Me.btnGetPostalNumbers.TabIndex = 14
        Me.btnGetPostalNumbers.Text = "Создать партию отправлений на сайте Почты России"
        Me.btnGetPostalNumbers.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblDeclaredValue)
        Me.Panel1.Controls.Add(Me.lblTotalWeight)
        Me.Panel1.Controls.Add(Me.lblRecipientsCount)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(3, 249)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(836, 26)
        Me.Panel1.TabIndex = 23
        '
        'lblDeclaredValue
        '
        Me.lblDeclaredValue.AutoSize = True
        Me.lblDeclaredValue.Font = New System.Drawing.Font("Tahoma", 9.25!, System.Drawing.FontStyle.Bold)
        Me.lblDeclaredValue.Location = New System.Drawing.Point(656, 5)
        Me.lblDeclaredValue.Name = "lblDeclaredValue"
        Me.lblDeclaredValue.Size = New System.Drawing.Size(15, 16)
        Me.lblDeclaredValue.TabIndex = 3
        Me.lblDeclaredValue.Text = "0"
        '
        'lblTotalWeight
        '
        Me.lblTotalWeight.AutoSize = True
        Me.lblTotalWeight.Font = New System.Drawing.Font("Tahoma", 9.25!, System.Drawing.FontStyle.Bold)
        Me.lblTotalWeight.Location = New System.Drawing.Point(555, 5)
        Me.lblTotalWeight.Name = "lblTotalWeight"
        Me.lblTotalWeight.Size = New System.Drawing.Size(25, 16)
        Me.lblTotalWeight.TabIndex = 2
        Me.lblTotalWeight.Text = "0 г"
        '
        'lblRecipientsCount
        '
        Me.lblRecipientsCount.AutoSize = True
        Me.lblRecipientsCount.Font = New System.Drawing.Font("Tahoma", 9.25!, System.Drawing.FontStyle.Bold)
        Me.lblRecipientsCount.Location = New System.Drawing.Point(76, 4)
        Me.lblRecipientsCount.Name = "lblRecipientsCount"
        Me.lblRecipientsCount.Size = New System.Drawing.Size(90, 16)
        Me.lblRecipientsCount.TabIndex = 1
        Me.lblRecipientsCount.Text = "0 адресатов"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(18, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Итого"
        '
        'lblShippingNameValueEmpty
        '
        Me.lblShippingNameValueEmpty.AutoSize = True
        Me.lblShippingNameValueEmpty.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShippingNameValueEmpty.Location = New System.Drawing.Point(212, 309)
        Me.lblShippingNameValueEmpty.Name = "lblShippingNameValueEmpty"
        Me.lblShippingNameValueEmpty.Size = New System.Drawing.Size(17, 13)
        Me.lblShippingNameValueEmpty.TabIndex = 22
        Me.lblShippingNameValueEmpty.Text = "—"
        '
        'lblShippingNameValue
        '
        Me.lblShippingNameValue.AutoSize = True
        Me.lblShippingNameValue.Location = New System.Drawing.Point(212, 309)
        Me.lblShippingNameValue.Name = "lblShippingNameValue"
        Me.lblShippingNameValue.Size = New System.Drawing.Size(248, 13)
        Me.lblShippingNameValue.TabIndex = 18
        Me.lblShippingNameValue.TabStop = True
        Me.lblShippingNameValue.Text = "Ссылка на отправление на сайте почты россии"
        '
        'lblShippingAmountValue
        '
        Me.lblShippingAmountValue.AutoSize = True
        Me.lblShippingAmountValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShippingAmountValue.Location = New System.Drawing.Point(130, 283)
        Me.lblShippingAmountValue.Name = "lblShippingAmountValue"
        Me.lblShippingAmountValue.Size = New System.Drawing.Size(17, 13)
        Me.lblShippingAmountValue.TabIndex = 17
        Me.lblShippingAmountValue.Text = "—"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeight = 43
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.mail_number, Me.sender, Me.post_track_number, Me.weight, Me.declared_amount, Me.type_envelope})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.Location = New System.Drawing.Point(3, 33)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.RowHeadersWidth = 23
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(836, 214)
        Me.DataGridView1.TabIndex = 16
        '
        'mail_number
        '
        Me.mail_number.DataPropertyName = "mail_number"
        Me.mail_number.FillWeight = 5.0!
        Me.mail_number.HeaderText = "№ исх."
        Me.mail_number.Name = "mail_number"
        Me.mail_number.ReadOnly = True
        '
        'sender
        '
        Me.sender.DataPropertyName = "sender"
        Me.sender.FillWeight = 43.0!
        Me.sender.HeaderText = "Адресат"
        Me.sender.Name = "sender"
        Me.sender.ReadOnly = True
        '
        'post_track_number
        '
        Me.post_track_number.DataPropertyName = "post_track_number"
        Me.post_track_number.FillWeight = 14.0!
        Me.post_track_number.HeaderText = "ШПИ"
        Me.post_track_number.Name = "post_track_number"
        Me.post_track_number.ReadOnly = True
        '
        'weight
        '
        Me.weight.DataPropertyName = "weight"
        Me.weight.FillWeight = 12.0!
        Me.weight.HeaderText = "Вес, грамм"
        Me.weight.MaxInputLength = 3
        Me.weight.Name = "weight"
        '
        'declared_amount
        '
        Me.declared_amount.DataPropertyName = "declared_amount"
        DataGridViewCellStyle5.Format = "N2"
        Me.declared_amount.DefaultCellStyle = DataGridViewCellStyle5
        Me.declared_amount.FillWeight = 11.0!
        Me.declared_amount.HeaderText = "Объявленная ценность, руб"
        Me.declared_amount.Name = "declared_amount"
        Me.declared_amount.ReadOnly = True
        Me.declared_amount.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'type_envelope
        '
        Me.type_envelope.DataPropertyName = "type_envelope"
        Me.type_envelope.FillWeight = 11.0!
        Me.type_envelope.HeaderText = "Конверт"
        Me.type_envelope.Name = "type_envelope"
        Me.type_envelope.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.type_envelope.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'lblShippingName
        '
        Me.lblShippingName.AutoSize = True
        Me.lblShippingName.Location = New System.Drawing.Point(3, 309)
        Me.lblShippingName.Name = "lblShippingName"
        Me.lblShippingName.Size = New System.Drawing.Size(210, 13)
        Me.lblShippingName.TabIndex = 15
        Me.lblShippingName.Text = "На сайте Почта России создана партия:"
        '
        'lblShippingAmount
        '
        Me.lblShippingAmount.AutoSize = True
        Me.lblShippingAmount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShippingAmount.Location = New System.Drawing.Point(3, 283)
        Me.lblShippingAmount.Name = "lblShippingAmount"
        Me.lblShippingAmount.Size = New System.Drawing.Size(131, 13)
        Me.lblShippingAmount.TabIndex = 13
        Me.lblShippingAmount.Text = "Сумма за пересылку:"
        '
        'pnlAttachControls
        '
        Me.pnlAttachControls.Controls.Add(Me.cbSaveInFileStorage)
        Me.pnlAttachControls.Controls.Add(Me.tlbRegistryControls)
        Me.pnlAttachControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAttachControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlAttachControls.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlAttachControls.Name = "pnlAttachControls"
        Me.pnlAttachControls.Size = New System.Drawing.Size(839, 30)
        Me.pnlAttachControls.TabIndex = 0
        '
        'cbSaveInFileStorage
        '
        Me.cbSaveInFileStorage.AutoSize = True
        Me.cbSaveInFileStorage.Checked = True
        Me.cbSaveInFileStorage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSaveInFileStorage.Location = New System.Drawing.Point(258, 8)
        Me.cbSaveInFileStorage.Margin = New System.Windows.Forms.Padding(2)
        Me.cbSaveInFileStorage.Name = "cbSaveInFileStorage"
        Me.cbSaveInFileStorage.Size = New System.Drawing.Size(203, 17)
        Me.cbSaveInFileStorage.TabIndex = 1
        Me.cbSaveInFileStorage.Text = "Сохранить в файловом хранилище"
        Me.cbSaveInFileStorage.UseVisualStyleBackColor = True
        '
        'tlbRegistryControls
        '
        Me.tlbRegistryControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlbRegistryControls.ImageScalingSize = New System.Drawing.Size(24, 29)
        Me.tlbRegistryControls.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnEditMailOut, Me.btnDeleteMailOut, Me.btnPrintRegistry})
        Me.tlbRegistryControls.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tlbRegistryControls.Location = New System.Drawing.Point(0, 0)
        Me.tlbRegistryControls.Name = "tlbRegistryControls"
        Me.tlbRegistryControls.Padding = New System.Windows.Forms.Padding(4, 0, 1, 0)
        Me.tlbRegistryControls.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tlbRegistryControls.Size = New System.Drawing.Size(839, 30)
        Me.tlbRegistryControls.TabIndex = 0
        '
        'btnEditMailOut
        '
        Me.btnEditMailOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEditMailOut.Image = CType(resources.GetObject("btnEditMailOut.Image"), System.Drawing.Image)
        Me.btnEditMailOut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnEditMailOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEditMailOut.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.btnEditMailOut.Name = "btnEditMailOut"
        Me.btnEditMailOut.Size = New System.Drawing.Size(24, 24)
        Me.btnEditMailOut.Text = "Редактировать исходящее"
        '
        'btnDeleteMailOut
        '
        Me.btnDeleteMailOut.AutoSize = False
        Me.btnDeleteMailOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeleteMailOut.Image = CType(resources.GetObject("btnDeleteMailOut.Image"), System.Drawing.Image)
        Me.btnDeleteMailOut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnDeleteMailOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteMailOut.Name = "btnDeleteMailOut"
        Me.btnDeleteMailOut.Size = New System.Drawing.Size(28, 27)
        Me.btnDeleteMailOut.Text = "Удалить документ из реестра"
        '
        'btnPrintRegistry
        '
        Me.btnPrintRegistry.AutoSize = False
        Me.btnPrintRegistry.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrintRegistryForm1, Me.mnuPrintRegistryForm2, Me.mnuPrintRegistryForm103, Me.mnuPrintRegistryForm103xls})
        Me.btnPrintRegistry.Image = CType(resources.GetObject("btnPrintRegistry.Image"), System.Drawing.Image)
        Me.btnPrintRegistry.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPrintRegistry.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintRegistry.Name = "btnPrintRegistry"
        Me.btnPrintRegistry.Size = New System.Drawing.Size(190, 27)
        Me.btnPrintRegistry.Text = "Распечатать реестр"
        '
        'mnuPrintRegistryForm1
        '
        Me.mnuPrintRegistryForm1.Name = "mnuPrintRegistryForm1"
        Me.mnuPrintRegistryForm1.Size = New System.Drawing.Size(287, 22)
        Me.mnuPrintRegistryForm1.Text = "Форма реестра 1"
        '
        'mnuPrintRegistryForm2
        '
        Me.mnuPrintRegistryForm2.Name = "mnuPrintRegistryForm2"
        Me.mnuPrintRegistryForm2.Size = New System.Drawing.Size(287, 22)
        Me.mnuPrintRegistryForm2.Text = "Форма реестра 2"
        '
        'mnuPrintRegistryForm103
        '
        Me.mnuPrintRegistryForm103.Name = "mnuPrintRegistryForm103"
        Me.mnuPrintRegistryForm103.Size = New System.Drawing.Size(287, 22)
        Me.mnuPrintRegistryForm103.Text = "Форма реестра по форме Ф.103"
        '
        'mnuPrintRegistryForm103xls
        '
        Me.mnuPrintRegistryForm103xls.Name = "mnuPrintRegistryForm103xls"
        Me.mnuPrintRegistryForm103xls.Size = New System.Drawing.Size(287, 22)
        Me.mnuPrintRegistryForm103xls.Text = "Форма реестра по форме Ф.103 (Excel)"
        '
        'btnF103
        '
        Me.btnF103.Location = New System.Drawing.Point(553, 283)
        Me.btnF103.Name = "btnF103"
        Me.btnF103.Size = New System.Drawing.Size(86, 23)
        Me.btnF103.TabIndex = 21
        Me.btnF103.Text = "Форма 103"
        Me.btnF103.UseVisualStyleBackColor = True
        Me.btnF103.Visible = False
        '
        'btnEnvelopes
        '
        Me.btnEnvelopes.Location = New System.Drawing.Point(645, 283)
        Me.btnEnvelopes.Name = "btnEnvelopes"
        Me.btnEnvelopes.Size = New System.Drawing.Size(83, 23)
        Me.btnEnvelopes.TabIndex = 20
        Me.btnEnvelopes.Text = "Конверты"
        Me.btnEnvelopes.UseVisualStyleBackColor = True
        Me.btnEnvelopes.Visible = False
        '
        'btnNotifications
        '
        Me.btnNotifications.Location = New System.Drawing.Point(734, 283)
        Me.btnNotifications.Name = "btnNotifications"
        Me.btnNotifications.Size = New System.Drawing.Size(103, 23)
        Me.btnNotifications.TabIndex = 19
        Me.btnNotifications.Text = "Уведомления"
        Me.btnNotifications.UseVisualStyleBackColor = True
        Me.btnNotifications.Visible = False
        '
        'pnlMailRegistryProps
        '
        Me.pnlMailRegistryProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblTypeMail)
        Me.pnlMailRegistryProps.Controls.Add(Me.cmbTypeMail)
        Me.pnlMailRegistryProps.Controls.Add(Me.pbNoReturn)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblNoReturn)
        Me.pnlMailRegistryProps.Controls.Add(Me.labelGram)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtWeightType)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblWeightType)
        Me.pnlMailRegistryProps.Controls.Add(Me.Label3)
        Me.pnlMailRegistryProps.Controls.Add(Me.cbOps)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtTypeEnvelopeReadOnly)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblTypeEnvelope)
        Me.pnlMailRegistryProps.Controls.Add(Me.cmbTypeEnvelope)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblTypePayment)
        Me.pnlMailRegistryProps.Controls.Add(Me.cmbTypePayment)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtTypePaymentReadOnly)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblTypeNotice)
        Me.pnlMailRegistryProps.Controls.Add(Me.linkPostTransaction)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblNotes)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtNotes)
        Me.pnlMailRegistryProps.Controls.Add(Me.Label1)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtDocumentName)
        Me.pnlMailRegistryProps.Controls.Add(Me.mtbSendDate)
        Me.pnlMailRegistryProps.Controls.Add(Me.dtpSendDate)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblSendDate)
        Me.pnlMailRegistryProps.Controls.Add(Me.lblRegistryNumber)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtRegistryNumber)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtTypeMailReadonly)
        Me.pnlMailRegistryProps.Controls.Add(Me.cmbTypeNotice)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtTypeNoticeReadOnly)
        Me.pnlMailRegistryProps.Controls.Add(Me.cmbNoReturn)
        Me.pnlMailRegistryProps.Controls.Add(Me.txtNoReturnReadonly)
        Me.pnlMailRegistryProps.Location = New System.Drawing.Point(0, 0)
        Me.pnlMailRegistryProps.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlMailRegistryProps.Name = "pnlMailRegistryProps"
        Me.pnlMailRegistryProps.Size = New System.Drawing.Size(846, 252)
        Me.pnlMailRegistryProps.TabIndex = 23
        '
        'lblTypeMail
        '
        Me.lblTypeMail.AutoSize = True
        Me.lblTypeMail.Location = New System.Drawing.Point(6, 170)
        Me.lblTypeMail.Name = "lblTypeMail"
        Me.lblTypeMail.Size = New System.Drawing.Size(98, 13)
        Me.lblTypeMail.TabIndex = 51
        Me.lblTypeMail.Text = "Тип отправления:"
        '
        'cmbTypeMail
        '
        Me.cmbTypeMail.DisplayMember = "Key"
        Me.cmbTypeMail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeMail.DropDownWidth = 150
        Me.cmbTypeMail.FormattingEnabled = True
        Me.cmbTypeMail.Location = New System.Drawing.Point(110, 167)
        Me.cmbTypeMail.Name = "cmbTypeMail"
        Me.cmbTypeMail.Size = New System.Drawing.Size(153, 21)
        Me.cmbTypeMail.TabIndex = 50
        Me.cmbTypeMail.ValueMember = "Value"
        '
        'pbNoReturn
        '
        Me.pbNoReturn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbNoReturn.Location = New System.Drawing.Point(540, 197)
        Me.pbNoReturn.Margin = New System.Windows.Forms.Padding(0)
        Me.pbNoReturn.Name = "pbNoReturn"
        Me.pbNoReturn.Size = New System.Drawing.Size(16, 16)
        Me.pbNoReturn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbNoReturn.TabIndex = 49
        Me.pbNoReturn.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbNoReturn, resources.GetString("pbNoReturn.ToolTip"))
        '
        'lblNoReturn
        '
        Me.lblNoReturn.AutoSize = True
        Me.lblNoReturn.Location = New System.Drawing.Point(274, 197)
        Me.lblNoReturn.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNoReturn.Name = "lblNoReturn"
        Me.lblNoReturn.Size = New System.Drawing.Size(114, 13)
        Me.lblNoReturn.TabIndex = 48
        Me.lblNoReturn.Text = "Отметка о возврате:"
        '
        'labelGram
        '
        Me.labelGram.AutoSize = True
        Me.labelGram.Location = New System.Drawing.Point(768, 197)
        Me.labelGram.Name = "labelGram"
        Me.labelGram.Size = New System.Drawing.Size(16, 13)
        Me.labelGram.TabIndex = 46
        Me.labelGram.Text = "г."
        '
        'txtWeightType
        '
        Me.txtWeightType.Location = New System.Drawing.Point(709, 194)
        Me.txtWeightType.MaxLength = 3
        Me.txtWeightType.Name = "txtWeightType"
        Me.txtWeightType.Size = New System.Drawing.Size(53, 21)
        Me.txtWeightType.TabIndex = 45
        '
        'lblWeightType
        '
        Me.lblWeightType.AutoSize = True
        Me.lblWeightType.Location = New System.Drawing.Point(593, 197)
        Me.lblWeightType.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblWeightType.Name = "lblWeightType"
        Me.lblWeightType.Size = New System.Drawing.Size(114, 13)
        Me.lblWeightType.TabIndex = 43
        Me.lblWeightType.Text = "Вес письма в партии:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 142)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 13)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Отделение почтовой связи:"
        '
        'cbOps
        '
        Me.cbOps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOps.FormattingEnabled = True
        Me.cbOps.Location = New System.Drawing.Point(161, 140)
        Me.cbOps.Name = "cbOps"
        Me.cbOps.Size = New System.Drawing.Size(678, 21)
        Me.cbOps.TabIndex = 41
        '
        'txtTypeEnvelopeReadOnly
        '
        Me.txtTypeEnvelopeReadOnly.Location = New System.Drawing.Point(709, 167)
        Me.txtTypeEnvelopeReadOnly.Name = "txtTypeEnvelopeReadOnly"
        Me.txtTypeEnvelopeReadOnly.ReadOnly = True
        Me.txtTypeEnvelopeReadOnly.Size = New System.Drawing.Size(130, 21)
        Me.txtTypeEnvelopeReadOnly.TabIndex = 39
        Me.txtTypeEnvelopeReadOnly.Visible = False
        '
        'lblTypeEnvelope
        '
        Me.lblTypeEnvelope.AutoSize = True
        Me.lblTypeEnvelope.Location = New System.Drawing.Point(540, 170)
        Me.lblTypeEnvelope.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTypeEnvelope.Name = "lblTypeEnvelope"
        Me.lblTypeEnvelope.Size = New System.Drawing.Size(167, 13)
        Me.lblTypeEnvelope.TabIndex = 38
        Me.lblTypeEnvelope.Text = "Тип конверта для всей партии:"
        '
        'cmbTypeEnvelope
        '
        Me.cmbTypeEnvelope.DisplayMember = "Value"
        Me.cmbTypeEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeEnvelope.FormattingEnabled = True
        Me.cmbTypeEnvelope.Location = New System.Drawing.Point(709, 167)
        Me.cmbTypeEnvelope.Name = "cmbTypeEnvelope"
        Me.cmbTypeEnvelope.Size = New System.Drawing.Size(130, 21)
        Me.cmbTypeEnvelope.TabIndex = 37
        Me.cmbTypeEnvelope.ValueMember = "Key"
        '
        'lblTypePayment
        '
        Me.lblTypePayment.AutoSize = True
        Me.lblTypePayment.Location = New System.Drawing.Point(16, 197)
        Me.lblTypePayment.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTypePayment.Name = "lblTypePayment"
        Me.lblTypePayment.Size = New System.Drawing.Size(88, 13)
        Me.lblTypePayment.TabIndex = 35
        Me.lblTypePayment.Text = "Способ оплаты:"
        '
        'cmbTypePayment
        '
        Me.cmbTypePayment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypePayment.FormattingEnabled = True
        Me.cmbTypePayment.Location = New System.Drawing.Point(110, 194)
        Me.cmbTypePayment.Name = "cmbTypePayment"
        Me.cmbTypePayment.Size = New System.Drawing.Size(153, 21)
        Me.cmbTypePayment.TabIndex = 34
        '
        'txtTypePaymentReadOnly
        '
        Me.txtTypePaymentReadOnly.Location = New System.Drawing.Point(110, 194)
        Me.txtTypePaymentReadOnly.Name = "txtTypePaymentReadOnly"
        Me.txtTypePaymentReadOnly.ReadOnly = True
        Me.txtTypePaymentReadOnly.Size = New System.Drawing.Size(153, 21)
        Me.txtTypePaymentReadOnly.TabIndex = 36
        Me.txtTypePaymentReadOnly.Visible = False
        '
        'lblTypeNotice
        '
        Me.lblTypeNotice.AutoSize = True
        Me.lblTypeNotice.Location = New System.Drawing.Point(289, 170)
        Me.lblTypeNotice.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTypeNotice.Name = "lblTypeNotice"
        Me.lblTypeNotice.Size = New System.Drawing.Size(99, 13)
        Me.lblTypeNotice.TabIndex = 32
        Me.lblTypeNotice.Text = "Тип уведомлений:"
        '
        'linkPostTransaction
        '
        Me.linkPostTransaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkPostTransaction.AutoSize = True
        Me.linkPostTransaction.Location = New System.Drawing.Point(107, 223)
        Me.linkPostTransaction.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.linkPostTransaction.Name = "linkPostTransaction"
        Me.linkPostTransaction.Size = New System.Drawing.Size(79, 13)
        Me.linkPostTransaction.TabIndex = 30
        Me.linkPostTransaction.TabStop = True
        Me.linkPostTransaction.Text = "Почтовый чек"
        Me.linkPostTransaction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNotes
        '
        Me.lblNotes.AutoSize = True
        Me.lblNotes.Location = New System.Drawing.Point(52, 59)
        Me.lblNotes.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(53, 13)
        Me.lblNotes.TabIndex = 26
        Me.lblNotes.Text = "Заметки:"
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(110, 58)
        Me.txtNotes.Margin = New System.Windows.Forms.Padding(2)
        Me.txtNotes.MaxLength = 2000
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(729, 77)
        Me.txtNotes.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 34)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Наименование:"
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDocumentName.Location = New System.Drawing.Point(110, 31)
        Me.txtDocumentName.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDocumentName.Name = "txtDocumentName"
        Me.txtDocumentName.Size = New System.Drawing.Size(729, 21)
        Me.txtDocumentName.TabIndex = 23
        '
        'mtbSendDate
        '
        Me.mtbSendDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mtbSendDate.Location = New System.Drawing.Point(723, 6)
        Me.mtbSendDate.Margin = New System.Windows.Forms.Padding(2)
        Me.mtbSendDate.Mask = "00/00/0000"
        Me.mtbSendDate.Name = "mtbSendDate"
        Me.mtbSendDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbSendDate.TabIndex = 15
        '
        'lblSendDate
        '
        Me.lblSendDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSendDate.AutoSize = True
        Me.lblSendDate.Location = New System.Drawing.Point(601, 9)
        Me.lblSendDate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(106, 13)
        Me.lblSendDate.TabIndex = 14
        Me.lblSendDate.Text = "Дата отправления:"
        '
        'lblRegistryNumber
        '
        Me.lblRegistryNumber.AutoSize = True
        Me.lblRegistryNumber.Location = New System.Drawing.Point(3, 9)
        Me.lblRegistryNumber.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblRegistryNumber.Name = "lblRegistryNumber"
        Me.lblRegistryNumber.Size = New System.Drawing.Size(102, 13)
        Me.lblRegistryNumber.TabIndex = 13
        Me.lblRegistryNumber.Text = "Исходящий номер:"
        '
        'txtRegistryNumber
        '
        Me.txtRegistryNumber.Location = New System.Drawing.Point(110, 6)
        Me.txtRegistryNumber.Margin = New System.Windows.Forms.Padding(2)
        Me.txtRegistryNumber.Name = "txtRegistryNumber"
        Me.txtRegistryNumber.Size = New System.Drawing.Size(105, 21)
        Me.txtRegistryNumber.TabIndex = 12
        '
        'txtTypeMailReadonly
        '
        Me.txtTypeMailReadonly.Enabled = False
        Me.txtTypeMailReadonly.Location = New System.Drawing.Point(110, 167)
        Me.txtTypeMailReadonly.Name = "txtTypeMailReadonly"
        Me.txtTypeMailReadonly.ReadOnly = True
        Me.txtTypeMailReadonly.Size = New System.Drawing.Size(153, 21)
        Me.txtTypeMailReadonly.TabIndex = 52
        Me.txtTypeMailReadonly.Text = "Не проставлен"
        Me.txtTypeMailReadonly.Visible = False
        '
        'cmbTypeNotice
        '
        Me.cmbTypeNotice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeNotice.FormattingEnabled = True
        Me.cmbTypeNotice.Location = New System.Drawing.Point(393, 167)
        Me.cmbTypeNotice.Name = "cmbTypeNotice"
        Me.cmbTypeNotice.Size = New System.Drawing.Size(141, 21)
        Me.cmbTypeNotice.TabIndex = 31
        '
        'txtTypeNoticeReadOnly
        '
        Me.txtTypeNoticeReadOnly.Location = New System.Drawing.Point(393, 167)
        Me.txtTypeNoticeReadOnly.Name = "txtTypeNoticeReadOnly"
        Me.txtTypeNoticeReadOnly.Size = New System.Drawing.Size(141, 21)
        Me.txtTypeNoticeReadOnly.TabIndex = 33
        '
        'cmbNoReturn
        '
        Me.cmbNoReturn.DisplayMember = "Value"
        Me.cmbNoReturn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNoReturn.FormattingEnabled = True
        Me.cmbNoReturn.Location = New System.Drawing.Point(393, 194)
        Me.cmbNoReturn.Name = "cmbNoReturn"
        Me.cmbNoReturn.Size = New System.Drawing.Size(141, 21)
        Me.cmbNoReturn.TabIndex = 47
        Me.cmbNoReturn.ValueMember = "Key"
        '
        'txtNoReturnReadonly
        '
        Me.txtNoReturnReadonly.Location = New System.Drawing.Point(393, 193)
        Me.txtNoReturnReadonly.Name = "txtNoReturnReadonly"
        Me.txtNoReturnReadonly.ReadOnly = True
        Me.txtNoReturnReadonly.Size = New System.Drawing.Size(141, 21)
        Me.txtNoReturnReadonly.TabIndex = 53
        Me.txtNoReturnReadonly.Visible = False
        '
        'ttHelp
        '
        Me.ttHelp.AutomaticDelay = 0
        Me.ttHelp.AutoPopDelay = 20000
        Me.ttHelp.InitialDelay = 0
        Me.ttHelp.ReshowDelay = 0
        '
        'dtpSendDate
        '
        Me.dtpSendDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.[Default]
        Me.dtpSendDate.Location = New System.Drawing.Point(821, 8)
        Me.dtpSendDate.Margin = New System.Windows.Forms.Padding(2)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 16
        '
        'FormMailRegistryProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(860, 630)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlControls)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailRegistryProps"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Реестр исходящей корреспонденции"
        Me.pnlControls.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tbpMain.ResumeLayout(False)
        Me.pnlRegistryAttach.ResumeLayout(False)
        Me.pnlRegistryAttach.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAttachControls.ResumeLayout(False)
        Me.pnlAttachControls.PerformLayout()
        Me.tlbRegistryControls.ResumeLayout(False)
        Me.tlbRegistryControls.PerformLayout()
        Me.pnlMailRegistryProps.ResumeLayout(False)
        Me.pnlMailRegistryProps.PerformLayout()
        CType(Me.pbNoReturn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
