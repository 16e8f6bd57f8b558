Namespace CreditorClaims
    Partial Class TermsConsentForm

        Public Sub InitializeComponent()
            Me.SuspendLayout()
            Me.ClientSize = New System.Drawing.Size(575, 220)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Name = "Создание процедуры"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ResumeLayout(False)
        End Sub

    End Class
End Namespace
