' Declares ManProcCommon with no members; it serializes as an empty JSON object.
Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcCommon

    End Class
End Namespace
