Imports OBVEVO.WebForms

Namespace ManagerProcedureForms
    Partial Class MassRepaymentForm
        Inherits WebBrowserFormBase

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'MassRepaymentForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ClientSize = New System.Drawing.Size(1024, 621)
            Me.MinimumSize = Me.Size
            Me.Name = "FormMassRepayment"
            Me.Text = "Массовое погашение требований"
            Me.MinimizeBox = False
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
