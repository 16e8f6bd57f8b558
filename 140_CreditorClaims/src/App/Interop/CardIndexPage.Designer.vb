Namespace App.Interop
Partial Class CardIndexPage
    Inherits CreditorClaims.ExtBrowserControl

End Class
End Namespace
