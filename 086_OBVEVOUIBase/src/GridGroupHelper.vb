' Remembers a group header's place in a grouped grid as the chain of group keys from the outermost
' group inward. FindRow uses that chain to find the same header row again in a grid whose groups
' were rebuilt, matching keys level by level from the top.
Imports Xceed.Grid

Public Class GridGroupHelper
    Inherits GridObjectHelper

    Private _parents As List(Of Object) = New List(Of Object)

    Public Shared Function Create(row As GroupManagerRow) As GridGroupHelper
        If row Is Nothing Then
            Return Nothing
        ElseIf row.ParentGroup Is Nothing Then
            Return Nothing
        ElseIf TypeOf row.ParentGroup IsNot Group Then
            Return Nothing
        End If

        Return New GridGroupHelper(row)
    End Function

    Public Sub New(row As GroupManagerRow)
        FillListParents(CType(row.ParentGroup, Group), _parents)
        ' FillListParents adds keys innermost first; reversing puts the top-level key first, which
        ' is the order FindRow descends in.
        _parents.Reverse()
    End Sub

    Public Overrides Function FindRow(grid As GridControl) As Row

        Dim groups As IList(Of Group) = grid.Groups.Cast(Of Group).ToList()
        Dim fGroup As Group = Nothing

        For Each tag In _parents
            fGroup = FindGroup(groups, tag)
            If fGroup Is Nothing Then Exit For
            groups = fGroup.Groups.Cast(Of Group).ToList()
        Next

        ' A key missing at any level leaves fGroup Nothing, so no row is returned; a found group
        ' with no header rows also gives Nothing.
        If fGroup IsNot Nothing AndAlso fGroup.HeaderRows.Count > 0 Then
            Return fGroup.HeaderRows(0)
        Else
            Return Nothing
        End If

    End Function

End Class
