Namespace DAO.Mail

    ''' <summary>
    ''' Access to the outgoing letters (MailOut rows) for code that writes them with its own
    ''' commands: the connection, a transaction the caller may begin on it, and a data adapter of the
    ''' connection's kind whose "Table" maps to the MailOut table of a MailOutDS.
    ''' </summary>
    Public Class MailOutDAO

        Public conn As IDbConnection
        Public trans As IDbTransaction
        Public oleDBDA As IDbDataAdapter

        Public Sub New(ByRef connection As IDbConnection)
            conn = connection
            oleDBDA = connection.GetAdapter()
            oleDBDA.TableMappings.Add("Table", "MailOut")
        End Sub

    End Class

End Namespace
