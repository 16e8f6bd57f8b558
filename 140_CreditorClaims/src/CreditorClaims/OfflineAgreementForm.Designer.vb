Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OfflineAgreementForm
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
        Me.CheckBoxAgreement = New System.Windows.Forms.CheckBox()
        Me.AgreementBtn_OK = New System.Windows.Forms.Button()
        Me.AgreementBtn_Cancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxAgreement
        '
        Me.CheckBoxAgreement.AutoSize = True
        Me.CheckBoxAgreement.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxAgreement.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.CheckBoxAgreement.Location = New System.Drawing.Point(46, 205)
        Me.CheckBoxAgreement.Name = "CheckBoxAgreement"
        Me.CheckBoxAgreement.Size = New System.Drawing.Size(522, 52)
        Me.CheckBoxAgreement.TabIndex = 0
        Me.CheckBoxAgreement.Text = "Я принимаю данную информацию и беру на себя ответственность " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "за невозможнос" & _
    "ть синхронизировать базы данных в случае обновления " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "основной базы данных."
        Me.CheckBoxAgreement.UseVisualStyleBackColor = True
        '
        'AgreementBtn_OK
        '
        Me.AgreementBtn_OK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.AgreementBtn_OK.Location = New System.Drawing.Point(231, 287)
        Me.AgreementBtn_OK.Name = "AgreementBtn_OK"
        Me.AgreementBtn_OK.Size = New System.Drawing.Size(259, 23)
        Me.AgreementBtn_OK.TabIndex = 2
        Me.AgreementBtn_OK.Text = "Продолжить переход в автономный режим"
        Me.AgreementBtn_OK.UseVisualStyleBackColor = True
        '
        'AgreementBtn_Cancel
        '
        Me.AgreementBtn_Cancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.AgreementBtn_Cancel.Location = New System.Drawing.Point(507, 287)
        Me.AgreementBtn_Cancel.Name = "AgreementBtn_Cancel"
        Me.AgreementBtn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.AgreementBtn_Cancel.TabIndex = 3
        Me.AgreementBtn_Cancel.Text = "Отмена"
        Me.AgreementBtn_Cancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(43, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "ВНИМАНИЕ!"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(43, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(555, 23)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Условия перехода в автономный режим:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(43, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(525, 40)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "1. Предупредите держателя основной базы данных LORDATEC о вашем переходе в автономный " & _
    "режим." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(45, 131)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(473, 48)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "2. Учтите, что при обновлении основной базы данных во время вашего нахождения в а" & _
    "втономном режиме, синхронизировать базы будет невозможно." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'FormAgreement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(619, 321)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.AgreementBtn_Cancel)
        Me.Controls.Add(Me.AgreementBtn_OK)
        Me.Controls.Add(Me.CheckBoxAgreement)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAgreement"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBoxAgreement As System.Windows.Forms.CheckBox
    Friend WithEvents AgreementBtn_OK As System.Windows.Forms.Button
    Friend WithEvents AgreementBtn_Cancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
End Namespace
