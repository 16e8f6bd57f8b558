' Draws the custom "add" toolbar buttons and menu items. A shared settings object measures an item
' and paints its background image and white caption, then an optional "+" glyph and an optional
' drop-down arrow with a separator. CustomToolAdd, CustomMenuAdd and CustomMixedAdd each create
' one CustomToolAddSettings bound to themselves in their constructor and forward CalculateSize to
' it. In PaintForeground they pick the active, hover or pressed image and hand it to Paint. The
' menu and mixed variants turn the arrow part on, while the plain tool turns it off and chooses
' whether the "+" is printed; CustomMixedAdd also splits clicks into an action zone and a
' drop-down zone.
Imports System.Drawing.Font
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

Public Class CustomToolAddSettings

    ''' <summary>
    ''' Bold font used only for the "+" glyph in PaintPlus; each settings instance creates its own.
    ''' </summary>
    Dim fontSimbol As New Font("Segoe UI", 11, FontStyle.Bold)
    Dim _smart As SmartItem
    Dim _is_clip, _isPrintPlus As Boolean
    ''' <summary>
    ''' Fixed item height that CalculateSize returns; the offsets below are pixels relative to the
    ''' item bounds.
    ''' </summary>
    Const height As Integer = 36
    Const x_plus As Integer = 22
    Const y_plus As Integer = 3
    Const add_width As Integer = 38
    ''' <summary>
    ''' Each image is loaded from IconList on first access and then reused from its field.
    ''' </summary>
    Protected _img_clip, _img_active, _img_hover, _img_inactive, _img_press As Image

    Public Sub New(ByVal smart As SmartItem, ByVal is_clip As Boolean, Optional ByVal isPrintPlus As Boolean = True)
        _smart = smart
        _is_clip = is_clip
        _isPrintPlus = isPrintPlus
    End Sub

    Protected ReadOnly Property Action() As Action
        Get
            Return CType(_smart.Tag, Action)
        End Get
    End Property

    Public ReadOnly Property ImageClipWidth() As Integer
        Get
            ' Reserves 14 px for the drop-down arrow when the clip part is on, otherwise 0.
            ' CalculateSize, GetImageClipRectangle and CustomMixedAdd.HitTest all depend on this
            ' value.
            Return IIf(_is_clip, 14, 0)
        End Get
    End Property

    Public ReadOnly Property ImgClip() As Image
        Get
            If (_img_clip Is Nothing) Then _img_clip = IconList.GetImage("TClip.png")
            Return _img_clip
        End Get
    End Property


    Public ReadOnly Property ImgActive() As Image
        Get
            If (_img_active Is Nothing) Then
                _img_active = IconList.GetImage("TAddButton.png")
            End If
            Return _img_active
        End Get
    End Property

    Public ReadOnly Property ImgHover() As Image
        Get
            If (_img_hover Is Nothing) Then
                _img_hover = IconList.GetImage("TAddButtonHover.png")
            End If
            Return _img_hover
        End Get
    End Property

    Public ReadOnly Property ImgInactive() As Image
        Get
            If (_img_inactive Is Nothing) Then _img_inactive = IconList.GetImage("TAddButtonInactive.png")
            Return _img_inactive
        End Get
    End Property

    Public ReadOnly Property ImgPress() As Image
        Get
            If (_img_press Is Nothing) Then _img_press = IconList.GetImage("TAddButtonOn.png")
            Return _img_press
        End Get
    End Property

    ''' <summary>
    ''' Width is the caption width in the item's font plus add_width plus the arrow width. For
    ''' example, a 50-px caption gives 50+38+14=102 with the arrow and 88 without it; the height is
    ''' always 36.
    ''' </summary>
    Public Function CalculateSize(ByVal graphics As Graphics) As Size
        Return New Size(CInt(graphics.MeasureString(_smart.Text, _smart.Font).Width + add_width + ImageClipWidth), height)
    End Function

    ''' <summary>
    ''' With the "+" printed, the caption starts 22 px in and is narrowed by the same amount.
    ''' Without it, the caption starts 16 px in and keeps the full bounds width.
    ''' </summary>
    Private Function GetTextRectangle(ByVal bounds As Rectangle) As Rectangle
        If _isPrintPlus Then
            Return New Rectangle(bounds.X + x_plus, bounds.Y + 1, bounds.Width - x_plus, bounds.Height)
        End If
        Return New Rectangle(bounds.X + x_plus - 6, bounds.Y + 1, bounds.Width, bounds.Height)
    End Function

    ''' <summary>
    ''' Places the arrow 8 px left of the reserved arrow width at the right edge, so bounds X=0 and
    ''' width 102 give X=80. Y is computed from the bounds height alone: the image is centred, then
    ''' moved 3 px down.
    ''' </summary>
    Private Function GetImageClipRectangle(ByVal bounds As Rectangle) As Rectangle
        Return New Rectangle(bounds.X + bounds.Width - ImageClipWidth - 8, CInt((bounds.Height - ImgClip.Height) / 2 + y_plus), ImgClip.Width, ImgClip.Height)
    End Function

    ''' <summary>
    ''' The background is stretched by DrawImage into a rectangle 3 px lower and 7 px narrower than
    ''' the item.
    ''' </summary>
    Private Function GetImageBackgroundRectangle(ByVal bounds As Rectangle) As Rectangle
        Return New Rectangle(bounds.X, bounds.Y + 3, bounds.Width - 7, bounds.Height)
    End Function

    Private Function GetStringFormat() As StringFormat
        Return New StringFormat() With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Near}
    End Function

    ''' <summary>
    ''' The background must be drawn first so the caption, plus and arrow appear over it; the caller
    ''' chooses which state image is passed.
    ''' </summary>
    Public Sub Paint(ByVal e As SmartItemPaintEventArgs, ByVal image_background As Image)
        PaintImage(e, image_background)
        PaintString(e)
        If _isPrintPlus Then
            PaintPlus(e)
        End If
        If _is_clip Then PaintClip(e)
    End Sub


    Private Sub PaintImage(ByVal e As SmartItemPaintEventArgs, ByVal image As Image)
        e.Graphics.DrawImage(image, GetImageBackgroundRectangle(e.Bounds))
    End Sub

    Private Sub PaintString(ByVal e As SmartItemPaintEventArgs)
        Dim rectangle As Rectangle = GetTextRectangle(e.Bounds)
        Using stringFormat As StringFormat = GetStringFormat()
            e.Graphics.DrawString(_smart.Text, _smart.Font, Brushes.White, rectangle, stringFormat)
        End Using
    End Sub

    ''' <summary>
    ''' The "+" is centred in a fixed 26-px column at the left edge, which the 22-px caption offset
    ''' sits against.
    ''' </summary>
    Private Sub PaintPlus(ByVal e As SmartItemPaintEventArgs)
        Using sf As New StringFormat()
            sf.LineAlignment = StringAlignment.Center
            sf.Alignment = StringAlignment.Center
            Dim rect As New Rectangle(e.Bounds.X, e.Bounds.Y, 26, e.Bounds.Height)

            e.Graphics.DrawString("+", fontSimbol, Brushes.White, rect, sf)
        End Using
    End Sub

    ''' <summary>
    ''' After the arrow is drawn, a darker 1-px vertical line and a lighter one beside it are drawn
    ''' 7 and 6 px left of the arrow. They span the background from 1 px below its top to 5 px above
    ''' its bottom.
    ''' </summary>
    Private Sub PaintClip(ByVal e As SmartItemPaintEventArgs)
        Dim rectangle As Rectangle = GetImageClipRectangle(e.Bounds)
        e.Graphics.DrawImageUnscaled(ImgClip, rectangle)
        Dim back_rect As Rectangle = GetImageBackgroundRectangle(e.Bounds)
        Using dark_pen As New Pen(Color.FromArgb(205, 79, 83))
            e.Graphics.DrawLine(dark_pen, rectangle.X - 7, back_rect.Y + 1, rectangle.X - 7, back_rect.Y + back_rect.Height - 5)
        End Using
        Using light_pen As New Pen(Color.FromArgb(232, 113, 117))
            e.Graphics.DrawLine(light_pen, rectangle.X - 6, back_rect.Y + 1, rectangle.X - 6, back_rect.Y + back_rect.Height - 5)
        End Using
    End Sub
End Class

''' <summary>
''' Кнопка добавляения
''' </summary>
''' <remarks></remarks>
Public Class CustomToolAdd
    Inherits Tool

    ''' <summary>
    ''' Set in the constructor; both measuring and painting go through it.
    ''' </summary>
    Property _settings As CustomToolAddSettings

    Public Sub New(ByVal isPrintPlus As Boolean)
        MyBase.New()
        Font = CustomToolSettings.TextFont
        ' The arrow part is off for this tool, so ImageClipWidth is 0 and no arrow or separator is
        ' drawn.
        _settings = New CustomToolAddSettings(Me, False, isPrintPlus)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function

    ''' <summary>
    ''' Pressed wins over hover because it is checked last; with neither state, the active image is
    ''' used.
    ''' </summary>
    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        Dim img As Image = _settings.ImgActive
        If (HasMouseOver) Then img = _settings.ImgHover
        If (HasMouseDown) Then img = _settings.ImgPress

        OnPaint(e, img)
    End Sub

    Protected Sub OnPaint(ByVal e As SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub

End Class


Public Class CustomMenuAdd
    Inherits MenuTool

    Public Sub New()
        MyBase.New()
        Font = CustomToolSettings.TextFont
        ' The arrow is on, and the "+" is printed because the optional parameter defaults to True.
        _settings = New CustomToolAddSettings(Me, True)
    End Sub

    Property _settings As CustomToolAddSettings

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function


    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        Dim img As Image = _settings.ImgActive
        If (HasMouseOver) Then img = _settings.ImgHover
        If (HasMouseDown) Then img = _settings.ImgPress
        OnPaint(e, img)
    End Sub

    Protected Sub OnPaint(ByVal e As SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub

End Class

''' <summary>
''' Элемент меню
''' </summary>
''' <remarks></remarks>
Public Class CustomMixedAdd
    Inherits MixedTool

    Public Sub New()
        MyBase.New()
        Font = CustomToolSettings.TextFont
        _settings = New CustomToolAddSettings(Me, True)
    End Sub

    Property _settings As CustomToolAddSettings

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function


    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        Dim img As Image = _settings.ImgActive
        If (HasMouseOver) Then img = _settings.ImgHover
        If (HasMouseDown) Then img = _settings.ImgPress
        OnPaint(e, img)
    End Sub

    Protected Sub OnPaint(ByVal e As SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub


    ''' <summary>
    ''' Clicks left of the arrow zone run the action and the rest open the drop-down. For a width of
    ''' 102, X up to 102-14-15=73 gives DoAction and anything beyond gives ShowDropDown.
    ''' </summary>
    Public Overrides Function HitTest(ByVal point As Point) As SmartItemSection
        If point.X <= Bounds.Width - _settings.ImageClipWidth - 15 Then
            Return SmartItemSection.DoAction
        End If
        Return SmartItemSection.ShowDropDown
    End Function

End Class
