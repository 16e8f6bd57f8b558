Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MoveProcedureForm
    Inherits System.Windows.Forms.Form

    'Форма (включая форму-переопределение) переопределяет метод Dispose для очистки списка компонентов.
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
        Me.wbMoveProcedure = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbMoveProcedure
        '
        Me.wbMoveProcedure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbMoveProcedure.Location = New System.Drawing.Point(0, 0)
        Me.wbMoveProcedure.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbMoveProcedure.Name = "wbMoveProcedure"
        Me.wbMoveProcedure.Size = New System.Drawing.Size(704, 591)
        Me.wbMoveProcedure.TabIndex = 0
        '
        'FormMoveProcedure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 591)
        Me.Controls.Add(Me.wbMoveProcedure)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMoveProcedure"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Перевод процедуры"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wbMoveProcedure As System.Windows.Forms.WebBrowser
End Class
End Namespace
