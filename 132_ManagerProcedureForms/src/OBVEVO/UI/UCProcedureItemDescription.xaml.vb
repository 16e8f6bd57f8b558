Namespace OBVEVO.UI
Partial Public Class UCProcedureItemDescription
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
