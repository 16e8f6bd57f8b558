Namespace ManagerProcedureForms
Partial Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form

#Region " Код, автоматически создаваемый конструктором форм Windows Forms "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManagerProcedureForm))
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu
        Me.mnuSortSubsidiaryPopup = New System.Windows.Forms.ContextMenu
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me._components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnPackageRequests = New RedImageButton
        Me.btnMove = New StandardImageButton
        Me.btnClose = New StandardImageButton
        Me.btnCancel = New StandardImageButton
        Me.btnOk = New StandardImageButton
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.tabOther = New System.Windows.Forms.TabPage
        Me.wbAdditionalInfo = New System.Windows.Forms.WebBrowser()
        Me.listRepr = New RepresentativeListView2
        Me.tabPropsRep = New System.Windows.Forms.TabPage
        Me.tabMemo = New System.Windows.Forms.TabPage
        Me.tlpTabMemo = New System.Windows.Forms.TableLayoutPanel
        Me.lblOtherInformation = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.tlpTabNote = New System.Windows.Forms.TableLayoutPanel
        Me.lblNoteInformation = New System.Windows.Forms.Label
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.tabTeam = New System.Windows.Forms.TabPage
        Me.wbManProcTeam = New System.Windows.Forms.WebBrowser
        Me.ctlTeamGrid = New SingleClickEditGrid
        Me.ctlToolBar = New System.Windows.Forms.ToolBar
        Me.btnAddSpecialist = New System.Windows.Forms.ToolBarButton
        Me.btnEditSpecialist = New System.Windows.Forms.ToolBarButton
        Me.btnDeleteSpecialist = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton8 = New System.Windows.Forms.ToolBarButton
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.btnSort = New System.Windows.Forms.ToolBarButton
        Me.tabProjectGroup = New System.Windows.Forms.TabPage
        Me.lblProjectGroupTitle = New System.Windows.Forms.Label
        Me.btnChangerProcedureProjectGroup = New System.Windows.Forms.Button
        Me.lblProjectGroupTitleLabel = New System.Windows.Forms.Label
        Me.tabProps = New System.Windows.Forms.TabControl
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage
        Me.wbMainInfo = New System.Windows.Forms.WebBrowser
        Me.tabPublishInfo = New System.Windows.Forms.TabPage()
        Me.wbPublishInfo = New System.Windows.Forms.WebBrowser()
        Me.tabMeasure = New System.Windows.Forms.TabPage
        Me.ehMeasureList = New System.Windows.Forms.Integration.ElementHost
        Me._measureList = New OBVEVO.UIBase.UCMeasureList
        Me.tabAbuse = New System.Windows.Forms.TabPage
        Me.pnlAppealsList = New System.Windows.Forms.Panel
        Me.lstAppeals = New System.Windows.Forms.ListBox
        Me.pnlAppealsToolbar = New System.Windows.Forms.Panel
        Me.tlbAppeals = New System.Windows.Forms.ToolBar
        Me.btnAddAppeal = New System.Windows.Forms.ToolBarButton
        Me.btnEditAppeal = New System.Windows.Forms.ToolBarButton
        Me.btnDeleteAppeal = New System.Windows.Forms.ToolBarButton
        Me.tabSubsidiary = New System.Windows.Forms.TabPage
        Me.ehSubsidiaryTabPage = New System.Windows.Forms.Integration.ElementHost
        Me._subsidiaryTab2 = New Global.GARTARO.Subsidiary.UCSubsidiaryTabPage
        Me.tabNote = New System.Windows.Forms.TabPage
        Me.tabAttacedFiles = New System.Windows.Forms.TabPage()
        Me.wbAttacedFiles = New System.Windows.Forms.WebBrowser()
        Me.previewHandlerHost = New Global.OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
        Me.photoPreview = New System.Windows.Forms.PictureBox
        Me.oldPacketRequest = New StandardImageButton
        Me.ucTabWorkGroupAdvert = New WorkGroupAdvertPanel
        Me.Panel1.SuspendLayout()
        Me.tabOther.SuspendLayout()
        Me.tabPropsRep.SuspendLayout()
        Me.tabMemo.SuspendLayout()
        Me.tlpTabMemo.SuspendLayout()
        Me.tlpTabNote.SuspendLayout()
        Me.tabTeam.SuspendLayout()
        CType(Me.ctlTeamGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProjectGroup.SuspendLayout()
        Me.tabProps.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.tabPublishInfo.SuspendLayout()
        Me.tabMeasure.SuspendLayout()
        Me.tabAbuse.SuspendLayout()
        Me.pnlAppealsList.SuspendLayout()
        Me.pnlAppealsToolbar.SuspendLayout()
        Me.tabSubsidiary.SuspendLayout()
        Me.tabNote.SuspendLayout()
        Me.tabAttacedFiles.SuspendLayout()
        CType(Me.photoPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.oldPacketRequest)
        Me.Panel1.Controls.Add(Me.btnPackageRequests)
        Me.Panel1.Controls.Add(Me.btnMove)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 788)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(980, 38)
        Me.Panel1.TabIndex = 8
        '
        'btnPackageRequests
        '
        Me.btnPackageRequests.ActionImage = Nothing
        Me.btnPackageRequests.ActionImageHover = Nothing
        Me.btnPackageRequests.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnPackageRequests.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnPackageRequests.Location = New System.Drawing.Point(346, 7)
        Me.btnPackageRequests.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPackageRequests.Name = "btnPackageRequests"
        Me.btnPackageRequests.Size = New System.Drawing.Size(110, 26)
        Me.btnPackageRequests.TabIndex = 39
        Me.btnPackageRequests.Text = " Пакет запросов"
        Me.btnPackageRequests.UseVisualStyleBackColor = True
        '
        'btnMove
        '
        Me.btnMove.ActionImage = CType(resources.GetObject("btnMove.ActionImage"), System.Drawing.Image)
        Me.btnMove.ActionImageHover = CType(resources.GetObject("btnMove.ActionImageHover"), System.Drawing.Image)
        Me.btnMove.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnMove.Location = New System.Drawing.Point(7, 7)
        Me.btnMove.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Size = New System.Drawing.Size(100, 26)
        Me.btnMove.TabIndex = 36
        Me.btnMove.Text = "Перевести"
        '
        'btnClose
        '
        Me.btnClose.ActionImage = CType(resources.GetObject("btnClose.ActionImage"), System.Drawing.Image)
        Me.btnClose.ActionImageHover = CType(resources.GetObject("btnClose.ActionImageHover"), System.Drawing.Image)
        Me.btnClose.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnClose.Location = New System.Drawing.Point(113, 7)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(200, 26)
        Me.btnClose.TabIndex = 37
        Me.btnClose.Text = "Архивировать процедуру"
        '
        'btnCancel
        '
        Me.btnCancel.ActionImage = Nothing
        Me.btnCancel.ActionImageHover = Nothing
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(892, 6)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 26)
        Me.btnCancel.TabIndex = 35
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.ActionImage = Nothing
        Me.btnOk.ActionImageHover = Nothing
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOk.Location = New System.Drawing.Point(807, 6)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 26)
        Me.btnOk.TabIndex = 34
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'tabOther
        '
        Me.tabOther.Controls.Add(Me.wbAdditionalInfo)
        Me.tabOther.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabOther.Location = New System.Drawing.Point(199, 4)
        Me.tabOther.Margin = New System.Windows.Forms.Padding(4)
        Me.tabOther.Name = "tabOther"
        Me.tabOther.Size = New System.Drawing.Size(777, 624)
        Me.tabOther.TabIndex = 3
        Me.tabOther.Text = "Дополнительно"
        '
        'wbAdditionalInfo
        '
        Me.wbAdditionalInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbAdditionalInfo.Location = New System.Drawing.Point(0, 0)
        Me.wbAdditionalInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbAdditionalInfo.Name = "wbAdditionalInfo"
        Me.wbAdditionalInfo.ScrollBarsEnabled = False
        Me.wbAdditionalInfo.Size = New System.Drawing.Size(777, 624)
        Me.wbAdditionalInfo.TabIndex = 104
        '
        'listRepr
        '
        Me.listRepr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listRepr.Location = New System.Drawing.Point(0, 0)
        Me.listRepr.Margin = New System.Windows.Forms.Padding(4)
        Me.listRepr.Name = "listRepr"
        Me.listRepr.Size = New System.Drawing.Size(777, 624)
        Me.listRepr.TabIndex = 400
        '
        'tabPropsRep
        '
        Me.tabPropsRep.Controls.Add(Me.listRepr)
        Me.tabPropsRep.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabPropsRep.Location = New System.Drawing.Point(199, 4)
        Me.tabPropsRep.Margin = New System.Windows.Forms.Padding(4)
        Me.tabPropsRep.Name = "tabPropsRep"
        Me.tabPropsRep.Size = New System.Drawing.Size(777, 624)
        Me.tabPropsRep.TabIndex = 1
        Me.tabPropsRep.Text = "Представители"
        '
        'tabMemo
        '
        Me.tabMemo.Controls.Add(Me.tlpTabMemo)
        Me.tabMemo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabMemo.Location = New System.Drawing.Point(199, 4)
        Me.tabMemo.Margin = New System.Windows.Forms.Padding(4)
        Me.tabMemo.Name = "tabMemo"
        Me.tabMemo.Padding = New System.Windows.Forms.Padding(4)
        Me.tabMemo.Size = New System.Drawing.Size(777, 624)
        Me.tabMemo.TabIndex = 6
        Me.tabMemo.Text = "Иные данные"
        '
        'tlpTabMemo
        '
        Me.tlpTabMemo.ColumnCount = 1
        Me.tlpTabMemo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabMemo.Controls.Add(Me.lblOtherInformation, 0, 0)
        Me.tlpTabMemo.Controls.Add(Me.txtDescription, 0, 1)
        Me.tlpTabMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTabMemo.Location = New System.Drawing.Point(4, 4)
        Me.tlpTabMemo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTabMemo.Name = "tlpTabMemo"
        Me.tlpTabMemo.RowCount = 2
        Me.tlpTabMemo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabMemo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabMemo.Size = New System.Drawing.Size(769, 616)
        Me.tlpTabMemo.TabIndex = 2
        '
        'lblOtherInformation
        '
        Me.lblOtherInformation.AutoSize = True
        Me.lblOtherInformation.Location = New System.Drawing.Point(4, 0)
        Me.lblOtherInformation.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOtherInformation.Name = "lblOtherInformation"
        Me.lblOtherInformation.Size = New System.Drawing.Size(603, 13)
        Me.lblOtherInformation.TabIndex = 1
        Me.lblOtherInformation.Text = "Сведения для отображения в отчете управляющего в разделе ""Иные сведения о ходе ко" & _
            "нкурсного производства"":"
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.AcceptsTab = True
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescription.Location = New System.Drawing.Point(4, 17)
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.MaxLength = 165535
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(761, 595)
        Me.txtDescription.TabIndex = 0
        '
        'tlpTabNote
        '
        Me.tlpTabNote.ColumnCount = 1
        Me.tlpTabNote.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabNote.Controls.Add(Me.lblNoteInformation, 0, 0)
        Me.tlpTabNote.Controls.Add(Me.txtNote, 0, 1)
        Me.tlpTabNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTabNote.Location = New System.Drawing.Point(4, 4)
        Me.tlpTabNote.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTabNote.Name = "tlpTabNote"
        Me.tlpTabNote.RowCount = 2
        Me.tlpTabNote.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabNote.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabNote.Size = New System.Drawing.Size(769, 616)
        Me.tlpTabNote.TabIndex = 3
        '
        'lblNoteInformation
        '
        Me.lblNoteInformation.AutoSize = True
        Me.lblNoteInformation.Location = New System.Drawing.Point(4, 0)
        Me.lblNoteInformation.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNoteInformation.Name = "lblNoteInformation"
        Me.lblNoteInformation.Size = New System.Drawing.Size(299, 13)
        Me.lblNoteInformation.TabIndex = 1
        Me.lblNoteInformation.Text = "Данная информация не попадает в печатные документы"
        '
        'txtNote
        '
        Me.txtNote.AcceptsReturn = True
        Me.txtNote.AcceptsTab = True
        Me.txtNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNote.Location = New System.Drawing.Point(4, 17)
        Me.txtNote.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNote.MaxLength = 165535
        Me.txtNote.Multiline = True
        Me.txtNote.Name = "txtNote"
        Me.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNote.Size = New System.Drawing.Size(761, 595)
        Me.txtNote.TabIndex = 0
        '
        'tabTeam
        '
        Me.tabTeam.Controls.Add(Me.wbManProcTeam)
        Me.tabTeam.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabTeam.Location = New System.Drawing.Point(199, 4)
        Me.tabTeam.Margin = New System.Windows.Forms.Padding(4)
        Me.tabTeam.Name = "tabTeam"
        Me.tabTeam.Size = New System.Drawing.Size(777, 624)
        Me.tabTeam.TabIndex = 2
        Me.tabTeam.Text = "Привлеченные специалисты"
        '
        'wbManProcTeam
        '
        Me.wbManProcTeam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbManProcTeam.Location = New System.Drawing.Point(0, 0)
        Me.wbManProcTeam.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbManProcTeam.Name = "wbManProcTeam"
        Me.wbManProcTeam.ScrollBarsEnabled = False
        Me.wbManProcTeam.Size = New System.Drawing.Size(777, 624)
        Me.wbManProcTeam.TabIndex = 2
        '
        'ctlTeamGrid
        '
        Me.ctlTeamGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlTeamGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlTeamGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlTeamGrid.CaptionVisible = False
        Me.ctlTeamGrid.DataMember = ""
        Me.ctlTeamGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTeamGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlTeamGrid.Location = New System.Drawing.Point(0, 30)
        Me.ctlTeamGrid.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlTeamGrid.Name = "ctlTeamGrid"
        Me.ctlTeamGrid.ParentRowsVisible = False
        Me.ctlTeamGrid.ReadOnly = True
        Me.ctlTeamGrid.RowHeaderWidth = 10
        Me.ctlTeamGrid.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.ctlTeamGrid.Size = New System.Drawing.Size(777, 594)
        Me.ctlTeamGrid.TabIndex = 8
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAddSpecialist, Me.btnEditSpecialist, Me.btnDeleteSpecialist, Me.ToolBarButton8, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(20, 20)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.ImageList = Me.ilsCommands
        Me.ctlToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlToolBar.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(777, 24)
        Me.ctlToolBar.TabIndex = 3
        Me.ctlToolBar.Wrappable = False
        '
        'btnAddSpecialist
        '
        Me.btnAddSpecialist.ImageIndex = 0
        Me.btnAddSpecialist.Name = "btnAddSpecialist"
        Me.btnAddSpecialist.Tag = "AddSpecialist"
        Me.btnAddSpecialist.ToolTipText = "Добавить специалиста"
        '
        'btnEditSpecialist
        '
        Me.btnEditSpecialist.ImageIndex = 1
        Me.btnEditSpecialist.Name = "btnEditSpecialist"
        Me.btnEditSpecialist.Tag = "EditSpecialist"
        Me.btnEditSpecialist.ToolTipText = "Свойства специалиста"
        '
        'btnDeleteSpecialist
        '
        Me.btnDeleteSpecialist.ImageIndex = 2
        Me.btnDeleteSpecialist.Name = "btnDeleteSpecialist"
        Me.btnDeleteSpecialist.Tag = "DeleteSpecialist"
        Me.btnDeleteSpecialist.ToolTipText = "Удалить специалиста"
        '
        'ToolBarButton8
        '
        Me.ToolBarButton8.Name = "ToolBarButton8"
        Me.ToolBarButton8.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 3
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Tag = "Refresh"
        Me.btnRefresh.ToolTipText = "Обновить"
        '
        'btnSort
        '
        Me.btnSort.DropDownMenu = Me.mnuSortPopup
        Me.btnSort.ImageIndex = 4
        Me.btnSort.Name = "btnSort"
        Me.btnSort.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.btnSort.Tag = "Sort"
        Me.btnSort.ToolTipText = "Сортировка по"
        '
        'tabProjectGroup
        '
        Me.tabProjectGroup.Controls.Add(Me.ucTabWorkGroupAdvert)
        Me.tabProjectGroup.Controls.Add(Me.lblProjectGroupTitle)
        Me.tabProjectGroup.Controls.Add(Me.btnChangerProcedureProjectGroup)
        Me.tabProjectGroup.Controls.Add(Me.lblProjectGroupTitleLabel)
        Me.tabProjectGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabProjectGroup.Location = New System.Drawing.Point(199, 4)
        Me.tabProjectGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.tabProjectGroup.Name = "tabProjectGroup"
        Me.tabProjectGroup.Size = New System.Drawing.Size(777, 624)
        Me.tabProjectGroup.TabIndex = 5
        Me.tabProjectGroup.Text = "Рабочая группа"
        '
        'ucTabWorkGroupAdvert
        '
        Me.ucTabWorkGroupAdvert.Name = "ucTabWorkGroupAdvert"
        Me.ucTabWorkGroupAdvert.Location = New System.Drawing.Point(0, 0)
        Me.ucTabWorkGroupAdvert.TabIndex = 7
        Me.ucTabWorkGroupAdvert.Location = New System.Drawing.Point(13, 122)
        Me.ucTabWorkGroupAdvert.Margin = New System.Windows.Forms.Padding(0)
        Me.ucTabWorkGroupAdvert.AutoSize = True
        Me.ucTabWorkGroupAdvert.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucTabWorkGroupAdvert.Size = New System.Drawing.Size(748, 252)
        '
        'lblProjectGroupTitle
        '
        Me.lblProjectGroupTitle.AutoSize = True
        Me.lblProjectGroupTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblProjectGroupTitle.Location = New System.Drawing.Point(234, 14)
        Me.lblProjectGroupTitle.Name = "lblProjectGroupTitle"
        Me.lblProjectGroupTitle.Size = New System.Drawing.Size(120, 13)
        Me.lblProjectGroupTitle.TabIndex = 2
        Me.lblProjectGroupTitle.Text = "lblProjectGroupTitle"
        '
        'btnChangerProcedureProjectGroup
        '
        Me.btnChangerProcedureProjectGroup.Location = New System.Drawing.Point(17, 40)
        Me.btnChangerProcedureProjectGroup.Name = "btnChangerProcedureProjectGroup"
        Me.btnChangerProcedureProjectGroup.Size = New System.Drawing.Size(190, 23)
        Me.btnChangerProcedureProjectGroup.TabIndex = 1
        Me.btnChangerProcedureProjectGroup.Text = "Изменить рабочую группу"
        Me.btnChangerProcedureProjectGroup.UseVisualStyleBackColor = True
        '
        'lblProjectGroupTitleLabel
        '
        Me.lblProjectGroupTitleLabel.AutoSize = True
        Me.lblProjectGroupTitleLabel.Location = New System.Drawing.Point(14, 14)
        Me.lblProjectGroupTitleLabel.Name = "lblProjectGroupTitleLabel"
        Me.lblProjectGroupTitleLabel.Size = New System.Drawing.Size(214, 13)
        Me.lblProjectGroupTitleLabel.TabIndex = 0
        Me.lblProjectGroupTitleLabel.Text = "Процедура относится к рабочей группе:"
        '
        'tabProps
        '
        Me.tabProps.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tabProps.Controls.Add(Me.tabPropsGeneral)
        Me.tabProps.Controls.Add(Me.tabPublishInfo)
        Me.tabProps.Controls.Add(Me.tabOther)
        Me.tabProps.Controls.Add(Me.tabMeasure)
        Me.tabProps.Controls.Add(Me.tabAbuse)
        Me.tabProps.Controls.Add(Me.tabMemo)
        Me.tabProps.Controls.Add(Me.tabPropsRep)
        Me.tabProps.Controls.Add(Me.tabTeam)
        Me.tabProps.Controls.Add(Me.tabSubsidiary)
        Me.tabProps.Controls.Add(Me.tabProjectGroup)
        Me.tabProps.Controls.Add(Me.tabNote)
        Me.tabProps.Controls.Add(Me.tabAttacedFiles)
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tabProps.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabProps.ItemSize = New System.Drawing.Size(52, 195)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Margin = New System.Windows.Forms.Padding(0)
        Me.tabProps.Multiline = True
        Me.tabProps.Name = "tabProps"
        Me.tabProps.Padding = New System.Drawing.Point(3, 3)
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(980, 784)
        Me.tabProps.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabProps.TabIndex = 0
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.wbMainInfo)
        Me.tabPropsGeneral.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabPropsGeneral.Location = New System.Drawing.Point(199, 4)
        Me.tabPropsGeneral.Margin = New System.Windows.Forms.Padding(4)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(777, 776)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = "Общая информация"
        '
        'wbMainInfo
        '
        Me.wbMainInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbMainInfo.Location = New System.Drawing.Point(0, 0)
        Me.wbMainInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbMainInfo.Name = "wbMainInfo"
        Me.wbMainInfo.ScrollBarsEnabled = False
        Me.wbMainInfo.Size = New System.Drawing.Size(777, 776)
        Me.wbMainInfo.TabIndex = 71
        '
        'tabPublishInfo
        '
        Me.tabPublishInfo.Controls.Add(Me.wbPublishInfo)
        Me.tabPublishInfo.Location = New System.Drawing.Point(199, 4)
        Me.tabPublishInfo.Name = "tabPublishInfo"
        Me.tabPublishInfo.Size = New System.Drawing.Size(777, 624)
        Me.tabPublishInfo.TabIndex = 11
        Me.tabPublishInfo.Text = "Публикация о введении"
        Me.tabPublishInfo.UseVisualStyleBackColor = True
        '
        'wbPublishInfo
        '
        Me.wbPublishInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbPublishInfo.Location = New System.Drawing.Point(0, 0)
        Me.wbPublishInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbPublishInfo.Name = "wbPublishInfo"
        Me.wbPublishInfo.ScrollBarsEnabled = False
        Me.wbPublishInfo.Size = New System.Drawing.Size(777, 624)
        Me.wbPublishInfo.TabIndex = 2
        '
        'tabMeasure
        '
        Me.tabMeasure.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.tabMeasure.Controls.Add(Me.ehMeasureList)
        Me.tabMeasure.Location = New System.Drawing.Point(199, 4)
        Me.tabMeasure.Margin = New System.Windows.Forms.Padding(0)
        Me.tabMeasure.Name = "tabMeasure"
        Me.tabMeasure.Size = New System.Drawing.Size(777, 624)
        Me.tabMeasure.TabIndex = 8
        Me.tabMeasure.Text = "Меры"
        Me.tabMeasure.UseVisualStyleBackColor = True
        '
        'ehMeasureList
        '
        Me.ehMeasureList.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ehMeasureList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ehMeasureList.Location = New System.Drawing.Point(0, 0)
        Me.ehMeasureList.Margin = New System.Windows.Forms.Padding(0)
        Me.ehMeasureList.Name = "ehMeasureList"
        Me.ehMeasureList.Size = New System.Drawing.Size(777, 624)
        Me.ehMeasureList.TabIndex = 4
        Me.ehMeasureList.Child = Me._measureList
        '
        'tabAbuse
        '
        Me.tabAbuse.Controls.Add(Me.pnlAppealsList)
        Me.tabAbuse.Controls.Add(Me.pnlAppealsToolbar)
        Me.tabAbuse.Location = New System.Drawing.Point(199, 4)
        Me.tabAbuse.Margin = New System.Windows.Forms.Padding(4)
        Me.tabAbuse.Name = "tabAbuse"
        Me.tabAbuse.Padding = New System.Windows.Forms.Padding(15)
        Me.tabAbuse.Size = New System.Drawing.Size(777, 624)
        Me.tabAbuse.TabIndex = 7
        Me.tabAbuse.Text = "Жалобы"
        Me.tabAbuse.UseVisualStyleBackColor = True
        '
        'pnlAppealsList
        '
        Me.pnlAppealsList.Controls.Add(Me.lstAppeals)
        Me.pnlAppealsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAppealsList.Location = New System.Drawing.Point(15, 45)
        Me.pnlAppealsList.Name = "pnlAppealsList"
        Me.pnlAppealsList.Size = New System.Drawing.Size(747, 564)
        Me.pnlAppealsList.TabIndex = 6
        '
        'lstAppeals
        '
        Me.lstAppeals.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstAppeals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstAppeals.FormattingEnabled = True
        Me.lstAppeals.Location = New System.Drawing.Point(0, 0)
        Me.lstAppeals.Margin = New System.Windows.Forms.Padding(4)
        Me.lstAppeals.Name = "lstAppeals"
        Me.lstAppeals.Size = New System.Drawing.Size(747, 564)
        Me.lstAppeals.TabIndex = 0
        '
        'pnlAppealsToolbar
        '
        Me.pnlAppealsToolbar.Controls.Add(Me.tlbAppeals)
        Me.pnlAppealsToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAppealsToolbar.Location = New System.Drawing.Point(15, 15)
        Me.pnlAppealsToolbar.Name = "pnlAppealsToolbar"
        Me.pnlAppealsToolbar.Size = New System.Drawing.Size(747, 30)
        Me.pnlAppealsToolbar.TabIndex = 5
        '
        'tlbAppeals
        '
        Me.tlbAppeals.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tlbAppeals.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAddAppeal, Me.btnEditAppeal, Me.btnDeleteAppeal})
        Me.tlbAppeals.ButtonSize = New System.Drawing.Size(20, 20)
        Me.tlbAppeals.Divider = False
        Me.tlbAppeals.DropDownArrows = True
        Me.tlbAppeals.ImageList = Me.ilsCommands
        Me.tlbAppeals.Location = New System.Drawing.Point(0, 0)
        Me.tlbAppeals.Margin = New System.Windows.Forms.Padding(4)
        Me.tlbAppeals.Name = "tlbAppeals"
        Me.tlbAppeals.ShowToolTips = True
        Me.tlbAppeals.Size = New System.Drawing.Size(747, 30)
        Me.tlbAppeals.TabIndex = 4
        Me.tlbAppeals.Wrappable = False
        '
        'btnAddAppeal
        '
        Me.btnAddAppeal.ImageIndex = 0
        Me.btnAddAppeal.Name = "btnAddAppeal"
        Me.btnAddAppeal.Tag = "AddAppeal"
        Me.btnAddAppeal.ToolTipText = "Добавить жалобу"
        '
        'btnEditAppeal
        '
        Me.btnEditAppeal.ImageIndex = 1
        Me.btnEditAppeal.Name = "btnEditAppeal"
        Me.btnEditAppeal.Tag = "EditAppeal"
        Me.btnEditAppeal.ToolTipText = "Редактировать жалобу"
        '
        'btnDeleteAppeal
        '
        Me.btnDeleteAppeal.ImageIndex = 2
        Me.btnDeleteAppeal.Name = "btnDeleteAppeal"
        Me.btnDeleteAppeal.Tag = "DeleteAppeal"
        Me.btnDeleteAppeal.ToolTipText = "Удалить жалобу"
        '
        'tabSubsidiary
        '
        Me.tabSubsidiary.Controls.Add(Me.ehSubsidiaryTabPage)
        Me.tabSubsidiary.Location = New System.Drawing.Point(199, 4)
        Me.tabSubsidiary.Margin = New System.Windows.Forms.Padding(4)
        Me.tabSubsidiary.Name = "tabSubsidiary"
        Me.tabSubsidiary.Size = New System.Drawing.Size(777, 624)
        Me.tabSubsidiary.TabIndex = 10
        Me.tabSubsidiary.Text = "Субсидиарка"
        Me.tabSubsidiary.UseVisualStyleBackColor = True
        '
        'ehSubsidiaryTabPage
        '
        Me.ehSubsidiaryTabPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ehSubsidiaryTabPage.Location = New System.Drawing.Point(0, 0)
        Me.ehSubsidiaryTabPage.Margin = New System.Windows.Forms.Padding(4)
        Me.ehSubsidiaryTabPage.Name = "ehSubsidiaryTabPage"
        Me.ehSubsidiaryTabPage.Size = New System.Drawing.Size(777, 624)
        Me.ehSubsidiaryTabPage.TabIndex = 1
        Me.ehSubsidiaryTabPage.Text = "ElementHost1"
        Me.ehSubsidiaryTabPage.Child = Me._subsidiaryTab2
        '
        'tabNote
        '
        Me.tabNote.Controls.Add(Me.tlpTabNote)
        Me.tabNote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabNote.Location = New System.Drawing.Point(199, 4)
        Me.tabNote.Margin = New System.Windows.Forms.Padding(4)
        Me.tabNote.Name = "tabNote"
        Me.tabNote.Padding = New System.Windows.Forms.Padding(4)
        Me.tabNote.Size = New System.Drawing.Size(777, 624)
        Me.tabNote.TabIndex = 12
        Me.tabNote.Text = "Заметки"
        '
        'tabAttacedFiles
        '
        Me.tabAttacedFiles.Controls.Add(Me.wbAttacedFiles)
        Me.tabAttacedFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tabAttacedFiles.Location = New System.Drawing.Point(199, 4)
        Me.tabAttacedFiles.Margin = New System.Windows.Forms.Padding(4)
        Me.tabAttacedFiles.Name = "tabAttacedFiles"
        Me.tabAttacedFiles.Padding = New System.Windows.Forms.Padding(4)
        Me.tabAttacedFiles.Size = New System.Drawing.Size(777, 624)
        Me.tabAttacedFiles.TabIndex = 13
        Me.tabAttacedFiles.Text = "Приложенные файлы"
        '
        'wbAttacedFiles
        '
        Me.wbAttacedFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbAttacedFiles.Location = New System.Drawing.Point(4, 4)
        Me.wbAttacedFiles.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbAttacedFiles.Name = "wbAttacedFiles"
        Me.wbAttacedFiles.ScrollBarsEnabled = False
        Me.wbAttacedFiles.Size = New System.Drawing.Size(769, 616)
        Me.wbAttacedFiles.TabIndex = 104
        '
        'previewHandlerHost
        '
        Me.previewHandlerHost.Location = New System.Drawing.Point(320, 90)
        Me.previewHandlerHost.Name = "previewHandlerHost"
        Me.previewHandlerHost.Size = New System.Drawing.Size(524, 524)
        Me.previewHandlerHost.TabIndex = 1
        '
        'photoPreview
        '
        Me.photoPreview.BackColor = System.Drawing.Color.Transparent
        Me.photoPreview.Location = New System.Drawing.Point(320, 90)
        Me.photoPreview.Name = "photoPreview"
        Me.photoPreview.Size = New System.Drawing.Size(524, 524)
        Me.photoPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.photoPreview.TabIndex = 0
        Me.photoPreview.TabStop = False
        '
        'oldPacketRequest
        '
        Me.oldPacketRequest.ActionImage = Nothing
        Me.oldPacketRequest.ActionImageHover = Nothing
        Me.oldPacketRequest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oldPacketRequest.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.oldPacketRequest.Location = New System.Drawing.Point(638, 6)
        Me.oldPacketRequest.Margin = New System.Windows.Forms.Padding(4)
        Me.oldPacketRequest.Name = "oldPacketRequest"
        Me.oldPacketRequest.Size = New System.Drawing.Size(164, 26)
        Me.oldPacketRequest.TabIndex = 41
        Me.oldPacketRequest.Text = " Пакет запросов старый"
        Me.oldPacketRequest.UseVisualStyleBackColor = True
        '
        'ManagerProcedureForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(988, 830)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerProcedureProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства процедуры"
        Me.Panel1.ResumeLayout(False)
        Me.tabOther.ResumeLayout(False)
        Me.tabPropsRep.ResumeLayout(False)
        Me.tabMemo.ResumeLayout(False)
        Me.tlpTabMemo.ResumeLayout(False)
        Me.tlpTabMemo.PerformLayout()
        Me.tlpTabNote.ResumeLayout(False)
        Me.tlpTabNote.PerformLayout()
        Me.tabTeam.ResumeLayout(False)
        CType(Me.ctlTeamGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProjectGroup.ResumeLayout(False)
        Me.tabProjectGroup.PerformLayout()
        Me.tabProps.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPublishInfo.ResumeLayout(False)
        Me.tabMeasure.ResumeLayout(False)
        Me.tabAbuse.ResumeLayout(False)
        Me.pnlAppealsList.ResumeLayout(False)
        Me.pnlAppealsToolbar.ResumeLayout(False)
        Me.pnlAppealsToolbar.PerformLayout()
        Me.tabSubsidiary.ResumeLayout(False)
        Me.tabNote.ResumeLayout(False)
        Me.tabAttacedFiles.ResumeLayout(False)
        CType(Me.photoPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
