Namespace DAO

    ''' <summary>The base of the data-access classes: commands on a connection.</summary>
    Partial Public Class BaseDAO

        ''' <summary>A command with the text on the connection (its parameters are added by the caller).</summary>
        Public Shared Function CreateDbCommand(ByVal connection As IDbConnection, ByVal commandText As String) As IDbCommand
            Dim command As IDbCommand = connection.CreateCommand()
            command.CommandText = commandText
            Return command
        End Function

    End Class

End Namespace
