Namespace AssemblyDSTableAdapters

    ''' <summary>
    ''' Reads and writes the meetings of procedures (Assembly rows; type is BO.AssemblyType), read with
    ''' the procedure's manager (his town as ManagerCityAbbr, "Фамилия И.О." as ManagerShortName) and
    ''' its debtor's town (city) and address (d_address), which the meeting list shows.
    ''' </summary>
    Public Class AssemblyTableAdapter
        Inherits TableAdapterBase

        Private Const SelectText As String =
            "SELECT AS1.*, M.a_city AS ManagerCityAbbr, TRIM(COALESCE(M.lastname, '') || ' ' || COALESCE(LEFT(NULLIF(TRIM(M.firstname), ''), 1) || '.', '') || " &
            "COALESCE(LEFT(NULLIF(TRIM(M.middlename), ''), 1) || '.', '')) AS ManagerShortName, D.city AS city, D.a_address AS d_address " &
            "FROM ((Assembly AS AS1 LEFT JOIN ManagerProcedure AS MP ON MP.manproc_id = AS1.manproc_id) " &
            "LEFT JOIN Manager AS M ON M.manager_id = MP.manager_id) LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id"

        Public Sub New()
            MyBase.New("Assembly", SelectText, "assembly_id")
        End Sub

        Public Function Fill(ByVal table As AssemblyDS.AssemblyDataTable) As Integer
            Return FillWhere(table, "ORDER BY AS1.manproc_id, AS1.assembly_date")
        End Function

        Public Function FillById(ByVal table As AssemblyDS.AssemblyDataTable, ByVal assemblyId As Guid) As Integer
            Return FillWhere(table, "AS1.assembly_id = @p0", assemblyId)
        End Function

        Public Function FillByManProcId(ByVal table As AssemblyDS.AssemblyDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "AS1.manproc_id = @p0 ORDER BY AS1.assembly_date", manProcId)
        End Function

        ''' <summary>The meetings of a kind of a procedure (all procedures for Guid.Empty) that meet a condition on AS1 (values from @p2 on), by date.</summary>
        Public Function FillByType(ByVal table As AssemblyDS.AssemblyDataTable, ByVal manProcId As Guid, ByVal type As Integer, Optional ByVal condition As String = Nothing, Optional ByVal descending As Boolean = False, Optional ByVal values As Object() = Nothing) As Integer
            Return FillWhere(table, "(@p0 = '00000000-0000-0000-0000-000000000000' OR AS1.manproc_id = @p0) AND AS1.type = @p1" & If(String.IsNullOrEmpty(condition), "", " AND " & condition) &
                             " ORDER BY AS1.assembly_date" & If(descending, " DESC", ""), {CObj(manProcId), CObj(type)}.Concat(If(values, {})).ToArray())
        End Function

        ''' <summary>The meetings of a procedure that meet a condition on AS1 (values from @p1 on), latest first.</summary>
        Public Function FillByManProcIdWhere(ByVal table As AssemblyDS.AssemblyDataTable, ByVal manProcId As Guid, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, "AS1.manproc_id = @p0 AND " & condition & " ORDER BY AS1.assembly_date DESC", {CObj(manProcId)}.Concat(values).ToArray())
        End Function

        Public Function UpdateColumn(ByVal assemblyId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE Assembly SET " & column & " = @p0 WHERE assembly_id = @p1", value, assemblyId)
        End Function

        Public Function GetColumn(ByVal assemblyId As Guid, ByVal column As String) As Object
            Return Scalar("SELECT " & column & " FROM Assembly WHERE assembly_id = @p0", assemblyId)
        End Function

    End Class

End Namespace
