Imports OBVEVO.Data.ItemGroupDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The groups of items (ItemGroup): the system groups every procedure has, the groups a
    ''' procedure adds under them (parent_group_id) and the user's groups of a citizen's property.
    ''' </summary>
    Public NotInheritable Class ItemGroupBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal condition As String, ByVal connection As IDbConnection, ByVal ParamArray values As Object()) As ItemGroupDS
            Dim result As New ItemGroupDS()
            Call New ItemGroupTableAdapter() With {.Connection = connection}.FillWhere2(result.ItemGroup, condition, values)
            Return result
        End Function

        ''' <summary>The groups a procedure has: the system ones (no procedure) and its own.</summary>
        Private Const OfProcedure As String = "(ItemGroup.manproc_id IS NULL OR ItemGroup.manproc_id = @p0)"

        ''' <summary>A new group row of the data set (not yet added) with a new id, made by the user.</summary>
        Public Shared Function NewItemGroupRow(ByVal ds As ItemGroupDS) As ItemGroupDS.ItemGroupRow
            Dim row As ItemGroupDS.ItemGroupRow = ds.ItemGroup.NewItemGroupRow()
            row.group_id = Guid.NewGuid()
            row.iscustom = True
            Return row
        End Function

        Public Shared Function Create(ByVal ds As ItemGroupDS) As Guid
            Return SaveNew(New ItemGroupTableAdapter(), ds.ItemGroup, "group_id")
        End Function

        Public Shared Sub Update(ByVal ds As ItemGroupDS)
            Call New ItemGroupTableAdapter().Update(ds.ItemGroup)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As ItemGroupDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New ItemGroupTableAdapter() With {.Transaction = transaction}.Update(ds.ItemGroup)
        End Sub

        Public Shared Sub Delete(ByVal groupId As Guid)
            Call New ItemGroupTableAdapter().DeleteById(groupId)
        End Sub

        Public Shared Function GetById(ByVal groupId As Guid) As ItemGroupDS
            Return Read("ItemGroup.group_id = @p0", Nothing, groupId)
        End Function

        ''' <summary>The groups of a procedure's estate (not those of a citizen's property).</summary>
        Public Shared Function GetList(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As ItemGroupDS
            Return Read(OfProcedure & " AND ItemGroup.is_personal_property_group IS NOT TRUE", connection, manProcId)
        End Function

        ''' <summary>All groups of all procedures.</summary>
        Public Shared Function GetAllList(Optional ByVal connection As IDbConnection = Nothing) As ItemGroupDS
            Return Read(Nothing, connection)
        End Function

        ''' <summary>The user's groups of a citizen's property.</summary>
        Public Shared Function GetCustomGroupForPhysicList() As ItemGroupDS
            Return Read("ItemGroup.iscustom = TRUE AND ItemGroup.is_personal_property_group = TRUE", Nothing)
        End Function

        ''' <summary>The groups of a procedure other than the given ones.</summary>
        Public Shared Function GetListExcludeId(ByVal manProcId As Guid, ByVal excluded As IEnumerable(Of Guid)) As ItemGroupDS
            Dim result As ItemGroupDS = GetList(manProcId)
            Dim skip As New HashSet(Of Guid)(excluded)
            For Each row As ItemGroupDS.ItemGroupRow In result.ItemGroup.Where(Function(g) skip.Contains(g.group_id)).ToList()
                result.ItemGroup.RemoveItemGroupRow(row)
            Next
            Return result
        End Function

        ''' <summary>The groups under a group in a procedure, at any depth.</summary>
        Public Shared Function GetSubGroup(ByVal manProcId As Guid, ByVal groupId As Guid) As ItemGroupDS
            Dim all As ItemGroupDS = GetList(manProcId)
            Dim found As New HashSet(Of Guid) From {groupId}
            Dim added As Boolean = True
            While added
                added = False
                For Each row As ItemGroupDS.ItemGroupRow In all.ItemGroup
                    If Not row.Isparent_group_idNull() AndAlso found.Contains(row.parent_group_id) AndAlso found.Add(row.group_id) Then added = True
                Next
            End While
            For Each row As ItemGroupDS.ItemGroupRow In all.ItemGroup.Where(Function(g) g.group_id = groupId OrElse Not found.Contains(g.group_id)).ToList()
                all.ItemGroup.RemoveItemGroupRow(row)
            Next
            Return all
        End Function

        ''' <summary>A group with the groups under it.</summary>
        Public Shared Function GetAllGroupAndSubgroupById(ByVal groupId As Guid, ByVal manProcId As Guid) As ItemGroupDS
            Dim result As ItemGroupDS = GetSubGroup(manProcId, groupId)
            result.Merge(GetById(groupId))
            Return result
        End Function

        ''' <summary>The groups of a procedure as a tree: each group after its parent.</summary>
        Public Shared Function GetGroupTree(ByVal manProcId As Guid) As ItemGroupDS
            Dim result As ItemGroupDS = GetList(manProcId)
            MakeGroupTree(result)
            Return result
        End Function

        ''' <summary>Orders the groups of the data set as a tree: top groups by name, each followed by its groups.</summary>
        Public Shared Sub MakeGroupTree(ByVal ds As ItemGroupDS)
            Dim rows As List(Of ItemGroupDS.ItemGroupRow) = ds.ItemGroup.ToList()
            Dim ids As New HashSet(Of Guid)(rows.Select(Function(r) r.group_id))
            Dim ordered As New List(Of Object())
            Dim visit As Action(Of Guid?) = Nothing
            visit = Sub(parent As Guid?)
                        For Each row As ItemGroupDS.ItemGroupRow In rows.Where(Function(r) If(r.Isparent_group_idNull() OrElse Not ids.Contains(r.parent_group_id), Not parent.HasValue, parent.HasValue AndAlso r.parent_group_id = parent.Value)).OrderBy(Function(r) If(r.IsnameNull(), "", r.name))
                            ordered.Add(row.ItemArray)
                            visit(row.group_id)
                        Next
                    End Sub
            visit(Nothing)
            ds.ItemGroup.Clear()
            For Each values As Object() In ordered
                ds.ItemGroup.Rows.Add(values)
            Next
            ds.ItemGroup.AcceptChanges()
        End Sub

        ''' <summary>The groups of a procedure that also meet the caller's condition (" AND …" with named parameters).</summary>
        Public Shared Function GetGroupByFilter(ByVal manProcId As Guid, ByVal condition As String, ByVal parameters As IList) As ItemGroupDS
            Dim result As New ItemGroupDS()
            FillFiltered(New ItemGroupTableAdapter(), result.ItemGroup, ItemGroupTableAdapter.SelectText, " WHERE " & OfProcedure & " " & condition, parameters, "TRUE", manProcId)
            For Each row As ItemGroupDS.ItemGroupRow In result.ItemGroup
                row.id = row.group_id
                row.g_id = row.group_id
            Next
            result.AcceptChanges()
            Return result
        End Function

        ''' <summary>The groups a group can be put under: the top groups (without a parent), other than itself.</summary>
        Public Shared Function GetAllParentGroup(ByVal groupId As Guid) As ItemGroupDS
            Return Read("ItemGroup.parent_group_id IS NULL AND ItemGroup.group_id <> @p0 AND ItemGroup.is_personal_property_group IS NOT TRUE", Nothing, groupId)
        End Function

        ''' <summary>Whether the procedure has a group of that name.</summary>
        Public Shared Function Exists(ByVal manProcId As Guid, ByVal name As String) As Boolean
            Return New ItemGroupTableAdapter().CountByName(manProcId, name) > 0
        End Function

        ''' <summary>The marks an item of a group can carry: all of them, for a deposit only in the cash groups.</summary>
        Public Shared Function GetContainsTag(ByVal group As ItemGroupDS.ItemGroupRow) As DBCommon.AssetsTag()
            Dim cash As Guid() = {DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets), DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets2)}
            If group IsNot Nothing AndAlso (cash.Contains(group.group_id) OrElse (Not group.Isparent_group_idNull() AndAlso cash.Contains(group.parent_group_id))) Then Return {DBCommon.AssetsTag.Deposit}
            Return {DBCommon.AssetsTag.FA, DBCommon.AssetsTag.ToReturn, DBCommon.AssetsTag.Deposit}
        End Function

    End Class

End Namespace
