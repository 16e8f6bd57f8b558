Namespace OBVEVO.UI
Partial Public Class UCMessages
End Class
End Namespace
