Imports System.Runtime.CompilerServices

Namespace OBVEVO.UI

Public Partial Class UCAction
    Inherits UCActionBase

End Class
End Namespace
