Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActionLogInfoForm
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
        Me.lblActionNameText = New System.Windows.Forms.Label
        Me.lblActionName = New System.Windows.Forms.Label
        Me.lblRecordDateText = New System.Windows.Forms.Label
        Me.lblRecordDate = New System.Windows.Forms.Label
        Me.lblUserNameText = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.tbDescription = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnOpenFile = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblActionNameText
        '
        Me.lblActionNameText.AutoSize = True
        Me.lblActionNameText.Location = New System.Drawing.Point(12, 13)
        Me.lblActionNameText.Name = "lblActionNameText"
        Me.lblActionNameText.Size = New System.Drawing.Size(87, 13)
        Me.lblActionNameText.TabIndex = 0
        Me.lblActionNameText.Text = "О событии типа"
        '
        'lblActionName
        '
        Me.lblActionName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblActionName.Location = New System.Drawing.Point(12, 35)
        Me.lblActionName.Name = "lblActionName"
        Me.lblActionName.Size = New System.Drawing.Size(374, 30)
        Me.lblActionName.TabIndex = 1
        Me.lblActionName.Text = "lblActionName"
        '
        'lblRecordDateText
        '
        Me.lblRecordDateText.AutoSize = True
        Me.lblRecordDateText.Location = New System.Drawing.Point(12, 73)
        Me.lblRecordDateText.Name = "lblRecordDateText"
        Me.lblRecordDateText.Size = New System.Drawing.Size(116, 13)
        Me.lblRecordDateText.TabIndex = 2
        Me.lblRecordDateText.Text = "Зарегистрированном"
        '
        'lblRecordDate
        '
        Me.lblRecordDate.AutoSize = True
        Me.lblRecordDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblRecordDate.Location = New System.Drawing.Point(130, 73)
        Me.lblRecordDate.Name = "lblRecordDate"
        Me.lblRecordDate.Size = New System.Drawing.Size(88, 13)
        Me.lblRecordDate.TabIndex = 3
        Me.lblRecordDate.Text = "lblRecordDate"
        '
        'lblUserNameText
        '
        Me.lblUserNameText.AutoSize = True
        Me.lblUserNameText.Location = New System.Drawing.Point(12, 92)
        Me.lblUserNameText.Name = "lblUserNameText"
        Me.lblUserNameText.Size = New System.Drawing.Size(198, 13)
        Me.lblUserNameText.TabIndex = 4
        Me.lblUserNameText.Text = "Действие выполнено пользователем"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblUserName.Location = New System.Drawing.Point(210, 92)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(78, 13)
        Me.lblUserName.TabIndex = 5
        Me.lblUserName.Text = "lblUserName"
        '
        'tbDescription
        '
        Me.tbDescription.Location = New System.Drawing.Point(12, 120)
        Me.tbDescription.Multiline = True
        Me.tbDescription.Name = "tbDescription"
        Me.tbDescription.ReadOnly = True
        Me.tbDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbDescription.Size = New System.Drawing.Size(374, 138)
        Me.tbDescription.TabIndex = 6
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(304, 265)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(82, 23)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Закрыть"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Enabled = False
        Me.btnOpenFile.Location = New System.Drawing.Point(12, 265)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(173, 23)
        Me.btnOpenFile.TabIndex = 8
        Me.btnOpenFile.Text = "Открыть папку с файлом"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        Me.btnOpenFile.Visible = False
        '
        'FormInfoActionLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(398, 291)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.tbDescription)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblUserNameText)
        Me.Controls.Add(Me.lblRecordDate)
        Me.Controls.Add(Me.lblRecordDateText)
        Me.Controls.Add(Me.lblActionName)
        Me.Controls.Add(Me.lblActionNameText)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInfoActionLog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Запись журнала действий пользователей"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblActionNameText As System.Windows.Forms.Label
    Friend WithEvents lblActionName As System.Windows.Forms.Label
    Friend WithEvents lblRecordDateText As System.Windows.Forms.Label
    Friend WithEvents lblRecordDate As System.Windows.Forms.Label
    Friend WithEvents lblUserNameText As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents tbDescription As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
End Class
End Namespace
