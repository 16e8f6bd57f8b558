Namespace BudgetItemTypeDSTableAdapters

    ''' <summary>
    ''' Reads and writes the kinds of budget lines (BudgetItemType rows): the system ones
    ''' (custom false) every budget of a procedure type has, and those the user adds.
    ''' </summary>
    Public Class BudgetItemTypeTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("BudgetItemType", "SELECT BIT.* FROM BudgetItemType AS BIT", "itemtype_id")
        End Sub

        Public Function FillById(ByVal table As BudgetItemTypeDS.BudgetItemTypeDataTable, ByVal itemTypeId As Guid) As Integer
            Return FillWhere(table, "BIT.itemtype_id = @p0", itemTypeId)
        End Function

        ''' <summary>The system kinds of lines of a procedure type (and those of all types).</summary>
        Public Function FillSystem(ByVal table As BudgetItemTypeDS.BudgetItemTypeDataTable, ByVal procedureId As Guid) As Integer
            Return FillWhere(table, "BIT.custom IS NOT TRUE AND (BIT.procedure_id IS NULL OR BIT.procedure_id = @p0)", procedureId)
        End Function

    End Class

End Namespace
