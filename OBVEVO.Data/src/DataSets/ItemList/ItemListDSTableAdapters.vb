Namespace ItemListDSTableAdapters

    ''' <summary>
    ''' Reads and writes the items of the procedures' estate and of a citizen's property
    ''' (ItemList rows; is_personal marks the latter), read with their group's name and kind.
    ''' </summary>
    Public Class ItemListTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT ItemList.*, ItemGroup.name AS group_name, ItemGroup.iscustom AS group_iscustom" &
            " FROM ItemList LEFT JOIN ItemGroup ON ItemGroup.group_id = ItemList.group_id"

        Public Sub New()
            MyBase.New("ItemList", SelectText, "item_id")
        End Sub

        ''' <summary>The items that meet a condition on ItemList (values @p0 …), by group and number.</summary>
        Public Function FillWhere2(ByVal table As ItemListDS.ItemListDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY ItemGroup.name, ItemList.item_number", values)
        End Function

        ''' <summary>
        ''' The group's name and kind go into g_name and g_iscustom; the columns the typed table lacks
        ''' leave it again, so an item's values copy into a new item row (the item form's clone).
        ''' </summary>
        Protected Overrides Sub OnFilled(ByVal table As DataTable)
            SetGroupNames(table)
        End Sub

        Friend Shared Sub SetGroupNames(ByVal table As DataTable)
            For Each row As DataRow In table.Rows
                row("g_name") = row("group_name")
                row("g_iscustom") = row("group_iscustom")
            Next
            table.AcceptChanges()
            For Each column As String In {"group_name", "group_iscustom", "inventory_report"}
                If table.Columns.Contains(column) Then table.Columns.Remove(column)
            Next
        End Sub

        Public Function MaxNumber(ByVal manProcId As Guid) As Object
            Return Scalar("SELECT MAX(item_number) FROM ItemList WHERE manproc_id = @p0", manProcId)
        End Function

        Public Function CountWhere(ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM ItemList WHERE " & condition, values))
        End Function

        Public Function UpdateColumn(ByVal itemId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE ItemList SET " & column & " = @p0 WHERE item_id = @p1", value, itemId)
        End Function

        Public Function DeleteById(ByVal itemId As Guid) As Integer
            Return Execute("DELETE FROM ItemList WHERE item_id = @p0", itemId)
        End Function

    End Class

End Namespace

Namespace ItemGroupDSTableAdapters

    ''' <summary>
    ''' Reads and writes the groups of items (ItemGroup rows): the system groups (no procedure),
    ''' the groups a procedure adds (manproc_id) and the user's groups of a citizen's property
    ''' (iscustom, is_personal_property_group). Read rows carry the id also in id and g_id.
    ''' </summary>
    Public Class ItemGroupTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT ItemGroup.* FROM ItemGroup"

        Public Sub New()
            MyBase.New("ItemGroup", SelectText, "group_id")
        End Sub

        Public Function FillWhere2(ByVal table As ItemGroupDS.ItemGroupDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY ItemGroup.report_order_by, ItemGroup.name", values)
        End Function

        Protected Overrides Sub OnFilled(ByVal table As DataTable)
            For Each row As ItemGroupDS.ItemGroupRow In table.Rows
                row.id = row.group_id
                row.g_id = row.group_id
            Next
            table.AcceptChanges()
        End Sub

        Public Function CountByName(ByVal manProcId As Guid, ByVal name As String) As Integer
            Return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM ItemGroup WHERE (manproc_id IS NULL OR manproc_id = @p0) AND LOWER(name) = LOWER(@p1)", manProcId, name))
        End Function

        Public Function DeleteById(ByVal groupId As Guid) As Integer
            Return Execute("DELETE FROM ItemGroup WHERE group_id = @p0", groupId)
        End Function

    End Class

End Namespace

Namespace PersonalItemDSTableAdapters

    ''' <summary>Reads and writes the items of a citizen's property kept as JSON (PersonalItem rows).</summary>
    Public Class PersonalItemTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("PersonalItem", "SELECT PI.* FROM PersonalItem AS PI", "item_id")
        End Sub

        Public Function FillById(ByVal table As PersonalItemDS.PersonalItemDataTable, ByVal itemId As Guid) As Integer
            Return FillWhere(table, "PI.item_id = @p0", itemId)
        End Function

        Public Function FillByManProcId(ByVal table As PersonalItemDS.PersonalItemDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "PI.manproc_id = @p0", manProcId)
        End Function

        Public Function DeleteById(ByVal itemId As Guid) As Integer
            Return Execute("DELETE FROM PersonalItem WHERE item_id = @p0", itemId)
        End Function

    End Class

End Namespace

Namespace ItemsForBiddingDSTableAdapters

    ''' <summary>The estate items a procedure offers for bidding (the data mart's exposure) and their recipients.</summary>
    Public Class ItemsForBiddingTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("ItemList", "SELECT IL.item_id, IL.group_id, IL.name, IL.comment, IL.json, IL.made_year, IL.price_estimation, IL.price_permanent, IL.quantity," &
                " IL.valuta, IL.region_code, IL.bidding_stage_id, IL.category_id, IL.fedresurs_class_json, IL.recepient_all, IL.recepient_pro, IL.recepient_pro_json, FALSE AS is_debtor_debt" &
                " FROM ItemList AS IL", "item_id")
        End Sub

        Public Function FillForBidding(ByVal table As ItemsForBiddingDS.ItemsForBiddingDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "IL.manproc_id = @p0 AND IL.is_personal IS NOT TRUE AND IL.item_exclude IS NOT TRUE AND IL.item_sold IS NOT TRUE ORDER BY IL.item_number", manProcId)
        End Function

        Public Function FillRecepients(ByVal table As ItemsForBiddingDS.ItemsRecepientsDataTable, ByVal manProcId As Guid) As Integer
            Return FillText(table, "SELECT item_id, recepient_all, recepient_pro, recepient_pro_json FROM ItemList WHERE manproc_id = @p0", manProcId)
        End Function

        Public Function UpdateRecepients(ByVal row As ItemsForBiddingDS.ItemsRecepientsRow) As Integer
            Return Execute("UPDATE ItemList SET recepient_all = @p0, recepient_pro = @p1, recepient_pro_json = @p2 WHERE item_id = @p3",
                           row("recepient_all"), row("recepient_pro"), row("recepient_pro_json"), row.item_id)
        End Function

    End Class

End Namespace
