' Two owner-drawn WinForms buttons paint a stretched state bitmap, an optional action icon and
' centred text in place of the standard button look. Each keeps hover and down flags that its
' mouse overrides update. OnPaint reads these flags to choose between the normal, hover and
' pressed bitmaps, which are loaded from IconList on first use and cached. StandardImageButton and
' RedImageButton share the same logic and differ only in bitmap names and the inset of the focus
' frame.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
  ''' <summary>
  ''' Button drawn with the standard FormButton bitmaps; set ActionImage and ActionImageHover to
  ''' show an icon beside the text.
  ''' </summary>
  Public Class StandardImageButton
    Inherits System.Windows.Forms.Button

    Private _actionImage As Image
    Private _actionImageHover As Image


    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Icon drawn in the normal state; Nothing means text only.
    ''' </summary>
    Public Property ActionImage() As Image
      Get
        Return _actionImage
      End Get
      Set(ByVal value As Image)
        _actionImage = value
      End Set
    End Property
    ''' <summary>
    ''' Icon used both while hovering and while pressed; if it is left Nothing, those states draw
    ''' centred text with no icon.
    ''' </summary>
    Public Property ActionImageHover() As Image
      Get
        Return _actionImageHover
      End Get
      Set(ByVal value As Image)
        _actionImageHover = value
      End Set
    End Property


    ''' <summary>
    ''' Cache fields for the lazily loaded state bitmaps; because they are Protected, a subclass can
    ''' fill them before first use to replace the IconList images.
    ''' </summary>
    Protected _img As Image
    Protected _imgHover As Image
    Protected _imgDown As Image

    ''' <summary>
    ''' Loads FormButton.png from IconList on first access and returns the cached image afterwards;
    ''' a Nothing result is fetched again on the next call.
    ''' </summary>
    Public ReadOnly Property Img() As Image
      Get
        If _img Is Nothing Then
          _img = IconList.GetImage("FormButton.png")
        End If
        Return _img
      End Get
    End Property

    Public ReadOnly Property ImgHover() As Image
      Get
        If _imgHover Is Nothing Then
          _imgHover = IconList.GetImage("FormButtonHover.png")
        End If
        Return _imgHover
      End Get
    End Property

    Public ReadOnly Property ImgDown() As Image
      Get
        If _imgDown Is Nothing Then
          _imgDown = IconList.GetImage("FormButtonOn.png")
        End If
        Return _imgDown
      End Get
    End Property
    ''' <summary>
    ''' When False, the state bitmap is skipped and only the background, icon and text are painted.
    ''' </summary>
    Public ShowImage As Boolean = True
    Public BackBrush As Brush = SystemBrushes.Control
    ''' <summary>
    ''' Pressed state takes priority over hover in OnPaint because it is checked second.
    ''' </summary>
    Private hover As Boolean = False
    Private down As Boolean = False


    ''' <summary>
    ''' Paint order is the background brush, then the state image stretched over the client rectangle,
    ''' then the action image and text, then the focus frame.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
      ' Fills only pe.ClipRectangle, the area being repainted, whereas the state bitmap below is
      ' stretched over the whole client rectangle.
      pe.Graphics.FillRectangle(Me.BackBrush, pe.ClipRectangle)

      Dim btnImg As Image = Img
      Dim actionImgBtn As Image = ActionImage

      If hover Then
        btnImg = ImgHover
        actionImgBtn = ActionImageHover
      End If
      ' Checked after hover, so a pressed button shows the pressed bitmap even while hovered;
      ' pressing also switches to ActionImageHover.
      If down Then
        btnImg = ImgDown
        actionImgBtn = ActionImageHover
      End If

      If ShowImage = True Then pe.Graphics.DrawImage(btnImg, Me.ClientRectangle)
      Dim tx As SizeF = pe.Graphics.MeasureString(Me.Text, Me.Font)
      ' tX_new is the left edge that centres the text horizontally; it goes negative when the text
      ' is wider than the client area.
      Dim tX_new As Single = (Me.ClientRectangle.Width - tx.Width) / 2
      Dim imgb As New SolidBrush(ForeColor)

      If actionImgBtn Is Nothing Then
        ' With no icon, the text is centred both ways using its measured size.
        pe.Graphics.DrawString(Me.Text, Me.Font, imgb, tX_new, ((Me.ClientRectangle.Height - tx.Height) / 2))
      Else
        ' When the centred text would start left of the action image's width, the image is pinned
        ' 7 px from the left and the text follows it. Example: client width 100 and text width 40
        ' give tX_new 30. A 32-px image (30 < 32) goes at x 7 with the text at x 39. A 16-px image
        ' keeps the text centred and sits in the gap before it.
        If tX_new < actionImgBtn.Width Then
          pe.Graphics.DrawImage(actionImgBtn, 7, (Me.ClientRectangle.Height - actionImgBtn.Height) \ 2)
          If String.IsNullOrEmpty(Me.Text) = False Then
            pe.Graphics.DrawString(Me.Text, Me.Font, imgb, actionImgBtn.Width + 7, ((Me.ClientRectangle.Height - tx.Height) / 2))
          End If
        Else
          ' The icon is centred in the gap left of the text, shifted right by twice the difference
          ' between the measured text height and Font.Height. Example: tX_new 40, a 16-px icon,
          ' measured height 15 and Font.Height 13 give x = 2 * 2 + (40 - 16) / 2 = 16.
          pe.Graphics.DrawImage(actionImgBtn, 2 * (tx.Height - Me.Font.Height) + (tX_new - actionImgBtn.Width) / 2, (Me.ClientRectangle.Height - actionImgBtn.Height) \ 2)
          pe.Graphics.DrawString(Me.Text, Me.Font, imgb, tX_new, ((Me.ClientRectangle.Height - tx.Height) / 2))
        End If
      End If
      imgb.Dispose()

      ' The focus frame is inset 4 px on every side, so a 100 x 30 button gets a 92 x 22 frame at
      ' (4,4).
      If ContainsFocus Then
        Dim pen1 As New Pen(Color.Gray, 10)
        pen1.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        Dim drawRect As New Rectangle(4, 4, Me.Size.Width - 8, Me.Size.Height - 8)
        Windows.Forms.ControlPaint.DrawFocusRectangle(pe.Graphics, drawRect)
        pen1.Dispose()
      End If
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
      MyBase.OnMouseEnter(e)
      Me.hover = True
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
      MyBase.OnMouseLeave(e)
      hover = False
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseDown(e)
      down = True
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseUp(e)
      down = False
    End Sub
    ''' <summary>
    ''' down is cleared before the base raises Click, so Click handlers see the button as released.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
      down = False
      MyBase.OnMouseClick(e)
    End Sub

  End Class

  ''' <summary>
  ''' Same painting and mouse-state logic as StandardImageButton, using the FormRedButton bitmaps.
  ''' </summary>
  Public Class RedImageButton
    Inherits System.Windows.Forms.Button

    Private _actionImage As Image
    Private _actionImageHover As Image


    Public Sub New()
      MyBase.New()
    End Sub
    Public Property ActionImage() As Image
      Get
        Return _actionImage
      End Get
      Set(ByVal value As Image)
        _actionImage = value
      End Set
    End Property
    Public Property ActionImageHover() As Image
      Get
        Return _actionImageHover
      End Get
      Set(ByVal value As Image)
        _actionImageHover = value
      End Set
    End Property


    Protected _img As Image
    Protected _imgHover As Image
    Protected _imgDown As Image

    ''' <summary>
    ''' Lazily loads and caches FormRedButton.png in the same way as the standard button's Img.
    ''' </summary>
    Public ReadOnly Property Img() As Image
      Get
        If _img Is Nothing Then
          _img = IconList.GetImage("FormRedButton.png")
        End If
        Return _img
      End Get
    End Property

    Public ReadOnly Property ImgHover() As Image
      Get
        If _imgHover Is Nothing Then
          _imgHover = IconList.GetImage("FormRedButtonHover.png")
        End If
        Return _imgHover
      End Get
    End Property

    Public ReadOnly Property ImgDown() As Image
      Get
        If _imgDown Is Nothing Then
          _imgDown = IconList.GetImage("FormRedButtonOn.png")
        End If
        Return _imgDown
      End Get
    End Property
    Public ShowImage As Boolean = True
    Public BackBrush As Brush = SystemBrushes.Control
    Private hover As Boolean = False
    Private down As Boolean = False


    ''' <summary>
    ''' Paints the same layout as StandardImageButton.OnPaint; only the focus frame inset differs.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
      pe.Graphics.FillRectangle(Me.BackBrush, pe.ClipRectangle)

      Dim btnImg As Image = Img
      Dim actionImgBtn As Image = ActionImage

      If hover Then
        btnImg = ImgHover
        actionImgBtn = ActionImageHover
      End If
      If down Then
        btnImg = ImgDown
        actionImgBtn = ActionImageHover
      End If

      If ShowImage = True Then pe.Graphics.DrawImage(btnImg, Me.ClientRectangle)
      Dim tx As SizeF = pe.Graphics.MeasureString(Me.Text, Me.Font)
      Dim tX_new As Single = (Me.ClientRectangle.Width - tx.Width) / 2
      Dim imgb As New SolidBrush(ForeColor)

      If actionImgBtn Is Nothing Then
        pe.Graphics.DrawString(Me.Text, Me.Font, imgb, tX_new, ((Me.ClientRectangle.Height - tx.Height) / 2))
      Else
        If tX_new < actionImgBtn.Width Then
          pe.Graphics.DrawImage(actionImgBtn, 7, (Me.ClientRectangle.Height - actionImgBtn.Height) \ 2)
          If String.IsNullOrEmpty(Me.Text) = False Then
            pe.Graphics.DrawString(Me.Text, Me.Font, imgb, actionImgBtn.Width + 7, ((Me.ClientRectangle.Height - tx.Height) / 2))
          End If
        Else
          pe.Graphics.DrawImage(actionImgBtn, 2 * (tx.Height - Me.Font.Height) + (tX_new - actionImgBtn.Width) / 2, (Me.ClientRectangle.Height - actionImgBtn.Height) \ 2)
          pe.Graphics.DrawString(Me.Text, Me.Font, imgb, tX_new, ((Me.ClientRectangle.Height - tx.Height) / 2))
        End If
      End If
      imgb.Dispose()

      If ContainsFocus Then
        Dim pen1 As New Pen(Color.Gray, 10)
        pen1.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        ' Inset of 3 px per side, one less than StandardImageButton: a 100 x 30 button gets a 94 x
        ' 24 frame at (3,3).
        Dim drawRect As New Rectangle(3, 3, Me.Size.Width - 6, Me.Size.Height - 6)
        Windows.Forms.ControlPaint.DrawFocusRectangle(pe.Graphics, drawRect)
        pen1.Dispose()
      End If
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
      MyBase.OnMouseEnter(e)
      Me.hover = True
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
      MyBase.OnMouseLeave(e)
      hover = False
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseDown(e)
      down = True
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
      MyBase.OnMouseUp(e)
      down = False
    End Sub
    ''' <summary>
    ''' Clearing down before the base call means Click handlers see the released state, as in
    ''' StandardImageButton.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
      down = False
      MyBase.OnMouseClick(e)
    End Sub

  End Class

End Namespace
