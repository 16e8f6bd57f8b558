Imports System.Data

Namespace DAO

    ''' <summary>
    ''' The connection, the transaction the caller runs in and a data adapter of the connection's
    ''' kind, for the data-access classes of 032 that derive from BaseDAO (ItemListCreditorClaimDAO):
    ''' they map the adapter's "Table" to TABLE_NAME and build their commands on the connection.
    ''' </summary>
    Partial Public Class BaseDAO

        Public conn As IDbConnection
        Public trans As IDbTransaction
        Public oleDBDA As IDbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByRef connection As IDbConnection)
            conn = connection
            oleDBDA = connection.GetAdapter()
        End Sub

        ''' <summary>The table of the class: its name without the DAO ending (ItemListCreditorClaimDAO: ItemListCreditorClaim).</summary>
        Protected ReadOnly Property TABLE_NAME As String
            Get
                Dim name As String = Me.GetType().Name
                Return If(name.EndsWith("DAO", StringComparison.OrdinalIgnoreCase), name.Substring(0, name.Length - 3), name)
            End Get
        End Property

        ''' <summary>A command with the text on the class's connection.</summary>
        Public Function CreateDbCommand(ByVal commandText As String) As IDbCommand
            Return CreateDbCommand(conn, commandText)
        End Function

    End Class

End Namespace
