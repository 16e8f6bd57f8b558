' Fixed command names for the financial analysis actions, kept as constants so that every place
' that issues or matches a command uses the same string.
Namespace CreditorClaims
Public NotInheritable Class FinanalizCommands
    Public Const NewFinanalizCommand As String = "NewFinanaliz"
    Public Const ShowFinanalizPropsCommand As String = "ShowFinanalizProps"
    Public Const FinanalizDataCommand As String = "FinanalizData"
    Public Const DeleteFinanalizCommand As String = "DeleteFinanaliz"
    Public Const CloneFinanalizCommand As String = "CloneFinanaliz"
    Public Const PrintFaCommand As String = "PrintFA"
End Class
End Namespace
