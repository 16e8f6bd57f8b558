' Lays out and paints standard toolbar items from their SmartItem: an icon at the left, the
' caption after it and, when the clip flag is set, a small down-arrow at the right.
' CustomToolSettings keeps the item it draws for and is called from the owner's CalculateSize and
' PaintForeground. On mouse-over it switches to a hover icon and dark-gray text. CustomTool is the
' arrow-less tool built on it.
Imports System.Drawing.Font
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

Public Class CustomToolSettings
    ''' <summary>Высота меню</summary>
    Public Const HEIGHT = 36
    ''' <summary>
    ''' Shared font that each custom tool assigns to itself in its constructor, so every measurement
    ''' uses the same typeface.
    ''' </summary>
    Public Shared TextFont As New Font("Segoe UI", 12, FontStyle.Regular)

    Dim _smart As SmartItem
    Dim _is_clip As Boolean
    Protected _img_hover, _img_clip As Image

    Public Sub New(ByVal smart As SmartItem, ByVal is_clip As Boolean)
        _smart = smart
        _is_clip = is_clip
    End Sub

    Protected ReadOnly Property Action() As Action
        Get
            Return CType(_smart.Tag, Action)
        End Get
    End Property

    ''' <summary>
    ''' The hover icon name is the action's image name with ".png" replaced by "2.png", so
    ''' "Save.png" becomes "Save2.png"; if that image is not found, the item's normal image is used.
    ''' With no Action in Tag or an empty image name it returns Nothing, and it tries again on the
    ''' next call.
    ''' </summary>
    Protected ReadOnly Property ImgHover() As Image
        Get
            If (_img_hover Is Nothing) AndAlso (Not Action Is Nothing AndAlso Not String.IsNullOrEmpty(Action.ImageName)) Then
                Dim file_name As String = Action.ImageName.Replace(".png", "2.png")
                _img_hover = IconList.GetImage(file_name)

                If (_img_hover Is Nothing) Then
                    _img_hover = _smart.Image
                End If
            End If
            Return _img_hover
        End Get
    End Property

    Protected ReadOnly Property ImgClip() As Image
        Get
            If (_img_clip Is Nothing) AndAlso Not Action Is Nothing Then
                ' The arrow image is loaded only once the item's Tag holds an Action.
                _img_clip = IconList.GetImage("TDownArrowSmall.png")
            End If
            Return _img_clip
        End Get
    End Property

    Public ReadOnly Property ImageWidth() As Integer
        Get
            If Not _smart.Image Is Nothing Then _
                Return _smart.Image.Width
            ' Items without an image still reserve 3 px before the caption.
            Return 3
        End Get
    End Property

    Public ReadOnly Property ImageClipWidth() As Integer
        Get
            Return IIf(_is_clip, 14, 0)
        End Get
    End Property

    Public Function CalculateSize(ByVal graphics As Graphics) As Size
        ' Width is caption plus image width plus arrow width plus 4, so a 60-px caption, a 16-px
        ' icon and the arrow give 60+16+14+4=94. The height is fixed at 36.
        Return New Size(CInt(graphics.MeasureString(_smart.Text, _smart.Font).Width + ImageWidth + ImageClipWidth + 4), HEIGHT)
    End Function

    Private Function GetImageRectangle(ByVal bounds As Rectangle) As Rectangle
        ' The rectangle is sized from the normal image, falling back to the hover image when there
        ' is none; Y centres it within the bounds height plus 1 px.
        Dim img As Image = If(_smart.Image, ImgHover)
        Return New Rectangle(bounds.X + 2, CInt((bounds.Height - img.Height) / 2 + 1), img.Width, img.Height)
    End Function

    Private Function GetTextRectangle(ByVal bounds As Rectangle) As Rectangle
        ' The caption begins right after the image width and is shortened by both the image and
        ' arrow widths.
        Return New Rectangle(bounds.X + ImageWidth, bounds.Y + 1, bounds.Width - ImageWidth - ImageClipWidth, bounds.Height)
    End Function

    Private Function GetImageClipRectangle(ByVal bounds As Rectangle) As Rectangle
        ' The arrow sits 2 px left of the reserved 14 px at the right edge.
        Return New Rectangle(bounds.X + bounds.Width - ImageClipWidth - 2, CInt((bounds.Height - ImgClip.Height) / 2 + 1), ImgClip.Width, ImgClip.Height)
    End Function

    Private Function GetStringFormat() As StringFormat
        Return New StringFormat() With
            {
                .LineAlignment = StringAlignment.Center,
                .Alignment = StringAlignment.Near
            }
    End Function

    Public Sub Paint(ByVal e As SmartItemPaintEventArgs)
        PaintImage(e)
        PaintString(e)
        If (_is_clip) Then PaintClip(e)
    End Sub

    Private Sub PaintImage(ByVal e As SmartItemPaintEventArgs)
        ' On mouse-over the hover icon is drawn, otherwise the normal one; nothing is drawn when
        ' the chosen image is Nothing.
        Dim image As Image = CType(IIf(_smart.HasMouseOver, ImgHover, _smart.Image), Image)
        If Not image Is Nothing Then
            Dim rectangle As Rectangle = GetImageRectangle(e.Bounds)
            e.Graphics.DrawImageUnscaled(image, rectangle)
        End If
    End Sub

    Private Sub PaintString(ByVal e As SmartItemPaintEventArgs)
        Dim rectangle As Rectangle = GetTextRectangle(e.Bounds)
        Using stringFormat As StringFormat = GetStringFormat()
            ' The caption turns dark gray under the mouse and is black otherwise.
            Dim brush As Brush = CType(IIf(_smart.HasMouseOver, Brushes.DarkGray, Brushes.Black), Brush)

            e.Graphics.DrawString(_smart.Text, _smart.Font, brush, rectangle, stringFormat)
        End Using
    End Sub

    Private Sub PaintClip(ByVal e As SmartItemPaintEventArgs)
        Dim rectangle As Rectangle = GetImageClipRectangle(e.Bounds)
        e.Graphics.DrawImageUnscaled(ImgClip, rectangle)
    End Sub
End Class

''' <summary>
''' Элемент меню
''' </summary>
''' <remarks></remarks>
Public Class CustomTool
    Inherits Tool

    Dim _settings As CustomToolSettings

    Public Sub New()
        MyBase.New()
        Font = CustomToolSettings.TextFont
        ' The arrow part is off, so width and text layout ignore it.
        _settings = New CustomToolSettings(Me, False)
    End Sub

    ''' <summary>
    ''' Action
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property Action() As Action
        Get
            Return CType(MyBase.Tag, Action)
        End Get
    End Property

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        _settings.Paint(e)
    End Sub
End Class
