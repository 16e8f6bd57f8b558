Namespace ManagerProcedureForms
    Partial Public Class CreditorBrowserControl
        Inherits System.Windows.Forms.UserControl

        Private components As System.ComponentModel.IContainer = Nothing

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public _browser As System.Windows.Forms.WebBrowser

        Private Sub InitializeComponent()
            Me._browser = New System.Windows.Forms.WebBrowser
            Me.SuspendLayout()
            '
            'webBrowser
            '
            Me._browser.Dock = System.Windows.Forms.DockStyle.Fill
            Me._browser.Location = New System.Drawing.Point(0, 0)
            Me._browser.MinimumSize = New System.Drawing.Size(20, 20)
            Me._browser.Name = "webBrowser"
            Me._browser.Size = New System.Drawing.Size(471, 545)
            Me._browser.TabIndex = 0
            '
            'UCCreditor
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me._browser)
            Me.Name = "UCCreditor"
            Me.Size = New System.Drawing.Size(471, 545)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
