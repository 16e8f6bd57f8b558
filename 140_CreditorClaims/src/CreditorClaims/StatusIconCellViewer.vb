' Draws a status icon centered in the cell. Error, in-process and done codes each get their own
' image, and other codes draw nothing.
Imports System.Drawing
Imports Xceed.Grid
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class StatusIconCellViewer
    Inherits CellViewerBase
    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim originX As Integer, originY As Integer
        Dim selectedBrush = New SolidBrush(cell.ForeColor)
        Dim resultCode As OBVEVO.Data.StatusRequest = CodeAndDescriptionAttribute.GetValueByCode(GetType(OBVEVO.Data.StatusRequest), cell.Value.ToString())
        Dim w = cell.ParentColumn.Width
        Dim h = cell.ParentRow.Height
        ' The / operator gives a Double, which is rounded to even on conversion. For example,
        ' width 75 gives 32.5, stored as 32.
        originX = (w - 10) / 2
        Dim xDpi As Single = e.Graphics.DpiY
        If xDpi = 96 Then
            ' Row height 30 gives 4 at 96 DPI. At 120 DPI, (30 - 19) / 2 = 5.5, stored as 6. Any
            ' other DPI leaves 0.
            originY = (h - 22) / 2
        ElseIf xDpi = 120 Then
            originY = (h - 19) / 2
        End If

        Select Case resultCode
            Case OBVEVO.Data.StatusRequest.Error
                e.Graphics.DrawImage(OBVEVO.UIBase.IconList.GetImage("NotFound.png"), originX, originY)
            Case OBVEVO.Data.StatusRequest.InProcess
                e.Graphics.DrawImage(OBVEVO.UIBase.IconList.GetImage("Processing.png"), originX, originY)
            Case OBVEVO.Data.StatusRequest.Done
                e.Graphics.DrawImage(OBVEVO.UIBase.IconList.GetImage("Success.png"), originX, originY)
            Case Else
        End Select

        selectedBrush.Dispose()
        Return True

    End Function
End Class
End Namespace
