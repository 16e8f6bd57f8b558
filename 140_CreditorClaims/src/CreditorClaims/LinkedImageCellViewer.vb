' Xceed grid cell viewer that shows an attachment icon centred in cells whose value is the Boolean
' True. The icon is loaded once on first use and cached. The fitted size the grid asks for is
' always the icon's own size.
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports Xceed.Grid.Parsing
Imports System.Drawing
Imports System.Windows.Forms
Imports OBVEVO.Data
Imports OBVEVO.Data.Helper
Namespace CreditorClaims
Public Class LinkedImageCellViewer
    Implements ICellViewer
    Private m_imgLinked As Image = Nothing
    Public ReadOnly Property ImgLinked() As Image
        Get
            ' Lazy load. Later calls reuse the cached image instead of looking it up in IconList
            ' again.
            If m_imgLinked Is Nothing Then

                m_imgLinked = IconList.GetImage("attached.png")
            End If

            Return m_imgLinked
        End Get
    End Property

    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return ImgLinked.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return ImgLinked.Width
    End Function

    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue

        ' A Boolean cell reports True whether or not anything was drawn, so a False cell stays
        ' blank. Values of any other type report False.
        If TypeOf (cell.Value) Is Boolean Then
            If CType(cell.Value, Boolean) Then
                ' Centring uses integer division: a 40×20 cell with a 16×16 icon draws at (12, 2).
                e.Graphics.DrawImage(ImgLinked, (e.ClientRectangle.Width - ImgLinked.Width) \ 2, (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
            End If
            Return True
        Else
            Return False
        End If
    End Function
End Class
End Namespace
