Namespace DAO

    ''' <summary>
    ''' Access to the repayments of the claims (CreditorClaimHistory rows) for code that reads them with
    ''' its own conditions (100's RegistryReport): the connection, a data adapter of the connection's
    ''' kind whose "Table" maps to the CreditorClaimHistory table of a CreditorRegistryDS, and the
    ''' command that selects all repayments, to which the caller appends its condition.
    ''' </summary>
    Public Class CreditorClaimHistoryDAO

        Public conn As IDbConnection
        Public oleDBDA As IDbDataAdapter

        Public Sub New(ByVal connection As IDbConnection)
            conn = connection
            oleDBDA = connection.GetAdapter()
            oleDBDA.TableMappings.Add("Table", "CreditorClaimHistory")
        End Sub

        Public ReadOnly Property SelectAllCommand As IDbCommand
            Get
                Dim command As IDbCommand = conn.CreateCommand()
                command.CommandText = "SELECT * FROM CreditorClaimHistory"
                Return command
            End Get
        End Property

    End Class

End Namespace
