' Draws a custom grid column header in which the background is only a light grey underline and the
' foreground is the header text followed by a sort arrow. Both paint overrides first build a
' ColumnHeaderUIState through the shared GetColumnHeaderUIState, then let the theme split the
' display rectangle into text and image areas. The column at visible index 0 is shifted right by
' an indent that is larger while the grid has groups. The underline and the text start from the
' same indent so they line up. Sort arrow images are loaded on first use and cached in protected
' fields.
Imports System.Drawing
Imports Xceed.Grid
Imports Xceed.UI
Imports System.Windows.Forms
Imports Xceed.Utils.Collections

''' <summary>
''' Summary description for MyColumnManagerCell.
''' </summary>
Public Class MyColumnManagerCell
    Inherits ColumnManagerCell

#Region "Constructors"


    Public Sub New(ByVal parentColumn As Column)
        MyBase.New(parentColumn)
    End Sub

    Public Sub New(ByVal template As MyColumnManagerCell)
        MyBase.New(template)
    End Sub

#End Region ' Constructors

#Region "Properties"

    ''' <summary>
    ''' Indent for the first visible column's text and underline while the grid has at least one
    ''' group.
    ''' </summary>
    Private Const GroupedFirstIndent As Integer = 20

    ''' <summary>
    ''' Indent for the first visible column when the grid has no groups.
    ''' </summary>
    Private Const FirstIndent As Integer = 3
    ''' <summary>
    ''' Feeds the header padding (PaddingBase + 6 = 8) and the underline start (indent +
    ''' PaddingBase + 2).
    ''' </summary>
    Private Const PaddingBase As Integer = 2


    ''' <summary>
    ''' True when the parent grid has one or more groups; chooses between GroupedFirstIndent and
    ''' FirstIndent.
    ''' </summary>
    Protected ReadOnly Property IsGrouping As Boolean
        Get
            Return Me.ParentGrid.Groups.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' True only for the column at visible index 0, the only column that receives the extra indent.
    ''' </summary>
    Protected ReadOnly Property IsFirst As Boolean
        Get
            Return (Me.ParentColumn.VisibleIndex = 0)
        End Get
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Cache for the ascending arrow, filled on the first read of ImgAsc so later reads reuse the
    ''' same Image.
    ''' </summary>
    Protected _img_asc As Image
    ''' <summary>
    ''' Its width and height also set how far centred or right-aligned text moves and where
    ''' GetImgPoint places the arrow.
    ''' </summary>
    Protected ReadOnly Property ImgAsc() As Image
        Get
            If _img_asc Is Nothing Then
                _img_asc = IconList.GetImage("SortingAsc.png")
            End If
            Return _img_asc
        End Get
    End Property

    ''' <summary>
    ''' Cache for the descending arrow, filled on the first read of ImgDesc.
    ''' </summary>
    Protected _img_desc As Image
    Protected ReadOnly Property ImgDesc() As Image
        Get
            If _img_desc Is Nothing Then
                _img_desc = IconList.GetImage("SortingDesc.png")
            End If
            Return _img_desc
        End Get
    End Property

    ''' <summary>
    ''' The only thing drawn here is the bottom underline from PaintLineBackground.
    ''' </summary>
    Protected Overrides Sub PaintBackground(ByVal e As GridPaintEventArgs)
        Dim m As Xceed.Grid.ColumnManagerCell.ColumnManagerCellMouseState = Me.MouseState
        ' The cell counts as pressed whether or not it is also hot.
        Dim flag1 = m = Xceed.Grid.ColumnManagerCell.ColumnManagerCellMouseState.MouseDown OrElse
                    m = Xceed.Grid.ColumnManagerCell.ColumnManagerCellMouseState.MouseDownAndHot

        Dim state As ColumnHeaderUIState = MyColumnManagerCell.GetColumnHeaderUIState(e.Printing,
                                    Me.RectangleToScreen(e.ClientRectangle), Me.ParentColumn, Me.Alignment,
                                    Me.HotTracking, flag1)

        Dim rectangle As Rectangle = e.DisplayRectangle


        Dim imageRect As Rectangle, textRect As Rectangle
        Me.Theme.CalculateColumnHeaderRectangles(rectangle, state, Me.GridControl.RightToLeft = RightToLeft.Yes,
                                                 8, imageRect, textRect)


        Me.PaintLineBackground(e.Graphics, rectangle)


    End Sub

    Protected Overrides Sub PaintForeground(ByVal e As GridPaintEventArgs)

        Dim currentEditor As Xceed.Grid.ICellEditor = Me.CurrentEditor
        ' An in-place editor draws its own content, so neither text nor arrow is painted beneath
        ' it.
        If (Not currentEditor Is Nothing AndAlso currentEditor.InPlace) Then
            Return
        End If

        ' Check if the CellViewer can Paint the Cell
        Dim cellViewer As Xceed.Grid.ICellViewer = Me.CellViewer
        ' When the viewer reports that it painted the value, the default text and sort arrow are
        ' both skipped.
        If (Not cellViewer Is Nothing AndAlso cellViewer.PaintCellValue(e, Me)) Then
            Return
        End If

        Dim textToPaint As String = Me.GetTextToPaint()
        ' Empty text means neither text nor sort arrow is painted, even for a sorted column.
        If (textToPaint.Length = 0) Then
            Return
        End If

        ' Paint The Text
        Dim theme As Theme = Me.Theme
        Dim m As ColumnManagerCellMouseState = Me.MouseState
        Dim flag1 = (m = ColumnManagerCellMouseState.MouseDown OrElse m = ColumnManagerCellMouseState.MouseDownAndHot)
        Dim state As ColumnHeaderUIState = GetColumnHeaderUIState(e.Printing,
                    Me.RectangleToScreen(e.ClientRectangle), Me.ParentColumn, Me.Alignment,
                    Me.HotTracking, flag1)

        Dim imageRect As Rectangle, textRect As Rectangle
        ' The padding PaddingBase + 6 = 8 matches the literal used in PaintBackground. textRect is
        ' where the text is drawn; imageRect only caps the arrow offset in GetImgPoint.
        theme.CalculateColumnHeaderRectangles(e.DisplayRectangle, state, Me.GridControl.RightToLeft = RightToLeft.Yes,
                                             PaddingBase + 6, textRect, imageRect)
        ' Same indent as the underline start, minus its extra PaddingBase + 2: 20 when grouping, 3
        ' otherwise.
        If IsFirst Then
            ' For example, a text rectangle at X = 100 moves to 120 when the grid is grouped, or
            ' to 103 when it is not.
            textRect.X += CType(IIf(IsGrouping, GroupedFirstIndent, FirstIndent), Integer)
        End If

        ' paint image

        If Alignment <> ContentAlignment.TopLeft AndAlso Alignment <> ContentAlignment.MiddleLeft AndAlso Alignment <> ContentAlignment.BottomLeft Then
            ' For centred or right alignment, the text moves left by the arrow width plus 2, so a
            ' 16 px arrow shifts it 18 px.
            textRect.X -= (ImgAsc.Width + 2)
        End If

        ' paint text
        PaintText(e, textRect)

        ' The arrow is placed from the already shifted text rectangle, so the text and arrow stay
        ' together.
        Dim point As Point = GetImgPoint(e, textRect, imageRect)
        PaintImgSort(e.Graphics, state, point)

    End Sub

    ''' <summary>
    ''' The arrow's x follows the alignment, using the measured text width capped at rect.X minus
    ''' the arrow width. Its y puts the arrow's bottom 8 px above the text rectangle's bottom. For
    ''' example, left-aligned text at X = 103 that measures 60 px, with rect.X = 200 and a 16 px
    ''' arrow, gives width = min(60, 184) = 60 and x = 165.
    ''' </summary>
    Protected Function GetImgPoint(ByVal e As GridPaintEventArgs, ByVal rect_text As Rectangle, ByVal rect As Rectangle) As Point
        Dim ss = e.Graphics.MeasureString(Me.GetTextToPaint, Me.Font)

        Dim width = CInt(Math.Min(ss.Width, rect.X - ImgAsc.Width))
        Dim y = rect_text.Y + rect_text.Height - ImgAsc.Height - 8
        Dim x As Integer
        Select Case Me.Alignment
            Case ContentAlignment.MiddleLeft, ContentAlignment.TopLeft, ContentAlignment.BottomLeft
                x = rect_text.X + width + 2
            Case ContentAlignment.MiddleRight, ContentAlignment.TopRight, ContentAlignment.BottomRight
                x = rect_text.X + rect_text.Width + 2
            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                ' For example, X = 100, Width = 80 and width = 60 give 100 + 70 + 2 = 172.
                x = CInt(rect_text.X + (rect_text.Width + width) / 2 + 2)
        End Select
        Return New Point(x, y)
    End Function

    Protected Sub PaintLineBackground(ByVal graphics As Graphics, ByVal rectangle As Rectangle)
        ' The underline runs along the bottom pixel row of the rectangle, from its left edge to
        ' its last column.
        Dim color As Color = color.FromArgb(229, 229, 229)
        Dim p0 As New Point(rectangle.X, rectangle.Y + rectangle.Height - 1)
        Dim p1 As New Point(rectangle.X + rectangle.Width - 1, rectangle.Y + rectangle.Height - 1)
        If IsFirst Then
            ' The start moves by the text indent plus PaddingBase + 2: 20 + 4 = 24 px when
            ' grouped, 3 + 4 = 7 px otherwise.
            p0.X += CType(IIf(IsGrouping, GroupedFirstIndent, FirstIndent), Integer) + PaddingBase + 2
        End If

        Using _pen As New Pen(color)
            graphics.DrawLine(_pen, p0, p1)
        End Using

    End Sub

    Protected Sub PaintImgSort(ByVal graphics As Graphics, ByVal uiState As ColumnHeaderUIState, ByVal point As Point)
        ' The two flags are tested separately; the descending arrow is drawn one pixel lower than
        ' the ascending one.
        If uiState.IsSortDescending Then
            graphics.DrawImage(ImgDesc, New Rectangle(point.X, point.Y + 1, ImgDesc.Width, ImgDesc.Height))
        End If
        If uiState.IsSortAscending Then
            graphics.DrawImage(ImgAsc, New Rectangle(point.X, point.Y, ImgDesc.Width, ImgDesc.Height))
        End If
    End Sub

    Protected Sub PaintText(ByVal e As GridPaintEventArgs, ByVal r_text As Rectangle)
        Dim textToPaint As String = Me.GetTextToPaint()
        ' The brush and the string format are both disposed once the text is drawn.
        Using brush As Brush = New SolidBrush(Me.GetForeColorToPaint())
            Using format As StringFormat = Me.GetStringFormatToPaint()
                e.Graphics.DrawString(textToPaint, Me.Font, brush, r_text, format)
            End Using
        End Using
    End Sub

    ' Summary:
    '     Returns the UI state of a ColumnHeader.
    '
    ' Parameters:
    '   printing:
    '     A System.Boolean indicating if we are in PrintMode or not.
    '
    '   screenRectangle:
    '     A System.Drawing.Rectangle representing the ColumnHeader's screen rectangle.
    '
    '   parentColumn:
    '     The ColumnHeader's Parent Column.
    '
    '   alignment:
    '     The ColumnHeaderControl's alignement.
    '
    '   hotTracking:
    '     A System.Boolean indicating if Hot Tracking should be supported.
    '
    '   isMouseDown:
    '     A System.Boolean indicating if the left mouse button is currently pressed.
    '
    ' Returns:
    '     A Xceed.UI.ColumnHeaderUIState value representing the UI state.
    Friend Shared Function GetColumnHeaderUIState(ByVal printing As Boolean, ByVal screenRectangle As Rectangle,
                       ByVal parentColumn As Column, ByVal alignment As ContentAlignment,
                       ByVal hotTracking As Boolean, ByVal isMouseDown As Boolean) As ColumnHeaderUIState
        ' Accumulates ColumnHeaderUIState flags with Or and wraps them in a new state at the end.
        Dim num As Integer = 0

        If Not parentColumn Is Nothing Then
            ' Position comes from Index, not VisibleIndex. Index 0 gives First, or Alone when the
            ' grid has a single column; the last index gives Last.
            Select Case parentColumn.Index + 1
                Case 1
                    If parentColumn.ParentGrid.Columns.Count = 1 Then
                        num = num Or ColumnHeaderUIState.Alone
                    Else
                        num = num Or ColumnHeaderUIState.First
                    End If
                ' A VB Case expression is evaluated at run time. With one column, Case 1 matches
                ' first, so Alone wins over Last.
                Case parentColumn.ParentGrid.Columns.Count
                    num = num Or ColumnHeaderUIState.Last
                Case Else
                    If parentColumn.Index + 1 >= parentColumn.ParentGrid.Columns.Count Then
                        num = num Or ColumnHeaderUIState.Alone
                    End If
            End Select

            Select Case parentColumn.SortDirection
                Case SortDirection.Ascending
                    num = num Or ColumnHeaderUIState.SortAscending
                Case SortDirection.Descending
                    num = num Or ColumnHeaderUIState.SortDescending
            End Select

            ' A text-side flag is added only for sorted columns: the three right alignments give
            ' TextRight and all others give TextLeft.
            If parentColumn.SortDirection <> SortDirection.None Then
                If alignment = ContentAlignment.BottomRight OrElse alignment = ContentAlignment.MiddleRight OrElse
                        alignment = ContentAlignment.TopRight Then
                    num = num Or ColumnHeaderUIState.TextRight
                Else
                    num = num Or ColumnHeaderUIState.TextLeft
                End If
            End If
        End If

        ' While printing, no mouse flags are added. Down needs the left button held globally and
        ' isMouseDown set. Hot needs hot tracking, no button held, and the cursor inside the
        ' screen rectangle, which is why screen coordinates are passed in.
        If Not printing Then
            If (Control.MouseButtons = MouseButtons.Left) AndAlso (isMouseDown = True) Then
                num = num Or ColumnHeaderUIState.Down

            ElseIf (hotTracking = True) AndAlso (Control.MouseButtons = 0) AndAlso (screenRectangle.Contains(Cursor.Position) = True) Then
                num = num Or ColumnHeaderUIState.Hot
            End If
        End If

        Return New ColumnHeaderUIState(num)
    End Function


End Class
