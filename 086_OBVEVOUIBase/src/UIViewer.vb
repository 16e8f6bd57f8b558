' Custom painting for Xceed grid cells: a column header row that skips its background, a text cell
' viewer base with formatting and margins, two variants that add a per-cell icon before or after
' the text, and two viewers that render Boolean values as images. The text viewers format DateTime
' and Decimal values (the base also Double) with the cell's FormatSpecifier, measure the text and
' draw it vertically centred using the parent row's string format. The icon variants get their
' image from an overridable LoadImage that returns Nothing by default, in which case only text is
' drawn.
Imports System.Drawing

Public Class MyColumnManagerRow
    Inherits Xceed.Grid.ColumnManagerRow

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each header cell of this row is created as a MyColumnManagerCell for its column.
    ''' </summary>
    Protected Overrides Function CreateCell(ByVal parentColumn As Xceed.Grid.Column) As Xceed.Grid.Cell
        Return New MyColumnManagerCell(parentColumn)
    End Function

    ''' <summary>
    ''' Left empty so the row draws no background of its own behind the header cells.
    ''' </summary>
    Protected Overrides Sub PaintBackground(ByVal e As Xceed.Grid.GridPaintEventArgs)
    End Sub
End Class

Public Class ViewRowBase
    Implements Xceed.Grid.ICellViewer

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The leftmost visible column gets a 3-pixel text indent in Paint; other columns get none.
    ''' </summary>
    Protected Function IsFirst(ByVal cell As Xceed.Grid.Cell) As Boolean
        Return cell.ParentColumn.VisibleIndex = 0
    End Function

    ''' <summary>
    ''' Reports a fitted size of 1 pixel whatever the content, so this viewer asks for no room of
    ''' its own when the grid auto-fits.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return 1
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return 1
    End Function

    ''' <summary>
    ''' Reports the value as painted every time, even when PaintString returns early for a Nothing
    ''' value.
    ''' </summary>
    Public Overridable Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        Paint(e, cell)
        Return True
    End Function

    Protected Overridable Overloads Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        Dim leftMargin As Integer = CInt(IIf(IsFirst(cell), 3, 0))
        PaintString(e, cell, leftMargin)
    End Sub

    ''' <summary>
    ''' Passes customText through PaintString's last optional parameter, leaving alignment and right
    ''' margin at their defaults.
    ''' </summary>
    Protected Overridable Overloads Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell, ByVal customText As String)
        Dim leftMargin As Integer = CInt(IIf(IsFirst(cell), 3, 0))
        PaintString(e, cell, leftMargin, , , , customText)
    End Sub

    ''' <summary>
    ''' Text resolution order: ToString of the value, replaced by customText when that is non-empty,
    ''' then replaced again by a formatted string for DateTime, Decimal or Double values; so
    ''' customText "n/a" on a Decimal value still draws the formatted number.
    ''' </summary>
    Protected Sub PaintString(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell, ByVal leftMargin As Integer, Optional ByVal alignment As Xceed.Grid.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left, Optional ByVal rightMargin As Integer = 0, Optional ByVal imgRight As Boolean = False, Optional ByVal customText As String = "")
        If cell.Value Is Nothing Then
            Return
        End If
        Dim text As String = cell.Value.ToString()
        If Not String.IsNullOrEmpty(customText) Then text = customText
        If TypeOf cell.Value Is System.DateTime Then
            text = CDate(cell.Value).ToString(cell.FormatSpecifier)
        End If
        If TypeOf cell.Value Is DateTime Then
            text = CDate(cell.Value).ToString(cell.FormatSpecifier)
        End If
        If TypeOf cell.Value Is Decimal Then
            text = CDec(cell.Value).ToString(cell.FormatSpecifier)
        End If
        If TypeOf cell.Value Is Double Then
            text = CDbl(cell.Value).ToString(cell.FormatSpecifier)
        End If
        Dim size As SizeF = e.Graphics.MeasureString(text, cell.Font)
        ' The text box starts at leftMargin and loses both margins from its width; its top centres
        ' one measured line, e.g. a 20-pixel cell with a 13-pixel line gives a top of (20-13)\2 =
        ' 3.
        Dim r As New Rectangle(leftMargin, CInt((e.ClientRectangle.Height - CLng(size.Height)) \ 2), e.ClientRectangle.Width - leftMargin - rightMargin, CInt(size.Height))
        Dim parent As Xceed.Grid.Row = cell.ParentRow
        Using text_brush As System.Drawing.Brush = New SolidBrush(cell.ForeColor)
            Using format_string As StringFormat = parent.GetStringFormatToPaint()
                ' Left alignment keeps whatever alignment the row's format already has; only
                ' Center and Right override it.
                If Not IsNothing(alignment) Then
                    Select Case alignment
                        Case Xceed.Grid.HorizontalAlignment.Center
                            format_string.Alignment = StringAlignment.Center
                            Exit Select
                        Case Xceed.Grid.HorizontalAlignment.Right
                            format_string.Alignment = StringAlignment.Far
                            Exit Select
                    End Select
                End If
                e.Graphics.DrawString(text, cell.Font, text_brush, r, format_string)
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Draws the cell text and then an optional icon just after the end of the measured text.
''' </summary>
Public Class ViewRowImageBaseRight
    Inherits ViewRowBase

    Public Sub New()

    End Sub

    Protected Overridable Function LoadImage(ByVal cell As Xceed.Grid.Cell) As Image
        Return Nothing
    End Function

    ''' <summary>
    ''' Only data rows are painted; cells on any other kind of row draw nothing.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        If TypeOf cell.ParentRow Is Xceed.Grid.DataRow Then
            PaintString(e, cell, 18)
        End If
    End Sub

    ''' <summary>
    ''' Draws the text across the whole cell from x 0 and places the image 4 pixels after the
    ''' measured text, scaled to 13×11 and centred on its own height; e.g. 50-pixel text in a
    ''' 20-pixel cell with an 11-pixel image lands at x 54, y 4. Double values are not formatted
    ''' here.
    ''' </summary>
    Protected Overloads Sub PaintString(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell, ByVal leftMargin As Integer, Optional ByVal alignment As Xceed.Grid.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Left)
        If cell.Value Is Nothing Then
            Return
        End If
        Dim text As String = cell.Value.ToString()
        If TypeOf cell.Value Is DateTime Then
            text = CDate(cell.Value).ToString(cell.FormatSpecifier)
        End If
        If TypeOf cell.Value Is DateTime Then
            text = CDate(cell.Value).ToString(cell.FormatSpecifier)
        End If
        If TypeOf cell.Value Is Decimal Then
            text = CDec(cell.Value).ToString(cell.FormatSpecifier)
        End If
        Dim size As SizeF = e.Graphics.MeasureString(text, cell.Font)
        Dim img As Image = LoadImage(cell)
        If img IsNot Nothing Then
            e.Graphics.DrawImage(img, size.Width + 4, CInt((e.ClientRectangle.Height - img.Height) \ 2), 13, 11)
        End If
        Dim r As New Rectangle(0, CInt((e.ClientRectangle.Height - CLng(size.Height)) \ 2), e.ClientRectangle.Width, CInt(size.Height))
        Dim parent As Xceed.Grid.Row = cell.ParentRow
        Using text_brush As System.Drawing.Brush = New SolidBrush(cell.ForeColor)
            Using format_string As StringFormat = parent.GetStringFormatToPaint()
                If Not IsNothing(alignment) Then
                    Select Case alignment
                        Case Xceed.Grid.HorizontalAlignment.Center
                            format_string.Alignment = StringAlignment.Center
                            Exit Select
                        Case Xceed.Grid.HorizontalAlignment.Right
                            format_string.Alignment = StringAlignment.Far
                            Exit Select
                    End Select
                End If
                e.Graphics.DrawString(text, cell.Font, text_brush, r, format_string)
            End Using
        End Using
    End Sub
