Namespace BO

    ''' <summary>The rights of a PostgreSQL user on the program's database, as the database update needs them.</summary>
    Public NotInheritable Class PGPermissionsBO

        Private Sub New()
        End Sub

        Public Shared Function IsSuperuser(ByVal connection As IDbConnection, ByVal userName As String, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            Dim result As Object = New BOQuery(transaction, connection).Value("SELECT rolsuper FROM pg_roles WHERE rolname = @p0", userName)
            Return result IsNot Nothing AndAlso CBool(result)
        End Function

        ''' <summary>True for a superuser or for the owner of every table, view and sequence of the public schema.</summary>
        Public Shared Function HasPermissionToUpdateDB(ByVal connection As IDbConnection, ByVal userName As String) As Boolean
            If IsSuperuser(connection, userName) Then Return True
            Dim foreign As Object = New BOQuery(Nothing, connection).Value(
                "SELECT COUNT(*) FROM pg_class AS C INNER JOIN pg_namespace AS N ON N.oid = C.relnamespace " &
                "WHERE N.nspname = 'public' AND C.relkind IN ('r', 'v', 'S') AND pg_get_userbyid(C.relowner) <> @p0", userName)
            Return Convert.ToInt64(foreign) = 0
        End Function

    End Class

End Namespace
