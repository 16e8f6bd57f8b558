Namespace ManagerProcedureForms
    Partial Public Class AssemblyController
        Inherits ControllerBase

    End Class
End Namespace
