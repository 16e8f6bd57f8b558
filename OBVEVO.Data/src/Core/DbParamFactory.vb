''' <summary>Named parameters for the conditions callers hand to the BOs' filtered selects (FillFiltered adds them by name and value).</summary>
Public NotInheritable Class DbParamFactory

    Private Sub New()
    End Sub

    Public Shared Function Create(ByVal name As String, ByVal value As Object) As IDbDataParameter
        Return New Npgsql.NpgsqlParameter(name, If(value, DBNull.Value))
    End Function
End Class
