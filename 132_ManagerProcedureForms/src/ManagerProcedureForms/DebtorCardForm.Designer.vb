Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebtorCardForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        webBrowserCard = New System.Windows.Forms.WebBrowser()
        SuspendLayout()
        '
        'webBrowserCard
        '
        webBrowserCard.Dock = System.Windows.Forms.DockStyle.Fill
        webBrowserCard.IsWebBrowserContextMenuEnabled = False
        webBrowserCard.Location = New System.Drawing.Point(0, 0)
        webBrowserCard.MinimumSize = New System.Drawing.Size(20, 20)
        webBrowserCard.Name = "webBrowserCard"
        webBrowserCard.ScrollBarsEnabled = False
        webBrowserCard.Size = New System.Drawing.Size(570, 390)
        webBrowserCard.TabIndex = 0
        '
        'FormDebtorCardProps
        '
        AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ClientSize = New System.Drawing.Size(570, 390)
        Controls.Add(webBrowserCard)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormDebtorCardProps"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "Редактирование банковской карты должника"
        ResumeLayout(False)

    End Sub

    Friend WithEvents webBrowserCard As System.Windows.Forms.WebBrowser
End Class
End Namespace
