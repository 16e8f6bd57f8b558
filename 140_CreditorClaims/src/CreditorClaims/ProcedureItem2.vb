' Pairs a procedure's display name with its id; ToString returns the name so menus show it.
Namespace CreditorClaims
Public Class ProcedureItem2
    Public Name As String
    Public ProcedureId As Guid = Guid.Empty

    Public Sub New(ByVal caption As String, ByVal id As Guid)
        Name = caption
        ProcedureId = id
    End Sub
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
