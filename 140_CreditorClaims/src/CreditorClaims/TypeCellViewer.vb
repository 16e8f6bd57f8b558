' Draws a type cell as the description of its TypeRequest code, using the cell's font and color,
' and returns True in every case.
Imports System.Drawing
Imports Xceed.Grid
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class TypeCellViewer
    Inherits CellViewerBase
    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim originX As Integer, originY As Integer

        Dim xDpi As Single = e.Graphics.DpiY
        ' Offsets match StatusCellViewer: y is 4 at 96 DPI, 1 at 120 DPI and 0 otherwise, and x is
        ' 3.
        If xDpi = 96 Then
            originY = 4
        ElseIf xDpi = 120 Then
            originY = 1
        End If
        Dim selectedBrush = New SolidBrush(cell.ForeColor)
        e.Graphics.DrawString(CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString(), GetType(OBVEVO.UIBase.TypeRequest)), cell.Font, selectedBrush, New Point(originX + 3, originY))
        selectedBrush.Dispose()

        Return True
    End Function
End Class
End Namespace
