' Declares an empty UI class in this namespace.
Namespace OBVEVO.UI
Public Class UCProcedureItemDescription

End Class
End Namespace
