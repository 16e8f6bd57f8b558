' Grid cell viewers for request fields. A base class takes fitted sizes from the cell itself. Two
' viewers print the description looked up from the cell's code, one for status and one for type. A
' third draws an icon chosen by status, centered horizontally. Vertical offsets depend on the
' screen's vertical DPI, with set values for 96 and 120.
Imports OBVEVO
Imports OBVEVO.Data
Imports Xceed.Grid
Imports OBVEVO.Common.Cs.DataMap

Namespace ManagerProcedureForms
    Public MustInherit Class GridCellViewerBase
        Implements Xceed.Grid.ICellViewer


        Protected Sub New()

        End Sub


        Public MustOverride Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal gridCell As Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue

        ''' <summary>
        ''' Sizing comes from the cell's own measurement, so the viewers differ only in how they
        ''' paint.
        ''' </summary>
        Public Function GetFittedHeight(ByVal gridCell As Cell, ByVal mode As AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return gridCell.GetFittedHeight(mode)
        End Function

        Public Function GetFittedWidth(ByVal gridCell As Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return gridCell.GetFittedWidth()
        End Function

    End Class
    Public Class StatusCellViewer
        Inherits GridCellViewerBase

        Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal gridCell As Cell) As Boolean
            Dim offset As Integer

            Dim dpiY As Single = e.Graphics.DpiY
            ' At 96 DPI the text starts 4 pixels down and at 120 DPI 1 pixel down; any other DPI
            ' leaves the offset at its default of 0.
            If (dpiY = 96) Then
                offset = 4
            ElseIf (dpiY = 120) Then
                offset = 1
            End If


            Dim idx As System.Drawing.Brush = New SolidBrush(gridCell.ForeColor)
            ' The code in the cell is turned into its StatusRequest description before drawing.
            e.Graphics.DrawString(CodeAndDescriptionAttribute.GetDescriptionByCode(gridCell.Value.ToString(), GetType(StatusRequest)), gridCell.Font, idx, New PointF(3, offset))
            Return True
        End Function
    End Class

    Public Class TypeCellViewer
        Inherits GridCellViewerBase
        Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal gridCell As Cell) As Boolean
            Dim offset As Integer

            Dim dpiY As Single = e.Graphics.DpiY
            If (dpiY = 96) Then
                offset = 4
            ElseIf (dpiY = 120) Then
                offset = 1
            End If

            Dim IDXBrush As System.Drawing.Brush = New SolidBrush(gridCell.ForeColor)
            ' Works like the status viewer but looks the code up in TypeRequest.
            e.Graphics.DrawString(CodeAndDescriptionAttribute.GetDescriptionByCode(gridCell.Value.ToString, GetType(UIBase.TypeRequest)), gridCell.Font, IDXBrush, New Point(3, offset))
            Return True
        End Function
    End Class
    Public Class ImageStatusCellViewer
        Inherits GridCellViewerBase

        Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal gridCell As Cell) As Boolean
            Dim IDXBrush As System.Drawing.Brush = New SolidBrush(gridCell.ForeColor)
            Dim statusVal As StatusRequest = CType(CodeAndDescriptionAttribute.GetValueByCode(GetType(StatusRequest), gridCell.Value.ToString), StatusRequest)
            Dim width As Integer = gridCell.ParentColumn.Width
            Dim height As Integer = DirectCast(gridCell.ParentRow, Row).Height
            ' For a 60-pixel column, (60 - 10) / 2 places the icon 25 pixels from the left.
            Dim offsetX As Integer = ((width - 10) / 2)
            Dim offsetY As Integer

            Dim dpiY As Single = e.Graphics.DpiY
            ' For a 30-pixel row, 96 DPI gives (30 - 22) / 2 = 4, and 120 DPI gives (30 - 19) / 2
            ' = 5.5, which rounds to 6. Any other DPI leaves offsetY at 0.
            If (dpiY = 96) Then
                offsetY = ((height - 22) / 2) 'For 96 DPI (100%)
            ElseIf (dpiY = 120) Then
                offsetY = ((height - 19) / 2) ' For 120 DPI - 125%
            End If

            ' Status values other than Error, InProcess and Done draw nothing but still return
            ' True.
            Select Case statusVal
                Case StatusRequest.Error
                    e.Graphics.DrawImage(UIBase.IconList.GetImage("NotFound.png"), offsetX, offsetY)
                Case StatusRequest.InProcess
                    e.Graphics.DrawImage(UIBase.IconList.GetImage("Processing.png"), offsetX, offsetY)
                Case StatusRequest.Done
                    e.Graphics.DrawImage(UIBase.IconList.GetImage("Success.png"), offsetX, offsetY)
            End Select

            Return True
        End Function
    End Class
End Namespace
