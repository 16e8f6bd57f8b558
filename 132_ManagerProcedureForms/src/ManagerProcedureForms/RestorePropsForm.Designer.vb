Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestorePropsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlControls = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cbSaveToFS = New System.Windows.Forms.CheckBox()
        Me.cbDeleteFiles = New System.Windows.Forms.CheckBox()
        Me.cbCreateBackup = New System.Windows.Forms.CheckBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.pnlControls.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnCancel)
        Me.pnlControls.Controls.Add(Me.btnOk)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(0, 165)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(510, 41)
        Me.pnlControls.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.Location = New System.Drawing.Point(421, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnOk.Location = New System.Drawing.Point(340, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 25)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "Сохранить"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.lblWarning)
        Me.pnlMain.Controls.Add(Me.cbSaveToFS)
        Me.pnlMain.Controls.Add(Me.cbDeleteFiles)
        Me.pnlMain.Controls.Add(Me.cbCreateBackup)
        Me.pnlMain.Controls.Add(Me.lblInfo)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(510, 165)
        Me.pnlMain.TabIndex = 1
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(60, 140)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(414, 13)
        Me.lblWarning.TabIndex = 4
        Me.lblWarning.Text = "Выбранные настройки могут привести к потере данных в файловом хранилище"
        '
        'cbSaveToFS
        '
        Me.cbSaveToFS.AutoSize = True
        Me.cbSaveToFS.Checked = True
        Me.cbSaveToFS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSaveToFS.Location = New System.Drawing.Point(40, 110)
        Me.cbSaveToFS.Name = "cbSaveToFS"
        Me.cbSaveToFS.Size = New System.Drawing.Size(342, 17)
        Me.cbSaveToFS.TabIndex = 3
        Me.cbSaveToFS.Text = "Сохранить в файловое хранилище файлы из резервной копии"
        Me.cbSaveToFS.UseVisualStyleBackColor = True
        '
        'cbDeleteFiles
        '
        Me.cbDeleteFiles.AutoSize = True
        Me.cbDeleteFiles.Checked = True
        Me.cbDeleteFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDeleteFiles.Location = New System.Drawing.Point(40, 80)
        Me.cbDeleteFiles.Name = "cbDeleteFiles"
        Me.cbDeleteFiles.Size = New System.Drawing.Size(440, 17)
        Me.cbDeleteFiles.TabIndex = 2
        Me.cbDeleteFiles.Text = "Удалить файлы, которые на данный момент содержатся в файловом хранилище"
        Me.cbDeleteFiles.UseVisualStyleBackColor = True
        '
        'cbCreateBackup
        '
        Me.cbCreateBackup.AutoSize = True
        Me.cbCreateBackup.Checked = True
        Me.cbCreateBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCreateBackup.Location = New System.Drawing.Point(40, 50)
        Me.cbCreateBackup.Name = "cbCreateBackup"
        Me.cbCreateBackup.Size = New System.Drawing.Size(340, 17)
        Me.cbCreateBackup.TabIndex = 1
        Me.cbCreateBackup.Text = "Создать резервную копию текущих данных перед их заменой"
        Me.cbCreateBackup.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(30, 23)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(385, 13)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Выполняемые действия при восстановлении данных из резервной копии:"
        '
        'FormRestoreProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(510, 206)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlControls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRestoreProps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройки восстановления из резервной копии"
        Me.pnlControls.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents cbSaveToFS As System.Windows.Forms.CheckBox
    Friend WithEvents cbDeleteFiles As System.Windows.Forms.CheckBox
    Friend WithEvents cbCreateBackup As System.Windows.Forms.CheckBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label

End Class
End Namespace
