Namespace ManagerProcedureForms
Partial Class RegisterExchangeProcedureForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase

    Public Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        ' RegisterExchangeProcedureForm
        ' 
        Me.ClientSize = New System.Drawing.Size(784, 207)
        If Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height
            Me.Width += 20
        End If
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegisterExchangeProcedureForm"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
