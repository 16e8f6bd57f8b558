' Holds the procedure-template command names as string constants, so every caller uses the same
' spelling.
Namespace CreditorClaims
Public NotInheritable Class ProcedureTemplateCommands
    Public Const EditTplProcedure As String = "EditTplProcedure"
    Public Const DeleteTplProcedure As String = "DeleteTplProcedure"
    Public Const RefreshProcedureTplList As String = "RefreshProcedureTplList"
End Class
End Namespace
