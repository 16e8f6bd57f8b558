Namespace CreditorClaims
Partial Class DebtForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.panMain = New System.Windows.Forms.Panel
        Me.btnExtractFromEGRUL = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tpageMain = New System.Windows.Forms.TabPage
        Me.txtDebitorOgrn = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.gbDebtReason = New System.Windows.Forms.GroupBox
        Me.txtDebtDocumentType = New System.Windows.Forms.TextBox
        Me.lblDebtDocumentType = New System.Windows.Forms.Label
        Me.lblDebtDocumentNumber = New System.Windows.Forms.Label
        Me.lblDebtDocumentDate = New System.Windows.Forms.Label
        Me.txtDebtDocumentNumber = New System.Windows.Forms.TextBox
        Me.dtpClaimDocumentDate = New OBVEVO.Common.DatePicker
        Me.txtDebtDocumentDate = New System.Windows.Forms.TextBox
        Me.pnlDebtAnalisys = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.wbMimelioAnalyticData = New System.Windows.Forms.WebBrowser
        Me.lnkMimelioComments = New System.Windows.Forms.LinkLabel
        Me.lnkMimelioExtended = New System.Windows.Forms.LinkLabel
        Me.lnkMimelioDebtAnalyse = New System.Windows.Forms.LinkLabel
        Me.txtMimelioPrice = New System.Windows.Forms.TextBox
        Me.cbSendRequestToMimelio = New System.Windows.Forms.CheckBox
        Me.chkHasRequest = New System.Windows.Forms.CheckBox
        Me.cbExclude = New System.Windows.Forms.CheckBox
        Me.pnlExact = New System.Windows.Forms.Panel
        Me.Label14 = New System.Windows.Forms.Label
        Me.dtpExactDate = New OBVEVO.Common.DatePicker
        Me.txtExactDate = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtExactSumm = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.linkDebitor = New OBVEVO.UIBase.UCObjectPicker
        Me.PanelWriteOff = New System.Windows.Forms.Panel
        Me.DatePicker1 = New OBVEVO.Common.DatePicker
        Me.txtWriteOffDate = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtWriteOffBase = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtDebitorInn = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtDebitorAddress = New System.Windows.Forms.TextBox
        Me.lblDebitorAddress = New System.Windows.Forms.Label
        Me.lblExpired = New System.Windows.Forms.Label
        Me.txtEstimateSumm = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.dtpDate = New OBVEVO.Common.DatePicker
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDebtSumm = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDebitor = New System.Windows.Forms.Label
        Me.txtNumber = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.UCItemSold = New SoldItemPanel
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.innValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label11 = New System.Windows.Forms.Label
        Me.ogrnValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.panMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tpageMain.SuspendLayout()
        Me.gbDebtReason.SuspendLayout()
        Me.pnlDebtAnalisys.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlExact.SuspendLayout()
        Me.PanelWriteOff.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnExtractFromEGRUL)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnOk)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 529)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(639, 36)
        Me.panMain.TabIndex = 17
        '
        'btnExtractFromEGRUL
        '
        Me.btnExtractFromEGRUL.Location = New System.Drawing.Point(15, 8)
        Me.btnExtractFromEGRUL.Name = "btnExtractFromEGRUL"
        Me.btnExtractFromEGRUL.Size = New System.Drawing.Size(137, 23)
        Me.btnExtractFromEGRUL.TabIndex = 12
        Me.btnExtractFromEGRUL.Text = "Выписка из ЕГРЮЛ"
        Me.btnExtractFromEGRUL.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(533, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(425, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 10
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tpageMain)
        Me.tabMain.Controls.Add(Me.TabPage1)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(639, 525)
        Me.tabMain.TabIndex = 0
        '
        'tpageMain
        '
        Me.tpageMain.Controls.Add(Me.txtDebitorOgrn)
        Me.tpageMain.Controls.Add(Me.Label16)
        Me.tpageMain.Controls.Add(Me.Label13)
        Me.tpageMain.Controls.Add(Me.Label12)
        Me.tpageMain.Controls.Add(Me.gbDebtReason)
        Me.tpageMain.Controls.Add(Me.pnlDebtAnalisys)
        Me.tpageMain.Controls.Add(Me.chkHasRequest)
        Me.tpageMain.Controls.Add(Me.cbExclude)
        Me.tpageMain.Controls.Add(Me.pnlExact)
        Me.tpageMain.Controls.Add(Me.linkDebitor)
        Me.tpageMain.Controls.Add(Me.PanelWriteOff)
        Me.tpageMain.Controls.Add(Me.txtDebitorInn)
        Me.tpageMain.Controls.Add(Me.Label10)
        Me.tpageMain.Controls.Add(Me.txtDebitorAddress)
        Me.tpageMain.Controls.Add(Me.lblDebitorAddress)
        Me.tpageMain.Controls.Add(Me.lblExpired)
        Me.tpageMain.Controls.Add(Me.txtEstimateSumm)
        Me.tpageMain.Controls.Add(Me.Label8)
        Me.tpageMain.Controls.Add(Me.Label7)
        Me.tpageMain.Controls.Add(Me.dtpDate)
        Me.tpageMain.Controls.Add(Me.cmbStatus)
        Me.tpageMain.Controls.Add(Me.txtDate)
        Me.tpageMain.Controls.Add(Me.Label2)
        Me.tpageMain.Controls.Add(Me.txtDebtSumm)
        Me.tpageMain.Controls.Add(Me.Label1)
        Me.tpageMain.Controls.Add(Me.lblDebitor)
        Me.tpageMain.Controls.Add(Me.txtNumber)
        Me.tpageMain.Controls.Add(Me.Label9)
        Me.tpageMain.Controls.Add(Me.UCItemSold)
        Me.tpageMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tpageMain.Location = New System.Drawing.Point(4, 24)
        Me.tpageMain.Name = "tpageMain"
        Me.tpageMain.Size = New System.Drawing.Size(631, 497)
        Me.tpageMain.TabIndex = 0
        Me.tpageMain.Text = " Общие "
        '
        'txtDebitorOgrn
        '
        Me.txtDebitorOgrn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDebitorOgrn.Location = New System.Drawing.Point(506, 90)
        Me.txtDebitorOgrn.MaxLength = 12
        Me.txtDebitorOgrn.Name = "txtDebitorOgrn"
        Me.txtDebitorOgrn.ReadOnly = True
        Me.txtDebitorOgrn.Size = New System.Drawing.Size(119, 21)
        Me.txtDebitorOgrn.TabIndex = 40
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label16.Location = New System.Drawing.Point(465, 92)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(38, 13)
        Me.Label16.TabIndex = 41
        Me.Label16.Text = "ОГРН:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(307, 221)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(29, 13)
        Me.Label13.TabIndex = 39
        Me.Label13.Text = "руб."
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(307, 118)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 13)
        Me.Label12.TabIndex = 38
        Me.Label12.Text = "руб."
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbDebtReason
        '
        Me.gbDebtReason.Controls.Add(Me.txtDebtDocumentType)
        Me.gbDebtReason.Controls.Add(Me.lblDebtDocumentType)
        Me.gbDebtReason.Controls.Add(Me.lblDebtDocumentNumber)
        Me.gbDebtReason.Controls.Add(Me.lblDebtDocumentDate)
        Me.gbDebtReason.Controls.Add(Me.txtDebtDocumentNumber)
        Me.gbDebtReason.Controls.Add(Me.dtpClaimDocumentDate)
        Me.gbDebtReason.Controls.Add(Me.txtDebtDocumentDate)
        Me.gbDebtReason.Location = New System.Drawing.Point(3, 141)
        Me.gbDebtReason.Name = "gbDebtReason"
        Me.gbDebtReason.Size = New System.Drawing.Size(628, 73)
        Me.gbDebtReason.TabIndex = 7
        Me.gbDebtReason.TabStop = False
        Me.gbDebtReason.Text = "Основание возникновения"
        '
        'txtDebtDocumentType
        '
        Me.txtDebtDocumentType.Location = New System.Drawing.Point(165, 17)
        Me.txtDebtDocumentType.Name = "txtDebtDocumentType"
        Me.txtDebtDocumentType.Size = New System.Drawing.Size(457, 21)
        Me.txtDebtDocumentType.TabIndex = 1
        '
        'lblDebtDocumentType
        '
        Me.lblDebtDocumentType.AutoSize = True
        Me.lblDebtDocumentType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDebtDocumentType.Location = New System.Drawing.Point(74, 19)
        Me.lblDebtDocumentType.Name = "lblDebtDocumentType"
        Me.lblDebtDocumentType.Size = New System.Drawing.Size(88, 13)
        Me.lblDebtDocumentType.TabIndex = 27
        Me.lblDebtDocumentType.Text = "Вид документа:"
        Me.lblDebtDocumentType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDebtDocumentNumber
        '
        Me.lblDebtDocumentNumber.AutoSize = True
        Me.lblDebtDocumentNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDebtDocumentNumber.Location = New System.Drawing.Point(62, 46)
        Me.lblDebtDocumentNumber.Name = "lblDebtDocumentNumber"
        Me.lblDebtDocumentNumber.Size = New System.Drawing.Size(100, 13)
        Me.lblDebtDocumentNumber.TabIndex = 37
        Me.lblDebtDocumentNumber.Text = "Номер документа:"
        Me.lblDebtDocumentNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDebtDocumentDate
        '
        Me.lblDebtDocumentDate.AutoSize = True
        Me.lblDebtDocumentDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDebtDocumentDate.Location = New System.Drawing.Point(405, 46)
        Me.lblDebtDocumentDate.Name = "lblDebtDocumentDate"
        Me.lblDebtDocumentDate.Size = New System.Drawing.Size(95, 13)
        Me.lblDebtDocumentDate.TabIndex = 36
        Me.lblDebtDocumentDate.Text = "Дата документа:"
        Me.lblDebtDocumentDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDebtDocumentNumber
        '
        Me.txtDebtDocumentNumber.Location = New System.Drawing.Point(165, 44)
        Me.txtDebtDocumentNumber.Name = "txtDebtDocumentNumber"
        Me.txtDebtDocumentNumber.Size = New System.Drawing.Size(136, 21)
        Me.txtDebtDocumentNumber.TabIndex = 2
        '
        'dtpClaimDocumentDate
        '
        Me.dtpClaimDocumentDate.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.dtpClaimDocumentDate.Location = New System.Drawing.Point(601, 45)
        Me.dtpClaimDocumentDate.Name = "dtpClaimDocumentDate"
        Me.dtpClaimDocumentDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpClaimDocumentDate.TabIndex = 4
        '
        'txtDebtDocumentDate
        '
        Me.txtDebtDocumentDate.Location = New System.Drawing.Point(503, 44)
        Me.txtDebtDocumentDate.MaxLength = 10
        Me.txtDebtDocumentDate.Name = "txtDebtDocumentDate"
        Me.txtDebtDocumentDate.Size = New System.Drawing.Size(93, 21)
        Me.txtDebtDocumentDate.TabIndex = 3
        '
        'pnlDebtAnalisys
        '
        Me.pnlDebtAnalisys.BackColor = System.Drawing.SystemColors.Control
        Me.pnlDebtAnalisys.Controls.Add(Me.Label15)
        Me.pnlDebtAnalisys.Controls.Add(Me.Panel1)
        Me.pnlDebtAnalisys.Controls.Add(Me.lnkMimelioComments)
        Me.pnlDebtAnalisys.Controls.Add(Me.lnkMimelioExtended)
        Me.pnlDebtAnalisys.Controls.Add(Me.lnkMimelioDebtAnalyse)
        Me.pnlDebtAnalisys.Controls.Add(Me.txtMimelioPrice)
        Me.pnlDebtAnalisys.Controls.Add(Me.cbSendRequestToMimelio)
        Me.pnlDebtAnalisys.Location = New System.Drawing.Point(3, 300)
        Me.pnlDebtAnalisys.Name = "pnlDebtAnalisys"
        Me.pnlDebtAnalisys.Size = New System.Drawing.Size(625, 197)
        Me.pnlDebtAnalisys.TabIndex = 15
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Location = New System.Drawing.Point(305, 25)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(29, 13)
        Me.Label15.TabIndex = 40
        Me.Label15.Text = "руб."
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.wbMimelioAnalyticData)
        Me.Panel1.Location = New System.Drawing.Point(69, 61)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(553, 114)
        Me.Panel1.TabIndex = 8
        '
        'wbMimelioAnalyticData
        '
        Me.wbMimelioAnalyticData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbMimelioAnalyticData.IsWebBrowserContextMenuEnabled = False
        Me.wbMimelioAnalyticData.Location = New System.Drawing.Point(0, 0)
        Me.wbMimelioAnalyticData.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbMimelioAnalyticData.Name = "wbMimelioAnalyticData"
        Me.wbMimelioAnalyticData.ScrollBarsEnabled = False
        Me.wbMimelioAnalyticData.Size = New System.Drawing.Size(549, 110)
        Me.wbMimelioAnalyticData.TabIndex = 8
        Me.wbMimelioAnalyticData.WebBrowserShortcutsEnabled = False
        '
        'lnkMimelioComments
        '
        Me.lnkMimelioComments.AutoSize = True
        Me.lnkMimelioComments.LinkArea = New System.Windows.Forms.LinkArea(19, 10)
        Me.lnkMimelioComments.Location = New System.Drawing.Point(68, 43)
        Me.lnkMimelioComments.Name = "lnkMimelioComments"
        Me.lnkMimelioComments.Size = New System.Drawing.Size(161, 18)
        Me.lnkMimelioComments.TabIndex = 6
        Me.lnkMimelioComments.TabStop = True
        Me.lnkMimelioComments.Text = "Пояснение к оценке mimelio.ru:"
        Me.lnkMimelioComments.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkMimelioComments.UseCompatibleTextRendering = True
        '
        'lnkMimelioExtended
        '
        Me.lnkMimelioExtended.AutoSize = True
        Me.lnkMimelioExtended.Location = New System.Drawing.Point(69, 176)
        Me.lnkMimelioExtended.Name = "lnkMimelioExtended"
        Me.lnkMimelioExtended.Size = New System.Drawing.Size(239, 13)
        Me.lnkMimelioExtended.TabIndex = 5
        Me.lnkMimelioExtended.TabStop = True
        Me.lnkMimelioExtended.Text = "Открыть расширенное пояснение на mimelio.ru"
        Me.lnkMimelioExtended.Visible = False
        '
        'lnkMimelioDebtAnalyse
        '
        Me.lnkMimelioDebtAnalyse.AutoSize = True
        Me.lnkMimelioDebtAnalyse.LinkArea = New System.Windows.Forms.LinkArea(7, 10)
        Me.lnkMimelioDebtAnalyse.Location = New System.Drawing.Point(69, 22)
        Me.lnkMimelioDebtAnalyse.Name = "lnkMimelioDebtAnalyse"
        Me.lnkMimelioDebtAnalyse.Size = New System.Drawing.Size(94, 18)
        Me.lnkMimelioDebtAnalyse.TabIndex = 4
        Me.lnkMimelioDebtAnalyse.TabStop = True
        Me.lnkMimelioDebtAnalyse.Text = "Оценка mimelio.ru:"
        Me.lnkMimelioDebtAnalyse.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkMimelioDebtAnalyse.UseCompatibleTextRendering = True
        '
        'txtMimelioPrice
        '
        Me.txtMimelioPrice.BackColor = System.Drawing.SystemColors.Window
        Me.txtMimelioPrice.Enabled = False
        Me.txtMimelioPrice.Location = New System.Drawing.Point(166, 22)
        Me.txtMimelioPrice.Name = "txtMimelioPrice"
        Me.txtMimelioPrice.Size = New System.Drawing.Size(136, 21)
        Me.txtMimelioPrice.TabIndex = 1
        Me.txtMimelioPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cbSendRequestToMimelio
        '
        Me.cbSendRequestToMimelio.AutoSize = True
        Me.cbSendRequestToMimelio.Location = New System.Drawing.Point(8, 2)
        Me.cbSendRequestToMimelio.Name = "cbSendRequestToMimelio"
        Me.cbSendRequestToMimelio.Size = New System.Drawing.Size(606, 17)
        Me.cbSendRequestToMimelio.TabIndex = 0
        Me.cbSendRequestToMimelio.Text = "Передавать информацию о дебиторе на mimelio.ru для расчета оценочной стоимости де" & _
            "биторской задолженности"
        Me.cbSendRequestToMimelio.UseVisualStyleBackColor = True
        '
        'chkHasRequest
        '
        Me.chkHasRequest.AutoSize = True
        Me.chkHasRequest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkHasRequest.Location = New System.Drawing.Point(361, 244)
        Me.chkHasRequest.Name = "chkHasRequest"
        Me.chkHasRequest.Size = New System.Drawing.Size(163, 18)
        Me.chkHasRequest.TabIndex = 11
        Me.chkHasRequest.Text = "Требование предъявлено"
        '
        'cbExclude
        '
        Me.cbExclude.AutoSize = True
        Me.cbExclude.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbExclude.Location = New System.Drawing.Point(361, 219)
        Me.cbExclude.Name = "cbExclude"
        Me.cbExclude.Size = New System.Drawing.Size(256, 18)
        Me.cbExclude.TabIndex = 9
        Me.cbExclude.Text = "Объект не включается в конкурсную массу"
        '
        'pnlExact
        '
        Me.pnlExact.Controls.Add(Me.Label14)
        Me.pnlExact.Controls.Add(Me.dtpExactDate)
        Me.pnlExact.Controls.Add(Me.txtExactDate)
        Me.pnlExact.Controls.Add(Me.Label4)
        Me.pnlExact.Controls.Add(Me.txtExactSumm)
        Me.pnlExact.Controls.Add(Me.Label3)
        Me.pnlExact.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlExact.Location = New System.Drawing.Point(3, 270)
        Me.pnlExact.Name = "pnlExact"
        Me.pnlExact.Size = New System.Drawing.Size(625, 31)
        Me.pnlExact.TabIndex = 12
        Me.pnlExact.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(305, 7)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 40
        Me.Label14.Text = "руб."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpExactDate
        '
        Me.dtpExactDate.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.dtpExactDate.Location = New System.Drawing.Point(602, 6)
        Me.dtpExactDate.Name = "dtpExactDate"
        Me.dtpExactDate.Size = New System.Drawing.Size(17, 16)
        Me.dtpExactDate.TabIndex = 53
        '
        'txtExactDate
        '
        Me.txtExactDate.Location = New System.Drawing.Point(503, 4)
        Me.txtExactDate.Name = "txtExactDate"
        Me.txtExactDate.Size = New System.Drawing.Size(93, 21)
        Me.txtExactDate.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(406, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Дата взыскания:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtExactSumm
        '
        Me.txtExactSumm.Location = New System.Drawing.Point(166, 4)
        Me.txtExactSumm.Name = "txtExactSumm"
        Me.txtExactSumm.Size = New System.Drawing.Size(136, 21)
        Me.txtExactSumm.TabIndex = 13
        Me.txtExactSumm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(64, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Сумма взыскания:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'linkDebitor
        '
        Me.linkDebitor.BackColor = System.Drawing.Color.Transparent
        Me.linkDebitor.Location = New System.Drawing.Point(168, 40)
        Me.linkDebitor.Margin = New System.Windows.Forms.Padding(2)
        Me.linkDebitor.Name = "linkDebitor"
        Me.linkDebitor.Size = New System.Drawing.Size(457, 21)
        Me.linkDebitor.TabIndex = 1
        '
        'PanelWriteOff
        '
        Me.PanelWriteOff.Controls.Add(Me.DatePicker1)
        Me.PanelWriteOff.Controls.Add(Me.txtWriteOffDate)
        Me.PanelWriteOff.Controls.Add(Me.Label6)
        Me.PanelWriteOff.Controls.Add(Me.txtWriteOffBase)
        Me.PanelWriteOff.Controls.Add(Me.Label5)
        Me.PanelWriteOff.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PanelWriteOff.Location = New System.Drawing.Point(168, 277)
        Me.PanelWriteOff.Name = "PanelWriteOff"
        Me.PanelWriteOff.Size = New System.Drawing.Size(441, 98)
        Me.PanelWriteOff.TabIndex = 18
        Me.PanelWriteOff.Visible = False
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.DatePicker1.Location = New System.Drawing.Point(102, 3)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(17, 16)
        Me.DatePicker1.TabIndex = 2
        '
        'txtWriteOffDate
        '
        Me.txtWriteOffDate.Location = New System.Drawing.Point(0, 0)
        Me.txtWriteOffDate.Name = "txtWriteOffDate"
        Me.txtWriteOffDate.Size = New System.Drawing.Size(96, 21)
        Me.txtWriteOffDate.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(126, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(207, 16)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "(дата списания задолженности)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtWriteOffBase
        '
        Me.txtWriteOffBase.AcceptsReturn = True
        Me.txtWriteOffBase.AcceptsTab = True
        Me.txtWriteOffBase.Location = New System.Drawing.Point(0, 42)
        Me.txtWriteOffBase.Multiline = True
        Me.txtWriteOffBase.Name = "txtWriteOffBase"
        Me.txtWriteOffBase.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtWriteOffBase.Size = New System.Drawing.Size(435, 34)
        Me.txtWriteOffBase.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(0, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(144, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Основание списания:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDebitorInn
        '
        Me.txtDebitorInn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDebitorInn.Location = New System.Drawing.Point(168, 90)
        Me.txtDebitorInn.MaxLength = 12
        Me.txtDebitorInn.Name = "txtDebitorInn"
        Me.txtDebitorInn.Size = New System.Drawing.Size(136, 21)
        Me.txtDebitorInn.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label10.Location = New System.Drawing.Point(133, 92)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(32, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "ИНН:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDebitorAddress
        '
        Me.txtDebitorAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDebitorAddress.Location = New System.Drawing.Point(168, 65)
        Me.txtDebitorAddress.Name = "txtDebitorAddress"
        Me.txtDebitorAddress.Size = New System.Drawing.Size(457, 21)
        Me.txtDebitorAddress.TabIndex = 2
        '
        'lblDebitorAddress
        '
        Me.lblDebitorAddress.AutoSize = True
        Me.lblDebitorAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDebitorAddress.Location = New System.Drawing.Point(60, 67)
        Me.lblDebitorAddress.Name = "lblDebitorAddress"
        Me.lblDebitorAddress.Size = New System.Drawing.Size(107, 13)
        Me.lblDebitorAddress.TabIndex = 5
        Me.lblDebitorAddress.Text = "Адрес дебитора:"
        Me.lblDebitorAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblExpired
        '
        Me.lblExpired.AutoSize = True
        Me.lblExpired.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblExpired.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblExpired.Location = New System.Drawing.Point(368, 16)
        Me.lblExpired.Name = "lblExpired"
        Me.lblExpired.Size = New System.Drawing.Size(227, 13)
        Me.lblExpired.TabIndex = 2
        Me.lblExpired.Text = "Сроки исковой давности просрочены!"
        Me.lblExpired.Visible = False
        '
        'txtEstimateSumm
        '
        Me.txtEstimateSumm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtEstimateSumm.Location = New System.Drawing.Point(168, 218)
        Me.txtEstimateSumm.Name = "txtEstimateSumm"
        Me.txtEstimateSumm.Size = New System.Drawing.Size(136, 21)
        Me.txtEstimateSumm.TabIndex = 8
        Me.txtEstimateSumm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label8.Location = New System.Drawing.Point(43, 220)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(122, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Оценочная стоимость:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label7.Location = New System.Drawing.Point(115, 246)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(51, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Статус:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpDate
        '
        Me.dtpDate.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.dtpDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.dtpDate.Location = New System.Drawing.Point(604, 117)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(17, 16)
        Me.dtpDate.TabIndex = 13
        '
        'cmbStatus
        '
        Me.cmbStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbStatus.ItemHeight = 13
        Me.cmbStatus.Items.AddRange(New Object() {"Не погашено", "Взыскано", "Списано", "Продано"})
        Me.cmbStatus.Location = New System.Drawing.Point(168, 244)
        Me.cmbStatus.Name = "cmbStatus"
        Me.cmbStatus.Size = New System.Drawing.Size(136, 21)
        Me.cmbStatus.TabIndex = 10
        '
        'txtDate
        '
        Me.txtDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDate.Location = New System.Drawing.Point(506, 115)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(93, 21)
        Me.txtDate.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(386, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(117, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Дата возникновения:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDebtSumm
        '
        Me.txtDebtSumm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtDebtSumm.Location = New System.Drawing.Point(168, 115)
        Me.txtDebtSumm.Name = "txtDebtSumm"
        Me.txtDebtSumm.Size = New System.Drawing.Size(136, 21)
        Me.txtDebtSumm.TabIndex = 5
        Me.txtDebtSumm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(22, 117)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Сумма задолженности:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDebitor
        '
        Me.lblDebitor.AutoSize = True
        Me.lblDebitor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDebitor.Location = New System.Drawing.Point(105, 42)
        Me.lblDebitor.Name = "lblDebitor"
        Me.lblDebitor.Size = New System.Drawing.Size(61, 13)
        Me.lblDebitor.TabIndex = 3
        Me.lblDebitor.Text = "Дебитор:"
        Me.lblDebitor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNumber
        '
        Me.txtNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtNumber.Location = New System.Drawing.Point(168, 15)
        Me.txtNumber.Name = "txtNumber"
        Me.txtNumber.Size = New System.Drawing.Size(96, 21)
        Me.txtNumber.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(42, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(124, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Порядковый номер:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UCItemSold
        '
        Me.UCItemSold.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.UCItemSold.ItemSold = False
        Me.UCItemSold.Location = New System.Drawing.Point(164, 271)
        Me.UCItemSold.Name = "UCItemSold"
        Me.UCItemSold.PriceSold = "0,00"
        Me.UCItemSold.Size = New System.Drawing.Size(282, 80)
        Me.UCItemSold.SoldContractNumber = ""
        Me.UCItemSold.SoldDate = ""
        Me.UCItemSold.TabIndex = 28
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtComment)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(631, 497)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Примечание"
        '
        'txtComment
        '
        Me.txtComment.AcceptsReturn = True
        Me.txtComment.AcceptsTab = True
        Me.txtComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComment.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtComment.Location = New System.Drawing.Point(0, 0)
        Me.txtComment.MaxLength = 0
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComment.Size = New System.Drawing.Size(631, 497)
        Me.txtComment.TabIndex = 28
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label11.Location = New System.Drawing.Point(384, 93)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(38, 13)
        Me.Label11.TabIndex = 43
        Me.Label11.Text = "ОГРН:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FormDeptorsDebtProp
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(647, 569)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeptorsDebtProp"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Дебиторская задолженность"
        Me.panMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tpageMain.ResumeLayout(False)
        Me.tpageMain.PerformLayout()
        Me.gbDebtReason.ResumeLayout(False)
        Me.gbDebtReason.PerformLayout()
        Me.pnlDebtAnalisys.ResumeLayout(False)
        Me.pnlDebtAnalisys.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.pnlExact.ResumeLayout(False)
        Me.pnlExact.PerformLayout()
        Me.PanelWriteOff.ResumeLayout(False)
        Me.PanelWriteOff.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents innValidation As System.Windows.Forms.ToolTip
    Friend WithEvents UCItemSold As SoldItemPanel
    Friend WithEvents linkDebitor As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents PanelWriteOff As System.Windows.Forms.Panel
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents txtWriteOffDate As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtWriteOffBase As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDebitorInn As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDebitorAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblDebitorAddress As System.Windows.Forms.Label
    Friend WithEvents lblExpired As System.Windows.Forms.Label
    Friend WithEvents txtEstimateSumm As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents dtpDate As OBVEVO.Common.DatePicker
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDebtSumm As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDebitor As System.Windows.Forms.Label
    Friend WithEvents txtNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents pnlExact As System.Windows.Forms.Panel
    Friend WithEvents dtpExactDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtExactDate As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtExactSumm As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tpageMain As System.Windows.Forms.TabPage
    Friend WithEvents cbExclude As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents pnlDebtAnalisys As System.Windows.Forms.Panel
    Friend WithEvents txtMimelioPrice As System.Windows.Forms.TextBox
    Friend WithEvents cbSendRequestToMimelio As System.Windows.Forms.CheckBox
    Friend WithEvents lnkMimelioComments As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkMimelioExtended As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkMimelioDebtAnalyse As System.Windows.Forms.LinkLabel
    Friend WithEvents gbDebtReason As System.Windows.Forms.GroupBox
    Friend WithEvents lblDebtDocumentType As System.Windows.Forms.Label
    Friend WithEvents lblDebtDocumentNumber As System.Windows.Forms.Label
    Friend WithEvents lblDebtDocumentDate As System.Windows.Forms.Label
    Friend WithEvents txtDebtDocumentNumber As System.Windows.Forms.TextBox
    Friend WithEvents dtpClaimDocumentDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtDebtDocumentDate As System.Windows.Forms.TextBox
    Friend WithEvents txtDebtDocumentType As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents wbMimelioAnalyticData As System.Windows.Forms.WebBrowser
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnExtractFromEGRUL As System.Windows.Forms.Button
    Friend WithEvents txtDebitorOgrn As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ogrnValidation As System.Windows.Forms.ToolTip
    Friend WithEvents chkHasRequest As System.Windows.Forms.CheckBox

End Class
End Namespace
