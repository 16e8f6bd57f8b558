Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreditorRegistryForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreditorRegistryForm))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpGeneral = New System.Windows.Forms.TabPage()
        Me.mtbDateIn = New System.Windows.Forms.MaskedTextBox()
        Me.gbChanges = New System.Windows.Forms.GroupBox()
        Me.txtMoveNote = New System.Windows.Forms.TextBox()
        Me.lblMoveNote = New System.Windows.Forms.Label()
        Me.chkCreateArch = New System.Windows.Forms.CheckBox()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtNumberLineNext = New System.Windows.Forms.TextBox()
        Me.lblNumberLineNext = New System.Windows.Forms.Label()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.txtDirector = New System.Windows.Forms.TextBox()
        Me.lblDirector = New System.Windows.Forms.Label()
        Me.txtAddressPost = New System.Windows.Forms.TextBox()
        Me.lblAddressPost = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtRequisites = New System.Windows.Forms.TextBox()
        Me.lblRequisites = New System.Windows.Forms.Label()
        Me.txtNumberLine = New System.Windows.Forms.TextBox()
        Me.lblNumberLine = New System.Windows.Forms.Label()
        Me.txtQueue = New System.Windows.Forms.TextBox()
        Me.lbQueue = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.txtCreditor = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDeptor = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtProcedure = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtCreditorNo = New System.Windows.Forms.TextBox()
        Me.lblCreditorNo = New System.Windows.Forms.Label()
        Me.tbpClaims = New System.Windows.Forms.TabPage()
        Me.ctlClaimGrid = New SingleClickDataGrid()
        Me.ctlClaimToolBar = New System.Windows.Forms.ToolBar()
        Me.btnClaimProp = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton()
        Me.btnRefreshClaim = New System.Windows.Forms.ToolBarButton()
        Me.btnSortClaim = New System.Windows.Forms.ToolBarButton()
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu()
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me.components)
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.mtbSaveChangedDate = New System.Windows.Forms.MaskedTextBox()
        Me.dpSaveChangedDate = New OBVEVO.Common.DatePicker()
        Me.tabMain.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.gbChanges.SuspendLayout()
        Me.tbpClaims.SuspendLayout()
        CType(Me.ctlClaimGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpGeneral)
        Me.tabMain.Controls.Add(Me.tbpClaims)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(644, 456)
        Me.tabMain.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.mtbDateIn)
        Me.tbpGeneral.Controls.Add(Me.gbChanges)
        Me.tbpGeneral.Controls.Add(Me.txtNumberLineNext)
        Me.tbpGeneral.Controls.Add(Me.lblNumberLineNext)
        Me.tbpGeneral.Controls.Add(Me.txtAccount)
        Me.tbpGeneral.Controls.Add(Me.lblAccount)
        Me.tbpGeneral.Controls.Add(Me.txtDirector)
        Me.tbpGeneral.Controls.Add(Me.lblDirector)
        Me.tbpGeneral.Controls.Add(Me.txtAddressPost)
        Me.tbpGeneral.Controls.Add(Me.lblAddressPost)
        Me.tbpGeneral.Controls.Add(Me.txtAddress)
        Me.tbpGeneral.Controls.Add(Me.lblAddress)
        Me.tbpGeneral.Controls.Add(Me.txtRequisites)
        Me.tbpGeneral.Controls.Add(Me.lblRequisites)
        Me.tbpGeneral.Controls.Add(Me.txtNumberLine)
        Me.tbpGeneral.Controls.Add(Me.lblNumberLine)
        Me.tbpGeneral.Controls.Add(Me.txtQueue)
        Me.tbpGeneral.Controls.Add(Me.lbQueue)
        Me.tbpGeneral.Controls.Add(Me.Label6)
        Me.tbpGeneral.Controls.Add(Me.DatePicker1)
        Me.tbpGeneral.Controls.Add(Me.txtCreditor)
        Me.tbpGeneral.Controls.Add(Me.Label3)
        Me.tbpGeneral.Controls.Add(Me.txtDeptor)
        Me.tbpGeneral.Controls.Add(Me.Label1)
        Me.tbpGeneral.Controls.Add(Me.txtProcedure)
        Me.tbpGeneral.Controls.Add(Me.Label4)
        Me.tbpGeneral.Controls.Add(Me.txtName)
        Me.tbpGeneral.Controls.Add(Me.lblName)
        Me.tbpGeneral.Controls.Add(Me.txtCreditorNo)
        Me.tbpGeneral.Controls.Add(Me.lblCreditorNo)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(636, 428)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = " Общее "
        '
        'mtbDateIn
        '
        Me.mtbDateIn.Location = New System.Drawing.Point(206, 164)
        Me.mtbDateIn.Mask = "00/00/0000"
        Me.mtbDateIn.Name = "mtbDateIn"
        Me.mtbDateIn.Size = New System.Drawing.Size(100, 21)
        Me.mtbDateIn.TabIndex = 15
        Me.mtbDateIn.ValidatingType = GetType(Date)
        '
        'gbChanges
        '
        Me.gbChanges.Controls.Add(Me.mtbSaveChangedDate)
        Me.gbChanges.Controls.Add(Me.dpSaveChangedDate)
        Me.gbChanges.Controls.Add(Me.txtMoveNote)
        Me.gbChanges.Controls.Add(Me.lblMoveNote)
        Me.gbChanges.Controls.Add(Me.chkCreateArch)
        Me.gbChanges.Controls.Add(Me.txtNote)
        Me.gbChanges.Controls.Add(Me.lblNote)
        Me.gbChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbChanges.Location = New System.Drawing.Point(4, 335)
        Me.gbChanges.Name = "gbChanges"
        Me.gbChanges.Size = New System.Drawing.Size(627, 90)
        Me.gbChanges.TabIndex = 29
        Me.gbChanges.TabStop = False
        Me.gbChanges.Text = "Внесение изменений"
        '
        'txtMoveNote
        '
        Me.txtMoveNote.Location = New System.Drawing.Point(201, 63)
        Me.txtMoveNote.MaxLength = 255
        Me.txtMoveNote.Name = "txtMoveNote"
        Me.txtMoveNote.Size = New System.Drawing.Size(418, 21)
        Me.txtMoveNote.TabIndex = 4
        '
        'lblMoveNote
        '
        Me.lblMoveNote.AutoSize = True
        Me.lblMoveNote.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMoveNote.Location = New System.Drawing.Point(7, 66)
        Me.lblMoveNote.Name = "lblMoveNote"
        Me.lblMoveNote.Size = New System.Drawing.Size(114, 13)
        Me.lblMoveNote.TabIndex = 3
        Me.lblMoveNote.Text = "Отметка о переносе:"
        '
        'chkCreateArch
        '
        Me.chkCreateArch.AutoSize = True
        Me.chkCreateArch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCreateArch.Location = New System.Drawing.Point(8, 17)
        Me.chkCreateArch.Name = "chkCreateArch"
        Me.chkCreateArch.Size = New System.Drawing.Size(195, 18)
        Me.chkCreateArch.TabIndex = 0
        Me.chkCreateArch.Text = "Сохранять запись об изменении"
        Me.chkCreateArch.UseVisualStyleBackColor = True
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(201, 39)
        Me.txtNote.MaxLength = 255
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(418, 21)
        Me.txtNote.TabIndex = 2
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNote.Location = New System.Drawing.Point(8, 42)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(55, 13)
        Me.lblNote.TabIndex = 1
        Me.lblNote.Text = "Отметка:"
        '
        'txtNumberLineNext
        '
        Me.txtNumberLineNext.Location = New System.Drawing.Point(524, 116)
        Me.txtNumberLineNext.MaxLength = 8
        Me.txtNumberLineNext.Name = "txtNumberLineNext"
        Me.txtNumberLineNext.Size = New System.Drawing.Size(100, 21)
        Me.txtNumberLineNext.TabIndex = 11
        '
        'lblNumberLineNext
        '
        Me.lblNumberLineNext.AutoSize = True
        Me.lblNumberLineNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumberLineNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumberLineNext.Location = New System.Drawing.Point(316, 120)
        Me.lblNumberLineNext.Name = "lblNumberLineNext"
        Me.lblNumberLineNext.Size = New System.Drawing.Size(208, 13)
        Me.lblNumberLineNext.TabIndex = 10
        Me.lblNumberLineNext.Text = "№ п/п (номер измененной записи):"
        '
        'txtAccount
        '
        Me.txtAccount.Location = New System.Drawing.Point(206, 308)
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(418, 21)
        Me.txtAccount.TabIndex = 28
        '
        'lblAccount
        '
        Me.lblAccount.AutoSize = True
        Me.lblAccount.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAccount.Location = New System.Drawing.Point(12, 312)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(128, 13)
        Me.lblAccount.TabIndex = 27
        Me.lblAccount.Text = "Банковские реквизиты:"
        '
        'txtDirector
        '
        Me.txtDirector.Location = New System.Drawing.Point(206, 284)
        Me.txtDirector.MaxLength = 255
        Me.txtDirector.Name = "txtDirector"
        Me.txtDirector.Size = New System.Drawing.Size(418, 21)
        Me.txtDirector.TabIndex = 26
        '
        'lblDirector
        '
        Me.lblDirector.AutoSize = True
        Me.lblDirector.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDirector.Location = New System.Drawing.Point(12, 288)
        Me.lblDirector.Name = "lblDirector"
        Me.lblDirector.Size = New System.Drawing.Size(84, 13)
        Me.lblDirector.TabIndex = 25
        Me.lblDirector.Text = "Руководитель:"
        '
        'txtAddressPost
        '
        Me.txtAddressPost.Location = New System.Drawing.Point(206, 260)
        Me.txtAddressPost.Name = "txtAddressPost"
        Me.txtAddressPost.Size = New System.Drawing.Size(418, 21)
        Me.txtAddressPost.TabIndex = 24
        '
        'lblAddressPost
        '
        Me.lblAddressPost.AutoSize = True
        Me.lblAddressPost.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAddressPost.Location = New System.Drawing.Point(12, 264)
        Me.lblAddressPost.Name = "lblAddressPost"
        Me.lblAddressPost.Size = New System.Drawing.Size(187, 13)
        Me.lblAddressPost.TabIndex = 23
        Me.lblAddressPost.Text = "Адрес для почтовых уведомлений:"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(206, 236)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(418, 21)
        Me.txtAddress.TabIndex = 22
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAddress.Location = New System.Drawing.Point(12, 240)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(137, 13)
        Me.lblAddress.TabIndex = 21
        Me.lblAddress.Text = "Адрес местонахождения:"
        '
        'txtRequisites
        '
        Me.txtRequisites.Location = New System.Drawing.Point(206, 212)
        Me.txtRequisites.Name = "txtRequisites"
        Me.txtRequisites.Size = New System.Drawing.Size(418, 21)
        Me.txtRequisites.TabIndex = 20
        '
        'lblRequisites
        '
        Me.lblRequisites.AutoSize = True
        Me.lblRequisites.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblRequisites.Location = New System.Drawing.Point(12, 216)
        Me.lblRequisites.Name = "lblRequisites"
        Me.lblRequisites.Size = New System.Drawing.Size(115, 13)
        Me.lblRequisites.TabIndex = 19
        Me.lblRequisites.Text = "Паспортные данные:"
        '
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(206, 116)
        Me.txtNumberLine.MaxLength = 8
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.Size = New System.Drawing.Size(100, 21)
        Me.txtNumberLine.TabIndex = 9
        '
        'lblNumberLine
        '
        Me.lblNumberLine.AutoSize = True
        Me.lblNumberLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumberLine.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumberLine.Location = New System.Drawing.Point(12, 120)
        Me.lblNumberLine.Name = "lblNumberLine"
        Me.lblNumberLine.Size = New System.Drawing.Size(137, 13)
        Me.lblNumberLine.TabIndex = 8
        Me.lblNumberLine.Text = "№ п/п (номер записи):"
        '
        'txtQueue
        '
        Me.txtQueue.Location = New System.Drawing.Point(132, 57)
        Me.txtQueue.Name = "txtQueue"
        Me.txtQueue.ReadOnly = True
        Me.txtQueue.Size = New System.Drawing.Size(492, 21)
        Me.txtQueue.TabIndex = 5
        Me.txtQueue.TabStop = False
        '
        'lbQueue
        '
        Me.lbQueue.AutoSize = True
        Me.lbQueue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lbQueue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbQueue.Location = New System.Drawing.Point(12, 61)
        Me.lbQueue.Name = "lbQueue"
        Me.lbQueue.Size = New System.Drawing.Size(65, 13)
        Me.lbQueue.TabIndex = 4
        Me.lbQueue.Text = "Очередь: "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(12, 168)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(134, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Дата внесения в реестр:"
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker1.Location = New System.Drawing.Point(309, 166)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 16
        '
        'txtCreditor
        '
        Me.txtCreditor.Location = New System.Drawing.Point(132, 82)
        Me.txtCreditor.Name = "txtCreditor"
        Me.txtCreditor.ReadOnly = True
        Me.txtCreditor.Size = New System.Drawing.Size(492, 21)
        Me.txtCreditor.TabIndex = 7
        Me.txtCreditor.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Кредитор: "
        '
        'txtDeptor
        '
        Me.txtDeptor.Location = New System.Drawing.Point(132, 32)
        Me.txtDeptor.Name = "txtDeptor"
        Me.txtDeptor.ReadOnly = True
        Me.txtDeptor.Size = New System.Drawing.Size(492, 21)
        Me.txtDeptor.TabIndex = 3
        Me.txtDeptor.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Предприятие: "
        '
        'txtProcedure
        '
        Me.txtProcedure.Location = New System.Drawing.Point(132, 8)
        Me.txtProcedure.Name = "txtProcedure"
        Me.txtProcedure.ReadOnly = True
        Me.txtProcedure.Size = New System.Drawing.Size(492, 21)
        Me.txtProcedure.TabIndex = 1
        Me.txtProcedure.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Процедура: "
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(206, 188)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(418, 21)
        Me.txtName.TabIndex = 18
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Location = New System.Drawing.Point(12, 192)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(59, 13)
        Me.lblName.TabIndex = 17
        Me.lblName.Text = "Название:"
        '
        'txtCreditorNo
        '
        Me.txtCreditorNo.Location = New System.Drawing.Point(206, 140)
        Me.txtCreditorNo.MaxLength = 8
        Me.txtCreditorNo.Name = "txtCreditorNo"
        Me.txtCreditorNo.Size = New System.Drawing.Size(100, 21)
        Me.txtCreditorNo.TabIndex = 13
        '
        'lblCreditorNo
        '
        Me.lblCreditorNo.AutoSize = True
        Me.lblCreditorNo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCreditorNo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCreditorNo.Location = New System.Drawing.Point(12, 144)
        Me.lblCreditorNo.Name = "lblCreditorNo"
        Me.lblCreditorNo.Size = New System.Drawing.Size(91, 13)
        Me.lblCreditorNo.TabIndex = 12
        Me.lblCreditorNo.Text = "№ кредитора:"
        '
        'tbpClaims
        '
        Me.tbpClaims.Controls.Add(Me.ctlClaimGrid)
        Me.tbpClaims.Controls.Add(Me.ctlClaimToolBar)
        Me.tbpClaims.Location = New System.Drawing.Point(4, 24)
        Me.tbpClaims.Name = "tbpClaims"
        Me.tbpClaims.Size = New System.Drawing.Size(636, 428)
        Me.tbpClaims.TabIndex = 1
        Me.tbpClaims.Text = " Требования "
        Me.tbpClaims.Visible = False
        '
        'ctlClaimGrid
        '
        Me.ctlClaimGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlClaimGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlClaimGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlClaimGrid.CaptionVisible = False
        Me.ctlClaimGrid.DataMember = ""
        Me.ctlClaimGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlClaimGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlClaimGrid.Location = New System.Drawing.Point(0, 30)
        Me.ctlClaimGrid.Name = "ctlClaimGrid"
        Me.ctlClaimGrid.ParentRowsVisible = False
        Me.ctlClaimGrid.ReadOnly = True
        Me.ctlClaimGrid.RowHeaderWidth = 10
        Me.ctlClaimGrid.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.ctlClaimGrid.Size = New System.Drawing.Size(636, 398)
        Me.ctlClaimGrid.TabIndex = 15
        '
        'ctlClaimToolBar
        '
        Me.ctlClaimToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlClaimToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnClaimProp, Me.ToolBarButton7, Me.btnRefreshClaim, Me.btnSortClaim})
        Me.ctlClaimToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlClaimToolBar.Divider = False
        Me.ctlClaimToolBar.DropDownArrows = True
        Me.ctlClaimToolBar.ImageList = Me.ilsCommands
        Me.ctlClaimToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlClaimToolBar.Name = "ctlClaimToolBar"
        Me.ctlClaimToolBar.ShowToolTips = True
        Me.ctlClaimToolBar.Size = New System.Drawing.Size(636, 30)
        Me.ctlClaimToolBar.TabIndex = 14
        Me.ctlClaimToolBar.Wrappable = False
        '
        'btnClaimProp
        '
        Me.btnClaimProp.ImageIndex = 3
        Me.btnClaimProp.Name = "btnClaimProp"
        Me.btnClaimProp.Tag = "ClaimProp"
        Me.btnClaimProp.ToolTipText = "Свойства требования"
        '
        'ToolBarButton7
        '
        Me.ToolBarButton7.Name = "ToolBarButton7"
        Me.ToolBarButton7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefreshClaim
        '
        Me.btnRefreshClaim.ImageIndex = 0
        Me.btnRefreshClaim.Name = "btnRefreshClaim"
        Me.btnRefreshClaim.Tag = "RefreshClaim"
        Me.btnRefreshClaim.ToolTipText = "Обновить"
        '
        'btnSortClaim
        '
        Me.btnSortClaim.DropDownMenu = Me.mnuSortPopup
        Me.btnSortClaim.ImageIndex = 1
        Me.btnSortClaim.Name = "btnSortClaim"
        Me.btnSortClaim.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.btnSortClaim.Tag = "SortClaim"
        Me.btnSortClaim.ToolTipText = "Сортировка по"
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
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 460)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(644, 36)
        Me.panMain.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(444, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(548, 8)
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
        'mtbSaveChangedDate
        '
        Me.mtbSaveChangedDate.Location = New System.Drawing.Point(201, 16)
        Me.mtbSaveChangedDate.Mask = "00/00/0000"
        Me.mtbSaveChangedDate.Name = "mtbSaveChangedDate"
        Me.mtbSaveChangedDate.Size = New System.Drawing.Size(100, 21)
        Me.mtbSaveChangedDate.TabIndex = 17
        Me.mtbSaveChangedDate.ValidatingType = GetType(Date)
        '
        'dpSaveChangedDate
        '
        Me.dpSaveChangedDate.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.dpSaveChangedDate.Location = New System.Drawing.Point(305, 18)
        Me.dpSaveChangedDate.Name = "dpSaveChangedDate"
        Me.dpSaveChangedDate.Size = New System.Drawing.Size(16, 16)
        Me.dpSaveChangedDate.TabIndex = 18
        '
        'CreditorRegistryForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(652, 500)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreditorRegistryForm"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Запись о кредиторе"
        Me.tabMain.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.gbChanges.ResumeLayout(False)
        Me.gbChanges.PerformLayout()
        Me.tbpClaims.ResumeLayout(False)
        Me.tbpClaims.PerformLayout()
        CType(Me.ctlClaimGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tbpClaims As System.Windows.Forms.TabPage
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents ctlClaimGrid As SingleClickDataGrid
    Friend WithEvents ctlClaimToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents btnClaimProp As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefreshClaim As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSortClaim As System.Windows.Forms.ToolBarButton
    Friend WithEvents lblCreditorNo As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDeptor As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProcedure As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtCreditorNo As System.Windows.Forms.TextBox
    Friend WithEvents txtCreditor As System.Windows.Forms.TextBox
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtQueue As System.Windows.Forms.TextBox
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLine As System.Windows.Forms.Label
    Friend WithEvents chkCreateArch As System.Windows.Forms.CheckBox
    Friend WithEvents txtDirector As System.Windows.Forms.TextBox
    Friend WithEvents lblDirector As System.Windows.Forms.Label
    Friend WithEvents txtAddressPost As System.Windows.Forms.TextBox
    Friend WithEvents lblAddressPost As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents txtRequisites As System.Windows.Forms.TextBox
    Friend WithEvents lblRequisites As System.Windows.Forms.Label
    Friend WithEvents txtAccount As System.Windows.Forms.TextBox
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtNumberLineNext As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLineNext As System.Windows.Forms.Label
    Friend WithEvents gbChanges As GroupBox
    Friend WithEvents txtMoveNote As TextBox
    Friend WithEvents lblMoveNote As Label
    Friend WithEvents mtbDateIn As MaskedTextBox
    Friend WithEvents mtbSaveChangedDate As MaskedTextBox
    Friend WithEvents dpSaveChangedDate As OBVEVO.Common.DatePicker
    Friend WithEvents lbQueue As Label
End Class
End Namespace
