Namespace ManagerProcedureForms
Partial Public Class AssemblyController
    Inherits GridViewBase

End Class
End Namespace
