Namespace MailRegistryForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailPropertiesForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailPropertiesForm))
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpMain = New System.Windows.Forms.TabPage()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblDogovorSumma = New System.Windows.Forms.Label()
        Me.lblContact = New System.Windows.Forms.Label()
        Me.mtbSendDate = New System.Windows.Forms.MaskedTextBox()
        Me.linkRecipient = New OBVEVO.UIBase.UCObjectPicker()
        Me.dtpSendDate = New OBVEVO.Common.DatePicker()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.txtAmount = New System.Windows.Forms.TextBox()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.txtMailNumber = New System.Windows.Forms.TextBox()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.tbpAttacedFiles = New System.Windows.Forms.TabPage()
        Me.lblDelete = New System.Windows.Forms.Label()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.PreviewBox = New System.Windows.Forms.PictureBox()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.mnuReestr1 = New System.Windows.Forms.MenuItem()
        Me.mnuReestr2 = New System.Windows.Forms.MenuItem()
        Me.mnuReestr103 = New System.Windows.Forms.MenuItem()
        Me.mnuReestr103Excel = New System.Windows.Forms.MenuItem()
        Me.imgButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.panMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpMain.SuspendLayout()
        Me.tbpAttacedFiles.SuspendLayout()
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnOk)
        Me.panMain.Location = New System.Drawing.Point(11, 409)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(606, 35)
        Me.panMain.TabIndex = 10
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(510, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 19
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(406, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "ОК"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpMain)
        Me.tabMain.Controls.Add(Me.tbpAttacedFiles)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(620, 447)
        Me.tabMain.TabIndex = 11
        '
        'tbpMain
        '
        Me.tbpMain.Controls.Add(Me.lblNotes)
        Me.tbpMain.Controls.Add(Me.txtNotes)
        Me.tbpMain.Controls.Add(Me.lblDogovorSumma)
        Me.tbpMain.Controls.Add(Me.lblContact)
        Me.tbpMain.Controls.Add(Me.mtbSendDate)
        Me.tbpMain.Controls.Add(Me.linkRecipient)
        Me.tbpMain.Controls.Add(Me.dtpSendDate)
        Me.tbpMain.Controls.Add(Me.lblSendDate)
        Me.tbpMain.Controls.Add(Me.txtAmount)
        Me.tbpMain.Controls.Add(Me.txtDocumentName)
        Me.tbpMain.Controls.Add(Me.lblNumber)
        Me.tbpMain.Controls.Add(Me.txtMailNumber)
        Me.tbpMain.Controls.Add(Me.lblDocumentName)
        Me.tbpMain.Location = New System.Drawing.Point(4, 24)
        Me.tbpMain.Name = "tbpMain"
        Me.tbpMain.Size = New System.Drawing.Size(612, 419)
        Me.tbpMain.TabIndex = 0
        Me.tbpMain.Text = " Общие "
        '
        'lblNotes
        '
        Me.lblNotes.Location = New System.Drawing.Point(4, 147)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(111, 13)
        Me.lblNotes.TabIndex = 16
        Me.lblNotes.Text = "Заметки:"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Location = New System.Drawing.Point(117, 144)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(476, 231)
        Me.txtNotes.TabIndex = 15
        '
        'lblDogovorSumma
        '
        Me.lblDogovorSumma.Location = New System.Drawing.Point(4, 120)
        Me.lblDogovorSumma.Name = "lblDogovorSumma"
        Me.lblDogovorSumma.Size = New System.Drawing.Size(111, 13)
        Me.lblDogovorSumma.TabIndex = 9
        Me.lblDogovorSumma.Text = "Сумма договора:"
        Me.lblDogovorSumma.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblDogovorSumma.Visible = False
        '
        'lblContact
        '
        Me.lblContact.Location = New System.Drawing.Point(4, 67)
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Size = New System.Drawing.Size(111, 13)
        Me.lblContact.TabIndex = 4
        Me.lblContact.Text = "Контрагент:"
        Me.lblContact.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblContact.Visible = False
        '
        'mtbSendDate
        '
        Me.mtbSendDate.Location = New System.Drawing.Point(117, 90)
        Me.mtbSendDate.Mask = "00/00/0000"
        Me.mtbSendDate.Name = "mtbSendDate"
        Me.mtbSendDate.Size = New System.Drawing.Size(123, 21)
        Me.mtbSendDate.TabIndex = 7
        '
        'linkRecipient
        '
        Me.linkRecipient.BackColor = System.Drawing.Color.Transparent
        Me.linkRecipient.Location = New System.Drawing.Point(117, 64)
        Me.linkRecipient.Margin = New System.Windows.Forms.Padding(2)
        Me.linkRecipient.Name = "linkRecipient"
        Me.linkRecipient.Size = New System.Drawing.Size(476, 21)
        Me.linkRecipient.TabIndex = 6
        '
        'dtpSendDate
        '
        Me.dtpSendDate.DateFormat = OBVEVO.Common.Util.DateFormat.Short
        Me.dtpSendDate.Location = New System.Drawing.Point(243, 92)
        Me.dtpSendDate.Name = "dtpSendDate"
        Me.dtpSendDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSendDate.TabIndex = 8
        '
        'lblSendDate
        '
        Me.lblSendDate.Location = New System.Drawing.Point(4, 93)
        Me.lblSendDate.Name = "lblSendDate"
        Me.lblSendDate.Size = New System.Drawing.Size(111, 13)
        Me.lblSendDate.TabIndex = 6
        Me.lblSendDate.Text = "Дата:"
        Me.lblSendDate.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtAmount
        '
        Me.txtAmount.Location = New System.Drawing.Point(117, 117)
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.Size = New System.Drawing.Size(123, 21)
        Me.txtAmount.TabIndex = 13
        Me.txtAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Location = New System.Drawing.Point(117, 38)
        Me.txtDocumentName.MaxLength = 255
        Me.txtDocumentName.Name = "txtDocumentName"
        Me.txtDocumentName.Size = New System.Drawing.Size(475, 21)
        Me.txtDocumentName.TabIndex = 5
        '
        'lblNumber
        '
        Me.lblNumber.Location = New System.Drawing.Point(4, 14)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(111, 13)
        Me.lblNumber.TabIndex = 0
        Me.lblNumber.Text = "№ исходящий:"
        Me.lblNumber.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMailNumber
        '
        Me.txtMailNumber.Location = New System.Drawing.Point(117, 11)
        Me.txtMailNumber.MaxLength = 50
        Me.txtMailNumber.Name = "txtMailNumber"
        Me.txtMailNumber.Size = New System.Drawing.Size(123, 21)
        Me.txtMailNumber.TabIndex = 4
        '
        'lblDocumentName
        '
        Me.lblDocumentName.Location = New System.Drawing.Point(4, 41)
        Me.lblDocumentName.Name = "lblDocumentName"
        Me.lblDocumentName.Size = New System.Drawing.Size(111, 13)
        Me.lblDocumentName.TabIndex = 2
        Me.lblDocumentName.Text = "Предмет договора:"
        Me.lblDocumentName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbpAttacedFiles
        '
        Me.tbpAttacedFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tbpAttacedFiles.Controls.Add(Me.lblDelete)
        Me.tbpAttacedFiles.Controls.Add(Me.lblAdd)
        Me.tbpAttacedFiles.Controls.Add(Me.lstItems)
        Me.tbpAttacedFiles.Controls.Add(Me.PreviewBox)
        Me.tbpAttacedFiles.Location = New System.Drawing.Point(4, 24)
        Me.tbpAttacedFiles.Name = "tbpAttacedFiles"
        Me.tbpAttacedFiles.Size = New System.Drawing.Size(612, 419)
        Me.tbpAttacedFiles.TabIndex = 2
        Me.tbpAttacedFiles.Text = "Приложенные файлы"
        '
        'lblDelete
        '
        Me.lblDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDelete.Font = New System.Drawing.Font("Tahoma", 10.25!)
        Me.lblDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDelete.Location = New System.Drawing.Point(101, 3)
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(89, 19)
        Me.lblDelete.TabIndex = 16
        Me.lblDelete.Text = "     Удалить"
        Me.lblDelete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAdd
        '
        Me.lblAdd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAdd.Font = New System.Drawing.Font("Tahoma", 10.25!)
        Me.lblAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAdd.Location = New System.Drawing.Point(3, 3)
        Me.lblAdd.Name = "lblAdd"
        Me.lblAdd.Size = New System.Drawing.Size(102, 19)
        Me.lblAdd.TabIndex = 15
        Me.lblAdd.Text = "     Добавить"
        Me.lblAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lstItems
        '
        Me.lstItems.Font = New System.Drawing.Font("Tahoma", 9.25!)
        Me.lstItems.FormattingEnabled = True
        Me.lstItems.ItemHeight = 14
        Me.lstItems.Location = New System.Drawing.Point(0, 25)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(190, 354)
        Me.lstItems.TabIndex = 1
        '
        'PreviewBox
        '
        Me.PreviewBox.Location = New System.Drawing.Point(196, 0)
        Me.PreviewBox.Name = "PreviewBox"
        Me.PreviewBox.Size = New System.Drawing.Size(417, 383)
        Me.PreviewBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PreviewBox.TabIndex = 0
        Me.PreviewBox.TabStop = False
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuReestr1, Me.mnuReestr2, Me.mnuReestr103, Me.mnuReestr103Excel})
        '
        'mnuReestr1
        '
        Me.mnuReestr1.Index = 0
        Me.mnuReestr1.Text = "Форма реестра 1"
        '
        'mnuReestr2
        '
        Me.mnuReestr2.Index = 1
        Me.mnuReestr2.Text = "Форма реестра 2"
        '
        'mnuReestr103
        '
        Me.mnuReestr103.Index = 2
        Me.mnuReestr103.Text = "Форма реестра по форме Ф.103 "
        '
        'mnuReestr103Excel
        '
        Me.mnuReestr103Excel.Index = 3
        Me.mnuReestr103Excel.Text = "Форма реестра по форме Ф.103 (Excel)"
        '
        'imgButtons
        '
        Me.imgButtons.ImageStream = CType(resources.GetObject("imgButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtons.TransparentColor = System.Drawing.Color.Magenta
        Me.imgButtons.Images.SetKeyName(0, "")
        Me.imgButtons.Images.SetKeyName(1, "")
        '
        'FormMailProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(628, 455)
        Me.Controls.Add(Me.panMain)
        Me.Controls.Add(Me.tabMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Корреспонденция"
        Me.panMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tbpMain.ResumeLayout(False)
        Me.tbpMain.PerformLayout()
        Me.tbpAttacedFiles.ResumeLayout(False)
        CType(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents lblDocumentName As System.Windows.Forms.Label
    Friend WithEvents mtbSendDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtDocumentName As System.Windows.Forms.TextBox
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents txtMailNumber As System.Windows.Forms.TextBox
    Friend WithEvents tbpMain As System.Windows.Forms.TabPage
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents imgButtons As System.Windows.Forms.ImageList
    Friend WithEvents txtAmount As System.Windows.Forms.TextBox
    Friend WithEvents linkRecipient As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents lblContact As System.Windows.Forms.Label
    Friend WithEvents lblDogovorSumma As System.Windows.Forms.Label
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuReestr1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReestr2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReestr103 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReestr103Excel As System.Windows.Forms.MenuItem
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents tbpAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblAdd As System.Windows.Forms.Label
End Class
End Namespace
