Imports OBVEVO.Data.DataExchangeDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The data exchange settings of the procedures (DataExchange: one row per procedure with
    ''' what is sent to the data mart and to the access service, and when the last exchange ended).
    ''' </summary>
    Public NotInheritable Class DataExchangeBO

        ''' <summary>The rows a page of the exchange list shows.</summary>
        Private Const PageSize As Integer = 10

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As DataExchangeTableAdapter
            Return New DataExchangeTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        ''' <summary>The exchange settings of the manager's procedures.</summary>
        Public Shared Function GetProcedureListByManagerId(ByVal managerId As Guid, Optional ByVal connection As IDbConnection = Nothing) As DataExchangeDS
            Dim result As New DataExchangeDS()
            Adapter(Nothing, connection).FillByManagerId(result.DataExchange, managerId)
            Return result
        End Function

        Public Shared Function GetProceduresWithDataExchangeByManager(ByVal managerId As Guid) As DataExchangeDS
            Return GetProcedureListByManagerId(managerId)
        End Function

        ''' <summary>A page of GetProcedureListByManagerId (the first page is 0), read page by page on PostgreSQL.</summary>
        Public Shared Function GetProcedureListByManagerIdAndPagePG(ByVal managerId As Guid, ByVal pageNumber As Integer, Optional ByVal connection As IDbConnection = Nothing) As DataExchangeDS
            Dim result As New DataExchangeDS()
            Adapter(Nothing, connection).FillPageByManagerId(result.DataExchange, managerId, pageNumber, PageSize)
            Return result
        End Function

        Public Shared Function GetByManprocId(ByVal manProcId As Guid) As DataExchangeDS
            Dim result As New DataExchangeDS()
            Adapter().FillByManProcId(result.DataExchange, manProcId)
            Return result
        End Function

        ''' <summary>The manager's procedures sent to the data mart.</summary>
        Public Shared Function GetDatamartProceduresGuids(ByVal managerId As Guid, Optional ByVal connection As IDbConnection = Nothing) As List(Of Guid)
            Return Adapter(Nothing, connection).GetManProcIdsByFlag(managerId, "is_use_data_mart")
        End Function

        ''' <summary>The manager's procedures open to the access service (Bankro.TECH).</summary>
        Public Shared Function GetManprocIdListByManagerAndGaltenor(ByVal managerId As Guid, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As List(Of Guid)
            Return Adapter(transaction, connection).GetManProcIdsByFlag(managerId, "is_use_access_available")
        End Function

        ''' <summary>Closes a procedure to the access service (Bankro.TECH).</summary>
        Public Shared Sub SetFalseGaltenor(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction, connection).UpdateColumn(manProcId, "is_use_access_available", False)
        End Sub

        ''' <summary>Adds the exchange settings of a new procedure: nothing is sent until the user chooses.</summary>
        Public Shared Sub CreateNew(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim ds As New DataExchangeDS()
            Dim row As DataExchangeDS.DataExchangeRow = ds.DataExchange.NewDataExchangeRow()
            row.manproc_id = manProcId
            For Each column As String In {"is_use_access_available", "is_use_data_mart", "is_use_data_mart_km", "is_use_data_mart_report", "is_use_data_mart_rtt", "send_km_for_bidding"}
                row(column) = False
            Next
            ds.DataExchange.AddDataExchangeRow(row)
            Adapter(transaction).Update(ds.DataExchange)
        End Sub

        ''' <summary>Writes the changed exchange settings.</summary>
        Public Shared Sub UpdateManagerProcedure(ByVal ds As DataExchangeDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.DataExchange)
        End Sub

        Public Shared Sub UpdateDataExchangeFinishTime(ByVal finish As Date, ByVal manProcId As Guid)
            Adapter().UpdateColumn(manProcId, "date_exchange_finish", finish)
        End Sub

        ''' <summary>The hash of the file last sent to the data mart for the procedure.</summary>
        Public Shared Sub UpdateDataMartFileHash(ByVal hash As String, ByVal manProcId As Guid)
            Adapter().UpdateColumn(manProcId, "datamart_file_hash", DBCommon.DBValue(hash))
        End Sub

    End Class

End Namespace
