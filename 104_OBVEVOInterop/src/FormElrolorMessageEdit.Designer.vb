Namespace OBVEVO.Interop
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormElrolorMessageEdit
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
        Me.btnSetDefaultText = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOpenMessageSetting = New System.Windows.Forms.Button()
        Me.tlpMessageInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.tbMessage = New System.Windows.Forms.RichTextBox()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cbCopyFile = New System.Windows.Forms.CheckBox()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMain.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.tlpMessageInfo.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSetDefaultText
        '
        Me.btnSetDefaultText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSetDefaultText.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetDefaultText.Location = New System.Drawing.Point(5, 5)
        Me.btnSetDefaultText.Margin = New System.Windows.Forms.Padding(5)
        Me.btnSetDefaultText.Name = "btnSetDefaultText"
        Me.btnSetDefaultText.Size = New System.Drawing.Size(197, 26)
        Me.btnSetDefaultText.TabIndex = 2
        Me.btnSetDefaultText.Text = "Вернуть исходный текст"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(745, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 26)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(402, 5)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(333, 26)
        Me.btnOk.TabIndex = 4
        Me.btnOk.Text = "Сохранить и подать сообщение на ЕФРСБ"
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpMessageInfo, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.Padding = New System.Windows.Forms.Padding(5)
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(856, 611)
        Me.tlpMain.TabIndex = 5
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 5
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnOpenMessageSetting, 2, 0)
        Me.tlpButtons.Controls.Add(Me.btnSetDefaultText, 0, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 4, 0)
        Me.tlpButtons.Controls.Add(Me.btnOk, 3, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Location = New System.Drawing.Point(5, 570)
        Me.tlpButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(846, 36)
        Me.tlpButtons.TabIndex = 0
        '
        'btnOpenMessageSetting
        '
        Me.btnOpenMessageSetting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOpenMessageSetting.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOpenMessageSetting.Location = New System.Drawing.Point(212, 5)
        Me.btnOpenMessageSetting.Margin = New System.Windows.Forms.Padding(5)
        Me.btnOpenMessageSetting.Name = "btnOpenMessageSetting"
        Me.btnOpenMessageSetting.Size = New System.Drawing.Size(180, 26)
        Me.btnOpenMessageSetting.TabIndex = 3
        Me.btnOpenMessageSetting.Text = "Настройки сообщений"
        '
        'tlpMessageInfo
        '
        Me.tlpMessageInfo.AutoSize = True
        Me.tlpMessageInfo.ColumnCount = 1
        Me.tlpMessageInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMessageInfo.Controls.Add(Me.tbMessage, 0, 1)
        Me.tlpMessageInfo.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpMessageInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMessageInfo.Location = New System.Drawing.Point(5, 5)
        Me.tlpMessageInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMessageInfo.Name = "tlpMessageInfo"
        Me.tlpMessageInfo.RowCount = 2
        Me.tlpMessageInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMessageInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMessageInfo.Size = New System.Drawing.Size(846, 565)
        Me.tlpMessageInfo.TabIndex = 1
        '
        'tbMessage
        '
        Me.tbMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMessage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbMessage.Location = New System.Drawing.Point(5, 39)
        Me.tbMessage.Margin = New System.Windows.Forms.Padding(5)
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(836, 521)
        Me.tbMessage.TabIndex = 1
        Me.tbMessage.Text = ""
        '
        'tlpHeader
        '
        Me.tlpHeader.AutoSize = True
        Me.tlpHeader.ColumnCount = 3
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.Controls.Add(Me.lblWarning, 2, 0)
        Me.tlpHeader.Controls.Add(Me.cbCopyFile, 0, 0)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(0, 0)
        Me.tlpHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 1
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.Size = New System.Drawing.Size(846, 34)
        Me.tlpHeader.TabIndex = 5
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(375, 5)
        Me.lblWarning.Margin = New System.Windows.Forms.Padding(5)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(466, 24)
        Me.lblWarning.TabIndex = 5
        Me.lblWarning.Text = "Данный тип сообщения требует дополнения перед публикацией"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWarning.Visible = False
        '
        'cbCopyFile
        '
        Me.cbCopyFile.AutoSize = True
        Me.cbCopyFile.Location = New System.Drawing.Point(5, 5)
        Me.cbCopyFile.Margin = New System.Windows.Forms.Padding(5)
        Me.cbCopyFile.Name = "cbCopyFile"
        Me.cbCopyFile.Size = New System.Drawing.Size(273, 24)
        Me.cbCopyFile.TabIndex = 6
        Me.cbCopyFile.Text = "Сохранить в файловом хранилище"
        Me.cbCopyFile.UseVisualStyleBackColor = True
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "txt"
        Me.SaveFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
        Me.SaveFileDialog.RestoreDirectory = True
        Me.SaveFileDialog.Title = "Сохранить в файле"
        '
        'FormElrolorMessageEdit
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(856, 611)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "FormElrolorMessageEdit"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpMessageInfo.ResumeLayout(False)
        Me.tlpMessageInfo.PerformLayout()
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents btnSetDefaultText As Button
    Friend WithEvents tbMessage As RichTextBox
    Friend WithEvents SaveFileDialog As SaveFileDialog
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpMessageInfo As TableLayoutPanel
    Friend WithEvents tlpHeader As TableLayoutPanel
    Friend WithEvents lblWarning As Label
    Friend WithEvents ttValidation As ToolTip
    Friend WithEvents cbCopyFile As CheckBox
    Friend WithEvents btnOpenMessageSetting As Button
End Class
End Namespace
