' Abstract grid cell viewer. Subclasses supply only the painting, while fitted height and width
' come from the cell's own measurement, so auto-sizing works as for an unpainted cell.
Imports Xceed.Grid

Namespace CreditorClaims
Public MustInherit Class CellViewerBase
    Implements ICellViewer

    Protected Sub New()

    End Sub

    Public MustOverride Function PaintCellValue(e As GridPaintEventArgs, cell As Cell) As Boolean Implements ICellViewer.PaintCellValue

    Public Function GetFittedHeight(cell As Cell, mode As AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
        Return cell.GetFittedHeight(mode)
    End Function

    Public Function GetFittedWidth(cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
        Return cell.GetFittedWidth()
    End Function

End Class

End Namespace
