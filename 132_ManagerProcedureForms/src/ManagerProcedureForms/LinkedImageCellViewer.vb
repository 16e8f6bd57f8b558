' Draws a grid cell as an "attached" icon centred in the cell when its value is True, and leaves
' it blank when the value is False. The viewer declines values that are not Boolean. The icon is
' loaded once and also sets the cell's fitted size.
Namespace ManagerProcedureForms
Public Class LinkedImageCellViewer
    Implements Xceed.Grid.ICellViewer
    Private _checkBoxImage As Drawing.Image = Nothing

    Public ReadOnly Property ImgLinked As Drawing.Image
        Get
            ' The icon loads on first use and is then cached, so sizing and painting share one
            ' image.
            If _checkBoxImage Is Nothing Then
                _checkBoxImage = OBVEVO.UIBase.IconList.GetImage("attached.png")
            End If
            Return _checkBoxImage
        End Get
    End Property

    ''' <summary>
    ''' The fitted height and width are the icon's own size, whatever the cell's value is.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal fittingMode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return Me.ImgLinked.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return Me.ImgLinked.Width
    End Function

    Public Function PaintCellValue(ByVal args As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        ' A Boolean returns True even when nothing is drawn. Any other value returns False.
        If TypeOf cell.Value Is Boolean Then
            Dim value As Boolean = CBool(cell.Value)
            If value Then
                ' The offsets centre the icon. For example, a 40-pixel-wide cell with a 16-pixel
                ' icon gives x = (40-16)\2 = 12.
                args.Graphics.DrawImage(Me.ImgLinked, (args.ClientRectangle.Width - Me.ImgLinked.Width) \ 2, (args.ClientRectangle.Height - Me.ImgLinked.Height) \ 2)
            End If
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
