Namespace DAO

    ''' <summary>
    ''' A single value read by a query the caller builds (the report generator's table parameters:
    ''' "SELECT column FROM table WHERE ...").
    ''' </summary>
    Public Class SystemDAO
        Inherits BaseDAO

        Private ReadOnly _connection As IDbConnection

        Public Sub New(ByVal connection As IDbConnection)
            _connection = connection
        End Sub

        ''' <summary>The first column of the first row, Nothing when the query returns no row.</summary>
        Public Function ExecuteScalar(ByVal commandText As String) As Object
            Using command As IDbCommand = CreateDbCommand(_connection, commandText)
                Return command.ExecuteScalar()
            End Using
        End Function

    End Class

End Namespace
