Namespace MailOutProps
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailOutPropsForm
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
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.btnAddMore = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpMailOutProps = New System.Windows.Forms.TabPage()
        Me.pnlTextComponents = New System.Windows.Forms.Panel()
        Me.tplTextComponents = New System.Windows.Forms.TableLayoutPanel()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.lblMeasures = New System.Windows.Forms.Label()
        Me.txtMeasureText = New System.Windows.Forms.TextBox()
        Me.lblMailOutComment = New System.Windows.Forms.Label()
        Me.txtMailOutComment = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.pnlReportSettings = New System.Windows.Forms.Panel()
        Me.cbInReportApplications = New System.Windows.Forms.CheckBox()
        Me.flpIncludeInMailSection = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbInReportOtherData = New System.Windows.Forms.CheckBox()
        Me.iconQuestionCheckboxDisabled = New System.Windows.Forms.PictureBox()
        Me.cbInReportMeasures = New System.Windows.Forms.CheckBox()
        Me.lblInReport = New System.Windows.Forms.Label()
        Me.pnlMailPropsControl = New System.Windows.Forms.Panel()
        Me.lblCalendarDays = New System.Windows.Forms.Label()
        Me.dtResponseWaitingDate = New OBVEVO.Common.DatePicker()
        Me.mtbResponseWaitingDate = New System.Windows.Forms.MaskedTextBox()
        Me.cbResponseWaiting = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboTypeRequest = New System.Windows.Forms.ComboBox()
        Me.dtpReceiptDate = New OBVEVO.Common.DatePicker()
        Me.cbReturn = New System.Windows.Forms.CheckBox()
        Me.lblDeliveryDate = New System.Windows.Forms.Label()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.mtbSendDate = New System.Windows.Forms.MaskedTextBox()
        Me.dtpSendDate = New OBVEVO.Common.DatePicker()
        Me.mtbReceiptDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblDeliveryAddress = New System.Windows.Forms.Label()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.linkRecipient = New OBVEVO.UIBase.UCObjectPicker()
        Me.lblMailNumber = New System.Windows.Forms.Label()
        Me.txtMailNumber = New System.Windows.Forms.TextBox()
        Me.txtDeliveryAddress = New System.Windows.Forms.TextBox()
        Me.lblRecipient = New System.Windows.Forms.Label()
        Me.pnlReplyControls = New System.Windows.Forms.Panel()
        Me.linkedMailIn = New System.Windows.Forms.LinkLabel()
        Me.cbWithOutReply = New System.Windows.Forms.CheckBox()
        Me.lblComboReplyInfo = New System.Windows.Forms.Label()
        Me.comboReply = New System.Windows.Forms.Integration.ElementHost()
        Me._replySearchControl = New OBVEVO.UIBase.UCSelectSearch()
        Me.lblComboReply = New System.Windows.Forms.Label()
        Me.tbpPostAttr = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDeclaredAmount = New System.Windows.Forms.TextBox()
        Me.lblTypeShipmentValue = New System.Windows.Forms.Label()
        Me.txtTypeEnvelopeReadOnly = New System.Windows.Forms.TextBox()
        Me.txtPostTrackNumber = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.linkOpenPostWebsite = New System.Windows.Forms.LinkLabel()
        Me.linkPostTransaction = New System.Windows.Forms.LinkLabel()
        Me.lblTypeNotifyValue = New System.Windows.Forms.Label()
        Me.lblTypeNotify = New System.Windows.Forms.Label()
        Me.linklblPostalNumberValue = New System.Windows.Forms.LinkLabel()
        Me.lblShippingAmountValue = New System.Windows.Forms.Label()
        Me.lblWeightValue = New System.Windows.Forms.Label()
        Me.lblDivider = New System.Windows.Forms.Label()
        Me.lblPostalNumber = New System.Windows.Forms.Label()
        Me.lblShippingAmount = New System.Windows.Forms.Label()
        Me.lblDeclaredAmount = New System.Windows.Forms.Label()
        Me.lblWeight = New System.Windows.Forms.Label()
        Me.lblTypeShipment = New System.Windows.Forms.Label()
        Me.cmbTypeEnvelope = New System.Windows.Forms.ComboBox()
        Me.tbpAttacedFiles = New System.Windows.Forms.TabPage()
        Me.btnEVRONO = New System.Windows.Forms.Button()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.lblDelete = New System.Windows.Forms.Label()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.tbpPostApi = New System.Windows.Forms.TabPage()
        Me.apiTabContent = New ManagerProcedureForms.ApiTabControl()
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipInMailSection = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlControls.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpMailOutProps.SuspendLayout()
        Me.pnlTextComponents.SuspendLayout()
        Me.tplTextComponents.SuspendLayout()
        Me.pnlReportSettings.SuspendLayout()
        Me.flpIncludeInMailSection.SuspendLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMailPropsControl.SuspendLayout()
        Me.pnlReplyControls.SuspendLayout()
        Me.tbpPostAttr.SuspendLayout()
        Me.tbpAttacedFiles.SuspendLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpPostApi.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnAddMore)
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOk)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(0, 565)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(650, 35)
        Me.pnlControls.TabIndex = 0
        '
        'btnAddMore
        '
        Me.btnAddMore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddMore.AutoSize = True
        Me.btnAddMore.Location = New System.Drawing.Point(7, 6)
        Me.btnAddMore.Name = "btnAddMore"
        Me.btnAddMore.Size = New System.Drawing.Size(157, 24)
        Me.btnAddMore.TabIndex = 22
        Me.btnAddMore.Text = "Сохранить и добавить еще"
        Me.btnAddMore.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(545, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(443, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 20
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpMailOutProps)
        Me.tabMain.Controls.Add(Me.tbpPostAttr)
        Me.tabMain.Controls.Add(Me.tbpAttacedFiles)
        Me.tabMain.Controls.Add(Me.tbpPostApi)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(650, 565)
        Me.tabMain.TabIndex = 99
        '
        'tbpMailOutProps
        '
        Me.tbpMailOutProps.BackColor = System.Drawing.SystemColors.Control
        Me.tbpMailOutProps.Controls.Add(Me.pnlTextComponents)
        Me.tbpMailOutProps.Controls.Add(Me.pnlReportSettings)
        Me.tbpMailOutProps.Controls.Add(Me.pnlMailPropsControl)
        Me.tbpMailOutProps.Controls.Add(Me.pnlReplyControls)
        Me.tbpMailOutProps.Location = New System.Drawing.Point(4, 24)
        Me.tbpMailOutProps.Name = "tbpMailOutProps"
        Me.tbpMailOutProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpMailOutProps.Size = New System.Drawing.Size(642, 537)
        Me.tbpMailOutProps.TabIndex = 0
        Me.tbpMailOutProps.Text = "Общие"
        '
        'pnlTextComponents
        '
        Me.pnlTextComponents.Controls.Add(Me.tplTextComponents)
        Me.pnlTextComponents.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTextComponents.Location = New System.Drawing.Point(3, 308)
        Me.pnlTextComponents.Name = "pnlTextComponents"
        Me.pnlTextComponents.Size = New System.Drawing.Size(636, 311)
        Me.pnlTextComponents.TabIndex = 127
        '
        'tplTextComponents
        '
        Me.tplTextComponents.ColumnCount = 2
        Me.tplTextComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.54088!))
        Me.tplTextComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.45912!))
        Me.tplTextComponents.Controls.Add(Me.lblNotes, 0, 2)
        Me.tplTextComponents.Controls.Add(Me.lblMeasures, 0, 0)
        Me.tplTextComponents.Controls.Add(Me.txtMeasureText, 1, 0)
        Me.tplTextComponents.Controls.Add(Me.lblMailOutComment, 0, 1)
        Me.tplTextComponents.Controls.Add(Me.txtMailOutComment, 1, 1)
        Me.tplTextComponents.Controls.Add(Me.txtNotes, 1, 2)
        Me.tplTextComponents.Dock = System.Windows.Forms.DockStyle.Top
        Me.tplTextComponents.Location = New System.Drawing.Point(0, 0)
        Me.tplTextComponents.Name = "tplTextComponents"
        Me.tplTextComponents.RowCount = 3
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 87.0!))
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.tplTextComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.tplTextComponents.Size = New System.Drawing.Size(636, 205)
        Me.tplTextComponents.TabIndex = 0
        '
        'lblNotes
        '
        Me.lblNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotes.Location = New System.Drawing.Point(3, 145)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblNotes.Size = New System.Drawing.Size(131, 60)
        Me.lblNotes.TabIndex = 126
        Me.lblNotes.Text = "Заметки:"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblMeasures
        '
        Me.lblMeasures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMeasures.Location = New System.Drawing.Point(3, 0)
        Me.lblMeasures.Name = "lblMeasures"
        Me.lblMeasures.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblMeasures.Size = New System.Drawing.Size(131, 87)
        Me.lblMeasures.TabIndex = 120
        Me.lblMeasures.Text = "Формулировка" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в отчете АУ:"
        Me.lblMeasures.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMeasureText
        '
        Me.txtMeasureText.AcceptsReturn = True
        Me.txtMeasureText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMeasureText.Location = New System.Drawing.Point(140, 3)
        Me.txtMeasureText.Multiline = True
        Me.txtMeasureText.Name = "txtMeasureText"
        Me.txtMeasureText.Size = New System.Drawing.Size(493, 81)
        Me.txtMeasureText.TabIndex = 121
        '
        'lblMailOutComment
        '
        Me.lblMailOutComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMailOutComment.Location = New System.Drawing.Point(3, 87)
        Me.lblMailOutComment.Name = "lblMailOutComment"
        Me.lblMailOutComment.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblMailOutComment.Size = New System.Drawing.Size(131, 58)
        Me.lblMailOutComment.TabIndex = 124
        Me.lblMailOutComment.Text = "Комментарий" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "к исходящему:"
        Me.lblMailOutComment.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMailOutComment
        '
        Me.txtMailOutComment.AcceptsReturn = True
        Me.txtMailOutComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMailOutComment.Location = New System.Drawing.Point(140, 90)
        Me.txtMailOutComment.Multiline = True
        Me.txtMailOutComment.Name = "txtMailOutComment"
        Me.txtMailOutComment.Size = New System.Drawing.Size(493, 52)
        Me.txtMailOutComment.TabIndex = 125
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNotes.ForeColor = System.Drawing.Color.Black
        Me.txtNotes.Location = New System.Drawing.Point(140, 148)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(493, 54)
        Me.txtNotes.TabIndex = 127
        '
        'pnlReportSettings
        '
        Me.pnlReportSettings.Controls.Add(Me.cbInReportApplications)
        Me.pnlReportSettings.Controls.Add(Me.flpIncludeInMailSection)
        Me.pnlReportSettings.Controls.Add(Me.cbInReportMeasures)
        Me.pnlReportSettings.Controls.Add(Me.lblInReport)
        Me.pnlReportSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReportSettings.Location = New System.Drawing.Point(3, 258)
        Me.pnlReportSettings.Name = "pnlReportSettings"
        Me.pnlReportSettings.Size = New System.Drawing.Size(636, 50)
        Me.pnlReportSettings.TabIndex = 128
        '
        'cbInReportApplications
        '
        Me.cbInReportApplications.AutoSize = True
        Me.cbInReportApplications.Location = New System.Drawing.Point(211, 27)
        Me.cbInReportApplications.Name = "cbInReportApplications"
        Me.cbInReportApplications.Size = New System.Drawing.Size(243, 17)
        Me.cbInReportApplications.TabIndex = 129
        Me.cbInReportApplications.Text = "Добавить к списку приложений отчета АУ"
        Me.cbInReportApplications.UseVisualStyleBackColor = True
        Me.cbInReportApplications.Visible = False
        '
        'flpIncludeInMailSection
        '
        Me.flpIncludeInMailSection.Controls.Add(Me.cbInReportOtherData)
        Me.flpIncludeInMailSection.Controls.Add(Me.iconQuestionCheckboxDisabled)
        Me.flpIncludeInMailSection.Location = New System.Drawing.Point(401, 5)
        Me.flpIncludeInMailSection.Name = "flpIncludeInMailSection"
        Me.flpIncludeInMailSection.Size = New System.Drawing.Size(230, 20)
        Me.flpIncludeInMailSection.TabIndex = 128
        '
        'cbInReportOtherData
        '
        Me.cbInReportOtherData.AutoSize = True
        Me.cbInReportOtherData.Location = New System.Drawing.Point(3, 3)
        Me.cbInReportOtherData.Name = "cbInReportOtherData"
        Me.cbInReportOtherData.Size = New System.Drawing.Size(104, 17)
        Me.cbInReportOtherData.TabIndex = 128
        Me.cbInReportOtherData.Text = "Иные сведения"
        Me.cbInReportOtherData.UseVisualStyleBackColor = True
        '
        'iconQuestionCheckboxDisabled
        '
        Me.iconQuestionCheckboxDisabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconQuestionCheckboxDisabled.Location = New System.Drawing.Point(110, 0)
        Me.iconQuestionCheckboxDisabled.Margin = New System.Windows.Forms.Padding(0)
        Me.iconQuestionCheckboxDisabled.Name = "iconQuestionCheckboxDisabled"
        Me.iconQuestionCheckboxDisabled.Size = New System.Drawing.Size(16, 16)
        Me.iconQuestionCheckboxDisabled.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.iconQuestionCheckboxDisabled.TabIndex = 129
        Me.iconQuestionCheckboxDisabled.TabStop = False
        Me.tipInMailSection.SetToolTip(Me.iconQuestionCheckboxDisabled, "Для того, чтобы чек-бокс «Иные сведения» стал активен, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "установите чек-бокс «Исходящая/входящая корреспонденция» " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в настройках формирования иных сведений в отчете АУ")
        '
        'cbInReportMeasures
        '
        Me.cbInReportMeasures.AutoSize = True
        Me.cbInReportMeasures.Location = New System.Drawing.Point(211, 6)
        Me.cbInReportMeasures.Name = "cbInReportMeasures"
        Me.cbInReportMeasures.Size = New System.Drawing.Size(195, 17)
        Me.cbInReportMeasures.TabIndex = 126
        Me.cbInReportMeasures.Text = "Меры по сохранности имущества"
        Me.cbInReportMeasures.UseVisualStyleBackColor = True
        '
        'lblInReport
        '
        Me.lblInReport.AutoSize = True
        Me.lblInReport.Location = New System.Drawing.Point(11, 7)
        Me.lblInReport.Name = "lblInReport"
        Me.lblInReport.Size = New System.Drawing.Size(194, 13)
        Me.lblInReport.TabIndex = 125
        Me.lblInReport.Text = "Отображать в отчете АУ в разделе:"
        '
        'pnlMailPropsControl
        '
        Me.pnlMailPropsControl.Controls.Add(Me.lblCalendarDays)
        Me.pnlMailPropsControl.Controls.Add(Me.dtResponseWaitingDate)
        Me.pnlMailPropsControl.Controls.Add(Me.mtbResponseWaitingDate)
        Me.pnlMailPropsControl.Controls.Add(Me.cbResponseWaiting)
        Me.pnlMailPropsControl.Controls.Add(Me.Label3)
        Me.pnlMailPropsControl.Controls.Add(Me.comboTypeRequest)
        Me.pnlMailPropsControl.Controls.Add(Me.dtpReceiptDate)
        Me.pnlMailPropsControl.Controls.Add(Me.cbReturn)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDeliveryDate)
        Me.pnlMailPropsControl.Controls.Add(Me.lblSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.mtbSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.dtpSendDate)
        Me.pnlMailPropsControl.Controls.Add(Me.mtbReceiptDate)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDeliveryAddress)
        Me.pnlMailPropsControl.Controls.Add(Me.lblDocumentName)
        Me.pnlMailPropsControl.Controls.Add(Me.txtDocumentName)
        Me.pnlMailPropsControl.Controls.Add(Me.linkRecipient)
        Me.pnlMailPropsControl.Controls.Add(Me.lblMailNumber)
        Me.pnlMailPropsControl.Controls.Add(Me.txtMailNumber)
        Me.pnlMailPropsControl.Controls.Add(Me.txtDeliveryAddress)
        Me.pnlMailPropsControl.Controls.Add(Me.lblRecipient)
        Me.pnlMailPropsControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMailPropsControl.Location = New System.Drawing.Point(3, 77)
        Me.pnlMailPropsControl.Name = "pnlMailPropsControl"
        Me.pnlMailPropsControl.Size = New System.Drawing.Size(636, 181)
        Me.pnlMailPropsControl.TabIndex = 126
        '
        'lblCalendarDays
        '
        Me.lblCalendarDays.AutoSize = True
        Me.lblCalendarDays.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblCalendarDays.Location = New System.Drawing.Point(526, 128)
        Me.lblCalendarDays.Name = "lblCalendarDays"
        Me.lblCalendarDays.Size = New System.Drawing.Size(78, 13)
        Me.lblCalendarDays.TabIndex = 156
        Me.lblCalendarDays.Text = "(Кол-во дней)"
        '
        'dtResponseWaitingDate
        '
        Me.dtResponseWaitingDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dtResponseWaitingDate.Location = New System.Drawing.Point(501, 127)
        Me.dtResponseWaitingDate.Name = "dtResponseWaitingDate"
        Me.dtResponseWaitingDate.Size = New System.Drawing.Size(16, 16)
        Me.dtResponseWaitingDate.TabIndex = 155
        '
        'mtbResponseWaitingDate
        '
        Me.mtbResponseWaitingDate.Location = New System.Drawing.Point(398, 126)
        Me.mtbResponseWaitingDate.Mask = "00/00/0000"
        Me.mtbResponseWaitingDate.Name = "mtbResponseWaitingDate"
        Me.mtbResponseWaitingDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbResponseWaitingDate.TabIndex = 154
        '
        'cbResponseWaiting
        '
        Me.cbResponseWaiting.AutoSize = True
        Me.cbResponseWaiting.Location = New System.Drawing.Point(264, 129)
        Me.cbResponseWaiting.Name = "cbResponseWaiting"
        Me.cbResponseWaiting.Size = New System.Drawing.Size(135, 17)
        Me.cbResponseWaiting.TabIndex = 153
        Me.cbResponseWaiting.Text = "ожидается ответ до:"
        Me.cbResponseWaiting.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(277, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 146
        Me.Label3.Text = "Тип документа:"
        '
        'comboTypeRequest
        '
        Me.comboTypeRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTypeRequest.FormattingEnabled = True
        Me.comboTypeRequest.ItemHeight = 13
        Me.comboTypeRequest.Location = New System.Drawing.Point(370, 6)
        Me.comboTypeRequest.Name = "comboTypeRequest"
        Me.comboTypeRequest.Size = New System.Drawing.Size(263, 21)
        Me.comboTypeRequest.TabIndex = 127
        '
        'dtpReceiptDate
        '
        Me.dtpReceiptDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dtpReceiptDate.Location = New System.Drawing.Point(242, 153)
        Me.dtpReceiptDate.Name = "dtpReceiptDate"
        Me.dtpReceiptDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpReceiptDate.TabIndex = 135
        '
        'cbReturn
        '
        Me.cbReturn.AutoSize = True
        Me.cbReturn.Location = New System.Drawing.Point(264, 155)
        Me.cbReturn.Name = "cbReturn"
        Me.cbReturn.Size = New System.Drawing.Size(88, 17)
        Me.cbReturn.TabIndex = 136
        Me.cbReturn.Text = "Возвращено"
        Me.cbReturn.UseVisualStyleBackColor = True
        '
        'lblDeliveryDate
        '
        Me.lblDeliveryDate.AutoSize = True
        Me.lblDeliveryDate.Location = New System.Drawing.Point(42, 155)
        Me.lblDeliveryDate.Name = "lblDeliveryDate"
        Me.lblDeliveryDate.Size = New System.Drawing.Size(94, 13)
        Me.lblDeliveryDate.TabIndex = 145
        Me.lblDeliveryDate.Text = "Дата получения:"
        '
        'lblSendDate
        '
        Me.lblSendDate.AutoSize = True
        Me.lblSendDate.Location = New System.Drawing.Point(48, 128)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(88, 13)
        Me.lblSendDate.TabIndex = 144
        Me.lblSendDate.Text = "Дата отправки:"
        '
        'mtbSendDate
        '
        Me.mtbSendDate.Location = New System.Drawing.Point(139, 126)
        Me.mtbSendDate.Mask = "00/00/0000"
        Me.mtbSendDate.Name = "mtbSendDate"
        Me.mtbSendDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbSendDate.TabIndex = 131
        '
        'dtpSendDate
        '
        Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dtpSendDate.Location = New System.Drawing.Point(242, 127)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 132
        '
        'mtbReceiptDate
        '
        Me.mtbReceiptDate.Location = New System.Drawing.Point(139, 152)
        Me.mtbReceiptDate.Mask = "00/00/0000"
        Me.mtbReceiptDate.Name = "mtbReceiptDate"
        Me.mtbReceiptDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbReceiptDate.TabIndex = 134
        '
        'lblDeliveryAddress
        '
        Me.lblDeliveryAddress.AutoSize = True
        Me.lblDeliveryAddress.Location = New System.Drawing.Point(43, 86)
        Me.lblDeliveryAddress.Name = "lblDeliveryAddress"
        Me.lblDeliveryAddress.Size = New System.Drawing.Size(93, 13)
        Me.lblDeliveryAddress.TabIndex = 143
        Me.lblDeliveryAddress.Text = "Адрес доставки:"
        '
        'lblDocumentName
        '
        Me.lblDocumentName.AutoSize = True
        Me.lblDocumentName.Location = New System.Drawing.Point(49, 35)
        Me.lblDocumentName.Name = "lblDocumentName"
        Me.lblDocumentName.Size = New System.Drawing.Size(84, 13)
        Me.lblDocumentName.TabIndex = 142
        Me.lblDocumentName.Text = "Наименование:"
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Location = New System.Drawing.Point(139, 32)
        Me.txtDocumentName.Name = "txtDocumentName"
        Me.txtDocumentName.Size = New System.Drawing.Size(494, 21)
        Me.txtDocumentName.TabIndex = 128
        '
        'linkRecipient
        '
        Me.linkRecipient.BackColor = System.Drawing.Color.Transparent
        Me.linkRecipient.Location = New System.Drawing.Point(139, 57)
        Me.linkRecipient.Margin = New System.Windows.Forms.Padding(1)
        Me.linkRecipient.Name = "linkRecipient"
        Me.linkRecipient.Size = New System.Drawing.Size(439, 22)
        Me.linkRecipient.TabIndex = 129
        '
        'lblMailNumber
        '
        Me.lblMailNumber.AutoSize = True
        Me.lblMailNumber.Location = New System.Drawing.Point(26, 9)
        Me.lblMailNumber.Name = "lblMailNumber"
        Me.lblMailNumber.Size = New System.Drawing.Size(107, 13)
        Me.lblMailNumber.TabIndex = 141
        Me.lblMailNumber.Text = "Номер исходящего:"
        '
        'txtMailNumber
        '
        Me.txtMailNumber.Location = New System.Drawing.Point(139, 6)
        Me.txtMailNumber.Name = "txtMailNumber"
        Me.txtMailNumber.Size = New System.Drawing.Size(100, 21)
        Me.txtMailNumber.TabIndex = 126
        '
        'txtDeliveryAddress
        '
        Me.txtDeliveryAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDeliveryAddress.Location = New System.Drawing.Point(139, 83)
        Me.txtDeliveryAddress.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.txtDeliveryAddress.MaximumSize = New System.Drawing.Size(500, 36)
        Me.txtDeliveryAddress.Multiline = True
        Me.txtDeliveryAddress.Name = "txtDeliveryAddress"
        Me.txtDeliveryAddress.Size = New System.Drawing.Size(494, 36)
        Me.txtDeliveryAddress.TabIndex = 130
        '
        'lblRecipient
        '
        Me.lblRecipient.AutoSize = True
        Me.lblRecipient.Location = New System.Drawing.Point(64, 60)
        Me.lblRecipient.Name = "lblRecipient"
        Me.lblRecipient.Size = New System.Drawing.Size(72, 13)
        Me.lblRecipient.TabIndex = 140
        Me.lblRecipient.Text = "Получатель:"
        '
        'pnlReplyControls
        '
        Me.pnlReplyControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReplyControls.Controls.Add(Me.linkedMailIn)
        Me.pnlReplyControls.Controls.Add(Me.cbWithOutReply)
        Me.pnlReplyControls.Controls.Add(Me.lblComboReplyInfo)
        Me.pnlReplyControls.Controls.Add(Me.comboReply)
        Me.pnlReplyControls.Controls.Add(Me.lblComboReply)
        Me.pnlReplyControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReplyControls.Location = New System.Drawing.Point(3, 3)
        Me.pnlReplyControls.Name = "pnlReplyControls"
        Me.pnlReplyControls.Size = New System.Drawing.Size(636, 74)
        Me.pnlReplyControls.TabIndex = 99
        '
        'linkedMailIn
        '
        Me.linkedMailIn.AutoSize = True
        Me.linkedMailIn.Location = New System.Drawing.Point(70, 51)
        Me.linkedMailIn.Name = "linkedMailIn"
        Me.linkedMailIn.Size = New System.Drawing.Size(120, 13)
        Me.linkedMailIn.TabIndex = 99
        Me.linkedMailIn.TabStop = True
        Me.linkedMailIn.Text = "Перейти к входящему"
        '
        'cbWithOutReply
        '
        Me.cbWithOutReply.AutoSize = True
        Me.cbWithOutReply.Checked = True
        Me.cbWithOutReply.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWithOutReply.Location = New System.Drawing.Point(454, 50)
        Me.cbWithOutReply.Name = "cbWithOutReply"
        Me.cbWithOutReply.Size = New System.Drawing.Size(176, 17)
        Me.cbWithOutReply.TabIndex = 2
        Me.cbWithOutReply.Text = "Только входящие без ответа"
        Me.cbWithOutReply.UseVisualStyleBackColor = True
        '
        'lblComboReplyInfo
        '
        Me.lblComboReplyInfo.AutoSize = True
        Me.lblComboReplyInfo.Location = New System.Drawing.Point(59, 7)
        Me.lblComboReplyInfo.Name = "lblComboReplyInfo"
        Me.lblComboReplyInfo.Size = New System.Drawing.Size(474, 13)
        Me.lblComboReplyInfo.TabIndex = 98
        Me.lblComboReplyInfo.Text = "Для регистрации в качестве ответа на входящее письмо выберите необходимое из спи" & _
            "ска"
        '
        'comboReply
        '
        Me.comboReply.Location = New System.Drawing.Point(138, 26)
        Me.comboReply.Name = "comboReply"
        Me.comboReply.Size = New System.Drawing.Size(492, 21)
        Me.comboReply.TabIndex = 1
        Me.comboReply.Child = Me._replySearchControl
        '
        'lblComboReply
        '
        Me.lblComboReply.AutoSize = True
        Me.lblComboReply.Location = New System.Drawing.Point(70, 30)
        Me.lblComboReply.Name = "lblComboReply"
        Me.lblComboReply.Size = New System.Drawing.Size(63, 13)
        Me.lblComboReply.TabIndex = 96
        Me.lblComboReply.Text = "Входящее:"
        '
        'tbpPostAttr
        '
        Me.tbpPostAttr.BackColor = System.Drawing.SystemColors.Control
        Me.tbpPostAttr.Controls.Add(Me.Label6)
        Me.tbpPostAttr.Controls.Add(Me.txtDeclaredAmount)
        Me.tbpPostAttr.Controls.Add(Me.lblTypeShipmentValue)
        Me.tbpPostAttr.Controls.Add(Me.txtTypeEnvelopeReadOnly)
        Me.tbpPostAttr.Controls.Add(Me.txtPostTrackNumber)
        Me.tbpPostAttr.Controls.Add(Me.Label5)
        Me.tbpPostAttr.Controls.Add(Me.linkOpenPostWebsite)
        Me.tbpPostAttr.Controls.Add(Me.linkPostTransaction)
        Me.tbpPostAttr.Controls.Add(Me.lblTypeNotifyValue)
        Me.tbpPostAttr.Controls.Add(Me.lblTypeNotify)
        Me.tbpPostAttr.Controls.Add(Me.linklblPostalNumberValue)
        Me.tbpPostAttr.Controls.Add(Me.lblShippingAmountValue)
        Me.tbpPostAttr.Controls.Add(Me.lblWeightValue)
        Me.tbpPostAttr.Controls.Add(Me.lblDivider)
        Me.tbpPostAttr.Controls.Add(Me.lblPostalNumber)
        Me.tbpPostAttr.Controls.Add(Me.lblShippingAmount)
        Me.tbpPostAttr.Controls.Add(Me.lblDeclaredAmount)
        Me.tbpPostAttr.Controls.Add(Me.lblWeight)
        Me.tbpPostAttr.Controls.Add(Me.lblTypeShipment)
        Me.tbpPostAttr.Controls.Add(Me.cmbTypeEnvelope)
        Me.tbpPostAttr.Location = New System.Drawing.Point(4, 24)
        Me.tbpPostAttr.Name = "tbpPostAttr"
        Me.tbpPostAttr.Size = New System.Drawing.Size(642, 537)
        Me.tbpPostAttr.TabIndex = 2
        Me.tbpPostAttr.Text = "Почтовые атрибуты"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(460, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 157
        Me.Label6.Text = "руб."
        '
        'txtDeclaredAmount
        '
        Me.txtDeclaredAmount.Location = New System.Drawing.Point(321, 118)
        Me.txtDeclaredAmount.Name = "txtDeclaredAmount"
        Me.txtDeclaredAmount.Size = New System.Drawing.Size(133, 21)
        Me.txtDeclaredAmount.TabIndex = 156
        '
        'lblTypeShipmentValue
        '
        Me.lblTypeShipmentValue.AutoSize = True
        Me.lblTypeShipmentValue.Location = New System.Drawing.Point(319, 62)
        Me.lblTypeShipmentValue.Name = "lblTypeShipmentValue"
        Me.lblTypeShipmentValue.Size = New System.Drawing.Size(17, 13)
        Me.lblTypeShipmentValue.TabIndex = 155
        Me.lblTypeShipmentValue.Text = "—"
        '
        'txtTypeEnvelopeReadOnly
        '
        Me.txtTypeEnvelopeReadOnly.Location = New System.Drawing.Point(321, 38)
        Me.txtTypeEnvelopeReadOnly.Name = "txtTypeEnvelopeReadOnly"
        Me.txtTypeEnvelopeReadOnly.ReadOnly = True
        Me.txtTypeEnvelopeReadOnly.Size = New System.Drawing.Size(133, 21)
        Me.txtTypeEnvelopeReadOnly.TabIndex = 153
        '
        'txtPostTrackNumber
        '
        Me.txtPostTrackNumber.Location = New System.Drawing.Point(321, 184)
        Me.txtPostTrackNumber.Name = "txtPostTrackNumber"
        Me.txtPostTrackNumber.Size = New System.Drawing.Size(133, 21)
        Me.txtPostTrackNumber.TabIndex = 152
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(233, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 13)
        Me.Label5.TabIndex = 150
        Me.Label5.Text = "Тип конверта:"
        '
        'linkOpenPostWebsite
        '
        Me.linkOpenPostWebsite.AutoSize = True
        Me.linkOpenPostWebsite.Location = New System.Drawing.Point(480, 192)
        Me.linkOpenPostWebsite.Name = "linkOpenPostWebsite"
        Me.linkOpenPostWebsite.Size = New System.Drawing.Size(79, 13)
        Me.linkOpenPostWebsite.TabIndex = 139
        Me.linkOpenPostWebsite.TabStop = True
        Me.linkOpenPostWebsite.Text = "Открыть сайт"
        '
        'linkPostTransaction
        '
        Me.linkPostTransaction.AutoSize = True
        Me.linkPostTransaction.Location = New System.Drawing.Point(480, 168)
        Me.linkPostTransaction.Name = "linkPostTransaction"
        Me.linkPostTransaction.Size = New System.Drawing.Size(79, 13)
        Me.linkPostTransaction.TabIndex = 138
        Me.linkPostTransaction.TabStop = True
        Me.linkPostTransaction.Text = "Почтовый чек"
        '
        'lblTypeNotifyValue
        '
        Me.lblTypeNotifyValue.AutoSize = True
        Me.lblTypeNotifyValue.Location = New System.Drawing.Point(319, 102)
        Me.lblTypeNotifyValue.Name = "lblTypeNotifyValue"
        Me.lblTypeNotifyValue.Size = New System.Drawing.Size(17, 13)
        Me.lblTypeNotifyValue.TabIndex = 13
        Me.lblTypeNotifyValue.Text = "—"
        '
        'lblTypeNotify
        '
        Me.lblTypeNotify.AutoSize = True
        Me.lblTypeNotify.Location = New System.Drawing.Point(214, 102)
        Me.lblTypeNotify.Name = "lblTypeNotify"
        Me.lblTypeNotify.Size = New System.Drawing.Size(99, 13)
        Me.lblTypeNotify.TabIndex = 12
        Me.lblTypeNotify.Text = "Тип уведомления:"
        '
        'linklblPostalNumberValue
        '
        Me.linklblPostalNumberValue.AutoSize = True
        Me.linklblPostalNumberValue.Location = New System.Drawing.Point(202, 155)
        Me.linklblPostalNumberValue.Name = "linklblPostalNumberValue"
        Me.linklblPostalNumberValue.Size = New System.Drawing.Size(0, 13)
        Me.linklblPostalNumberValue.TabIndex = 11
        '
        'lblShippingAmountValue
        '
        Me.lblShippingAmountValue.AutoSize = True
        Me.lblShippingAmountValue.Location = New System.Drawing.Point(319, 168)
        Me.lblShippingAmountValue.Name = "lblShippingAmountValue"
        Me.lblShippingAmountValue.Size = New System.Drawing.Size(17, 13)
        Me.lblShippingAmountValue.TabIndex = 9
        Me.lblShippingAmountValue.Text = "—"
        '
        'lblWeightValue
        '
        Me.lblWeightValue.AutoSize = True
        Me.lblWeightValue.Location = New System.Drawing.Point(319, 82)
        Me.lblWeightValue.Name = "lblWeightValue"
        Me.lblWeightValue.Size = New System.Drawing.Size(17, 13)
        Me.lblWeightValue.TabIndex = 7
        Me.lblWeightValue.Text = "—"
        '
        'lblDivider
        '
        Me.lblDivider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDivider.Location = New System.Drawing.Point(171, 150)
        Me.lblDivider.Name = "lblDivider"
        Me.lblDivider.Size = New System.Drawing.Size(300, 2)
        Me.lblDivider.TabIndex = 5
        '
        'lblPostalNumber
        '
        Me.lblPostalNumber.AutoSize = True
        Me.lblPostalNumber.Location = New System.Drawing.Point(133, 188)
        Me.lblPostalNumber.Name = "lblPostalNumber"
        Me.lblPostalNumber.Size = New System.Drawing.Size(181, 13)
        Me.lblPostalNumber.TabIndex = 4
        Me.lblPostalNumber.Text = "Почтовый идентификатор (ШПИ):"
        '
        'lblShippingAmount
        '
        Me.lblShippingAmount.AutoSize = True
        Me.lblShippingAmount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShippingAmount.Location = New System.Drawing.Point(182, 168)
        Me.lblShippingAmount.Name = "lblShippingAmount"
        Me.lblShippingAmount.Size = New System.Drawing.Size(131, 13)
        Me.lblShippingAmount.TabIndex = 3
        Me.lblShippingAmount.Text = "Сумма за пересылку:"
        '
        'lblDeclaredAmount
        '
        Me.lblDeclaredAmount.AutoSize = True
        Me.lblDeclaredAmount.Location = New System.Drawing.Point(183, 122)
        Me.lblDeclaredAmount.Name = "lblDeclaredAmount"
        Me.lblDeclaredAmount.Size = New System.Drawing.Size(130, 13)
        Me.lblDeclaredAmount.TabIndex = 2
        Me.lblDeclaredAmount.Text = "Объявленная ценность:"
        '
        'lblWeight
        '
        Me.lblWeight.AutoSize = True
        Me.lblWeight.Location = New System.Drawing.Point(285, 82)
        Me.lblWeight.Name = "lblWeight"
        Me.lblWeight.Size = New System.Drawing.Size(28, 13)
        Me.lblWeight.TabIndex = 1
        Me.lblWeight.Text = "Вес:"
        '
        'lblTypeShipment
        '
        Me.lblTypeShipment.AutoSize = True
        Me.lblTypeShipment.Location = New System.Drawing.Point(215, 62)
        Me.lblTypeShipment.Name = "lblTypeShipment"
        Me.lblTypeShipment.Size = New System.Drawing.Size(98, 13)
        Me.lblTypeShipment.TabIndex = 0
        Me.lblTypeShipment.Text = "Тип отправления:"
        '
        'cmbTypeEnvelope
        '
        Me.cmbTypeEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypeEnvelope.FormattingEnabled = True
        Me.cmbTypeEnvelope.Location = New System.Drawing.Point(321, 38)
        Me.cmbTypeEnvelope.Name = "cmbTypeEnvelope"
        Me.cmbTypeEnvelope.Size = New System.Drawing.Size(133, 21)
        Me.cmbTypeEnvelope.TabIndex = 154
        '
        'tbpAttacedFiles
        '
        Me.tbpAttacedFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tbpAttacedFiles.Controls.Add(Me.btnEVRONO)
        Me.tbpAttacedFiles.Controls.Add(Me.PreviewBox)
        Me.tbpAttacedFiles.Controls.Add(Me.lblDelete)
        Me.tbpAttacedFiles.Controls.Add(Me.lblAdd)
        Me.tbpAttacedFiles.Controls.Add(Me.lstItems)
        Me.tbpAttacedFiles.Location = New System.Drawing.Point(4, 24)
        Me.tbpAttacedFiles.Name = "tbpAttacedFiles"
        Me.tbpAttacedFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpAttacedFiles.Size = New System.Drawing.Size(642, 537)
        Me.tbpAttacedFiles.TabIndex = 1
        Me.tbpAttacedFiles.Text = "Приложенные файлы"
        '
        'btnEVRONO
        '
        Me.btnEVRONO.Location = New System.Drawing.Point(50, 352)
        Me.btnEVRONO.Name = "btnEVRONO"
        Me.btnEVRONO.Size = New System.Drawing.Size(110, 30)
        Me.btnEVRONO.TabIndex = 4
        Me.btnEVRONO.Text = "Открыть форму"
        Me.btnEVRONO.UseVisualStyleBackColor = True
        Me.btnEVRONO.Visible = False
        '
        'PreviewBox
        '
        Me.PreviewBox.Location = New System.Drawing.Point(211, 6)
        Me.PreviewBox.Name = "PreviewBox"
        Me.PreviewBox.Size = New System.Drawing.Size(401, 379)
        Me.PreviewBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PreviewBox.TabIndex = 3
        Me.PreviewBox.TabStop = False
        '
        'lblDelete
        '
        Me.lblDelete.AutoSize = True
        Me.lblDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDelete.Location = New System.Drawing.Point(103, 14)
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(69, 13)
        Me.lblDelete.TabIndex = 2
        Me.lblDelete.Text = "      Удалить"
        Me.lblDelete.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAdd
        '
        Me.lblAdd.AutoSize = True
        Me.lblAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAdd.Location = New System.Drawing.Point(8, 14)
        Me.lblAdd.Name = "lblAdd"
        Me.lblAdd.Size = New System.Drawing.Size(75, 13)
        Me.lblAdd.TabIndex = 1
        Me.lblAdd.Text = "      Добавить"
        Me.lblAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstItems
        '
        Me.lstItems.FormattingEnabled = True
        Me.lstItems.Location = New System.Drawing.Point(6, 43)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(199, 303)
        Me.lstItems.TabIndex = 0
        '
        'tbpPostApi
        '
        Me.tbpPostApi.Controls.Add(Me.apiTabContent)
        Me.tbpPostApi.Location = New System.Drawing.Point(4, 24)
        Me.tbpPostApi.Margin = New System.Windows.Forms.Padding(0)
        Me.tbpPostApi.Name = "tbpPostApi"
        Me.tbpPostApi.Size = New System.Drawing.Size(642, 537)
        Me.tbpPostApi.TabIndex = 3
        Me.tbpPostApi.Text = "Параметры API Почты России"
        '
        'apiTabContent
        '
        Me.apiTabContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.apiTabContent.IsAvailableBrowserWarnMessages = False
        Me.apiTabContent.IsAvailableConsoleMessages = True
        Me.apiTabContent.IsAvailableRuntimeErrorMessages = True
        Me.apiTabContent.IsBuiltInErrorPageEnabled = False
        Me.apiTabContent.IsWebBrowserContextMenuAvailable = False
        Me.apiTabContent.Location = New System.Drawing.Point(0, 0)
        Me.apiTabContent.Margin = New System.Windows.Forms.Padding(0)
        Me.apiTabContent.Name = "apiTabContent"
        Me.apiTabContent.ObjectForScriptingName = "external"
        Me.apiTabContent.Size = New System.Drawing.Size(642, 537)
        Me.apiTabContent.TabIndex = 0
        Me.apiTabContent.UserAgent = ""
        '
        'FormMailOutProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(650, 600)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlControls)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailOutProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Исходящая корреспонденция"
        Me.pnlControls.ResumeLayout(False)
        Me.pnlControls.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tbpMailOutProps.ResumeLayout(False)
        Me.pnlTextComponents.ResumeLayout(False)
        Me.tplTextComponents.ResumeLayout(False)
        Me.tplTextComponents.PerformLayout()
        Me.pnlReportSettings.ResumeLayout(False)
        Me.pnlReportSettings.PerformLayout()
        Me.flpIncludeInMailSection.ResumeLayout(False)
        Me.flpIncludeInMailSection.PerformLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMailPropsControl.ResumeLayout(False)
        Me.pnlMailPropsControl.PerformLayout()
        Me.pnlReplyControls.ResumeLayout(False)
        Me.pnlReplyControls.PerformLayout()
        Me.tbpPostAttr.ResumeLayout(False)
        Me.tbpPostAttr.PerformLayout()
        Me.tbpAttacedFiles.ResumeLayout(False)
        Me.tbpAttacedFiles.PerformLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpPostApi.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlControls As Panel
    Friend WithEvents tabMain As TabControl
    Friend WithEvents tbpMailOutProps As TabPage
    Friend WithEvents tbpAttacedFiles As TabPage
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents pnlReplyControls As Panel
    Friend WithEvents lblComboReply As Label
    Friend WithEvents lblComboReplyInfo As Label
    Friend WithEvents comboReply As System.Windows.Forms.Integration.ElementHost
    Friend _replySearchControl As OBVEVO.UIBase.UCSelectSearch
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents cbWithOutReply As System.Windows.Forms.CheckBox
    Friend WithEvents tbpPostAttr As TabPage
    Friend WithEvents lblDivider As Label
    Friend WithEvents lblPostalNumber As Label
    Friend WithEvents lblShippingAmount As Label
    Friend WithEvents lblDeclaredAmount As Label
    Friend WithEvents lblWeight As Label
    Friend WithEvents lblTypeShipment As Label
    Friend WithEvents linklblPostalNumberValue As LinkLabel
    Friend WithEvents lblShippingAmountValue As Label
    Friend WithEvents lblWeightValue As Label
    Friend WithEvents lblTypeNotify As Label
    Friend WithEvents lblTypeNotifyValue As Label
    Friend WithEvents pnlMailPropsControl As Panel
    Friend WithEvents pnlTextComponents As Panel
    Friend WithEvents pnlReportSettings As Panel
    Friend WithEvents cbInReportMeasures As CheckBox
    Friend WithEvents lblInReport As Label
    Friend WithEvents tplTextComponents As TableLayoutPanel
    Friend WithEvents lblNotes As Label
    Friend WithEvents lblMeasures As Label
    Friend WithEvents txtMeasureText As TextBox
    Friend WithEvents lblMailOutComment As Label
    Friend WithEvents txtMailOutComment As TextBox
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents comboTypeRequest As ComboBox
    Friend WithEvents dtpReceiptDate As OBVEVO.Common.DatePicker
    Friend WithEvents cbReturn As CheckBox
    Friend WithEvents lblDeliveryDate As Label
    Friend WithEvents lblSendDate As Label
    Friend WithEvents mtbSendDate As MaskedTextBox
    Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
    Friend WithEvents mtbReceiptDate As MaskedTextBox
    Friend WithEvents lblDeliveryAddress As Label
    Friend WithEvents lblDocumentName As Label
    Friend WithEvents txtDocumentName As TextBox
    Friend WithEvents linkRecipient As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents lblMailNumber As Label
    Friend WithEvents txtMailNumber As TextBox
    Friend WithEvents txtDeliveryAddress As TextBox
    Friend WithEvents lblRecipient As Label
    Friend WithEvents flpIncludeInMailSection As FlowLayoutPanel
    Friend WithEvents cbInReportOtherData As CheckBox
    Friend WithEvents iconQuestionCheckboxDisabled As PictureBox
    Friend WithEvents tipInMailSection As ToolTip
    Friend WithEvents btnAddMore As Button
    Friend WithEvents linkedMailIn As LinkLabel
    Friend WithEvents cbInReportApplications As CheckBox
    Friend WithEvents btnEVRONO As Button
    Friend WithEvents linkOpenPostWebsite As LinkLabel
    Friend WithEvents linkPostTransaction As LinkLabel
    Friend WithEvents Label5 As Label
    Friend WithEvents txtPostTrackNumber As TextBox
    Friend WithEvents txtTypeEnvelopeReadOnly As TextBox
    Friend WithEvents cmbTypeEnvelope As ComboBox
    Friend WithEvents lblTypeShipmentValue As Label
    Friend WithEvents txtDeclaredAmount As TextBox
    Friend WithEvents cbResponseWaiting As CheckBox
    Friend WithEvents mtbResponseWaitingDate As MaskedTextBox
    Friend WithEvents dtResponseWaitingDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblCalendarDays As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents tbpPostApi As TabPage
    Friend WithEvents apiTabContent As ManagerProcedureForms.ApiTabControl
End Class
End Namespace
