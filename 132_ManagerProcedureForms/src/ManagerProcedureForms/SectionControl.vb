' Draws one clickable section header and switches its colour, cursor and picture between the
' active, hover and inactive looks. A click on the title or header panel sends the section's
' command to the controller. Mouse moves, mouse leave and every header repaint recompute the look
' from SectionItem.IsCurrent and the cursor position.
Imports System.Drawing.Drawing2D
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class SectionControl

    Private _item As SectionItem
    Private _controller As IController

    Private _activeImage As Image
    Private _inactiveImage As Image
    Private _hoverImage As Image

    Public Enum SectionState
        Active
        NoActive
        Hover
    End Enum

    ''' <summary>
    ''' Starts at the enum default Active, so the constructor's SetState(NoActive) differs from it
    ''' and applies the inactive styling once.
    ''' </summary>
    Private _state As SectionState

    Public Sub New(ByVal section As AMASection, ByVal controller As IController)
        _item = New SectionItem(section)
        _controller = controller
        InitializeComponent()

        lblTitle.Text = _item.Section.Name
        SetState(SectionState.NoActive)
    End Sub

    Private ReadOnly Property IsHover() As Boolean
        Get
            ' Converts the screen cursor position to client coordinates before testing
            ' containment.
            Return ClientRectangle.Contains(PointToClient(Control.MousePosition))
        End Get
    End Property

    Private Sub OnClickLable() Handles lblTitle.Click, pnlHead.Click
        ExecuteCommand()
    End Sub

    Private Sub OnMouseMoveOrLeave() Handles lblTitle.MouseMove, lblTitle.MouseLeave, pnlHead.MouseMove, pnlHead.MouseLeave
        UpdateState()
    End Sub

    Public Sub ExecuteCommand()
        Me.Cursor = Cursors.WaitCursor
        _controller.DoCommand(_item.Section.Command)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub DrawBorders(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pnlHead.Paint
        Dim borderColor As Color = ColorScheme.Instance.BorderColor
        Dim borderWidth As Integer = ColorScheme.Instance.BorderWidth
        Dim lineStyle As ButtonBorderStyle = ButtonBorderStyle.Solid

        If _item.IsCurrent Then
            Using tabPen As New Pen(ColorScheme.Instance.BorderColor)
                DrawTab(e.Graphics, tabPen, pnlHead.Bounds, ColorScheme.Instance.ActiveFill)
            End Using
        Else
            ' The left, top and right widths are 0, so only a bottom line BorderWidth pixels thick
            ' is drawn.
            ControlPaint.DrawBorder(e.Graphics, pnlHead.Bounds, borderColor, 0, lineStyle, borderColor, 0, lineStyle, borderColor, 0, lineStyle, borderColor, borderWidth, lineStyle)
        End If

        ' Re-evaluating on each paint keeps the look in step when the current section changes
        ' elsewhere.
        UpdateState()
    End Sub

    Private Sub UpdateState()
        If _item.IsCurrent Then
            SetState(SectionState.Active)
        Else
            If IsHover Then
                SetState(SectionState.Hover)
            Else
                SetState(SectionState.NoActive)
            End If
        End If
    End Sub

    Private Sub SetState(ByVal state As SectionState)
        ' Styling runs only on a real state change, which limits work during repeated mouse-move
        ' events.
        If _state <> state Then
            _state = state

            If _state = SectionState.Active Then
                lblTitle.ForeColor = ColorScheme.Instance.HighlightTextColor
                Cursor = Cursors.Default

                SetImage(_activeImage)
            ElseIf _state = SectionState.Hover Then
                lblTitle.ForeColor = ColorScheme.Instance.HighlightTextColor
                Cursor = Cursors.Hand

                SetImage(_hoverImage)
            Else
                lblTitle.ForeColor = ColorScheme.Instance.DimTextColor
                Cursor = Cursors.Default

                SetImage(_inactiveImage)
            End If
        End If
    End Sub

    Private Sub SetImage(ByVal image As Image)
        ' A Nothing image is ignored and the current picture stays.
        If image IsNot Nothing AndAlso Not (image.Equals(picImage.Image)) Then
            picImage.Image = image
        End If
    End Sub

    ''' <summary>
    ''' Example: a 100x30 rect at the origin gives a bottom edge at y 26 from x 100 to 4, a corner
    ''' arc in the 8x8 square at (0,18), the left edge up to y 4, a top arc at (0,0), and a top edge
    ''' back to x 100.
    ''' </summary>
    Public Sub DrawTab(ByVal g As Graphics, ByVal pen As Pen, ByVal rect As Rectangle, ByVal fillColor As Color)
        Dim tabWidth As Single = rect.Width
        Dim tabHeight As Single = rect.Height - 4
        Dim x As Single = rect.X
        Dim y As Single = rect.Y

        Dim radius As Single = 4

        Using path As New GraphicsPath

        path.AddLine(x + tabWidth, y + tabHeight, x + radius, y + tabHeight)
        path.AddArc(x, y + tabHeight - radius * 2, radius * 2, radius * 2, 90, 90)
        path.AddLine(x, y + tabHeight - radius * 2, x, y + radius)
        path.AddArc(x, y, radius * 2, radius * 2, 180, 90)
        path.AddLine(x + radius, y, x + tabWidth, y)

        Using fillBrush As New SolidBrush(fillColor)
            g.FillPath(fillBrush, path)
        End Using
        ' The path is never closed, so the right side gets fill but no stroke.
        g.DrawPath(pen, path)

        End Using
    End Sub
End Class
End Namespace
