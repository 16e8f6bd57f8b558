Imports System.Data

Namespace DAO

    ''' <summary>
    ''' Access to the estate items (ItemList rows) for code that reads them with its own query
    ''' (032's ExcludedItemFromKMController): the connection, the transaction the caller runs in, and a
    ''' data adapter of the connection's kind whose "Table" maps to the ItemList table of an ItemListDS.
    ''' </summary>
    Public Class ItemListDAO

        Public conn As IDbConnection
        Public trans As IDbTransaction
        Public oleDBDA As IDbDataAdapter

        Public Sub New(ByRef connection As IDbConnection)
            conn = connection
            oleDBDA = connection.GetAdapter()
            oleDBDA.TableMappings.Add("Table", "ItemList")
        End Sub

    End Class

End Namespace
