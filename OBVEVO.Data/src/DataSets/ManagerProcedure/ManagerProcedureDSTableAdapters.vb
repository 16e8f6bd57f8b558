Namespace ManagerProcedureDSTableAdapters

    ''' <summary>
    ''' Reads ManagerProcedure rows with the names the procedure list shows (manager, procedure
    ''' type, debtor), as the database update of 3.120 reads them, and writes the procedure rows.
    ''' </summary>
    Public Class ManagerProcedureTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT MP.*, M.firstname AS m_firstname, M.lastname AS m_lastname, M.middlename AS m_middlename, " &
            "P.name AS p_name, P.readablename AS p_readablename, P.shortname AS p_shortname, P.parent_id AS p_parent_id, " &
            "D.name AS d_name " &
            "FROM ((ManagerProcedure AS MP LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id) " &
            "LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id) " &
            "LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id"

        Public Sub New()
            MyBase.New("ManagerProcedure", SelectText, "manproc_id")
        End Sub

        Public Function Fill(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal showClosed As Boolean) As Integer
            Return FillWhere(table, If(showClosed, "", "MP.closed = @p0 ") & "ORDER BY MP.procedure_start", False)
        End Function

        Public Function FillByManProcId(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "MP.manproc_id = @p0", manProcId)
        End Function

        Public Function FillById(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As Integer
            Return FillWhere(table, "MP.manager_id = @p0 AND MP.procedure_id = @p1 AND MP.deptor_id = @p2", managerId, procedureId, deptorId)
        End Function

        Public Function FillByManagerId(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal managerId As Guid, ByVal showClosed As Boolean) As Integer
            Return FillWhere(table, "MP.manager_id = @p0" & If(showClosed, "", " AND MP.closed = @p1") & " ORDER BY MP.procedure_start", managerId, False)
        End Function

        Public Function FillByDeptorId(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal deptorId As Guid, ByVal showClosed As Boolean) As Integer
            Return FillWhere(table, "MP.deptor_id = @p0" & If(showClosed, "", " AND MP.closed = @p1") & " ORDER BY MP.procedure_start", deptorId, False)
        End Function

        Public Function FillByProcedureId(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal procedureId As Guid) As Integer
            Return FillWhere(table, "MP.procedure_id = @p0 ORDER BY MP.procedure_start", procedureId)
        End Function

        Public Function FillByDeptorProcId(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal deptorId As Guid, ByVal procedureId As Guid) As Integer
            Return FillWhere(table, "MP.deptor_id = @p0 AND MP.procedure_id = @p1", deptorId, procedureId)
        End Function

        ''' <summary>The procedures whose debtor's name holds the given text.</summary>
        Public Function FillByDebtorName(ByVal table As ManagerProcedureDS.ManagerProcedureDataTable, ByVal text As String) As Integer
            Return FillWhere(table, "UPPER(D.name) LIKE @p0 ORDER BY D.name", "%" & text.ToUpperInvariant() & "%")
        End Function

        ''' <summary>How many procedures are closed (closed) or open.</summary>
        Public Function CountByClosed(ByVal closed As Boolean) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM ManagerProcedure WHERE closed = @p0" & If(closed, "", " OR closed IS NULL"), closed))
        End Function

        Public Function CountByManagerId(ByVal managerId As Guid) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM ManagerProcedure WHERE manager_id = @p0", managerId))
        End Function

        ''' <summary>Sets columns of one procedure row: names and values in pairs.</summary>
        Public Function UpdateColumns(ByVal manProcId As Guid, ByVal ParamArray columnsAndValues As Object()) As Integer
            Dim count As Integer = columnsAndValues.Length \ 2
            Dim sets As String = String.Join(", ", Enumerable.Range(0, count).Select(Function(i) CStr(columnsAndValues(2 * i)) & " = @p" & i))
            Dim values As Object() = Enumerable.Range(0, count).Select(Function(i) columnsAndValues(2 * i + 1)).Concat({CObj(manProcId)}).ToArray()
            Return Execute("UPDATE ManagerProcedure SET " & sets & " WHERE manproc_id = @p" & count, values)
        End Function

        ''' <summary>Sets a column of the procedure of a manager, procedure type and debtor.</summary>
        Public Function UpdateColumnById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE ManagerProcedure SET " & column & " = @p0 WHERE manager_id = @p1 AND procedure_id = @p2 AND deptor_id = @p3", value, managerId, procedureId, deptorId)
        End Function

        Public Function GetColumn(ByVal manProcId As Guid, ByVal column As String) As Object
            Return Scalar("SELECT " & column & " FROM ManagerProcedure WHERE manproc_id = @p0", manProcId)
        End Function

        ''' <summary>Deletes the rows of a table the condition (on @p0, the procedure's id) finds.</summary>
        Public Function DeleteDependent(ByVal table As String, ByVal condition As String, ByVal manProcId As Guid) As Integer
            Return Execute("DELETE FROM " & table & " WHERE " & condition, manProcId)
        End Function

        ''' <summary>The parent of a procedure type (ProcedureList.parent_id), Nothing for a system type.</summary>
        Public Function GetProcedureTypeParentId(ByVal procedureId As Guid) As Object
            Return Scalar("SELECT parent_id FROM ProcedureList WHERE procedure_id = @p0", procedureId)
        End Function

    End Class

End Namespace
