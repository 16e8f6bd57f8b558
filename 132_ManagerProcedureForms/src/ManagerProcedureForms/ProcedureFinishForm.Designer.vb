Imports OBVEVO.WebForms

Namespace ManagerProcedureForms
    Partial Class ProcedureFinishForm
        Inherits WebBrowserFormBase

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'ProcedureFinishForm
            '
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Завершение регистрации процедуры"
            Me.ClientSize = New System.Drawing.Size(600, 550)
            Me.Size = New System.Drawing.Size(600, 550)
            Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
            Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)


            Me.ResumeLayout(False)
        End Sub

    End Class
End Namespace
