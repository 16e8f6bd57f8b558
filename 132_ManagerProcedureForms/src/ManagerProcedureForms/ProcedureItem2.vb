' Pairs a procedure's display name with its ID, and ToString returns the name, so menus and lists
' show it.
Namespace ManagerProcedureForms

    Public Class ProcedureItem2
        Public Name As String
        Public ProcedureId As Guid = Guid.Empty

        Public Sub New(procedureName As String, id As Guid)
            Me.Name = procedureName
            ProcedureId = id
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
    End Class

End Namespace
