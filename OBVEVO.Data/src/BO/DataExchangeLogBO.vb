Imports OBVEVO.Data.DataExchangeLogDSTableAdapters

Namespace BO

    ''' <summary>The journal of the data exchanges (DataExchangeLog): who ran one, when, how it ended and its log file.</summary>
    Public NotInheritable Class DataExchangeLogBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll() As DataExchangeLogDS
            Dim result As New DataExchangeLogDS()
            Dim adapter As New DataExchangeLogTableAdapter()
            adapter.Fill(result.DataExchangeLog)
            Return result
        End Function

        Public Shared Function GetById(ByVal logId As Guid) As DataExchangeLogDS
            Dim result As New DataExchangeLogDS()
            Dim adapter As New DataExchangeLogTableAdapter()
            adapter.FillById(result.DataExchangeLog, logId)
            Return result
        End Function

        ''' <summary>Adds the new entries of the data set (one without an id gets one).</summary>
        Public Shared Sub Insert(ByVal ds As DataExchangeLogDS, Optional ByVal connection As IDbConnection = Nothing)
            For Each row As DataExchangeLogDS.DataExchangeLogRow In ds.DataExchangeLog
                If row.RowState = DataRowState.Added AndAlso (row.Isdata_exchange_log_idNull() OrElse row.data_exchange_log_id = Guid.Empty) Then row.data_exchange_log_id = Guid.NewGuid()
            Next
            Dim adapter As New DataExchangeLogTableAdapter() With {.Connection = connection}
            adapter.Update(ds.DataExchangeLog)
        End Sub

        Public Shared Sub Update(ByVal ds As DataExchangeLogDS)
            Dim adapter As New DataExchangeLogTableAdapter()
            adapter.Update(ds.DataExchangeLog)
        End Sub

    End Class

End Namespace
