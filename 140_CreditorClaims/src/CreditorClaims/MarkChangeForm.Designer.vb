Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MarkChangeForm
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
        Me.cbSaveRecordAboutChanged = New System.Windows.Forms.CheckBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.mtbDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblMark = New System.Windows.Forms.Label()
        Me.tbMark = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.dtpDate = New OBVEVO.Common.DatePicker()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 7
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.cbSaveRecordAboutChanged, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblDate, 1, 3)
        Me.tlpMain.Controls.Add(Me.mtbDate, 2, 3)
        Me.tlpMain.Controls.Add(Me.lblMark, 1, 5)
        Me.tlpMain.Controls.Add(Me.tbMark, 2, 5)
        Me.tlpMain.Controls.Add(Me.btnSave, 4, 8)
        Me.tlpMain.Controls.Add(Me.btnCancel, 5, 8)
        Me.tlpMain.Controls.Add(Me.dtpDate, 3, 3)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 9
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpMain.Size = New System.Drawing.Size(371, 176)
        Me.tlpMain.TabIndex = 0
        '
        'cbSaveRecordAboutChanged
        '
        Me.cbSaveRecordAboutChanged.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.cbSaveRecordAboutChanged, 5)
        Me.cbSaveRecordAboutChanged.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbSaveRecordAboutChanged.Location = New System.Drawing.Point(13, 13)
        Me.cbSaveRecordAboutChanged.Name = "cbSaveRecordAboutChanged"
        Me.cbSaveRecordAboutChanged.Size = New System.Drawing.Size(344, 19)
        Me.cbSaveRecordAboutChanged.TabIndex = 0
        Me.cbSaveRecordAboutChanged.Text = "Сохранять запись об изменении"
        Me.cbSaveRecordAboutChanged.UseVisualStyleBackColor = True
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDate.Location = New System.Drawing.Point(13, 43)
        Me.lblDate.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDate.Size = New System.Drawing.Size(54, 20)
        Me.lblDate.TabIndex = 1
        Me.lblDate.Text = "Дата:"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbDate
        '
        Me.mtbDate.Location = New System.Drawing.Point(73, 43)
        Me.mtbDate.Mask = "00/00/0000"
        Me.mtbDate.Name = "mtbDate"
        Me.mtbDate.Size = New System.Drawing.Size(77, 20)
        Me.mtbDate.TabIndex = 2
        Me.mtbDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.mtbDate.ValidatingType = GetType(Date)
        '
        'lblMark
        '
        Me.lblMark.AutoSize = True
        Me.lblMark.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMark.Location = New System.Drawing.Point(13, 74)
        Me.lblMark.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMark.Name = "lblMark"
        Me.lblMark.Size = New System.Drawing.Size(54, 13)
        Me.lblMark.TabIndex = 4
        Me.lblMark.Text = "Отметка:"
        '
        'tbMark
        '
        Me.tlpMain.SetColumnSpan(Me.tbMark, 4)
        Me.tbMark.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMark.Location = New System.Drawing.Point(73, 74)
        Me.tbMark.Multiline = True
        Me.tbMark.Name = "tbMark"
        Me.tlpMain.SetRowSpan(Me.tbMark, 2)
        Me.tbMark.Size = New System.Drawing.Size(284, 54)
        Me.tbMark.TabIndex = 5
        '
        'btnSave
        '
        Me.btnSave.AutoSize = True
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSave.Location = New System.Drawing.Point(195, 146)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 25)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.Location = New System.Drawing.Point(280, 146)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'dtpDate
        '
        Me.dtpDate.DateFormat = OBVEVO.Common.Util.DateFormat.DateOnly
        Me.dtpDate.Location = New System.Drawing.Point(158, 45)
        Me.dtpDate.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpDate.TabIndex = 8
        '
        'FormMakingChanges
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(371, 176)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMakingChanges"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Внесение изменений в требование кредитора "
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbSaveRecordAboutChanged As System.Windows.Forms.CheckBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents mtbDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblMark As System.Windows.Forms.Label
    Friend WithEvents tbMark As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dtpDate As OBVEVO.Common.DatePicker
    Friend WithEvents tipValidation As ToolTip
End Class
End Namespace
