Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TerminationAgreementForm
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
        Me.tlpTerminationAgreementInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTitleText = New System.Windows.Forms.Label()
        Me.lblNameText = New System.Windows.Forms.Label()
        Me.lblEffectiveDateText = New System.Windows.Forms.Label()
        Me.mtbEffectiveDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblNumberText = New System.Windows.Forms.Label()
        Me.lblAgreementDateText = New System.Windows.Forms.Label()
        Me.mtbAgreementDate = New System.Windows.Forms.MaskedTextBox()
        Me.dpEffectiveDate = New OBVEVO.Common.DatePicker()
        Me.lblNotesText = New System.Windows.Forms.Label()
        Me.dpAgreementDate = New OBVEVO.Common.DatePicker()
        Me.tbNotes = New System.Windows.Forms.TextBox()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.tbNumber = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpTerminationAgreementInfo.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpTerminationAgreementInfo
        '
        Me.tlpTerminationAgreementInfo.AutoSize = True
        Me.tlpTerminationAgreementInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpTerminationAgreementInfo.ColumnCount = 9
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTerminationAgreementInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblTitleText, 0, 0)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblNameText, 0, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblEffectiveDateText, 0, 2)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.mtbEffectiveDate, 1, 2)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblNumberText, 4, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblAgreementDateText, 6, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.mtbAgreementDate, 7, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.dpEffectiveDate, 2, 2)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.lblNotesText, 0, 3)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.dpAgreementDate, 8, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.tbNotes, 1, 3)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.tbName, 1, 1)
        Me.tlpTerminationAgreementInfo.Controls.Add(Me.tbNumber, 5, 1)
        Me.tlpTerminationAgreementInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTerminationAgreementInfo.Location = New System.Drawing.Point(3, 3)
        Me.tlpTerminationAgreementInfo.Name = "tlpTerminationAgreementInfo"
        Me.tlpTerminationAgreementInfo.RowCount = 4
        Me.tlpTerminationAgreementInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTerminationAgreementInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTerminationAgreementInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTerminationAgreementInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTerminationAgreementInfo.Size = New System.Drawing.Size(654, 160)
        Me.tlpTerminationAgreementInfo.TabIndex = 0
        '
        'lblTitleText
        '
        Me.lblTitleText.AutoSize = True
        Me.tlpTerminationAgreementInfo.SetColumnSpan(Me.lblTitleText, 7)
        Me.lblTitleText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitleText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblTitleText.Location = New System.Drawing.Point(5, 5)
        Me.lblTitleText.Margin = New System.Windows.Forms.Padding(5)
        Me.lblTitleText.Name = "lblTitleText"
        Me.lblTitleText.Size = New System.Drawing.Size(542, 13)
        Me.lblTitleText.TabIndex = 0
        Me.lblTitleText.Text = "Соглашение о расторжении договора:"
        Me.lblTitleText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNameText
        '
        Me.lblNameText.AutoSize = True
        Me.lblNameText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNameText.Location = New System.Drawing.Point(3, 23)
        Me.lblNameText.Name = "lblNameText"
        Me.lblNameText.Size = New System.Drawing.Size(141, 27)
        Me.lblNameText.TabIndex = 1
        Me.lblNameText.Text = "Наименование:"
        Me.lblNameText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblEffectiveDateText
        '
        Me.lblEffectiveDateText.AutoSize = True
        Me.lblEffectiveDateText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEffectiveDateText.Location = New System.Drawing.Point(10, 50)
        Me.lblEffectiveDateText.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.lblEffectiveDateText.Name = "lblEffectiveDateText"
        Me.lblEffectiveDateText.Size = New System.Drawing.Size(134, 27)
        Me.lblEffectiveDateText.TabIndex = 3
        Me.lblEffectiveDateText.Text = "Дата вступления в силу:"
        Me.lblEffectiveDateText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbEffectiveDate
        '
        Me.mtbEffectiveDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbEffectiveDate.Location = New System.Drawing.Point(150, 53)
        Me.mtbEffectiveDate.Mask = "00/00/0000"
        Me.mtbEffectiveDate.Name = "mtbEffectiveDate"
        Me.mtbEffectiveDate.Size = New System.Drawing.Size(72, 21)
        Me.mtbEffectiveDate.TabIndex = 4
        '
        'lblNumberText
        '
        Me.lblNumberText.AutoSize = True
        Me.lblNumberText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNumberText.Location = New System.Drawing.Point(398, 23)
        Me.lblNumberText.Name = "lblNumberText"
        Me.lblNumberText.Size = New System.Drawing.Size(20, 27)
        Me.lblNumberText.TabIndex = 6
        Me.lblNumberText.Text = "№"
        Me.lblNumberText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAgreementDateText
        '
        Me.lblAgreementDateText.AutoSize = True
        Me.lblAgreementDateText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAgreementDateText.Location = New System.Drawing.Point(530, 23)
        Me.lblAgreementDateText.Name = "lblAgreementDateText"
        Me.lblAgreementDateText.Size = New System.Drawing.Size(19, 27)
        Me.lblAgreementDateText.TabIndex = 8
        Me.lblAgreementDateText.Text = "от"
        Me.lblAgreementDateText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtbAgreementDate
        '
        Me.mtbAgreementDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbAgreementDate.Location = New System.Drawing.Point(555, 26)
        Me.mtbAgreementDate.Mask = "00/00/0000"
        Me.mtbAgreementDate.Name = "mtbAgreementDate"
        Me.mtbAgreementDate.Size = New System.Drawing.Size(72, 21)
        Me.mtbAgreementDate.TabIndex = 3
        '
        'dpEffectiveDate
        '
        Me.dpEffectiveDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.dpEffectiveDate.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.dpEffectiveDate.Location = New System.Drawing.Point(228, 55)
        Me.dpEffectiveDate.Name = "dpEffectiveDate"
        Me.dpEffectiveDate.Size = New System.Drawing.Size(18, 16)
        Me.dpEffectiveDate.TabIndex = 11
        '
        'lblNotesText
        '
        Me.lblNotesText.AutoSize = True
        Me.lblNotesText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotesText.Location = New System.Drawing.Point(3, 82)
        Me.lblNotesText.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblNotesText.Name = "lblNotesText"
        Me.lblNotesText.Size = New System.Drawing.Size(141, 78)
        Me.lblNotesText.TabIndex = 12
        Me.lblNotesText.Text = "Примечание:"
        Me.lblNotesText.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dpAgreementDate
        '
        Me.dpAgreementDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.dpAgreementDate.DateFormat = OBVEVO.Common.Util.DateFormat.dd_MM_yyyy
        Me.dpAgreementDate.Location = New System.Drawing.Point(633, 28)
        Me.dpAgreementDate.Name = "dpAgreementDate"
        Me.dpAgreementDate.Size = New System.Drawing.Size(18, 16)
        Me.dpAgreementDate.TabIndex = 13
        '
        'tbNotes
        '
        Me.tlpTerminationAgreementInfo.SetColumnSpan(Me.tbNotes, 8)
        Me.tbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbNotes.Location = New System.Drawing.Point(150, 80)
        Me.tbNotes.Multiline = True
        Me.tbNotes.Name = "tbNotes"
        Me.tbNotes.Size = New System.Drawing.Size(501, 77)
        Me.tbNotes.TabIndex = 5
        '
        'tbName
        '
        Me.tlpTerminationAgreementInfo.SetColumnSpan(Me.tbName, 3)
        Me.tbName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbName.Location = New System.Drawing.Point(150, 26)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(242, 21)
        Me.tbName.TabIndex = 1
        '
        'tbNumber
        '
        Me.tbNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbNumber.Location = New System.Drawing.Point(424, 26)
        Me.tbNumber.Name = "tbNumber"
        Me.tbNumber.Size = New System.Drawing.Size(100, 21)
        Me.tbNumber.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(555, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(453, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "ОК"
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpTerminationAgreementInfo, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(660, 202)
        Me.tlpMain.TabIndex = 92
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpButtons.ColumnCount = 3
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnOk, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Location = New System.Drawing.Point(3, 169)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(654, 30)
        Me.tlpButtons.TabIndex = 0
        '
        'FormManProcTeamTerminationAgreement
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(660, 202)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManProcTeamTerminationAgreement"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Соглашение о расторжении договора с привлеченным специалистом"
        Me.tlpTerminationAgreementInfo.ResumeLayout(False)
        Me.tlpTerminationAgreementInfo.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tlpTerminationAgreementInfo As TableLayoutPanel
    Friend WithEvents lblTitleText As Label
    Friend WithEvents lblNameText As Label
    Friend WithEvents lblEffectiveDateText As Label
    Friend WithEvents mtbEffectiveDate As MaskedTextBox
    Friend WithEvents lblNumberText As Label
    Friend WithEvents lblAgreementDateText As Label
    Friend WithEvents mtbAgreementDate As MaskedTextBox
    Friend WithEvents dpEffectiveDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblNotesText As Label
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents dpAgreementDate As OBVEVO.Common.DatePicker
    Friend WithEvents ttValidation As ToolTip
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tbNotes As TextBox
    Friend WithEvents tbName As TextBox
    Friend WithEvents tbNumber As TextBox
End Class
End Namespace
