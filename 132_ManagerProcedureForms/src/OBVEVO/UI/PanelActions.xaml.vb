' Code-behind class for the PanelActions view, with no members of its own.
Namespace OBVEVO.UI

Public Class PanelActions

End Class
End Namespace
