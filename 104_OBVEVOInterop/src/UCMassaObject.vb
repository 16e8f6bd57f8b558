' Supplies the group and subgroup choices for the property-object import panel. GetGroups lists
' the procedure's item groups as UIParameters, each with its row kept in Obj. GetSubGroups takes
' one of those entries and lists the asset tags the group contains.
Imports OBVEVO.Data

Namespace OBVEVO.Interop
Public Class UCMassaObject
    Inherits GALRIRIX.Economic.Objects.Massa.UCMassaObject

    Public Property _manproc_id As Guid
    Public Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

    Protected Overrides Function GetGroups() As Object()
        Dim list As New List(Of GALRIRIX.Economic.Import.UIParameter)
        Dim item_group_ds As ItemGroupDS = BO.ItemGroupBO.GetList(_manproc_id, Nothing)
        ' Keeps only top-level groups, excluding one fixed group id and three system groups;
        ' parents are sorted by kind, report order and id.
        Dim filter As String = String.Format("parent_group_id Is Null And Not {0} And Not group_id='{1}' And Not group_id='{2}' And Not group_id='{3}'", "group_id = '00000001-0000-0000-0000-000000000000'", DBCommon.GetGuid(DBCommon.SystemItemGroups.mcVerification), DBCommon.GetGuid(DBCommon.SystemItemGroups.mcPretensions), DBCommon.GetGuid(DBCommon.SystemItemGroups.mcTransactionsCourt))
        For Each row As ItemGroupDS.ItemGroupRow In item_group_ds.ItemGroup.Select(filter, "kind, report_order_by, group_id ASC")
            ' The row is stored in Obj so GetSubGroups can cast it back.
            list.Add(New GALRIRIX.Economic.Import.UIParameter(row.name) With {.Id = row.group_id, .Obj = row})
            Dim filterChild As String = String.Format("parent_group_id = '{0}'", row.group_id)
            For Each childItem As ItemGroupDS.ItemGroupRow In item_group_ds.ItemGroup.Select(filterChild, "iscustom ASC, group_id, report_order_by")
                ' Children are indented by five spaces so they read as nested under their parent;
                ' only direct children are listed, one level deep.
                Dim name As String = New String(" "c, 5) + childItem.name
                list.Add(New GALRIRIX.Economic.Import.UIParameter(name) With {.Id = childItem.group_id, .Obj = childItem})
            Next
        Next
        Return list.ToArray()
    End Function

    Protected Overrides Function GetSubGroups(selected_group As Object) As Object()
        ' Expects a UIParameter built by GetGroups, whose Obj is an ItemGroupRow; any other value
        ' fails the casts.
        Dim selected_subgroups() As OBVEVO.Data.DBCommon.AssetsTag = BO.ItemGroupBO.GetContainsTag(DirectCast(DirectCast(selected_group, GALRIRIX.Economic.Import.UIParameter).Obj, ItemGroupDS.ItemGroupRow))
        Dim list As New List(Of GALRIRIX.Economic.Import.UIParameter)
        For Each row As DBCommon.AssetsTag In selected_subgroups
            Dim name As String = OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(row)
            ' Each tag entry is labelled with its description attribute and carries the enum value
            ' in Obj, with no Id set.
            list.Add(New GALRIRIX.Economic.Import.UIParameter(name) With {.Obj = row})
        Next
        Return list.ToArray()
    End Function
End Class

End Namespace
