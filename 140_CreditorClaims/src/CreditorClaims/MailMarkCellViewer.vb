' Paints a mail-mark cell as a coloured circle, using the MailMarkModel stored in the cell Tag.
' The fitted width and height are both a fixed 20 pixels.
Imports OBVEVO.Common
Imports GARTARO.MailMark.Model

Namespace CreditorClaims

''' <summary>
''' Отрисовка метки письма
''' </summary>
Public Class MailMarkCellViewer
    Implements Xceed.Grid.ICellViewer

    Private Const FittedSize As Integer = 20

    Public Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        ' The circle is drawn only when the value is not null and the Tag holds a mark. The
        ' function returns True in every case.
        If cell.Value IsNot Nothing AndAlso Not IsDBNull(cell.Value) Then
            Dim markCode As Short = CShort(cell.Value)
            Dim mark As MailMarkModel = CType(cell.Tag, MailMarkModel)
            If mark IsNot Nothing Then
                Using markImage As Image = ImageHelper.DrawCirle(mark.ColorCode, 8, 1)
                    ' Drawn 5 pixels from the left and centred vertically. The Using block
                    ' disposes the image after each paint.
                    e.Graphics.DrawImage(markImage, 5, (e.ClientRectangle.Height - markImage.Height) \ 2)
                End Using
                cell.Tag = mark
                Return True
            End If
        End If
        Return True
    End Function

    Public Function GetFittedWidth(cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return FittedSize
    End Function

    Public Function GetFittedHeight(cell As Xceed.Grid.Cell, mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return FittedSize
    End Function

End Class
End Namespace
