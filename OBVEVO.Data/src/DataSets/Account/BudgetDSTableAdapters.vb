Namespace BudgetDSTableAdapters

    ''' <summary>Reads and writes the budgets of procedures (Budget rows; manproc_id is the procedure).</summary>
    Public Class BudgetTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Budget", "SELECT B.* FROM Budget AS B", "budget_id")
        End Sub

        Public Function FillById(ByVal table As BudgetDS.BudgetDataTable, ByVal budgetId As Guid) As Integer
            Return FillWhere(table, "B.budget_id = @p0", budgetId)
        End Function

        Public Function FillByManProcId(ByVal table As BudgetDS.BudgetDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "B.manproc_id = @p0 ORDER BY B.date_composition", manProcId)
        End Function

        Public Function Insert(ByVal budgetId As Guid, ByVal manProcId As Guid, ByVal day As Date) As Integer
            Return Execute("INSERT INTO Budget (budget_id, manproc_id, date_composition, date_modification, date_planned) VALUES (@p0, @p1, @p2, @p3, @p2)", budgetId, manProcId, day.Date, Date.Now)
        End Function

    End Class

End Namespace
