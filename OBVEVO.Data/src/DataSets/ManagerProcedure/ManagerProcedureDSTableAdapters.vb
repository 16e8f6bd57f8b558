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

        ''' <summary>The parent of a procedure type (ProcedureList.parent_id), Nothing for a system type.</summary>
        Public Function GetProcedureTypeParentId(ByVal procedureId As Guid) As Object
            Return Scalar("SELECT parent_id FROM ProcedureList WHERE procedure_id = @p0", procedureId)
        End Function

    End Class

End Namespace
