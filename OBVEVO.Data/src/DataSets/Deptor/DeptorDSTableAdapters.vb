Namespace DeptorDSTableAdapters

    ''' <summary>Reads and writes Deptor rows.</summary>
    Public Class DeptorTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Deptor", "SELECT D.* FROM Deptor AS D", "deptor_id")
        End Sub

        ''' <summary>All debtors, or (showAll False) only those with a procedure that is not closed.</summary>
        Public Function Fill(ByVal table As DeptorDS.DeptorDataTable, ByVal showAll As Boolean) As Integer
            If showAll Then Return FillWhere(table, "ORDER BY D.name")
            Return FillWhere(table, "D.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.closed = @p0) ORDER BY D.name", False)
        End Function

        Public Function FillById(ByVal table As DeptorDS.DeptorDataTable, ByVal deptorId As Guid) As Integer
            Return FillWhere(table, "D.deptor_id = @p0", deptorId)
        End Function

        ''' <summary>The debtors the condition (with its values as @p0, @p1 …) finds.</summary>
        Friend Function FillBy(ByVal table As DeptorDS.DeptorDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition, values)
        End Function

        Public Function FillByManProcId(ByVal table As DeptorDS.DeptorDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "D.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.manproc_id = @p0)", manProcId)
        End Function

    End Class

End Namespace
