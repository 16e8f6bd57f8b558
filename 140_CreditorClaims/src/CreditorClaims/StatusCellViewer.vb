' Draws a status cell as the description of its StatusRequest code, in the cell's font and color.
Imports System.Drawing
Imports Xceed.Grid
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class StatusCellViewer
    Inherits CellViewerBase
    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim originX As Integer, originY As Integer

        Dim xDpi As Single = e.Graphics.DpiY
        ' The vertical offset depends on DpiY: 4 at 96, 1 at 120, and 0 at any other value. The x
        ' position is always 3.
        If xDpi = 96 Then
            originY = 4
        ElseIf xDpi = 120 Then
            originY = 1
        End If
        Dim selectedBrush = New SolidBrush(cell.ForeColor)
        e.Graphics.DrawString(CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString(), GetType(OBVEVO.Data.StatusRequest)), cell.Font, selectedBrush, New PointF(originX + 3, originY))
        selectedBrush.Dispose()

        Return True
    End Function
End Class
End Namespace
