' Holds the type id of the current procedure and a list of procedures that can be chosen, each
' with a name and a type id; the list starts empty rather than null.
Namespace CreditorClaims
Public Class ProcedureSelection
        Public Property CurrentProcedure As New CurrentProcedureInfo
        Public Property AvailableProcedures As IEnumerable(Of AvailableProcedureInfo) = New List(Of AvailableProcedureInfo)
        Public Class AvailableProcedureInfo
            Public Property ProcedureName As String
            Public Property TypeId As Guid
        End Class
        Public Class CurrentProcedureInfo
            Public Property TypeId As Guid
        End Class
    End Class
End Namespace
