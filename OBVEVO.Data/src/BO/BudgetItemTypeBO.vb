Imports OBVEVO.Data.BudgetItemTypeDSTableAdapters

Namespace BO

    ''' <summary>The kinds of budget lines (BudgetItemType).</summary>
    Public NotInheritable Class BudgetItemTypeBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal itemTypeId As Guid) As BudgetItemTypeDS
            Dim result As New BudgetItemTypeDS()
            Call New BudgetItemTypeTableAdapter().FillById(result.BudgetItemType, itemTypeId)
            Return result
        End Function

        ''' <summary>A new kind of line of the data set (not yet added): new id, made by the user.</summary>
        Public Shared Function NewBudgetItemTypeRow(ByVal ds As BudgetItemTypeDS) As BudgetItemTypeDS.BudgetItemTypeRow
            If Not ds.BudgetItemType.Columns.Contains("itemtype_id") Then ds.BudgetItemType.Columns.Add("itemtype_id", GetType(Guid))
            Dim row As BudgetItemTypeDS.BudgetItemTypeRow = ds.BudgetItemType.NewBudgetItemTypeRow()
            row("itemtype_id") = Guid.NewGuid()
            row.custom = True
            Return row
        End Function

        ''' <summary>Saves the new kinds of the data set and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As BudgetItemTypeDS) As Guid
            If Not ds.BudgetItemType.Columns.Contains("itemtype_id") Then ds.BudgetItemType.Columns.Add("itemtype_id", GetType(Guid))
            Return SaveNew(New BudgetItemTypeTableAdapter(), ds.BudgetItemType, "itemtype_id")
        End Function

        Public Shared Sub Update(ByVal ds As BudgetItemTypeDS)
            Call New BudgetItemTypeTableAdapter().Update(ds.BudgetItemType)
        End Sub

    End Class

End Namespace
