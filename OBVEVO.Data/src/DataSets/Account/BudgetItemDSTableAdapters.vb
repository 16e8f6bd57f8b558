Namespace BudgetItemDSTableAdapters

    ''' <summary>
    ''' Reads and writes the lines of budgets (BudgetItem rows) with what their kind of line
    ''' (BudgetItemType) tells: _expense (income or expense) and _custom (made by the user).
    ''' </summary>
    Public Class BudgetItemTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("BudgetItem", "SELECT BI.*, BIT.expense_type AS _expense, BIT.custom AS _custom, FALSE AS _is_total, BIT.name AS _name" &
                " FROM BudgetItem AS BI LEFT JOIN BudgetItemType AS BIT ON BIT.itemtype_id = BI.itemtype_id", "budgetitem_id")
        End Sub

        Public Function FillById(ByVal table As BudgetItemDS.BudgetItemDataTable, ByVal budgetItemId As Guid) As Integer
            Return FillWhere(table, "BI.budgetitem_id = @p0", budgetItemId)
        End Function

        Public Function FillByBudgetId(ByVal table As BudgetItemDS.BudgetItemDataTable, ByVal budgetId As Guid) As Integer
            Return FillWhere(table, "BI.budget_id = @p0 ORDER BY BIT.expense_type, BIT.custom, BIT.name", budgetId)
        End Function

        Public Function Insert(ByVal budgetId As Guid, ByVal itemTypeId As Guid, ByVal description As String) As Integer
            Return Execute("INSERT INTO BudgetItem (budgetitem_id, budget_id, itemtype_id, description) VALUES (@p0, @p1, @p2, @p3)", Guid.NewGuid(), budgetId, itemTypeId, description)
        End Function

        Public Function DeleteById(ByVal budgetItemId As Guid) As Integer
            Return Execute("DELETE FROM BudgetItem WHERE budgetitem_id = @p0", budgetItemId)
        End Function

    End Class

End Namespace
