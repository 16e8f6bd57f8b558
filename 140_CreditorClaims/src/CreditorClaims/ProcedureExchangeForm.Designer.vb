Namespace CreditorClaims
Partial Public Class ProcedureExchangeForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase

    Public Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' RegisterExchangeProcedureForm
        ' 
        ClientSize = New Size(784, 207)
        If Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Height = Screen.FromControl(Me).WorkingArea.Height
            Width += 20
        End If
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Location = New Point(0, 0)
        MaximizeBox = False
        MinimizeBox = False
        Name = "RegisterExchangeProcedureForm"
        ResumeLayout(False)
    End Sub

End Class
End Namespace
