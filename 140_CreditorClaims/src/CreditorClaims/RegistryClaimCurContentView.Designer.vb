Namespace CreditorClaims
Partial Class RegistryClaimCurContentView

    Private Sub InitializeComponent()

        Me.Name = "RegistryClaimCurContentView"

    End Sub

End Class
End Namespace
