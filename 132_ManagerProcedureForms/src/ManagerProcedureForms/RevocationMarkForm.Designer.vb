Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RevocationMarkForm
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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rbFeedbackSent = New System.Windows.Forms.RadioButton()
        Me.rbAnObjectionHasBeenSent = New System.Windows.Forms.RadioButton()
        Me.rbWereNotSent = New System.Windows.Forms.RadioButton()
        Me.lblDateSent = New System.Windows.Forms.Label()
        Me.mtbDateSent = New System.Windows.Forms.MaskedTextBox()
        Me.dpDateSent = New OBVEVO.Common.DatePicker()
        Me.tlpStatedClaimAmount = New System.Windows.Forms.TableLayoutPanel()
        Me.pbStatedClaimAmountHelp = New System.Windows.Forms.PictureBox()
        Me.lbStatedClaimAmountRub = New System.Windows.Forms.Label()
        Me.lblStatedClaimAmountText = New System.Windows.Forms.Label()
        Me.tbStatedClaimAmount = New System.Windows.Forms.TextBox()
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain.SuspendLayout()
        Me.tlpStatedClaimAmount.SuspendLayout()
        CType(Me.pbStatedClaimAmountHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.ColumnCount = 7
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tlpMain.Controls.Add(Me.btnSave, 4, 6)
        Me.tlpMain.Controls.Add(Me.btnCancel, 5, 6)
        Me.tlpMain.Controls.Add(Me.rbFeedbackSent, 1, 2)
        Me.tlpMain.Controls.Add(Me.rbAnObjectionHasBeenSent, 1, 3)
        Me.tlpMain.Controls.Add(Me.rbWereNotSent, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblDateSent, 1, 4)
        Me.tlpMain.Controls.Add(Me.mtbDateSent, 2, 4)
        Me.tlpMain.Controls.Add(Me.dpDateSent, 3, 4)
        Me.tlpMain.Controls.Add(Me.tlpStatedClaimAmount, 1, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 8
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(428, 186)
        Me.tlpMain.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSave.Location = New System.Drawing.Point(223, 154)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 24)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.Location = New System.Drawing.Point(304, 154)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rbFeedbackSent
        '
        Me.rbFeedbackSent.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.rbFeedbackSent, 6)
        Me.rbFeedbackSent.Location = New System.Drawing.Point(13, 52)
        Me.rbFeedbackSent.Name = "rbFeedbackSent"
        Me.rbFeedbackSent.Size = New System.Drawing.Size(248, 17)
        Me.rbFeedbackSent.TabIndex = 2
        Me.rbFeedbackSent.TabStop = True
        Me.rbFeedbackSent.Text = "Направлен отзыв на требование кредитора"
        Me.rbFeedbackSent.UseVisualStyleBackColor = True
        '
        'rbAnObjectionHasBeenSent
        '
        Me.rbAnObjectionHasBeenSent.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.rbAnObjectionHasBeenSent, 6)
        Me.rbAnObjectionHasBeenSent.Location = New System.Drawing.Point(13, 75)
        Me.rbAnObjectionHasBeenSent.Name = "rbAnObjectionHasBeenSent"
        Me.rbAnObjectionHasBeenSent.Size = New System.Drawing.Size(287, 17)
        Me.rbAnObjectionHasBeenSent.TabIndex = 3
        Me.rbAnObjectionHasBeenSent.TabStop = True
        Me.rbAnObjectionHasBeenSent.Text = "Направлены возражения на требование кредитора"
        Me.rbAnObjectionHasBeenSent.UseVisualStyleBackColor = True
        '
        'rbWereNotSent
        '
        Me.rbWereNotSent.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.rbWereNotSent, 5)
        Me.rbWereNotSent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rbWereNotSent.Location = New System.Drawing.Point(13, 29)
        Me.rbWereNotSent.Name = "rbWereNotSent"
        Me.rbWereNotSent.Size = New System.Drawing.Size(377, 17)
        Me.rbWereNotSent.TabIndex = 4
        Me.rbWereNotSent.TabStop = True
        Me.rbWereNotSent.Text = "Отзыв/возражения на требование кредитора в суд не направлялись"
        Me.rbWereNotSent.UseVisualStyleBackColor = True
        '
        'lblDateSent
        '
        Me.lblDateSent.AutoSize = True
        Me.lblDateSent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDateSent.Location = New System.Drawing.Point(13, 98)
        Me.lblDateSent.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDateSent.Name = "lblDateSent"
        Me.lblDateSent.Size = New System.Drawing.Size(105, 20)
        Me.lblDateSent.TabIndex = 5
        Me.lblDateSent.Text = "Дата направления:"
        Me.lblDateSent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtbDateSent
        '
        Me.mtbDateSent.Location = New System.Drawing.Point(124, 98)
        Me.mtbDateSent.Mask = "00/00/0000"
        Me.mtbDateSent.Name = "mtbDateSent"
        Me.mtbDateSent.Size = New System.Drawing.Size(68, 20)
        Me.mtbDateSent.TabIndex = 6
        Me.mtbDateSent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.mtbDateSent.ValidatingType = GetType(Date)
        '
        'dpDateSent
        '
        Me.dpDateSent.DateFormat = OBVEVO.Common.Util.DateFormat.Compressed
        Me.dpDateSent.Location = New System.Drawing.Point(198, 98)
        Me.dpDateSent.Name = "dpDateSent"
        Me.dpDateSent.Size = New System.Drawing.Size(16, 16)
        Me.dpDateSent.TabIndex = 7
        '
        'tlpStatedClaimAmount
        '
        Me.tlpStatedClaimAmount.AutoSize = True
        Me.tlpStatedClaimAmount.ColumnCount = 5
        Me.tlpMain.SetColumnSpan(Me.tlpStatedClaimAmount, 5)
        Me.tlpStatedClaimAmount.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpStatedClaimAmount.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpStatedClaimAmount.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpStatedClaimAmount.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpStatedClaimAmount.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStatedClaimAmount.Controls.Add(Me.pbStatedClaimAmountHelp, 3, 0)
        Me.tlpStatedClaimAmount.Controls.Add(Me.lbStatedClaimAmountRub, 2, 0)
        Me.tlpStatedClaimAmount.Controls.Add(Me.lblStatedClaimAmountText, 0, 0)
        Me.tlpStatedClaimAmount.Controls.Add(Me.tbStatedClaimAmount, 1, 0)
        Me.tlpStatedClaimAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStatedClaimAmount.Location = New System.Drawing.Point(10, 0)
        Me.tlpStatedClaimAmount.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpStatedClaimAmount.Name = "tlpStatedClaimAmount"
        Me.tlpStatedClaimAmount.RowCount = 1
        Me.tlpStatedClaimAmount.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpStatedClaimAmount.Size = New System.Drawing.Size(383, 26)
        Me.tlpStatedClaimAmount.TabIndex = 8
        '
        'pbStatedClaimAmountHelp
        '
        Me.pbStatedClaimAmountHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbStatedClaimAmountHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbStatedClaimAmountHelp.Location = New System.Drawing.Point(320, 5)
        Me.pbStatedClaimAmountHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.pbStatedClaimAmountHelp.Name = "pbStatedClaimAmountHelp"
        Me.pbStatedClaimAmountHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbStatedClaimAmountHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbStatedClaimAmountHelp.TabIndex = 0
        Me.pbStatedClaimAmountHelp.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbStatedClaimAmountHelp, "Данные из поля учитываются при" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "формировании сообщения о" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "включении требований в реестр" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "на ЕФРСБ, в частности при" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "заполнении обязательного поля" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """Сумма заявленных требований""")
        '
        'lbStatedClaimAmountRub
        '
        Me.lbStatedClaimAmountRub.AutoSize = True
        Me.lbStatedClaimAmountRub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbStatedClaimAmountRub.Location = New System.Drawing.Point(291, 2)
        Me.lbStatedClaimAmountRub.Margin = New System.Windows.Forms.Padding(2)
        Me.lbStatedClaimAmountRub.Name = "lbStatedClaimAmountRub"
        Me.lbStatedClaimAmountRub.Size = New System.Drawing.Size(27, 22)
        Me.lbStatedClaimAmountRub.TabIndex = 1
        Me.lbStatedClaimAmountRub.Text = "руб."
        Me.lbStatedClaimAmountRub.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatedClaimAmountText
        '
        Me.lblStatedClaimAmountText.AutoSize = True
        Me.lblStatedClaimAmountText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatedClaimAmountText.Location = New System.Drawing.Point(2, 2)
        Me.lblStatedClaimAmountText.Margin = New System.Windows.Forms.Padding(2)
        Me.lblStatedClaimAmountText.Name = "lblStatedClaimAmountText"
        Me.lblStatedClaimAmountText.Size = New System.Drawing.Size(179, 22)
        Me.lblStatedClaimAmountText.TabIndex = 2
        Me.lblStatedClaimAmountText.Text = "Размер заявленного требования:"
        Me.lblStatedClaimAmountText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbStatedClaimAmount
        '
        Me.tbStatedClaimAmount.Location = New System.Drawing.Point(186, 3)
        Me.tbStatedClaimAmount.MaxLength = 14
        Me.tbStatedClaimAmount.Name = "tbStatedClaimAmount"
        Me.tbStatedClaimAmount.Size = New System.Drawing.Size(100, 20)
        Me.tbStatedClaimAmount.TabIndex = 3
        Me.tbStatedClaimAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ttHelp
        '
        Me.ttHelp.AutomaticDelay = 0
        Me.ttHelp.AutoPopDelay = 10000
        Me.ttHelp.InitialDelay = 0
        Me.ttHelp.ReshowDelay = 0
        '
        'FormRevocationMark
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(428, 186)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRevocationMark"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Работа с заявленным требованием"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpStatedClaimAmount.ResumeLayout(False)
        Me.tlpStatedClaimAmount.PerformLayout()
        CType(Me.pbStatedClaimAmountHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbFeedbackSent As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnObjectionHasBeenSent As System.Windows.Forms.RadioButton
    Friend WithEvents rbWereNotSent As System.Windows.Forms.RadioButton
    Friend WithEvents lblDateSent As System.Windows.Forms.Label
    Friend WithEvents mtbDateSent As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dpDateSent As OBVEVO.Common.DatePicker
    Friend WithEvents tlpStatedClaimAmount As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pbStatedClaimAmountHelp As System.Windows.Forms.PictureBox
    Friend WithEvents lbStatedClaimAmountRub As System.Windows.Forms.Label
    Friend WithEvents lblStatedClaimAmountText As System.Windows.Forms.Label
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tbStatedClaimAmount As System.Windows.Forms.TextBox
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
End Class
End Namespace
