Namespace App.Payments
Partial Class RequestHistoryPage
    Inherits CreditorClaims.ExtBrowserControl

End Class
End Namespace
