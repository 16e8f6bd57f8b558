Namespace CreditorClaims
Partial Class RequestGridBase
    Inherits ExtGridControl

End Class
End Namespace
