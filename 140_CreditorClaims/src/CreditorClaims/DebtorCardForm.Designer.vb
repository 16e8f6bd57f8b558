Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DebtorCardForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.webBrowserCard = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'webBrowserCard
        '
        Me.webBrowserCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webBrowserCard.IsWebBrowserContextMenuEnabled = False
        Me.webBrowserCard.Location = New System.Drawing.Point(0, 0)
        Me.webBrowserCard.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrowserCard.Name = "webBrowserCard"
        Me.webBrowserCard.ScrollBarsEnabled = False
        Me.webBrowserCard.Size = New System.Drawing.Size(570, 390)
        Me.webBrowserCard.TabIndex = 0
        '
        'FormDebtorCardProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(570, 390)
        Me.Controls.Add(Me.webBrowserCard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDebtorCardProps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Редактирование банковской карты должника"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents webBrowserCard As WebBrowser
End Class
End Namespace
