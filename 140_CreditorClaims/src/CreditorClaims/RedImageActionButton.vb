' Hand-drawn button matching ImageActionButton, but with red background images loaded lazily from
' IconList. OnPaint chooses the background and action icon from the isHover and isDown flags set
' by the mouse overrides. The pressed state takes priority, and the hover icon is used for both
' states. Text is centred unless the icon does not fit in the space to its left, in which case
' icon and text are left-aligned. The focus rectangle is inset 3 pixels rather than 4.
Imports System.Drawing.Drawing2D
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class RedImageActionButton
    Inherits Button

    Private _actionImage As Image
    Private _actionImageHover As Image
    Protected NormalImage As Image
    Protected HoverImage As Image
    Protected DownImage As Image
    ''' <summary>
    ''' When False, only the brush fill, icon and text are drawn, with no red background image.
    ''' </summary>
    Public ShowBackground As Boolean = True
    Public BackgroundBrush As Brush = SystemBrushes.Control

    Public Property ActionImage As Image
        Get
            Return _actionImage
        End Get
        Set
            _actionImage = Value
        End Set
    End Property

    Public Property ActionImageHover As Image
        Get
            Return _actionImageHover
        End Get
        Set
            _actionImageHover = Value
        End Set
    End Property


    ''' <summary>
    ''' Fetched from IconList on first access and cached in NormalImage; a value preset by a
    ''' subclass is used instead.
    ''' </summary>
    Public ReadOnly Property Img As Image
        Get
            If (NormalImage Is Nothing) Then
                NormalImage = IconList.GetImage("FormRedButton.png")
            End If
            Return NormalImage
        End Get
    End Property

    Public ReadOnly Property ImgHover As Image
        Get
            If (HoverImage Is Nothing) Then
                HoverImage = IconList.GetImage("FormRedButtonHover.png")
            End If
            Return HoverImage
        End Get
    End Property


    Public ReadOnly Property ImgDown As Image
        Get
            If (DownImage Is Nothing) Then
                DownImage = IconList.GetImage("FormRedButtonOn.png")
            End If
            Return DownImage
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' The clip area is filled first, so nothing from the base Button painting remains visible.
        e.Graphics.FillRectangle(BackgroundBrush, e.ClipRectangle)

        Dim curImage = Img
        Dim curImageAction = ActionImage

        If (isHover) Then
            curImage = ImgHover
            curImageAction = ActionImageHover
        End If

        ' Evaluated after hover, so while pressed the down image and hover icon are shown
        ' regardless of hover.
        If isDown Then
            curImage = ImgDown
            curImageAction = ActionImageHover
        End If

        If ShowBackground Then
            e.Graphics.DrawImage(curImage, Me.ClientRectangle)
        End If

        Dim textSize = e.Graphics.MeasureString(Me.Text, Me.Font)
        ' Half of the horizontal space left over by the text. Example: width 100 and text 40 give
        ' 30.
        Dim leftTextPosition As Single = (Me.ClientRectangle.Width - textSize.Width) / 2.0F
        Dim textBrush As Brush = New SolidBrush(Me.ForeColor)

        If curImageAction Is Nothing Then
            e.Graphics.DrawString(Me.Text, Me.Font, textBrush, leftTextPosition, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
        ElseIf leftTextPosition < curImageAction.Width Then
            e.Graphics.DrawImage(curImageAction, 7, (Me.ClientRectangle.Height - curImageAction.Height) \ 2)
            If (Not String.IsNullOrEmpty(Text)) Then
                e.Graphics.DrawString(Me.Text, Me.Font, textBrush, curImageAction.Width + 7, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
            End If
        Else
            ' The icon is centred in the gap left of the centred text, then offset by twice the
            ' measured-height minus font-height difference. Example: gap 30, icon 16 and equal
            ' heights give x = 7.
            e.Graphics.DrawImage(curImageAction, 2.0F * (textSize.Height - Me.Font.Height) + (leftTextPosition - curImageAction.Width) / 2.0F, (Me.ClientRectangle.Height - curImageAction.Height) \ 2)
            e.Graphics.DrawString(Me.Text, Me.Font, textBrush, leftTextPosition, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
        End If
        textBrush.Dispose()

        If ContainsFocus Then
            Dim dottedPen = New Drawing.Pen(Drawing.Color.Gray, 10)
            dottedPen.DashStyle = DashStyle.Dot

            ' The focus rectangle is inset 3 pixels on every side. Example: a 100×30 button gives
            ' a rectangle from (3,3) sized 94×24.
            Dim rc = New Rectangle(3, 3, Size.Width - 6, Size.Height - 6)
            ControlPaint.DrawFocusRectangle(e.Graphics, rc)
            dottedPen.Dispose()
        End If

    End Sub

    Private isHover As Boolean = False
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        isHover = True
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        isHover = False
    End Sub

    Private isDown As Boolean = False
    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        isDown = True
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(mevent)
        isDown = False
    End Sub
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        ' Cleared before the base click handling, so anything repainted from the Click event
        ' already uses the released image.
        isDown = False
        MyBase.OnMouseClick(e)
    End Sub
End Class

End Namespace
