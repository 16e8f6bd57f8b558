Imports OBVEVO.WebForms

Namespace CreditorClaims
    Partial Class CreditorsNotificationForm
        Inherits WebBrowserFormBase

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'CreditorsNotificationForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.ClientSize = New System.Drawing.Size(784, 562)
            Me.Location = New System.Drawing.Point(0, 0)
            Me.Name = "FormPacketCreditorsNotification"
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
