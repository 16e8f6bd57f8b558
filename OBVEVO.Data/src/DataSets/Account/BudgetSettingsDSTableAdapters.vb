Namespace BudgetSettingsDSTableAdapters

    ''' <summary>
    ''' Reads and writes which kinds of incomes and expenses (AccountCategory) a kind of budget
    ''' line sums (BudgetSettings rows: itemtype_id, category_id).
    ''' </summary>
    Public Class BudgetSettingsTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("BudgetSettings", "SELECT BS.itemtype_id, BS.category_id, AC.category_name, TRUE AS isBinding, BIT.name" &
                " FROM BudgetSettings AS BS LEFT JOIN AccountCategory AS AC ON AC.category_id = BS.category_id" &
                " LEFT JOIN BudgetItemType AS BIT ON BIT.itemtype_id = BS.itemtype_id", "itemtype_id", "category_id")
        End Sub

        Public Function FillByItemTypeId(ByVal table As BudgetSettingsDS.BudgetSettingsDataTable, ByVal itemTypeId As Guid) As Integer
            Return FillWhere(table, "BS.itemtype_id = @p0 ORDER BY AC.category_name", itemTypeId)
        End Function

        Public Function FillByCategoryId(ByVal table As BudgetSettingsDS.BudgetSettingsDataTable, ByVal categoryId As Guid) As Integer
            Return FillWhere(table, "BS.category_id = @p0 ORDER BY BIT.name", categoryId)
        End Function

        ''' <summary>All kinds of a list (AccountCategory type), each marked whether the kind of line sums it.</summary>
        Public Function FillCategories(ByVal table As BudgetSettingsDS.BudgetSettingsDataTable, ByVal itemTypeId As Guid, ByVal categoryType As String) As Integer
            Return FillText(table, "SELECT @p0 AS itemtype_id, AC.category_id, AC.category_name," &
                " EXISTS (SELECT 1 FROM BudgetSettings AS BS WHERE BS.itemtype_id = @p0 AND BS.category_id = AC.category_id) AS isBinding" &
                " FROM AccountCategory AS AC WHERE AC.category_type = @p1 ORDER BY AC.category_name", itemTypeId, categoryType)
        End Function

        Public Function Insert(ByVal itemTypeId As Guid, ByVal categoryId As Guid) As Integer
            Return Execute("INSERT INTO BudgetSettings (itemtype_id, category_id) VALUES (@p0, @p1)", itemTypeId, categoryId)
        End Function

        ''' <summary>Unbinds a kind from a line kind, or (other line kinds) from all but that one.</summary>
        Public Function Delete(ByVal itemTypeId As Guid, ByVal categoryId As Guid, ByVal fromOthers As Boolean) As Integer
            Return Execute("DELETE FROM BudgetSettings WHERE category_id = @p1 AND (itemtype_id = @p0) <> @p2", itemTypeId, categoryId, fromOthers)
        End Function

    End Class

End Namespace
