Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkModeDialog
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
        Me.btnRegistration = New System.Windows.Forms.Button()
        Me.btnChooseDB = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnRegistration
        '
        Me.btnRegistration.Location = New System.Drawing.Point(12, 57)
        Me.btnRegistration.Name = "btnRegistration"
        Me.btnRegistration.Size = New System.Drawing.Size(400, 23)
        Me.btnRegistration.TabIndex = 5
        Me.btnRegistration.Text = "Продолжить с новой базой данных"
        Me.btnRegistration.UseVisualStyleBackColor = True
        '
        'btnChooseDB
        '
        Me.btnChooseDB.Location = New System.Drawing.Point(12, 86)
        Me.btnChooseDB.Name = "btnChooseDB"
        Me.btnChooseDB.Size = New System.Drawing.Size(400, 23)
        Me.btnChooseDB.TabIndex = 16
        Me.btnChooseDB.Text = "Выбрать базу данных"
        Me.btnChooseDB.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(388, 26)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Помощник не может найти базу данных. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Возможно, файл базы данных был" & _
            " удалён или перемещён в другое место."
        '
        'FormWorkMode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(429, 124)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnChooseDB)
        Me.Controls.Add(Me.btnRegistration)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FormWorkMode"
        Me.ShowIcon = False
        Me.Text = "Выбор режима работы"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRegistration As System.Windows.Forms.Button
    Friend WithEvents btnChooseDB As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
