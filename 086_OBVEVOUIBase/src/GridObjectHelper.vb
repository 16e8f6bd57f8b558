' Base for helpers that record a grid row's identity and later find the matching row in a grid.
' Init picks the helper by the row's runtime type, and the protected members build and follow
' chains of group keys.
Imports Xceed.Grid

Public MustInherit Class GridObjectHelper

    Public Overridable Function FindRow(grid As GridControl) As Row
        Return Nothing
    End Function

    Public Overloads Shared Function Init(row As Row, id_column_name As String) As GridObjectHelper

        ' A missing row or an empty column name yields Nothing for every row type, although only
        ' the data-row helper uses the name.
        If row Is Nothing OrElse String.IsNullOrEmpty(id_column_name) Then
            Return Nothing
        ElseIf TypeOf row Is DataRow Then
            ' Грид
            Return New GridRowHelper(CType(row, DataRow), id_column_name)
        ElseIf TypeOf row Is GroupManagerRow Then
            'Группа
            Return GridGroupHelper.Create(CType(row, GroupManagerRow))
        ElseIf TypeOf row Is ValueRow Then
            'Footer group
            Return GridFooterHelper.Create(CType(row, ValueRow))
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Adds this group's key, then recurses upward while the parent is a Group; for nesting A &gt;
    ''' B &gt; C, starting at C gives the list C, B, A.
    ''' </summary>
    Protected Sub FillListParents(group As Group, list As List(Of Object))
        list.Add(group.Key)
        Dim group_parent = GetParent(group)

        If group_parent IsNot Nothing Then
            FillListParents(group_parent, list)
        End If
    End Sub

    Protected Function GetParent(group As Group) As Group
        If TypeOf group.ParentGroup Is Group Then
            Return CType(group.ParentGroup, Group)
        End If

        Return Nothing
    End Function

    Protected Function FindGroup(groups As IList(Of Group), key As Object) As Group
        Return groups.FirstOrDefault(Function(k) key.Equals(k.Key))
    End Function

End Class
