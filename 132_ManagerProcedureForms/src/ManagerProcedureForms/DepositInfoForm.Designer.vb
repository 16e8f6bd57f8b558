Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DepositInfoForm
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
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tblButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSaveAndOpenDoc = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tblContent = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chbReceived = New System.Windows.Forms.CheckBox()
        Me.tbReceived = New System.Windows.Forms.TextBox()
        Me.lblRub = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbExpected = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chbTransferInFavorOfAU = New System.Windows.Forms.CheckBox()
        Me.lblTransferredToDeposit = New System.Windows.Forms.Label()
        Me.tbOnDeposit = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.linkInstruction = New System.Windows.Forms.LinkLabel()
        Me.lblDateRecive = New System.Windows.Forms.Label()
        Me.mtbReceiveDate = New System.Windows.Forms.MaskedTextBox()
        Me.dtReciveDate = New OBVEVO.Common.DatePicker()
        Me.toolTipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.toolTipForBtnDoc = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkIsDepositActionsFinished = New System.Windows.Forms.CheckBox()
        Me.tblMain.SuspendLayout()
        Me.tblButtons.SuspendLayout()
        Me.tblContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblMain
        '
        Me.tblMain.AutoSize = True
        Me.tblMain.ColumnCount = 1
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblMain.Controls.Add(Me.tblButtons, 0, 1)
        Me.tblMain.Controls.Add(Me.tblContent, 0, 0)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.tblMain.Location = New System.Drawing.Point(0, 0)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.RowCount = 2
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 80.70175!))
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 19.29825!))
        Me.tblMain.Size = New System.Drawing.Size(501, 220)
        Me.tblMain.TabIndex = 0
        '
        'tblButtons
        '
        Me.tblButtons.AutoSize = True
        Me.tblButtons.ColumnCount = 4
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tblButtons.Controls.Add(Me.btnSaveAndOpenDoc, 1, 0)
        Me.tblButtons.Controls.Add(Me.btnSave, 2, 0)
        Me.tblButtons.Controls.Add(Me.btnCancel, 3, 0)
        Me.tblButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tblButtons.Location = New System.Drawing.Point(3, 181)
        Me.tblButtons.Name = "tblButtons"
        Me.tblButtons.RowCount = 1
        Me.tblButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblButtons.Size = New System.Drawing.Size(495, 36)
        Me.tblButtons.TabIndex = 0
        '
        'btnSaveAndOpenDoc
        '
        Me.btnSaveAndOpenDoc.AutoSize = True
        Me.btnSaveAndOpenDoc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSaveAndOpenDoc.Location = New System.Drawing.Point(15, 5)
        Me.btnSaveAndOpenDoc.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSaveAndOpenDoc.MaximumSize = New System.Drawing.Size(315, 26)
        Me.btnSaveAndOpenDoc.Name = "btnSaveAndOpenDoc"
        Me.btnSaveAndOpenDoc.Size = New System.Drawing.Size(315, 26)
        Me.btnSaveAndOpenDoc.TabIndex = 10
        Me.btnSaveAndOpenDoc.Text = "Сохранить сведения и сформировать ходатайство в суд"
        Me.btnSaveAndOpenDoc.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSave.Location = New System.Drawing.Point(340, 5)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(70, 26)
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.Location = New System.Drawing.Point(420, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 26)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tblContent
        '
        Me.tblContent.AutoSize = True
        Me.tblContent.ColumnCount = 9
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.tblContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblContent.Controls.Add(Me.Label4, 0, 0)
        Me.tblContent.Controls.Add(Me.chbReceived, 1, 4)
        Me.tblContent.Controls.Add(Me.tbReceived, 2, 4)
        Me.tblContent.Controls.Add(Me.lblRub, 4, 4)
        Me.tblContent.Controls.Add(Me.Label1, 1, 3)
        Me.tblContent.Controls.Add(Me.tbExpected, 2, 3)
        Me.tblContent.Controls.Add(Me.Label2, 4, 3)
        Me.tblContent.Controls.Add(Me.chbTransferInFavorOfAU, 1, 2)
        Me.tblContent.Controls.Add(Me.lblTransferredToDeposit, 1, 1)
        Me.tblContent.Controls.Add(Me.tbOnDeposit, 3, 1)
        Me.tblContent.Controls.Add(Me.Label5, 4, 1)
        Me.tblContent.Controls.Add(Me.linkInstruction, 7, 1)
        Me.tblContent.Controls.Add(Me.lblDateRecive, 5, 4)
        Me.tblContent.Controls.Add(Me.mtbReceiveDate, 7, 4)
        Me.tblContent.Controls.Add(Me.dtReciveDate, 8, 4)
        Me.tblContent.Controls.Add(Me.chkIsDepositActionsFinished, 1, 5)
        Me.tblContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblContent.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddColumns
        Me.tblContent.Location = New System.Drawing.Point(3, 3)
        Me.tblContent.Name = "tblContent"
        Me.tblContent.RowCount = 6
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblContent.Size = New System.Drawing.Size(495, 171)
        Me.tblContent.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(0, 5)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0, 5, 5, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(3, 1)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "руб."
        '
        'chbReceived
        '
        Me.chbReceived.AutoSize = True
        Me.chbReceived.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chbReceived.Enabled = False
        Me.chbReceived.Location = New System.Drawing.Point(13, 101)
        Me.chbReceived.Margin = New System.Windows.Forms.Padding(5)
        Me.chbReceived.Name = "chbReceived"
        Me.chbReceived.Size = New System.Drawing.Size(93, 18)
        Me.chbReceived.TabIndex = 5
        Me.chbReceived.Text = "получили"
        Me.chbReceived.UseVisualStyleBackColor = True
        '
        'tbReceived
        '
        Me.tblContent.SetColumnSpan(Me.tbReceived, 2)
        Me.tbReceived.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbReceived.Enabled = False
        Me.tbReceived.Location = New System.Drawing.Point(114, 101)
        Me.tbReceived.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbReceived.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbReceived.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbReceived.Name = "tbReceived"
        Me.tbReceived.ReadOnly = True
        Me.tbReceived.Size = New System.Drawing.Size(86, 21)
        Me.tbReceived.TabIndex = 6
        Me.tbReceived.Text = "0,00"
        Me.tbReceived.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRub
        '
        Me.lblRub.AutoSize = True
        Me.lblRub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRub.Location = New System.Drawing.Point(208, 101)
        Me.lblRub.Margin = New System.Windows.Forms.Padding(5)
        Me.lblRub.MaximumSize = New System.Drawing.Size(27, 21)
        Me.lblRub.Name = "lblRub"
        Me.lblRub.Size = New System.Drawing.Size(27, 18)
        Me.lblRub.TabIndex = 2
        Me.lblRub.Text = "руб."
        Me.lblRub.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(13, 72)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 19)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "из ожидаемых:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbExpected
        '
        Me.tblContent.SetColumnSpan(Me.tbExpected, 2)
        Me.tbExpected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbExpected.Enabled = False
        Me.tbExpected.Location = New System.Drawing.Point(114, 72)
        Me.tbExpected.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbExpected.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbExpected.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbExpected.Name = "tbExpected"
        Me.tbExpected.ReadOnly = True
        Me.tbExpected.Size = New System.Drawing.Size(86, 21)
        Me.tbExpected.TabIndex = 4
        Me.tbExpected.Text = "0,00"
        Me.tbExpected.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(208, 72)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5)
        Me.Label2.MaximumSize = New System.Drawing.Size(27, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 19)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "руб."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chbTransferInFavorOfAU
        '
        Me.tblContent.SetColumnSpan(Me.chbTransferInFavorOfAU, 6)
        Me.chbTransferInFavorOfAU.Cursor = System.Windows.Forms.Cursors.Default
        Me.chbTransferInFavorOfAU.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chbTransferInFavorOfAU.Location = New System.Drawing.Point(13, 45)
        Me.chbTransferInFavorOfAU.Margin = New System.Windows.Forms.Padding(5)
        Me.chbTransferInFavorOfAU.MaximumSize = New System.Drawing.Size(332, 17)
        Me.chbTransferInFavorOfAU.Name = "chbTransferInFavorOfAU"
        Me.chbTransferInFavorOfAU.Size = New System.Drawing.Size(332, 17)
        Me.chbTransferInFavorOfAU.TabIndex = 3
        Me.chbTransferInFavorOfAU.Text = "денежные средства подлежат перечислению в пользу АУ"
        Me.chbTransferInFavorOfAU.UseVisualStyleBackColor = True
        '
        'lblTransferredToDeposit
        '
        Me.lblTransferredToDeposit.AutoSize = True
        Me.tblContent.SetColumnSpan(Me.lblTransferredToDeposit, 2)
        Me.lblTransferredToDeposit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTransferredToDeposit.Location = New System.Drawing.Point(13, 15)
        Me.lblTransferredToDeposit.Margin = New System.Windows.Forms.Padding(5)
        Me.lblTransferredToDeposit.Name = "lblTransferredToDeposit"
        Me.lblTransferredToDeposit.Size = New System.Drawing.Size(133, 20)
        Me.lblTransferredToDeposit.TabIndex = 8
        Me.lblTransferredToDeposit.Text = "На депозит перечислено"
        Me.lblTransferredToDeposit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbOnDeposit
        '
        Me.tblContent.SetColumnSpan(Me.tbOnDeposit, 2)
        Me.tbOnDeposit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOnDeposit.Location = New System.Drawing.Point(154, 15)
        Me.tbOnDeposit.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbOnDeposit.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbOnDeposit.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbOnDeposit.Name = "tbOnDeposit"
        Me.tbOnDeposit.Size = New System.Drawing.Size(86, 21)
        Me.tbOnDeposit.TabIndex = 1
        Me.tbOnDeposit.Text = "0,00"
        Me.tbOnDeposit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label5.Location = New System.Drawing.Point(248, 15)
        Me.Label5.Margin = New System.Windows.Forms.Padding(5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 20)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "руб."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkInstruction
        '
        Me.tblContent.SetColumnSpan(Me.linkInstruction, 2)
        Me.linkInstruction.Dock = System.Windows.Forms.DockStyle.Right
        Me.linkInstruction.Location = New System.Drawing.Point(414, 13)
        Me.linkInstruction.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.linkInstruction.MaximumSize = New System.Drawing.Size(200, 24)
        Me.linkInstruction.Name = "linkInstruction"
        Me.linkInstruction.Size = New System.Drawing.Size(71, 24)
        Me.linkInstruction.TabIndex = 2
        Me.linkInstruction.TabStop = True
        Me.linkInstruction.Text = "Инструкция"
        Me.linkInstruction.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDateRecive
        '
        Me.lblDateRecive.AutoSize = True
        Me.tblContent.SetColumnSpan(Me.lblDateRecive, 2)
        Me.lblDateRecive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDateRecive.Location = New System.Drawing.Point(246, 96)
        Me.lblDateRecive.Name = "lblDateRecive"
        Me.lblDateRecive.Size = New System.Drawing.Size(101, 28)
        Me.lblDateRecive.TabIndex = 13
        Me.lblDateRecive.Text = "дата поступления"
        Me.lblDateRecive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtbReceiveDate
        '
        Me.mtbReceiveDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mtbReceiveDate.Location = New System.Drawing.Point(353, 100)
        Me.mtbReceiveDate.Mask = "00/00/0000"
        Me.mtbReceiveDate.Name = "mtbReceiveDate"
        Me.mtbReceiveDate.Size = New System.Drawing.Size(82, 20)
        Me.mtbReceiveDate.TabIndex = 7
        Me.mtbReceiveDate.ValidatingType = GetType(Date)
        '
        'dtReciveDate
        '
        Me.dtReciveDate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.dtReciveDate.DateFormat = OBVEVO.Common.Util.DateFormat.DateAndTime
        Me.dtReciveDate.Location = New System.Drawing.Point(441, 102)
        Me.dtReciveDate.Name = "dtReciveDate"
        Me.dtReciveDate.Size = New System.Drawing.Size(16, 16)
        Me.dtReciveDate.TabIndex = 8
        '
        'toolTipValidation
        '
        Me.toolTipValidation.AutoPopDelay = 5000
        Me.toolTipValidation.InitialDelay = 1000
        Me.toolTipValidation.ReshowDelay = 1000
        '
        'chkIsDepositActionsFinished
        '
        Me.chkIsDepositActionsFinished.AutoSize = True
        Me.tblContent.SetColumnSpan(Me.chkIsDepositActionsFinished, 8)
        Me.chkIsDepositActionsFinished.Location = New System.Drawing.Point(13, 129)
        Me.chkIsDepositActionsFinished.Margin = New System.Windows.Forms.Padding(5)
        Me.chkIsDepositActionsFinished.Name = "chkIsDepositActionsFinished"
        Me.chkIsDepositActionsFinished.Size = New System.Drawing.Size(347, 30)
        Me.chkIsDepositActionsFinished.TabIndex = 9
        Me.chkIsDepositActionsFinished.Text = "мероприятия по выплате средств с депозита суда завершены," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "отметить за" & _
    "дачу как готовую"
        Me.chkIsDepositActionsFinished.UseVisualStyleBackColor = True
        '
        'FormInfoAboutDeposit
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(501, 220)
        Me.Controls.Add(Me.tblMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInfoAboutDeposit"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Сведения о депозите"
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.tblButtons.ResumeLayout(False)
        Me.tblButtons.PerformLayout()
        Me.tblContent.ResumeLayout(False)
        Me.tblContent.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tblMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chbReceived As System.Windows.Forms.CheckBox
    Friend WithEvents tbReceived As System.Windows.Forms.TextBox
    Friend WithEvents lblRub As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbExpected As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chbTransferInFavorOfAU As System.Windows.Forms.CheckBox
    Friend WithEvents lblTransferredToDeposit As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbOnDeposit As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents toolTipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents linkInstruction As System.Windows.Forms.LinkLabel
    Friend WithEvents tblContent As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents toolTipForBtnDoc As System.Windows.Forms.ToolTip
    Friend WithEvents btnSaveAndOpenDoc As System.Windows.Forms.Button
    Friend WithEvents lblDateRecive As System.Windows.Forms.Label
    Friend WithEvents mtbReceiveDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtReciveDate As OBVEVO.Common.DatePicker
    Friend WithEvents chkIsDepositActionsFinished As System.Windows.Forms.CheckBox
End Class
End Namespace
