' Holds the Finanaliz command names and PrintFA as string constants, so callers compare against
' one shared spelling.
Namespace ManagerProcedureForms
    Public NotInheritable Class FinanalizCommands
        Public Const NewFinanalizCommand As String = "NewFinanaliz"
        Public Const ShowFinanalizPropsCommand As String = "ShowFinanalizProps"
        Public Const FinanalizDataCommand As String = "FinanalizData"
        Public Const DeleteFinanalizCommand As String = "DeleteFinanaliz"
        Public Const CloneFinanalizCommand As String = "CloneFinanaliz"
        Public Const PrintFACommand As String = "PrintFA"
    End Class
End Namespace
