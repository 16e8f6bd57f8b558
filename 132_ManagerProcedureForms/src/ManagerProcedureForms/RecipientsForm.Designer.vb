Namespace ManagerProcedureForms
    Partial Class RecipientsForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(disposing As Boolean)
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
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.Browser = New System.Windows.Forms.WebBrowser
            Me.SuspendLayout()
            '
            'Browser
            '
            Me.Browser.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Browser.IsWebBrowserContextMenuEnabled = False
            Me.Browser.Location = New System.Drawing.Point(0, 0)
            Me.Browser.MinimumSize = New System.Drawing.Size(20, 20)
            Me.Browser.Name = "wb"
            Me.Browser.Size = New System.Drawing.Size(1071, 668)
            Me.Browser.TabIndex = 0
            '
            'FormRecipients
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
            Me.ClientSize = New System.Drawing.Size(1071, 668)
            Me.Controls.Add(Me.Browser)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormRecipients"
            Me.ShowIcon = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Выбор получателей документа"
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents Browser As System.Windows.Forms.WebBrowser

    End Class
End Namespace
