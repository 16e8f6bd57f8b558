Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DepositInfoForm
    Inherits System.Windows.Forms.Form

    'Form переопределяет dispose для очистки списка компонентов.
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOpenDoc = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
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
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 80.70175!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 19.29825!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(501, 204)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.btnOpenDoc, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnSave, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnCancel, 3, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 167)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(495, 34)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'btnOpenDoc
        '
        Me.btnOpenDoc.AutoSize = True
        Me.btnOpenDoc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOpenDoc.Location = New System.Drawing.Point(15, 5)
        Me.btnOpenDoc.Margin = New System.Windows.Forms.Padding(5)
        Me.btnOpenDoc.MaximumSize = New System.Drawing.Size(315, 26)
        Me.btnOpenDoc.Name = "btnOpenDoc"
        Me.btnOpenDoc.Size = New System.Drawing.Size(315, 26)
        Me.btnOpenDoc.TabIndex = 7
        Me.btnOpenDoc.Text = "Сохранить сведения и сформировать ходатайство в суд"
        Me.btnOpenDoc.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSave.Location = New System.Drawing.Point(340, 5)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(70, 26)
        Me.btnSave.TabIndex = 0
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
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 9
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label4, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.chbReceived, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.tbReceived, 2, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.lblRub, 4, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.tbExpected, 2, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label2, 4, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.chbTransferInFavorOfAU, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lblTransferredToDeposit, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.tbOnDeposit, 3, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label5, 4, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.linkInstruction, 7, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblDateRecive, 5, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.mtbReceiveDate, 7, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.dtReciveDate, 8, 4)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddColumns
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 6
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(495, 158)
        Me.TableLayoutPanel3.TabIndex = 1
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
        Me.chbReceived.Location = New System.Drawing.Point(13, 100)
        Me.chbReceived.Margin = New System.Windows.Forms.Padding(5)
        Me.chbReceived.Name = "chbReceived"
        Me.chbReceived.Size = New System.Drawing.Size(93, 18)
        Me.chbReceived.TabIndex = 0
        Me.chbReceived.Text = "получили"
        Me.chbReceived.UseVisualStyleBackColor = True
        '
        'tbReceived
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.tbReceived, 2)
        Me.tbReceived.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbReceived.Enabled = False
        Me.tbReceived.Location = New System.Drawing.Point(114, 100)
        Me.tbReceived.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbReceived.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbReceived.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbReceived.Name = "tbReceived"
        Me.tbReceived.ReadOnly = True
        Me.tbReceived.Size = New System.Drawing.Size(86, 20)
        Me.tbReceived.TabIndex = 1
        Me.tbReceived.Text = "0,00"
        Me.tbReceived.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRub
        '
        Me.lblRub.AutoSize = True
        Me.lblRub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRub.Location = New System.Drawing.Point(208, 100)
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
        Me.Label1.Size = New System.Drawing.Size(93, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "из ожидаемых:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbExpected
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.tbExpected, 2)
        Me.tbExpected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbExpected.Enabled = False
        Me.tbExpected.Location = New System.Drawing.Point(114, 72)
        Me.tbExpected.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbExpected.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbExpected.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbExpected.Name = "tbExpected"
        Me.tbExpected.ReadOnly = True
        Me.tbExpected.Size = New System.Drawing.Size(86, 20)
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
        Me.Label2.Size = New System.Drawing.Size(27, 18)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "руб."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chbTransferInFavorOfAU
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.chbTransferInFavorOfAU, 6)
        Me.chbTransferInFavorOfAU.Cursor = System.Windows.Forms.Cursors.Default
        Me.chbTransferInFavorOfAU.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chbTransferInFavorOfAU.Location = New System.Drawing.Point(13, 45)
        Me.chbTransferInFavorOfAU.Margin = New System.Windows.Forms.Padding(5)
        Me.chbTransferInFavorOfAU.MaximumSize = New System.Drawing.Size(332, 17)
        Me.chbTransferInFavorOfAU.Name = "chbTransferInFavorOfAU"
        Me.chbTransferInFavorOfAU.Size = New System.Drawing.Size(332, 17)
        Me.chbTransferInFavorOfAU.TabIndex = 7
        Me.chbTransferInFavorOfAU.Text = "денежные средства подлежат перечислению в пользу АУ"
        Me.chbTransferInFavorOfAU.UseVisualStyleBackColor = True
        '
        'lblTransferredToDeposit
        '
        Me.lblTransferredToDeposit.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.lblTransferredToDeposit, 2)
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
        Me.TableLayoutPanel3.SetColumnSpan(Me.tbOnDeposit, 2)
        Me.tbOnDeposit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOnDeposit.Location = New System.Drawing.Point(154, 15)
        Me.tbOnDeposit.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.tbOnDeposit.MaximumSize = New System.Drawing.Size(86, 21)
        Me.tbOnDeposit.MinimumSize = New System.Drawing.Size(86, 21)
        Me.tbOnDeposit.Name = "tbOnDeposit"
        Me.tbOnDeposit.Size = New System.Drawing.Size(86, 20)
        Me.tbOnDeposit.TabIndex = 9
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
        Me.TableLayoutPanel3.SetColumnSpan(Me.linkInstruction, 2)
        Me.linkInstruction.Dock = System.Windows.Forms.DockStyle.Right
        Me.linkInstruction.Location = New System.Drawing.Point(414, 13)
        Me.linkInstruction.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.linkInstruction.MaximumSize = New System.Drawing.Size(200, 24)
        Me.linkInstruction.Name = "linkInstruction"
        Me.linkInstruction.Size = New System.Drawing.Size(71, 24)
        Me.linkInstruction.TabIndex = 12
        Me.linkInstruction.TabStop = True
        Me.linkInstruction.Text = "Инструкция"
        Me.linkInstruction.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDateRecive
        '
        Me.lblDateRecive.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.lblDateRecive, 2)
        Me.lblDateRecive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDateRecive.Location = New System.Drawing.Point(246, 95)
        Me.lblDateRecive.Name = "lblDateRecive"
        Me.lblDateRecive.Size = New System.Drawing.Size(101, 28)
        Me.lblDateRecive.TabIndex = 13
        Me.lblDateRecive.Text = "дата поступления"
        Me.lblDateRecive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtbReceiveDate
        '
        Me.mtbReceiveDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mtbReceiveDate.Location = New System.Drawing.Point(353, 99)
        Me.mtbReceiveDate.Mask = "00/00/0000"
        Me.mtbReceiveDate.Name = "mtbReceiveDate"
        Me.mtbReceiveDate.Size = New System.Drawing.Size(82, 20)
        Me.mtbReceiveDate.TabIndex = 14
        Me.mtbReceiveDate.ValidatingType = GetType(Date)
        '
        'dtReciveDate
        '
        Me.dtReciveDate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.dtReciveDate.DateFormat = OBVEVO.Common.Util.DateFormat.None
        Me.dtReciveDate.Location = New System.Drawing.Point(441, 101)
        Me.dtReciveDate.Name = "dtReciveDate"
        Me.dtReciveDate.Size = New System.Drawing.Size(16, 16)
        Me.dtReciveDate.TabIndex = 15
        '
        'toolTipValidation
        '
        Me.toolTipValidation.AutoPopDelay = 5000
        Me.toolTipValidation.InitialDelay = 1000
        Me.toolTipValidation.ReshowDelay = 1000
        '
        'FormInfoAboutDeposit
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(501, 204)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInfoAboutDeposit"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Сведения о депозите"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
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
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents toolTipForBtnDoc As System.Windows.Forms.ToolTip
    Friend WithEvents btnOpenDoc As System.Windows.Forms.Button
    Friend WithEvents lblDateRecive As System.Windows.Forms.Label
    Friend WithEvents mtbReceiveDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtReciveDate As OBVEVO.Common.DatePicker
End Class
End Namespace
