Namespace DataExchangeDSTableAdapters

    ''' <summary>
    ''' Reads the data exchange settings of procedures (DataExchange rows) with the case number,
    ''' debtor and procedure type the lists show, and writes them.
    ''' </summary>
    Public Class DataExchangeTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("DataExchange",
                "SELECT DE.*, MP.verdict_id AS _case_number, D.name AS _debtor_name, P.shortname AS _procedure_type " &
                "FROM ((DataExchange AS DE INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = DE.manproc_id) " &
                "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) " &
                "LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id", "manproc_id")
        End Sub

        Public Function FillByManProcId(ByVal table As DataExchangeDS.DataExchangeDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "DE.manproc_id = @p0", manProcId)
        End Function

        Public Function FillByManagerId(ByVal table As DataExchangeDS.DataExchangeDataTable, ByVal managerId As Guid) As Integer
            Return FillWhere(table, "MP.manager_id = @p0 ORDER BY D.name, MP.manproc_id", managerId)
        End Function

        ''' <summary>One page (pageSize rows from page pageNumber, the first is 0) of FillByManagerId; PostgreSQL only.</summary>
        Public Function FillPageByManagerId(ByVal table As DataExchangeDS.DataExchangeDataTable, ByVal managerId As Guid, ByVal pageNumber As Integer, ByVal pageSize As Integer) As Integer
            Return FillWhere(table, "MP.manager_id = @p0 ORDER BY D.name, MP.manproc_id LIMIT @p1 OFFSET @p2", managerId, pageSize, pageNumber * pageSize)
        End Function

        ''' <summary>The ids of the manager's procedures whose flag column is set.</summary>
        Public Function GetManProcIdsByFlag(ByVal managerId As Guid, ByVal flagColumn As String) As List(Of Guid)
            Dim table As New DataExchangeDS.DataExchangeDataTable()
            FillWhere(table, "MP.manager_id = @p0 AND DE." & flagColumn & " = @p1", managerId, True)
            Return table.Select(Function(row) row.manproc_id).ToList()
        End Function

        Public Function UpdateColumn(ByVal manProcId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE DataExchange SET " & column & " = @p0 WHERE manproc_id = @p1", value, manProcId)
        End Function

    End Class

    ''' <summary>The managers' consents to the data exchange (the is_accept_* columns of Manager).</summary>
    Public Class ManagerDataExchangeTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Manager", "SELECT M.manager_id, M.is_accept_access, M.is_accept_data_mart FROM Manager AS M", "manager_id")
        End Sub

        Public Function FillByManagerId(ByVal table As DataExchangeDS.ManagerDataExchangeDataTable, ByVal managerId As Guid) As Integer
            Return FillWhere(table, "M.manager_id = @p0", managerId)
        End Function

        Public Function UpdateColumn(ByVal managerId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE Manager SET " & column & " = @p0 WHERE manager_id = @p1", value, managerId)
        End Function

    End Class

End Namespace
