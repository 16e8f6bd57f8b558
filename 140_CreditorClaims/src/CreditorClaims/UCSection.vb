' Draws one clickable section header and runs the section's command when clicked. The constructor
' wraps the section in a SectionModel and sets the title. Paint and mouse events then call
' UpdateStateByMouse, which picks Active, Hover or NoActive and passes it to SetPictures.
' SetPictures changes the label colour, cursor and picture only when the state actually differs.
' The current section gets a filled rounded border; the others get a single edge line.
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace CreditorClaims
Public Class UCSection

#Region " Declarations "

    Private _SectionPresenter As SectionModel
    Private _Controller As OBVEVO.UIBase.IController

    Private imgInActive As Image
    Private imgActive As Image
    Private imgHover As Image

    ''' <summary>
    ''' Starts as Active, the enum's zero value. The constructor's SetPictures(NoActive) therefore
    ''' passes the change check and applies the inactive look; passing Active there would change
    ''' nothing.
    ''' </summary>
    Private _state As ViewState

#End Region '  Declarations

#Region " Ctor "

    Public Sub New(ByVal section As OBVEVO.UI.AMASection, ByVal controller As OBVEVO.UIBase.IController)

        _SectionPresenter = New SectionModel(section)
        _Controller = controller

        Me.InitializeComponent()

        Me.lblTitle.Text = _SectionPresenter.Section.Name
        SetPictures(ViewState.NoActive)

    End Sub

#End Region ' Ctor

#Region " Shared data "

    Public Enum ViewState

        Active
        NoActive
        Hover

    End Enum

#End Region '  Shared data

#Region " Properties "

    Private ReadOnly Property IsHover() As Boolean
        Get
            ' MousePosition is in screen coordinates, so it is converted to client coordinates
            ' before the test. A pointer over the child label or panel still counts as inside.
            Return (Me.ClientRectangle.Contains(Me.PointToClient(MousePosition)))
        End Get
    End Property

#End Region ' Properties

#Region " Helpers "

    Private Sub _SubTitle_Click() Handles lblTitle.Click, pnlHead.Click

        ExecuteCommand()

    End Sub

    ''' <summary>
    ''' Both MouseMove and MouseLeave land here, so the state is recomputed on every pointer move.
    ''' SetPictures keeps this cheap by ignoring repeated states.
    ''' </summary>
    Private Sub _Panel_MouseLeave() Handles lblTitle.MouseMove, lblTitle.MouseLeave, pnlHead.MouseMove, pnlHead.MouseLeave

        UpdateStateByMouse()

    End Sub

    Public Sub ExecuteCommand()

        ' The wait cursor shows while the controller runs the command synchronously, and the
        ' default cursor is restored afterwards.
        Cursor = Cursors.WaitCursor
        _Controller.DoCommand(_SectionPresenter.Section.Command)
        Cursor = Cursors.Default

    End Sub

    Private Sub _Panel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pnlHead.Paint

        Dim bcolor As Color = Theme.Instance.BorderColor
        Dim pwidth As Integer = Theme.Instance.BorderWidth
        Dim bstyle As ButtonBorderStyle = ButtonBorderStyle.Solid

        If _SectionPresenter.IsCurrent Then
            ' Подсветка выбранного раздела
            Using borderPen As New Pen(Theme.Instance.BorderColor)
                Me.DrawRoundedBorder(e.Graphics, borderPen, pnlHead.Bounds, Theme.Instance.HoverFillColor)
            End Using

        Else

            ' The left, top and bottom widths are 0 and only the right edge gets pwidth, so a
            ' non-current header shows a single vertical line on its right.
            ControlPaint.DrawBorder(e.Graphics, Me.pnlHead.Bounds, bcolor, 0, bstyle,
                                                 bcolor, 0, bstyle, bcolor, pwidth, bstyle,
                                                 bcolor, 0, bstyle)

        End If

        ' Re-evaluating here lets the look follow IsCurrent on repaints that come without any
        ' mouse event.
        UpdateStateByMouse()

    End Sub

    Private Sub UpdateStateByMouse()

        If _SectionPresenter.IsCurrent Then

            SetPictures(ViewState.Active)

        ElseIf IsHover Then

            SetPictures(ViewState.Hover)

        Else

            SetPictures(ViewState.NoActive)

        End If

    End Sub

    Private Sub SetPictures(ByVal state As ViewState)

        If Not _state = state Then

            _state = state

            If _state = ViewState.Active Then

                Me.lblTitle.ForeColor = Theme.Instance.TextColor
                Me.Cursor = Cursors.Default
                SetImage(Me.imgInActive)

            ElseIf _state = ViewState.Hover Then

                Me.lblTitle.ForeColor = Theme.Instance.TextColor
                Me.Cursor = Cursors.Hand
                SetImage(Me.imgHover)

            Else

                Me.lblTitle.ForeColor = Theme.Instance.InactiveTextColor
                Me.Cursor = Cursors.Default
                SetImage(Me.imgActive)

            End If

        End If

    End Sub

    Private Sub SetImage(ByVal image As Image)

        ' Skips Nothing and the image already shown, so repeated updates do not reassign the
        ' PictureBox.
        If Not image Is Nothing Then

            If Not image.Equals(Me.picImage.Image) Then

                Me.picImage.Image = image

            End If

        End If

    End Sub

#End Region ' Helpers

#Region " Draw methods "

    ''' <summary>
    ''' Builds an open path: the bottom edge from the right end leftward, a quarter arc at the
    ''' bottom-left, the left side upward, a quarter arc at the top-left, then the top edge to the
    ''' right end. Only the left corners are rounded and DrawPath leaves the right side unstroked,
    ''' while FillPath fills the enclosed area. For a 200x40 rect at the origin, the bottom edge is
    ''' at y 36 and each arc uses an 8x8 box.
    ''' </summary>
    Public Sub DrawRoundedBorder(ByVal graphics As Graphics, ByVal pen As Pen, ByVal rect As Rectangle, ByVal fillColor As Color)

        Dim linearWidth As Single = rect.Width
        Dim linearHeight As Single = rect.Height - 4

        Dim linearX As Single = rect.X
        Dim linearY As Single = rect.Y

        Dim arc As Single = 4

        Dim path As New GraphicsPath()

        path.AddLine(linearX + linearWidth, linearY + linearHeight, linearX + arc, linearY + linearHeight)
        path.AddArc(linearX, linearY + linearHeight - arc * 2, arc * 2, arc * 2, 90, 90)
        path.AddLine(linearX, linearY + linearHeight - (arc * 2), linearX, linearY + arc)
        path.AddArc(linearX, linearY, arc * 2, arc * 2, 180, 90)
        path.AddLine(linearX + arc, linearY, linearX + linearWidth, linearY)

        Using fillBrush As New System.Drawing.SolidBrush(fillColor)
            graphics.FillPath(fillBrush, path)
        End Using
        graphics.DrawPath(pen, path)

        path.Dispose()

    End Sub

#End Region ' Draw methods

End Class
End Namespace
