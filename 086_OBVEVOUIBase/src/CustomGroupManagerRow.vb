' Draws a custom group header for an Xceed grid and turns clicks on it into collapse toggles or
' ClickInfo/ClickDone events. Each foreground paint first recomputes the hit rectangles for the
' expand glyph, the group title, two extra titles and the info and done actions from the current
' text widths, then draws into them. The click handler and the hover properties test the live
' mouse position against those same rectangles, so they reflect the most recent paint. The info
' and done actions appear only while the pointer is over the header or its group's rows and
' footers.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Windows.Forms

''' <summary>
''' Custom Group Header Row
''' </summary>
Public Class CustomGroupManagerRow
    Inherits Xceed.Grid.GroupManagerRow

    ''' <summary>
    ''' Icons are fetched from IconList on first use by the properties below and then reused for the
    ''' life of the row.
    ''' </summary>
    Private _imgInfo As Image
    Private _imgCollapse As Image
    Private _imgExpand As Image
    Private _imgDone As Image
    Private _imgDoneHover As Image

    ''' <summary>
    ''' Hit and layout rectangles in row client coordinates, rebuilt by PaintBackground on every
    ''' foreground paint; before the first paint they are empty and contain no point.
    ''' </summary>
    Private _rectClickExpand As Rectangle
    Private _rectClickTitle As Rectangle
    Private _rectClickInfo As Rectangle

    Private _rectClickTitle2 As Rectangle
    Private _rectClickTitle3 As Rectangle

    Private _rectClickDone As Rectangle


    Private _rectInfo As Rectangle
    Private _rectTextInfo As Rectangle
    Private _rectDone As Rectangle
    Private _rectTextDone As Rectangle

    Private _title2 As String
    Private _title3 As String
    Private _foreColorTitle3 As Color

    Private _textInfo As String
    Private _textDone As String

    Private _isInfoVisible As Boolean
    Private _isDoneVisible As Boolean

    ''' <summary>
    ''' Raised from OnClick with this header as the argument, so a handler can tell which group's
    ''' action was clicked.
    ''' </summary>
    Public Event ClickInfo(header As CustomGroupManagerRow)
    Public Event ClickDone(header As CustomGroupManagerRow)

    ''' <summary>
    ''' Gates both drawing the expand glyph and toggling collapse on click; starts True.
    ''' </summary>
    Private _isEnableGroupsCollapsed As Boolean = True

    Private ReadOnly Property ImgInfo As Image
        Get
            If _imgInfo Is Nothing Then
                _imgInfo = IconList.GetImage("Info2.png")
            End If

            Return _imgInfo
        End Get
    End Property

    Private _imgInfoHover As Image

    Private ReadOnly Property ImgInfoHover As Image
        Get
            If _imgInfoHover Is Nothing Then
                _imgInfoHover = IconList.GetImage("InfoHover2.png")
            End If

            Return _imgInfoHover
        End Get
    End Property


    Private ReadOnly Property ImgCollapse As Image
        Get
            If _imgCollapse Is Nothing Then
                _imgCollapse = IconList.GetImage("group_collapse.png")
            End If

            Return _imgCollapse
        End Get
    End Property

    Private ReadOnly Property ImgExpand As Image
        Get
            If _imgExpand Is Nothing Then
                _imgExpand = IconList.GetImage("group_expand.png")
            End If

            Return _imgExpand
        End Get
    End Property

    Private ReadOnly Property ImgDone As Image
        Get
            If _imgDone Is Nothing Then
                _imgDone = IconList.GetImage("DoneHover.png")
            End If

            Return _imgDone
        End Get
    End Property


    Private ReadOnly Property ImgDoneHover As Image
        Get
            If _imgDoneHover Is Nothing Then
                _imgDoneHover = IconList.GetImage("Done.png")
            End If

            Return _imgDoneHover
        End Get
    End Property

    ''' <summary>
    ''' Title 2
    ''' </summary>
    Public Property Title2 As String
        Get
            Return _title2
        End Get

        Set(value As String)
            _title2 = value
        End Set
    End Property

    ''' <summary>
    ''' Title 3
    ''' </summary>
    Public Property Title3 As String
        Get
            Return _title3
        End Get

        Set(value As String)
            _title3 = value
        End Set
    End Property

    ''' <summary>
    ''' Color Fore Title 3
    ''' </summary>
    Public Property ForeColorTitle3 As Color
        Get
            Return _foreColorTitle3
        End Get

        Set(value As Color)
            _foreColorTitle3 = value
        End Set
    End Property

    ''' <summary>
    ''' Text Info
    ''' </summary>
    Public Property TextInfo As String
        Get
            Return _textInfo
        End Get

        Set(value As String)
            _textInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Text Done
    ''' </summary>
    Public Property TextDone As String
        Get
            Return _textDone
        End Get

        Set(value As String)
            _textDone = value
        End Set
    End Property

    ''' <summary>
    ''' isInfoVisible or not
    ''' </summary>
    Public Property IsInfoVisible As Boolean
        Get
            Return _isInfoVisible
        End Get

        Set(value As Boolean)
            _isInfoVisible = value
        End Set
    End Property

    ''' <summary>
    ''' is Done Visible or not
    ''' </summary>
    Public Property IsDoneVisible As Boolean
        Get
            Return _isDoneVisible
        End Get

        Set(value As Boolean)
            _isDoneVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the data rows shown under this header: visible rows of the same group, and only
    ''' while the group is expanded, so a collapsed group yields an empty list.
    ''' </summary>
    Private Function GetSelectedSubGroups() As List(Of Xceed.Grid.DataRow)
        Return ParentGrid.DataRows.Cast(Of Xceed.Grid.DataRow)().Where(Function(item As Xceed.Grid.DataRow)
                                                                           Return ParentGroup.Equals(item.ParentGroup) AndAlso
                                                                                               Not item.ParentGroup.Collapsed AndAlso item.Visible
                                                                       End Function).ToList()
    End Function

    ''' <summary>
    ''' Height of the header plus its visible data rows plus every footer row of the group; e.g. a
    ''' 24-pixel header, three 20-pixel rows and one 22-pixel footer give 106. Footers are added
    ''' even when the group is collapsed.
    ''' </summary>
    Private Function GetGroupHeight() As Integer
        Dim y As Integer = 0
        For Each istItem As Xceed.Grid.DataRow In GetSelectedSubGroups()
            y += istItem.Height
        Next

        Dim yFooter As Integer = 0
        For Each istItem As Xceed.Grid.Row In ParentGroup.FooterRows
            yFooter += istItem.Height
        Next

        Return Me.Height + y + yFooter
    End Function

    ''' <summary>
    ''' True when the pointer lies in the band that starts at this header's top and extends
    ''' GetGroupHeight pixels down, so hovering the group's rows counts as hovering the header.
    ''' </summary>
    Private ReadOnly Property IsHover As Boolean
        Get
            Dim recHover As Rectangle = Me.ClientRectangle
            recHover.Height = GetGroupHeight()
            Return recHover.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    ''' <summary>
    ''' This and the next three properties test the current cursor position, not any event argument,
    ''' against rectangles from the latest paint.
    ''' </summary>
    Private ReadOnly Property IsInfoHover As Boolean
        Get
            Return _rectInfo.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Private ReadOnly Property IsDoneHover As Boolean
        Get
            Return _rectDone.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Private ReadOnly Property IsTitleInfoHover As Boolean
        Get
            Return _rectTextInfo.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Private ReadOnly Property IsTitleDoneHover As Boolean
        Get
            Return _rectTextDone.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used by CreateInstance; only the base copy runs, so this class's titles, texts, colour and
    ''' visibility flags on the new row start at their declared defaults.
    ''' </summary>
    Public Sub New(template As CustomGroupManagerRow)
        MyBase.New(template)
    End Sub

    ''' <summary>
    ''' Create Instance
    ''' </summary>
    Protected Overrides Function CreateInstance() As Xceed.Grid.Row
        ' Returning this type from the template copy keeps the custom painting and click handling
        ' on each copied header.
        Return New CustomGroupManagerRow(Me)
    End Function

    ''' <summary>
    ''' Update
    ''' </summary>
    Public Sub Update() Handles MyBase.MouseMove, MyBase.MouseLeave
        ' Runs on every mouse move over the row and when the mouse leaves it; the grid is asked to
        ' update its rectangles only when the row is attached to one.
        If ParentGrid IsNot Nothing Then
            ParentGrid.UpdateRectangles()
        End If
    End Sub

    ''' <summary>
    ''' Paint Foreground
    ''' </summary>
    Protected Overrides Sub PaintForeground(e As Xceed.Grid.GridPaintEventArgs)
        ' Layout must come first: every draw call below and every hover test reads the rectangles
        ' set here. This overload only measures and draws nothing.
        PaintBackground(e.Graphics, e.ClientRectangle)

        If IsEnableGroupsCollapsed Then
            PaintExpand(e, _rectClickExpand)
        End If

        PaintTitle(e, _rectClickTitle, ParentGroup.Title)
        ' Title2 goes into the right-aligned rectangle with the row fore colour, while Title3 goes
        ' into the rectangle right after the group title with ForeColorTitle3; the rectangle names
        ' are crossed relative to the properties.
        PaintTitle(e, _rectClickTitle3, Title2)
        PaintTitle2(e, _rectClickTitle2, Title3)

        If IsInfoVisible Then
            PaintInfo(e)
        End If

        If IsDoneVisible Then
            PaintDone(e)
        End If
    End Sub

    ''' <summary>
    ''' Layout example: a 400-pixel row with a 16-pixel expand icon gives a 20-pixel left margin; if
    ''' Title2 measures 60 it reserves 65 at the right, so _rectClickTitle3 starts at x 335, and
    ''' with a 16-pixel info icon the group title gets 400-20-16-65 = 299 pixels.
    ''' </summary>
    Private Sub PaintBackground(ByVal e As Graphics, ByVal r As Rectangle)
        Dim xWidthTitle3 As Integer = PaintTitleM(e, Title2)
        Dim xWidthTitleM As Integer = PaintTitleM(e, Title3)
        Dim xnodeMargin As Integer = ImgExpand.Width + 4

        ' Margin at left Expand
        Dim szText As SizeF = e.MeasureString(ParentGroup.Title, Font)
        ' Vertical offset that centres one line of the group title's font in the row; all title
        ' rectangles share it.
        Dim yPos As Integer = CInt((r.Height - szText.Height) \ 2)

        _rectClickExpand = New Rectangle(3, CInt(r.Height - ImgExpand.Height) \ 2, ImgExpand.Width, ImgExpand.Height)
        _rectClickTitle3 = New Rectangle(r.Width - xWidthTitle3, yPos, xWidthTitle3, CInt(szText.Height))
        _rectClickTitle = New Rectangle(r.X + xnodeMargin, yPos, r.Width - xnodeMargin - ImgInfo.Width - _rectClickTitle3.Width, CInt(szText.Height))
        ' The info icon sits right after the title text, held at the title rectangle's right edge
        ' when the text is wider, with its bottom aligned to the title's bottom.
        _rectInfo = New Rectangle(CInt(_rectClickTitle.X + Math.Min(szText.Width, _rectClickTitle.Width)), _rectClickTitle.Y + _rectClickTitle.Height - ImgInfo.Height, ImgInfo.Width, ImgInfo.Height)
        ' Unlike the info icon, this start is not capped, so a long group title can push Title3
        ' past the title rectangle.
        _rectClickTitle2 = New Rectangle(CInt(_rectClickTitle.X + szText.Width), yPos, xWidthTitleM, CInt(szText.Height))

        ' A missing TextInfo or TextDone leaves a zero-width text rectangle, so the next icon sits
        ' directly after the previous element and that text area can never be hovered.
        Dim xTextInfoWidth = 0
        Dim xTextDoneWidth = 0

        If Not String.IsNullOrEmpty(TextInfo) Then
            Dim szTextInfo As SizeF = e.MeasureString(TextInfo, Font)
            xTextInfoWidth = CInt(szTextInfo.Width)
        End If

        If Not String.IsNullOrEmpty(TextDone) Then
            Dim szTextDone As SizeF = e.MeasureString(TextDone, Font)
            xTextDoneWidth = CInt(szTextDone.Width)
        End If


        ' Action elements are chained left to right: info icon, info text, done icon, done text,
        ' each starting where the previous one ends.
        _rectTextInfo = New Rectangle(_rectInfo.X + _rectInfo.Width, _rectClickTitle.Y, xTextInfoWidth, _rectClickTitle.Height)
        ' The done icon's top is derived from the title height alone, not offset by the title's Y;
        ' e.g. a 16-pixel title and an 11-pixel icon give CInt((16-11)/1.7) = 3.
        _rectDone = New Rectangle(_rectTextInfo.X + _rectTextInfo.Width, CInt((_rectClickTitle.Height - ImgDone.Height) / 1.7), ImgDone.Width, ImgDone.Height)
        _rectTextDone = New Rectangle(_rectDone.X + _rectDone.Width, _rectClickTitle.Y, xTextDoneWidth, _rectClickTitle.Height)
    End Sub

    ''' <summary>
    ''' Returns the measured width plus 5 pixels of padding, or 0 for a null or empty title, so its
    ''' rectangle collapses and the group title gets the space.
    ''' </summary>
    Private Function PaintTitleM(ByVal e As Graphics, ByVal title As String) As Integer
        Dim xWidth As Integer = 0

        If Not String.IsNullOrEmpty(title) Then
            Dim sz = e.MeasureString(title, Font)
            xWidth = CInt(sz.Width + 5)
        End If

        Return xWidth
    End Function

    Private Sub PaintTitle(e As Xceed.Grid.GridPaintEventArgs, r As Rectangle, title As String)
        Using foreground_brush As Brush = New SolidBrush(ForeColor)
            PaintText(e, r, title, foreground_brush, Font)
        End Using
    End Sub

    Private Sub PaintTitle2(e As Xceed.Grid.GridPaintEventArgs, r As Rectangle, title As String)
        Using foreground_brush As Brush = New SolidBrush(ForeColorTitle3)
            PaintText(e, r, title, foreground_brush, Font)
        End Using
    End Sub

    ''' <summary>
    ''' Null or empty text draws nothing; the row's own string format supplies alignment and other
    ''' layout settings inside the rectangle.
    ''' </summary>
    Private Sub PaintText(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal r As Rectangle, text As String, txtBrush As Brush, txtFont As Font)
        If String.IsNullOrEmpty(text) Then
            Return
        End If

        Using string_format As StringFormat = Me.GetStringFormatToPaint()
            e.Graphics.DrawString(text, txtFont, txtBrush, r, string_format)
        End Using
    End Sub


    Private Sub PaintExpand(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal r As Rectangle)
        ' IIf evaluates both branches, so both icons are loaded on the first paint whatever the
        ' collapsed state.
        Dim img As Image = DirectCast(IIf(ParentGroup.Collapsed, ImgCollapse, ImgExpand), Image)
        e.Graphics.DrawImage(img, r)
    End Sub

    Private Sub PaintInfo(ByVal e As Xceed.Grid.GridPaintEventArgs)
        ' Drawn only while the pointer is over the group; the icon and its label switch to the
        ' hover image and black when the pointer is on either of them, otherwise the normal image
        ' and gray.
        If IsHover Then
            Dim img As Image = DirectCast(IIf(IsInfoHover OrElse IsTitleInfoHover, ImgInfoHover, ImgInfo), Image)
            Dim br As Brush = DirectCast(IIf(IsInfoHover OrElse IsTitleInfoHover, Brushes.Black, Brushes.Gray), Brush)

            e.Graphics.DrawImage(img, _rectInfo)
            PaintText(e, _rectTextInfo, TextInfo, br, New Font(Me.Font, FontStyle.Regular))
        End If
    End Sub

    Private Sub PaintDone(ByVal e As Xceed.Grid.GridPaintEventArgs)
        ' Same hover rules as PaintInfo, applied to the done icon and its label.
        If IsHover Then
            Dim img As Image = DirectCast(IIf(IsDoneHover OrElse IsTitleDoneHover, ImgDoneHover, ImgDone), Image)
            Dim br As Brush = DirectCast(IIf(IsDoneHover OrElse IsTitleDoneHover, Brushes.Black, Brushes.Gray), Brush)

            e.Graphics.DrawImage(img, _rectDone)
            PaintText(e, _rectTextDone, TextDone, br, New Font(Me.Font, FontStyle.Regular))
        End If
    End Sub

    ''' <summary>
    ''' On Click Row
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' Uses the current mouse position, not the event. Info is tested before done; a hidden
        ' action is not clicked. A click anywhere else on the row toggles collapse when enabled.
        If IsInfoVisible AndAlso (IsInfoHover OrElse IsTitleInfoHover) Then
            RaiseClickInfo()
        ElseIf IsDoneVisible AndAlso (IsDoneHover OrElse IsTitleDoneHover) Then
            RaiseClickDone()
        Else
            If _isEnableGroupsCollapsed Then ParentGroup.Collapsed = Not ParentGroup.Collapsed
        End If
    End Sub

    Private Sub RaiseClickInfo()
        RaiseEvent ClickInfo(Me)
    End Sub

    Private Sub RaiseClickDone()
        RaiseEvent ClickDone(Me)
    End Sub

    ''' <summary>
    ''' Is Enable Groups Collapsed
    ''' </summary>
    Public Property IsEnableGroupsCollapsed As Boolean
        Get
            Return _isEnableGroupsCollapsed
        End Get
        Set(value As Boolean)
            _isEnableGroupsCollapsed = value
        End Set
    End Property
End Class