End Class

Public Class ViewRowImageBase
    Inherits ViewRowBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Override to supply the icon for a cell; returning Nothing draws the text only.
    ''' </summary>
    Protected Overridable Function LoadImage(ByVal cell As Xceed.Grid.Cell) As Image
        Return Nothing
    End Function

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        If TypeOf cell.ParentRow Is Xceed.Grid.DataRow Then
            Dim img As Image = LoadImage(cell)
            ' The icon is drawn at x 0, centred and raised 1 pixel, and the text starts at 18
            ' pixels, past a small icon.
            If img IsNot Nothing Then e.Graphics.DrawImage(img, 0, CInt((e.ClientRectangle.Height - img.Height) \ 2 - 1))
            PaintString(e, cell, 18)
        End If
    End Sub
End Class

Public Class BooleanViewer
    Implements Xceed.Grid.ICellViewer

    Dim checked_image_ As Image
    Dim unchecked_image_ As Image

    ''' <summary>
    ''' Both checkbox images are loaded once per viewer instance, here in the constructor.
    ''' </summary>
    Public Sub New()
        checked_image_ = Nothing
        unchecked_image_ = Nothing
        checked_image_ = OBVEVO.UIBase.IconList.GetImage("checkbox_checked.png")
        unchecked_image_ = OBVEVO.UIBase.IconList.GetImage("checkbox_unchecked.png")
    End Sub


    ''' <summary>
    ''' The fitted size comes from the checked image alone; the unchecked image's size is not
    ''' consulted.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return checked_image_.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return checked_image_.Width
    End Function

    ''' <summary>
    ''' Draws the checked or unchecked image centred, e.g. a 13-pixel image in a 30-pixel-wide cell
    ''' starts at x (30-13)\2 = 8; any non-Boolean value, Nothing included, returns False to report
    ''' that nothing was painted.
    ''' </summary>
    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf cell.Value Is Boolean Then
            If CBool(cell.Value) Then
                e.Graphics.DrawImage(checked_image_, CInt(e.ClientRectangle.Width - checked_image_.Width) \ 2, CInt(e.ClientRectangle.Height - checked_image_.Height) \ 2)
            Else
                e.Graphics.DrawImage(unchecked_image_, CInt(e.ClientRectangle.Width - unchecked_image_.Width) \ 2, CInt(e.ClientRectangle.Height - unchecked_image_.Height) \ 2)
            End If
            Return True
        End If
        Return False
    End Function

End Class

Public Class BooleanSimpleViewer
    Implements Xceed.Grid.ICellViewer

    Dim image_ As Image = Nothing

    ''' <summary>
    ''' Loaded from IconList on first access and cached for later paints and size queries.
    ''' </summary>
    Private ReadOnly Property Image As Image
        Get
            If image_ Is Nothing Then
                image_ = OBVEVO.UIBase.IconList.GetImage("check.png")
            End If
            Return image_
        End Get
    End Property


    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return Image.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return Image.Width
    End Function

    ''' <summary>
    ''' Only True values get the centred check image; False still returns True, leaving the cell
    ''' blank but counted as painted, while non-Boolean values return False.
    ''' </summary>
    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf cell.Value Is Boolean Then
            If CBool(cell.Value) Then
                e.Graphics.DrawImage(Image, CInt(e.ClientRectangle.Width - Image.Width) \ 2, CInt(e.ClientRectangle.Height - Image.Height) \ 2)
            End If
            Return True
        End If
        Return False
    End Function

End Class
