' Remembers a data row by the Guid in a named column, and later finds the grid row holding that
' Guid by scanning every data row.
Imports Xceed.Grid

Public Class GridRowHelper
    Inherits GridObjectHelper

    Private ReadOnly _id_row As Guid
    Private ReadOnly _id_column_name As String

    Public Shared Function Create(row As DataRow, id_column_name As String) As GridRowHelper
        Return New GridRowHelper(row, id_column_name)
    End Function

    Public Sub New(row As DataRow, id_column_name As String)
        _id_column_name = id_column_name
        _id_row = GetId(row)
    End Sub

    Private Function GetId(row As DataRow) As Guid
        Return GetId(row, _id_column_name)
    End Function

    Public Overrides Function FindRow(grid As GridControl) As Row
        Return FindRowById(grid, _id_row, _id_column_name)
    End Function

    Public Shared Function GetId(row As Xceed.Grid.DataRow, _id_column_name As String) As Guid
        ' Maps the grid row to the DataTable behind the grid by position, so DataSource must be a
        ' DataTable and the grid row index must equal the table row index.
        Dim r = DirectCast(DirectCast(row, Xceed.Grid.GridElement).GridControl.DataSource, DataTable).Rows(row.Index)
        If TypeOf (r.Item(_id_column_name)) Is Guid Then
            Return CType(r.Item(_id_column_name), Guid)
        Else
            ' Non-Guid values, such as DBNull, give Guid.Empty, so FindRowById for Guid.Empty
            ' returns the first row of that kind.
            Return Guid.Empty
        End If
    End Function

    Public Shared Function FindRowById(grid As GridControl, id As Guid, _id_column_name As String) As Row
        For Each row As DataRow In grid.DataRows

            If GetId(row, _id_column_name) = id Then
                Return row
            End If

        Next

        Return Nothing
    End Function

End Class
