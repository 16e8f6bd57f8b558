Namespace ProcedureDSTableAdapters

    ''' <summary>
    ''' Reads the procedure types (ProcedureList rows) with the name of the system type a
    ''' user-defined one is made from (parent_name), and writes them.
    ''' </summary>
    Public Class ProcedureTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ProcedureList", "SELECT P.*, PP.name AS parent_name FROM ProcedureList AS P LEFT JOIN ProcedureList AS PP ON PP.procedure_id = P.parent_id", "procedure_id")
        End Sub

        Public Function Fill(ByVal table As ProcedureDS.ProcedureDataTable) As Integer
            Return FillWhere(table, "ORDER BY P.procedure_id")
        End Function

        Public Function FillById(ByVal table As ProcedureDS.ProcedureDataTable, ByVal procedureId As Guid) As Integer
            Return FillWhere(table, "P.procedure_id = @p0", procedureId)
        End Function

        ''' <summary>All types except those given (the procedures of the earlier law).</summary>
        Public Function FillExcept(ByVal table As ProcedureDS.ProcedureDataTable, ByVal excluded As Guid()) As Integer
            Return FillWhere(table, "P.procedure_id NOT IN (" & String.Join(", ", excluded.Select(Function(id, i) "@p" & i)) & ") ORDER BY P.procedure_id", excluded.Cast(Of Object)().ToArray())
        End Function

    End Class

End Namespace
