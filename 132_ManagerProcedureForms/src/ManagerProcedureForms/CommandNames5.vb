' Command name that PersonalItemController.DoCommand matches by prefix, then returns without
' acting.
Namespace ManagerProcedureForms
Public NotInheritable Class CommandNames5
    Public Const FillFromOldCommand As String = "FillFromOld"
End Class
End Namespace
