Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportMessageForm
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
        Me.lbTextMessage = New System.Windows.Forms.Label()
        Me.pnlImportMessage = New System.Windows.Forms.Panel()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlImportMessage.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbTextMessage
        '
        Me.lbTextMessage.AutoSize = True
        Me.lbTextMessage.Location = New System.Drawing.Point(12, 9)
        Me.lbTextMessage.Name = "lbTextMessage"
        Me.lbTextMessage.Size = New System.Drawing.Size(520, 13)
        Me.lbTextMessage.TabIndex = 0
        Me.lbTextMessage.Text = """Для импорта данных работника должника табличные данные должны быть разбиты на кол" & _
    "онки:"" +"
        '
        'pnlImportMessage
        '
        Me.pnlImportMessage.BackColor = System.Drawing.SystemColors.Control
        Me.pnlImportMessage.Controls.Add(Me.lbTextMessage)
        Me.pnlImportMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlImportMessage.Location = New System.Drawing.Point(0, 0)
        Me.pnlImportMessage.Name = "pnlImportMessage"
        Me.pnlImportMessage.Size = New System.Drawing.Size(544, 286)
        Me.pnlImportMessage.TabIndex = 2
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 251)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(544, 35)
        Me.pnlButtons.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(459, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(77, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Отменить"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(291, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(162, 23)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Импортировать работников"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'FormImportMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 286)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlImportMessage)
        Me.MaximumSize = New System.Drawing.Size(560, 325)
        Me.MinimumSize = New System.Drawing.Size(560, 230)
        Me.Name = "FormImportMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импортирование работников из буфера обмена"
        Me.pnlImportMessage.ResumeLayout(False)
        Me.pnlImportMessage.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbTextMessage As Label
    Friend WithEvents pnlImportMessage As Panel
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
End Class
End Namespace
