Namespace CreditorClaims
Partial Class RegistryClaimView
    Inherits ClaimListView

    Private Sub InitializeComponent()
        ' 
        ' RegistryClaimContentView
        ' 
        Me.Name = "RegistryClaimContentView"
    End Sub

End Class
End Namespace
