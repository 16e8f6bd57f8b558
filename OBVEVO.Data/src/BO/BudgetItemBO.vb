Imports OBVEVO.Data.BudgetItemDSTableAdapters
Imports OBVEVO.Data.BudgetItemTypeDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The lines of the budgets (BudgetItem): the lines of the system kinds every budget gets,
    ''' the user's lines and the three total lines (incomes, expenses, their difference) the
    ''' budget form shows and sums.
    ''' </summary>
    Public NotInheritable Class BudgetItemBO

        Private Sub New()
        End Sub

        ''' <summary>Set while the budget form fills itself for the first time.</summary>
        Public Shared Property DummyData As Boolean

        ''' <summary>Whether the budget form hides the lines without amounts.</summary>
        Public Shared Property IsHideZeroRows As Boolean

        Public Shared Function GetById(ByVal budgetItemId As Guid) As BudgetItemDS
            Dim result As New BudgetItemDS()
            Call New BudgetItemTableAdapter().FillById(result.BudgetItem, budgetItemId)
            Return result
        End Function

        ''' <summary>The lines of a budget, with the total lines when asked.</summary>
        Public Shared Function GetByBudgetId(ByVal budgetId As Guid, ByVal withTotals As Boolean) As BudgetItemDS
            Dim result As New BudgetItemDS()
            Call New BudgetItemTableAdapter().FillByBudgetId(result.BudgetItem, budgetId)
            result.BudgetItem.AcceptChanges()
            If withTotals Then PrepareBudgetItemDS(result)
            Return result
        End Function

        ''' <summary>Adds a line of a kind to a budget.</summary>
        Public Shared Sub CreateByID(ByVal budgetId As Guid, ByVal itemTypeId As Guid, ByVal description As String)
            Call New BudgetItemTableAdapter().Insert(budgetId, itemTypeId, description)
        End Sub

        ''' <summary>Writes the changed lines; the total lines are not lines of the budget.</summary>
        Public Shared Sub Update(ByVal ds As BudgetItemDS)
            Dim totals As List(Of BudgetItemDS.BudgetItemRow) = ds.BudgetItem.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not r.Is_is_totalNull() AndAlso r._is_total).ToList()
            totals.ForEach(Sub(r) r.AcceptChanges())
            Call New BudgetItemTableAdapter().Update(ds.BudgetItem)
        End Sub

        Public Shared Sub Delete(ByVal budgetItemId As Guid)
            Call New BudgetItemTableAdapter().DeleteById(budgetItemId)
        End Sub

        ''' <summary>Gives the budget a line of each system kind of its procedure's type that it lacks.</summary>
        Public Shared Sub PrepareSystemType(ByVal ds As BudgetDS)
            For Each budget As BudgetDS.BudgetRow In ds.Budget
                Dim manProcId As Guid = If(budget.Table.Columns.Contains("manproc_id") AndAlso Not budget.IsNull("manproc_id"), DirectCast(budget("manproc_id"), Guid), Guid.Empty)
                Dim procedures As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
                If procedures.ManagerProcedure.Count = 0 Then Continue For
                Dim types As New BudgetItemTypeDS()
                Call New BudgetItemTypeTableAdapter().FillSystem(types.BudgetItemType, ManagerProcedureBO.DefineParentId(procedures.ManagerProcedure(0).procedure_id))
                Dim present As New HashSet(Of Guid)(GetByBudgetId(budget.budget_id, False).BudgetItem.Select(Function(i) i.itemtype_id))
                For Each type As DataRow In types.BudgetItemType.Rows
                    If Not present.Contains(DirectCast(type("itemtype_id"), Guid)) Then CreateByID(budget.budget_id, DirectCast(type("itemtype_id"), Guid), String.Empty)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Gives the lines their total lines (incomes, expenses and the difference, "Итого"), once,
        ''' with the sums of the lines; the total lines stay unchanged rows that are never written.
        ''' </summary>
        Public Shared Sub PrepareBudgetItemDS(ByVal ds As BudgetItemDS)
            Dim sums As Hashtable = CalcSumm(ds)
            For Each kind As DBCommon.BudgetItemExpense In {DBCommon.BudgetItemExpense.Income, DBCommon.BudgetItemExpense.Outcome, DBCommon.BudgetItemExpense.Deficit}
                Dim total As BudgetItemDS.BudgetItemRow = ds.BudgetItem.FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not r.Is_is_totalNull() AndAlso r._is_total AndAlso Not r.Is_expenseNull() AndAlso r._expense = kind)
                If total Is Nothing Then
                    total = ds.BudgetItem.NewBudgetItemRow()
                    total._is_total = True
                    total._expense = kind
                    total._custom = CStr(False)
                    total.description = "Итого"
                    ds.BudgetItem.AddBudgetItemRow(total)
                End If
                Dim suffix As String = If(kind = DBCommon.BudgetItemExpense.Income, "_income", "_outcome")
                For Each column As String In {"total_expense", "real_expense", "projected_expense"}
                    total(column) = If(kind = DBCommon.BudgetItemExpense.Deficit, CDec(sums(column & "_income")) - CDec(sums(column & "_outcome")), CDec(sums(column & suffix)))
                Next
                total.AcceptChanges()
            Next
        End Sub

        ''' <summary>
        ''' The sums of the planned (total_expense), real and projected amounts of the income lines
        ''' and of the expense lines: keys total_expense_income, real_expense_outcome …
        ''' </summary>
        Public Shared Function CalcSumm(ByVal ds As BudgetItemDS) As Hashtable
            Dim result As New Hashtable()
            Dim lines = ds.BudgetItem.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso (r.Is_is_totalNull() OrElse Not r._is_total) AndAlso Not r.Is_expenseNull())
            For Each kind As KeyValuePair(Of String, DBCommon.BudgetItemExpense) In {New KeyValuePair(Of String, DBCommon.BudgetItemExpense)("_income", DBCommon.BudgetItemExpense.Income),
                                                                                  New KeyValuePair(Of String, DBCommon.BudgetItemExpense)("_outcome", DBCommon.BudgetItemExpense.Outcome)}
                Dim ofKind As List(Of BudgetItemDS.BudgetItemRow) = lines.Where(Function(r) r._expense = kind.Value).ToList()
                For Each column As String In {"total_expense", "real_expense", "projected_expense"}
                    result(column & kind.Key) = ofKind.Where(Function(r) Not r.IsNull(column)).Sum(Function(r) CDec(r(column)))
                Next
            Next
            Return result
        End Function

    End Class

End Namespace
