Namespace DataExchangeLogDSTableAdapters

    ''' <summary>Reads the journal of data exchanges (DataExchangeLog rows) with the login of the user who ran each, and writes it.</summary>
    Public Class DataExchangeLogTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DataExchangeLog", "SELECT L.*, U.login AS _username FROM DataExchangeLog AS L LEFT JOIN UserList AS U ON U.user_id = L.user_id", "data_exchange_log_id")
        End Sub

        Public Function Fill(ByVal table As DataExchangeLogDS.DataExchangeLogDataTable) As Integer
            Return FillWhere(table, "ORDER BY L.start_date DESC")
        End Function

        Public Function FillById(ByVal table As DataExchangeLogDS.DataExchangeLogDataTable, ByVal logId As Guid) As Integer
            Return FillWhere(table, "L.data_exchange_log_id = @p0", logId)
        End Function

    End Class

End Namespace
