Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExclusionForm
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
        Me.cbIsExclusion = New System.Windows.Forms.CheckBox()
        Me.mtbDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.lblReason = New System.Windows.Forms.Label()
        Me.txtReason = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 8
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.cbIsExclusion, 1, 1)
        Me.tlpMain.Controls.Add(Me.mtbDate, 2, 3)
        Me.tlpMain.Controls.Add(Me.lblDate, 1, 3)
        Me.tlpMain.Controls.Add(Me.DatePicker1, 3, 3)
        Me.tlpMain.Controls.Add(Me.lblReason, 1, 5)
        Me.tlpMain.Controls.Add(Me.txtReason, 2, 5)
        Me.tlpMain.Controls.Add(Me.btnSave, 5, 8)
        Me.tlpMain.Controls.Add(Me.btnCancel, 6, 8)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 10
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(414, 204)
        Me.tlpMain.TabIndex = 0
        '
        'cbIsExclusion
        '
        Me.cbIsExclusion.AutoSize = True
        Me.cbIsExclusion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbIsExclusion.Location = New System.Drawing.Point(13, 13)
        Me.cbIsExclusion.Name = "cbIsExclusion"
        Me.cbIsExclusion.Size = New System.Drawing.Size(83, 17)
        Me.cbIsExclusion.TabIndex = 0
        Me.cbIsExclusion.Text = "Исключено"
        Me.cbIsExclusion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbIsExclusion.UseVisualStyleBackColor = True
        '
        'mtbDate
        '
        Me.mtbDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbDate.Location = New System.Drawing.Point(102, 41)
        Me.mtbDate.Mask = "00/00/0000"
        Me.mtbDate.Name = "mtbDate"
        Me.mtbDate.Size = New System.Drawing.Size(75, 20)
        Me.mtbDate.TabIndex = 1
        Me.mtbDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.mtbDate.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludePromptAndLiterals
        Me.mtbDate.ValidatingType = GetType(Date)
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDate.Location = New System.Drawing.Point(15, 43)
        Me.lblDate.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(79, 16)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Дата:"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.DateOnly
        Me.DatePicker1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatePicker1.Location = New System.Drawing.Point(185, 43)
        Me.DatePicker1.Margin = New System.Windows.Forms.Padding(5)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 3
        '
        'lblReason
        '
        Me.lblReason.AutoSize = True
        Me.lblReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReason.Location = New System.Drawing.Point(15, 74)
        Me.lblReason.Margin = New System.Windows.Forms.Padding(5)
        Me.lblReason.Name = "lblReason"
        Me.lblReason.Size = New System.Drawing.Size(79, 13)
        Me.lblReason.TabIndex = 4
        Me.lblReason.Text = "Основание:"
        Me.lblReason.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReason
        '
        Me.tlpMain.SetColumnSpan(Me.txtReason, 5)
        Me.txtReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtReason.Location = New System.Drawing.Point(102, 72)
        Me.txtReason.Multiline = True
        Me.txtReason.Name = "txtReason"
        Me.tlpMain.SetRowSpan(Me.txtReason, 2)
        Me.txtReason.Size = New System.Drawing.Size(300, 77)
        Me.txtReason.TabIndex = 5
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSave.Location = New System.Drawing.Point(246, 175)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.Location = New System.Drawing.Point(327, 175)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FormExclusionOfRequirement
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(414, 204)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExclusionOfRequirement"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Исключение требования из реестра кредиторов"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbIsExclusion As System.Windows.Forms.CheckBox
    Friend WithEvents mtbDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents lblReason As System.Windows.Forms.Label
    Friend WithEvents txtReason As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
End Class
End Namespace
