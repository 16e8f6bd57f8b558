Namespace CreditorClaims
Partial Public Class AssemblyController
    Inherits GridViewBase

End Class
End Namespace
