Namespace MailRegistryForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailInPropsForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Releases the designer-owned components container before the base form disposes its controls
    ''' and handle.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is disposed even if disposing the components
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.linkCreditorClaim = New System.Windows.Forms.LinkLabel()
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpMailInProps = New System.Windows.Forms.TabPage()
        Me.pnlTextComponents = New System.Windows.Forms.Panel()
        Me.tplTextsComponents = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMeasureText = New System.Windows.Forms.Label()
        Me.txtMeasureText = New System.Windows.Forms.TextBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.pnlReportSettings = New System.Windows.Forms.Panel()
        Me.flpIncludeInMailSection = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbInReportOtherData = New System.Windows.Forms.CheckBox()
        Me.iconQuestionCheckboxDisabled = New System.Windows.Forms.PictureBox()
        Me.btnSetEmptyReplyText = New System.Windows.Forms.Button()
        Me.cbInReportMeasures = New System.Windows.Forms.CheckBox()
        Me.lblInReportSelect = New System.Windows.Forms.Label()
        Me.pnlMailPropsControls = New System.Windows.Forms.Panel()
        Me.pnlReplyControls = New System.Windows.Forms.Panel()
        Me.linkedMailOut = New System.Windows.Forms.LinkLabel()
        Me.cbWithOutReply = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboReply = New System.Windows.Forms.Integration.ElementHost()
        Me._replySearch = New OBVEVO.UIBase.UCSelectSearch()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblReplyType = New System.Windows.Forms.Label()
        Me.comboTypeRequest = New System.Windows.Forms.ComboBox()
        Me.dtpReceiptDate = New OBVEVO.Common.DatePicker()
        Me.lblDeliveryDate = New System.Windows.Forms.Label()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.mtbSendDate = New System.Windows.Forms.MaskedTextBox()
        Me.dtpSendDate = New OBVEVO.Common.DatePicker()
        Me.mtbReceiptDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.linkSender = New OBVEVO.UIBase.UCObjectPicker()
        Me.lblMailNumber = New System.Windows.Forms.Label()
        Me.txtMailNumber = New System.Windows.Forms.TextBox()
        Me.lblSender = New System.Windows.Forms.Label()
        Me.tbpAttacedFiles = New System.Windows.Forms.TabPage()
        Me.btnEVRONO = New System.Windows.Forms.Button()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.lblDelete = New System.Windows.Forms.Label()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipInMailSection = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbInReportApplications = New System.Windows.Forms.CheckBox()
        Me.pnlControls.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpMailInProps.SuspendLayout()
        Me.pnlTextComponents.SuspendLayout()
        Me.tplTextsComponents.SuspendLayout()
        Me.pnlReportSettings.SuspendLayout()
        Me.flpIncludeInMailSection.SuspendLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMailPropsControls.SuspendLayout()
        Me.pnlReplyControls.SuspendLayout()
        Me.tbpAttacedFiles.SuspendLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.linkCreditorClaim)
        Me.pnlControls.Controls.Add(Me.btnContinue)
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOk)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(0, 444)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(634, 35)
        Me.pnlControls.TabIndex = 1
        '
        'linkCreditorClaim
        '
        Me.linkCreditorClaim.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.linkCreditorClaim.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkCreditorClaim.AutoSize = True
        Me.linkCreditorClaim.Location = New System.Drawing.Point(184, 9)
        Me.linkCreditorClaim.Name = "linkCreditorClaim"
        Me.linkCreditorClaim.Size = New System.Drawing.Size(125, 13)
        Me.linkCreditorClaim.TabIndex = 14
        Me.linkCreditorClaim.TabStop = True
        Me.linkCreditorClaim.Text = "Созданное требование"
        Me.linkCreditorClaim.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnContinue.Location = New System.Drawing.Point(184, 6)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(238, 24)
        Me.btnContinue.TabIndex = 11
        Me.btnContinue.Text = "Сохранить и перейти к вводу данных"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(530, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(428, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 12
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpMailInProps)
        Me.tabMain.Controls.Add(Me.tbpAttacedFiles)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(634, 444)
        Me.tabMain.TabIndex = 0
        '
        'tbpMailInProps
        '
        Me.tbpMailInProps.BackColor = System.Drawing.SystemColors.Control
        Me.tbpMailInProps.Controls.Add(Me.pnlTextComponents)
        Me.tbpMailInProps.Controls.Add(Me.pnlReportSettings)
        Me.tbpMailInProps.Controls.Add(Me.pnlMailPropsControls)
        Me.tbpMailInProps.Location = New System.Drawing.Point(4, 24)
        Me.tbpMailInProps.Margin = New System.Windows.Forms.Padding(0)
        Me.tbpMailInProps.Name = "tbpMailInProps"
        Me.tbpMailInProps.Size = New System.Drawing.Size(626, 416)
        Me.tbpMailInProps.TabIndex = 0
        Me.tbpMailInProps.Text = "Общие"
        '
        'pnlTextComponents
        '
        Me.pnlTextComponents.Controls.Add(Me.tplTextsComponents)
        Me.pnlTextComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTextComponents.Location = New System.Drawing.Point(0, 263)
        Me.pnlTextComponents.Name = "pnlTextComponents"
        Me.pnlTextComponents.Size = New System.Drawing.Size(626, 153)
        Me.pnlTextComponents.TabIndex = 85
        '
        'tplTextsComponents
        '
        Me.tplTextsComponents.ColumnCount = 2
        Me.tplTextsComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.53035!))
        Me.tplTextsComponents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 81.46965!))
        Me.tplTextsComponents.Controls.Add(Me.lblMeasureText, 0, 0)
        Me.tplTextsComponents.Controls.Add(Me.txtMeasureText, 1, 0)
        Me.tplTextsComponents.Controls.Add(Me.lblNotes, 0, 1)
        Me.tplTextsComponents.Controls.Add(Me.txtNotes, 1, 1)
        Me.tplTextsComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tplTextsComponents.Location = New System.Drawing.Point(0, 0)
        Me.tplTextsComponents.Name = "tplTextsComponents"
        Me.tplTextsComponents.RowCount = 2
        Me.tplTextsComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.tplTextsComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.tplTextsComponents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tplTextsComponents.Size = New System.Drawing.Size(626, 153)
        Me.tplTextsComponents.TabIndex = 117
        '
        'lblMeasureText
        '
        Me.lblMeasureText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMeasureText.Location = New System.Drawing.Point(3, 0)
        Me.lblMeasureText.Name = "lblMeasureText"
        Me.lblMeasureText.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblMeasureText.Size = New System.Drawing.Size(109, 84)
        Me.lblMeasureText.TabIndex = 120
        Me.lblMeasureText.Text = "Формулировка" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в отчете АУ:"
        Me.lblMeasureText.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMeasureText
        '
        Me.txtMeasureText.AcceptsReturn = True
        Me.txtMeasureText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMeasureText.Location = New System.Drawing.Point(118, 3)
        Me.txtMeasureText.Multiline = True
        Me.txtMeasureText.Name = "txtMeasureText"
        Me.txtMeasureText.ReadOnly = True
        Me.txtMeasureText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMeasureText.Size = New System.Drawing.Size(505, 78)
        Me.txtMeasureText.TabIndex = 121
        '
        'lblNotes
        '
        Me.lblNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotes.Location = New System.Drawing.Point(3, 84)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lblNotes.Size = New System.Drawing.Size(109, 69)
        Me.lblNotes.TabIndex = 122
        Me.lblNotes.Text = "Заметки:"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNotes.Location = New System.Drawing.Point(118, 87)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(505, 63)
        Me.txtNotes.TabIndex = 123
        '
        'pnlReportSettings
        '
        Me.pnlReportSettings.Controls.Add(Me.cbInReportApplications)
        Me.pnlReportSettings.Controls.Add(Me.flpIncludeInMailSection)
        Me.pnlReportSettings.Controls.Add(Me.btnSetEmptyReplyText)
        Me.pnlReportSettings.Controls.Add(Me.cbInReportMeasures)
        Me.pnlReportSettings.Controls.Add(Me.lblInReportSelect)
        Me.pnlReportSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReportSettings.Location = New System.Drawing.Point(0, 188)
        Me.pnlReportSettings.Name = "pnlReportSettings"
        Me.pnlReportSettings.Size = New System.Drawing.Size(626, 75)
        Me.pnlReportSettings.TabIndex = 83
        '
        'flpIncludeInMailSection
        '
        Me.flpIncludeInMailSection.Controls.Add(Me.cbInReportOtherData)
        Me.flpIncludeInMailSection.Controls.Add(Me.iconQuestionCheckboxDisabled)
        Me.flpIncludeInMailSection.Location = New System.Drawing.Point(396, 5)
        Me.flpIncludeInMailSection.Name = "flpIncludeInMailSection"
        Me.flpIncludeInMailSection.Size = New System.Drawing.Size(165, 20)
        Me.flpIncludeInMailSection.TabIndex = 119
        '
        'cbInReportOtherData
        '
        Me.cbInReportOtherData.AutoSize = True
        Me.cbInReportOtherData.Location = New System.Drawing.Point(3, 3)
        Me.cbInReportOtherData.Name = "cbInReportOtherData"
        Me.cbInReportOtherData.Size = New System.Drawing.Size(104, 17)
        Me.cbInReportOtherData.TabIndex = 112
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
        Me.iconQuestionCheckboxDisabled.TabIndex = 113
        Me.iconQuestionCheckboxDisabled.TabStop = False
        Me.tipInMailSection.SetToolTip(Me.iconQuestionCheckboxDisabled, "Для того, чтобы чек-бокс «Иные сведения» стал активен, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "установите чек-бокс «Исходящая/входящая корреспонде" & _
        "нция» " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в настройках формирования иных сведений в отчете АУ")
        '
        'btnSetEmptyReplyText
        '
        Me.btnSetEmptyReplyText.Location = New System.Drawing.Point(424, 46)
        Me.btnSetEmptyReplyText.Name = "btnSetEmptyReplyText"
        Me.btnSetEmptyReplyText.Size = New System.Drawing.Size(194, 23)
        Me.btnSetEmptyReplyText.TabIndex = 118
        Me.btnSetEmptyReplyText.Text = "Имущество не зарегистрировано"
        Me.btnSetEmptyReplyText.UseVisualStyleBackColor = True
        '
        'cbInReportMeasures
        '
        Me.cbInReportMeasures.AutoSize = True
        Me.cbInReportMeasures.Location = New System.Drawing.Point(199, 6)
        Me.cbInReportMeasures.Name = "cbInReportMeasures"
        Me.cbInReportMeasures.Size = New System.Drawing.Size(195, 17)
        Me.cbInReportMeasures.TabIndex = 110
        Me.cbInReportMeasures.Text = "Меры по сохранности имущества"
        Me.cbInReportMeasures.UseVisualStyleBackColor = True
        '
        'lblInReportSelect
        '
        Me.lblInReportSelect.AutoSize = True
        Me.lblInReportSelect.Location = New System.Drawing.Point(11, 7)
        Me.lblInReportSelect.Name = "lblInReportSelect"
        Me.lblInReportSelect.Size = New System.Drawing.Size(182, 13)
        Me.lblInReportSelect.TabIndex = 109
        Me.lblInReportSelect.Text = "Отражать в отчете АУ в разделе:"
        '
        'pnlMailPropsControls
        '
        Me.pnlMailPropsControls.Controls.Add(Me.pnlReplyControls)
        Me.pnlMailPropsControls.Controls.Add(Me.lblReplyType)
        Me.pnlMailPropsControls.Controls.Add(Me.comboTypeRequest)
        Me.pnlMailPropsControls.Controls.Add(Me.dtpReceiptDate)
        Me.pnlMailPropsControls.Controls.Add(Me.lblDeliveryDate)
        Me.pnlMailPropsControls.Controls.Add(Me.lblSendDate)
        Me.pnlMailPropsControls.Controls.Add(Me.mtbSendDate)
        Me.pnlMailPropsControls.Controls.Add(Me.dtpSendDate)
        Me.pnlMailPropsControls.Controls.Add(Me.mtbReceiptDate)
        Me.pnlMailPropsControls.Controls.Add(Me.lblDocumentName)
        Me.pnlMailPropsControls.Controls.Add(Me.txtDocumentName)
        Me.pnlMailPropsControls.Controls.Add(Me.linkSender)
        Me.pnlMailPropsControls.Controls.Add(Me.lblMailNumber)
        Me.pnlMailPropsControls.Controls.Add(Me.txtMailNumber)
        Me.pnlMailPropsControls.Controls.Add(Me.lblSender)
        Me.pnlMailPropsControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMailPropsControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlMailPropsControls.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMailPropsControls.Name = "pnlMailPropsControls"
        Me.pnlMailPropsControls.Size = New System.Drawing.Size(626, 188)
        Me.pnlMailPropsControls.TabIndex = 81
        Me.pnlMailPropsControls.TabStop = True
        '
        'pnlReplyControls
        '
        Me.pnlReplyControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReplyControls.Controls.Add(Me.linkedMailOut)
        Me.pnlReplyControls.Controls.Add(Me.cbWithOutReply)
        Me.pnlReplyControls.Controls.Add(Me.Label2)
        Me.pnlReplyControls.Controls.Add(Me.comboReply)
        Me.pnlReplyControls.Controls.Add(Me.Label1)
        Me.pnlReplyControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReplyControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlReplyControls.Name = "pnlReplyControls"
        Me.pnlReplyControls.Size = New System.Drawing.Size(626, 74)
        Me.pnlReplyControls.TabIndex = 0
        '
        'linkedMailOut
        '
        Me.linkedMailOut.AutoSize = True
        Me.linkedMailOut.Location = New System.Drawing.Point(44, 52)
        Me.linkedMailOut.Name = "linkedMailOut"
        Me.linkedMailOut.Size = New System.Drawing.Size(125, 13)
        Me.linkedMailOut.TabIndex = 102
        Me.linkedMailOut.TabStop = True
        Me.linkedMailOut.Text = "Перейти к исходящему"
        '
        'cbWithOutReply
        '
        Me.cbWithOutReply.AutoSize = True
        Me.cbWithOutReply.Checked = True
        Me.cbWithOutReply.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWithOutReply.Location = New System.Drawing.Point(395, 51)
        Me.cbWithOutReply.Name = "cbWithOutReply"
        Me.cbWithOutReply.Size = New System.Drawing.Size(226, 17)
        Me.cbWithOutReply.TabIndex = 2
        Me.cbWithOutReply.Text = "Только исходящие запросы без ответа"
        Me.cbWithOutReply.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(479, 13)
        Me.Label2.TabIndex = 100
        Me.Label2.Text = "Для регистрации в качестве ответа на исходящее письмо выберите необходимое из спи" & _
            "ска"
        '
        'comboReply
        '
        Me.comboReply.Location = New System.Drawing.Point(116, 26)
        Me.comboReply.Name = "comboReply"
        Me.comboReply.Size = New System.Drawing.Size(501, 21)
        Me.comboReply.TabIndex = 0
        Me.comboReply.Child = Me._replySearch
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(44, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Исходящее:"
        '
        'lblReplyType
        '
        Me.lblReplyType.AutoSize = True
        Me.lblReplyType.Location = New System.Drawing.Point(266, 82)
        Me.lblReplyType.Name = "lblReplyType"
        Me.lblReplyType.Size = New System.Drawing.Size(87, 13)
        Me.lblReplyType.TabIndex = 103
        Me.lblReplyType.Text = "Тип документа:"
        '
        'comboTypeRequest
        '
        Me.comboTypeRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTypeRequest.FormattingEnabled = True
        Me.comboTypeRequest.ItemHeight = 13
        Me.comboTypeRequest.Location = New System.Drawing.Point(355, 79)
        Me.comboTypeRequest.Name = "comboTypeRequest"
        Me.comboTypeRequest.Size = New System.Drawing.Size(263, 21)
        Me.comboTypeRequest.TabIndex = 4
        '
        'dtpReceiptDate
        '
        Me.dtpReceiptDate.DateFormat = OBVEVO.Common.Util.DateFormat.ddMMyyyy
        Me.dtpReceiptDate.Location = New System.Drawing.Point(220, 163)
        Me.dtpReceiptDate.Name = "dtpReceiptDate"
        Me.dtpReceiptDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpReceiptDate.TabIndex = 7
        '
        'lblDeliveryDate
        '
        Me.lblDeliveryDate.AutoSize = True
        Me.lblDeliveryDate.Location = New System.Drawing.Point(20, 165)
        Me.lblDeliveryDate.Name = "lblDeliveryDate"
        Me.lblDeliveryDate.Size = New System.Drawing.Size(94, 13)
        Me.lblDeliveryDate.TabIndex = 106
        Me.lblDeliveryDate.Text = "Дата получения:"
        '
        'lblSendDate
        '
        Me.lblSendDate.AutoSize = True
        Me.lblSendDate.Location = New System.Drawing.Point(405, 165)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(88, 13)
        Me.lblSendDate.TabIndex = 107
        Me.lblSendDate.Text = "Дата отправки:"
        '
        'mtbSendDate
        '
        Me.mtbSendDate.Location = New System.Drawing.Point(499, 162)
        Me.mtbSendDate.Mask = "00/00/0000"
        Me.mtbSendDate.Name = "mtbSendDate"
        Me.mtbSendDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbSendDate.TabIndex = 9
        '
        'dtpSendDate
        '
        Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.ddMMyyyy
        Me.dtpSendDate.Location = New System.Drawing.Point(602, 163)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 9
        '
        'mtbReceiptDate
        '
        Me.mtbReceiptDate.Location = New System.Drawing.Point(117, 162)
        Me.mtbReceiptDate.Mask = "00/00/0000"
        Me.mtbReceiptDate.Name = "mtbReceiptDate"
        Me.mtbReceiptDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbReceiptDate.TabIndex = 7
        '
        'lblDocumentName
        '
        Me.lblDocumentName.AutoSize = True
        Me.lblDocumentName.Location = New System.Drawing.Point(30, 112)
        Me.lblDocumentName.Name = "lblDocumentName"
        Me.lblDocumentName.Size = New System.Drawing.Size(84, 13)
        Me.lblDocumentName.TabIndex = 104
        Me.lblDocumentName.Text = "Наименование:"
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Location = New System.Drawing.Point(117, 109)
        Me.txtDocumentName.Name = "txtDocumentName"
        Me.txtDocumentName.Size = New System.Drawing.Size(501, 21)
        Me.txtDocumentName.TabIndex = 5
        '
        'linkSender
        '
        Me.linkSender.BackColor = System.Drawing.Color.Transparent
        Me.linkSender.Location = New System.Drawing.Point(117, 135)
        Me.linkSender.Margin = New System.Windows.Forms.Padding(2)
        Me.linkSender.Name = "linkSender"
        Me.linkSender.Size = New System.Drawing.Size(460, 22)
        Me.linkSender.TabIndex = 6
        '
        'lblMailNumber
        '
        Me.lblMailNumber.AutoSize = True
        Me.lblMailNumber.Location = New System.Drawing.Point(18, 85)
        Me.lblMailNumber.Name = "lblMailNumber"
        Me.lblMailNumber.Size = New System.Drawing.Size(96, 13)
        Me.lblMailNumber.TabIndex = 102
        Me.lblMailNumber.Text = "Входящий номер:"
        '
        'txtMailNumber
        '
        Me.txtMailNumber.Location = New System.Drawing.Point(117, 82)
        Me.txtMailNumber.Name = "txtMailNumber"
        Me.txtMailNumber.Size = New System.Drawing.Size(100, 21)
        Me.txtMailNumber.TabIndex = 3
        '
        'lblSender
        '
        Me.lblSender.AutoSize = True
        Me.lblSender.Location = New System.Drawing.Point(35, 138)
        Me.lblSender.Name = "lblSender"
        Me.lblSender.Size = New System.Drawing.Size(79, 13)
        Me.lblSender.TabIndex = 105
        Me.lblSender.Text = "Отправитель:"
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
        Me.tbpAttacedFiles.Size = New System.Drawing.Size(626, 416)
        Me.tbpAttacedFiles.TabIndex = 1
        Me.tbpAttacedFiles.Text = "Приложенные файлы"
        '
        'btnEVRONO
        '
        Me.btnEVRONO.Location = New System.Drawing.Point(52, 378)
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
        Me.PreviewBox.Size = New System.Drawing.Size(409, 404)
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
        Me.lstItems.Size = New System.Drawing.Size(199, 329)
        Me.lstItems.TabIndex = 0
        '
        'cbInReportApplications
        '
        Me.cbInReportApplications.AutoSize = True
        Me.cbInReportApplications.Location = New System.Drawing.Point(199, 28)
        Me.cbInReportApplications.Name = "cbInReportApplications"
        Me.cbInReportApplications.Size = New System.Drawing.Size(243, 17)
        Me.cbInReportApplications.TabIndex = 120
        Me.cbInReportApplications.Text = "Добавить к списку приложений отчета АУ"
        Me.cbInReportApplications.UseVisualStyleBackColor = True
        Me.cbInReportApplications.Visible = False
        '
        'FormMailInProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(634, 479)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlControls)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailInProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Входящая корреспонденция"
        Me.pnlControls.ResumeLayout(False)
        Me.pnlControls.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tbpMailInProps.ResumeLayout(False)
        Me.pnlTextComponents.ResumeLayout(False)
        Me.tplTextsComponents.ResumeLayout(False)
        Me.tplTextsComponents.PerformLayout()
        Me.pnlReportSettings.ResumeLayout(False)
        Me.pnlReportSettings.PerformLayout()
        Me.flpIncludeInMailSection.ResumeLayout(False)
        Me.flpIncludeInMailSection.PerformLayout()
        CType(Me.iconQuestionCheckboxDisabled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMailPropsControls.ResumeLayout(False)
        Me.pnlMailPropsControls.PerformLayout()
        Me.pnlReplyControls.ResumeLayout(False)
        Me.pnlReplyControls.PerformLayout()
        Me.tbpAttacedFiles.ResumeLayout(False)
        Me.tbpAttacedFiles.PerformLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Controls declared WithEvents are bound by the Handles clauses in the form code, so renaming
    ''' one here breaks that binding.
    ''' </summary>
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpMailInProps As System.Windows.Forms.TabPage
    Friend WithEvents tbpAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents pnlMailPropsControls As System.Windows.Forms.Panel
    Friend WithEvents pnlReplyControls As System.Windows.Forms.Panel
    Friend WithEvents cbWithOutReply As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Windows Forms host for the WPF search control above; its Child is assigned in
    ''' InitializeComponent, so the hosted control must be created first.
    ''' </summary>
    Friend WithEvents comboReply As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' Declared without WithEvents because the hosted search control is wired by AddHandler in the
    ''' form's Load, after the fields are filled, so filling does not fire its handlers.
    ''' </summary>
    Friend _replySearch As OBVEVO.UIBase.UCSelectSearch
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblReplyType As System.Windows.Forms.Label
    Friend WithEvents comboTypeRequest As System.Windows.Forms.ComboBox
    Friend WithEvents dtpReceiptDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblDeliveryDate As System.Windows.Forms.Label
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents mtbSendDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
    Friend WithEvents mtbReceiptDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblDocumentName As System.Windows.Forms.Label
    Friend WithEvents txtDocumentName As System.Windows.Forms.TextBox
    Friend WithEvents linkSender As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents lblMailNumber As System.Windows.Forms.Label
    Friend WithEvents txtMailNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblSender As System.Windows.Forms.Label
    Friend WithEvents pnlTextComponents As System.Windows.Forms.Panel
    Friend WithEvents pnlReportSettings As System.Windows.Forms.Panel
    Friend WithEvents btnSetEmptyReplyText As System.Windows.Forms.Button
    Friend WithEvents cbInReportMeasures As System.Windows.Forms.CheckBox
    Friend WithEvents lblInReportSelect As System.Windows.Forms.Label
    Friend WithEvents tplTextsComponents As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblMeasureText As System.Windows.Forms.Label
    Friend WithEvents txtMeasureText As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents linkCreditorClaim As System.Windows.Forms.LinkLabel
    Friend WithEvents tipInMailSection As System.Windows.Forms.ToolTip
    Friend WithEvents flpIncludeInMailSection As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cbInReportOtherData As System.Windows.Forms.CheckBox
    Friend WithEvents iconQuestionCheckboxDisabled As System.Windows.Forms.PictureBox
    Friend WithEvents linkedMailOut As System.Windows.Forms.LinkLabel
    Friend WithEvents cbInReportApplications As System.Windows.Forms.CheckBox
    Friend WithEvents btnEVRONO As Button
#End Region


End Class
End Namespace
