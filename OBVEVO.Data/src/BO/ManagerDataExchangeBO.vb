Imports OBVEVO.Data.DataExchangeDSTableAdapters

Namespace BO

    ''' <summary>The manager's consents to the data exchange: to the data mart offer and to the access service offer.</summary>
    Public NotInheritable Class ManagerDataExchangeBO

        Private Sub New()
        End Sub

        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As DataExchangeDS
            Dim result As New DataExchangeDS()
            Dim adapter As New ManagerDataExchangeTableAdapter() With {.Connection = connection, .Transaction = transaction}
            adapter.FillByManagerId(result.ManagerDataExchange, managerId)
            Return result
        End Function

        ''' <summary>Writes the consents of the row.</summary>
        Public Shared Sub UpdateAcceptStatusByManagerId(ByVal row As DataExchangeDS.ManagerDataExchangeRow, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim adapter As New ManagerDataExchangeTableAdapter() With {.Connection = connection, .Transaction = transaction}
            adapter.Update(row.Table)
        End Sub

        Public Shared Sub UpdateIsAcceptDatamart(ByVal managerId As Guid, ByVal accept As Boolean)
            Dim adapter As New ManagerDataExchangeTableAdapter()
            adapter.UpdateColumn(managerId, "is_accept_data_mart", accept)
        End Sub

    End Class

End Namespace
