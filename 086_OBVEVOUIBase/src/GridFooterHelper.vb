Imports System.Data.DataView
Imports System.Linq
Imports Xceed.Grid

''' <summary>
''' Помощник поиска футеров грида
''' </summary>
''' <remarks></remarks>
Partial Public Class GridFooterHelper
    Inherits GridObjectHelper

    Dim _listParents As New List(Of Object)
    Dim _index As Integer

    ''' <summary>
    ''' Returns Nothing when the row's parent is not a Group, because the constructor casts
    ''' ParentGroup to Group and reads its FooterRows.
    ''' </summary>
    Public Shared Function Create(ByVal row As Xceed.Grid.ValueRow) As GridFooterHelper
        If Not TypeOf row.ParentGroup Is Xceed.Grid.Group Then
            Return Nothing
        End If
        Return New GridFooterHelper(row)
    End Function

    Public Sub New(ByVal row As Xceed.Grid.ValueRow)
        Dim parentGroup As Xceed.Grid.Group = row.ParentGroup

        ' The footer is remembered by its position in the group, not by reference, so a rebuilt
        ' grid can be searched by index.
        _index = parentGroup.FooterRows.IndexOf(row)
        FillListParents(parentGroup, _listParents)

        ' FindRow walks down from grid.Groups, so this list must be ordered outermost group first.
        _listParents.Reverse()
    End Sub

    ''' <summary>
    ''' Метод ищет строку и возвращает ее, если она есть в гриде
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <returns></returns>
    Public Overrides Function FindRow(ByVal grid As Xceed.Grid.GridControl) As Xceed.Grid.Row
        'Строка может принадлежать не только главной иерархии, но и подгруппам
        'Рассматриваю существующие подгруппы в цикле, ищу строку
        Dim groups As IList(Of Xceed.Grid.Group) = grid.Groups.Cast(Of Xceed.Grid.Group).ToList()

        Dim res As Xceed.Grid.Group = Nothing
        ' Each level searches only the subgroups of the group matched one level up; a miss at any
        ' level ends the walk with Nothing.
        For Each item As Object In _listParents
            res = FindGroup(groups, item)
            If res Is Nothing Then
                Exit For
            End If
            groups = res.Groups.Cast(Of Xceed.Grid.Group).ToList()
        Next

        ' If the rebuilt group now has fewer footer rows than the saved index, Nothing is returned
        ' instead of an out-of-range read.
        If Not res Is Nothing AndAlso res.FooterRows.Count > _index Then
            Return res.FooterRows(_index)
        End If
        Return Nothing
    End Function
End Class
