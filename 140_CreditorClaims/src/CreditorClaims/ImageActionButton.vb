' Draws a Windows Forms button by hand: a background image chosen by mouse state, an optional
' action icon, the text and a focus rectangle. The mouse overrides only set the isHover and isDown
' flags that OnPaint reads. The pressed state takes priority over hover, and the action icon uses
' its hover variant in both states. The three background images load lazily from IconList on first
' access and are cached in protected fields, which a subclass can preset to use other images.
Imports System.Drawing.Drawing2D
Imports OBVEVO.UIBase

Namespace CreditorClaims

Public Class ImageActionButton

    Inherits Button

    Private _actionImage As Image
    Private _actionImageHover As Image
    Protected NormalImage As Image
    Protected HoverImage As Image
    Protected DownImage As Image
    ''' <summary>
    ''' When False, OnPaint draws only the brush fill, icon and text, with no background image.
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
    ''' The image is fetched from IconList once and then kept in NormalImage, so presetting that
    ''' field bypasses IconList.
    ''' </summary>
    Public ReadOnly Property Img As Image
        Get
            If (NormalImage Is Nothing) Then
                NormalImage = IconList.GetImage("FormButton.png")
            End If
            Return NormalImage
        End Get
    End Property

    Public ReadOnly Property ImgHover As Image
        Get
            If (HoverImage Is Nothing) Then
                HoverImage = IconList.GetImage("FormButtonHover.png")
            End If
            Return HoverImage
        End Get
    End Property


    Public ReadOnly Property ImgDown As Image
        Get
            If (DownImage Is Nothing) Then
                DownImage = IconList.GetImage("FormButtonOn.png")
            End If
            Return DownImage
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Only the invalidated clip area is filled before drawing, so the base Button look never
        ' shows through.
        e.Graphics.FillRectangle(BackgroundBrush, e.ClipRectangle)

        Dim curImage = Img
        Dim curImageAction = ActionImage
        If (isHover) Then
            curImage = ImgHover
            curImageAction = ActionImageHover
        End If

        ' Checked after hover, so a pressed button shows the down image even while the pointer is
        ' over it.
        If isDown Then
            curImage = ImgDown
            curImageAction = ActionImageHover
        End If

        If ShowBackground Then
            e.Graphics.DrawImage(curImage, Me.ClientRectangle)
        End If

        Dim textSize = e.Graphics.MeasureString(Text, Me.Font)
        ' Free horizontal space on each side of the centred text. Example: client width 120 and
        ' text width 60 give 30.
        Dim leftTextPosition = (Me.ClientRectangle.Width - textSize.Width) / 2.0F
        Dim textBrush As Brush = New SolidBrush(ForeColor)

        If curImageAction Is Nothing Then
            e.Graphics.DrawString(Me.Text, Me.Font, textBrush, leftTextPosition, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
        ElseIf leftTextPosition < curImageAction.Width Then
            e.Graphics.DrawImage(curImageAction, 7, (Me.ClientRectangle.Height - curImageAction.Height) \ 2)
            If (Not String.IsNullOrEmpty(Text)) Then
                e.Graphics.DrawString(Text, Font, textBrush, curImageAction.Width + 7, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
            End If
        Else
            ' The icon x is the middle of the gap left of the text, (leftTextPosition − icon
            ' width) / 2, shifted by twice the difference between the measured text height and the
            ' font height. Example: gap 30, icon 16 and equal heights give x = 7.
            e.Graphics.DrawImage(curImageAction, 2.0F * (textSize.Height - Font.Height) + (leftTextPosition - curImageAction.Width) / 2.0F, (Me.ClientRectangle.Height - curImageAction.Height) \ 2)
            e.Graphics.DrawString(Me.Text, Me.Font, textBrush, leftTextPosition, (Me.ClientRectangle.Height - textSize.Height) / 2.0F)
        End If
        textBrush.Dispose()

        ' Focus is shown as the standard dotted rectangle, inset 4 pixels on each side.
        If ContainsFocus Then
            Dim dottedPen = New Drawing.Pen(Drawing.Color.Gray, 10)
            dottedPen.DashStyle = DashStyle.Dot

            Dim rc = New Rectangle(4, 4, Size.Width - 8, Size.Height - 8)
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
        ' The flag is cleared before the base click runs, so a repaint caused by a click handler
        ' already shows the released image.
        isDown = False
        MyBase.OnMouseClick(e)
    End Sub
End Class

End Namespace
