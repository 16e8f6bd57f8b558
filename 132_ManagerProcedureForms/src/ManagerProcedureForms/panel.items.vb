' Provides custom items for menus, toolbars and status bars: a menu item that carries any object,
' a toolbar tool that narrows bold captions and draws an arrow, a folder tool that shortens its
' caption to fit, and a status bar panel that draws nothing. The folder tool keeps its full
' caption in Tag and rewrites Text from it on every paint.
Imports OBVEVO.UI
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI.Controls
Imports Xceed.SmartUI.Controls.StatusBar

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Элемент списка.
    ''' </summary>
    Public Class TaggedMenuItem
        Inherits System.Windows.Forms.MenuItem
#Region " Distribution Constructors "
        ''' <summary>
        ''' The text goes to the base menu item, and data is kept only in this class's own Tag.
        ''' </summary>
        Public Sub New(ByVal text As String, ByVal data As Object)
            MyBase.New(text)
            m_tag = data
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Присвоенный элементу таг.
        ''' </summary>
        ''' <value>Тег.</value>
        Public Property Tag() As Object
            Get
                Return m_tag
            End Get
            Set(ByVal Value As Object)
                m_tag = Value
            End Set
        End Property
#End Region


        Private m_tag As Object
    End Class

#Region " ToolBar "
    ''' <summary>
    ''' Позиция.
    ''' </summary>
    Public Class BoldCaptionTool
        Inherits Tool
        Protected Overloads Overrides Function _
         CalculateSize(ByVal graphics As System.Drawing.Graphics, _
         ByVal font As System.Drawing.Font, _
         ByVal format As System.Drawing.StringFormat) As Size
            ' Bold captions are narrowed by a tenth of the text part. For example, a measured
            ' width of 110 with a 16-pixel image gives 94 of text, CInt(9.4) = 9, so the width
            ' becomes 101.
            Dim size As Size = MyBase.CalculateSize(graphics, font, format)

            If (font.Bold) Then
                Dim lWidth As Integer = size.Width - ImageSize.Width
                size.Width = size.Width - CInt(lWidth / 10)
            End If

            ' The extra 12 pixels hold the 5-pixel arrow strip that PaintForeground places 10
            ' pixels from the right edge.
            Return New Size(size.Width + 12, size.Height)
        End Function

        Protected Overrides Sub PaintForeground( _
         ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
            Dim arrowBounds As Rectangle

            MyBase.PaintForeground(e)

            arrowBounds = New Rectangle(e.Bounds.X + e.Bounds.Width() - 10, _
                e.Bounds.Y, 5, e.Bounds.Height)
            e.SmartPaint.DrawThemePart(Xceed.SmartUI.UIStyle.ThemePart.MenuItemSelectedArrow, arrowBounds)
        End Sub
    End Class

    ''' <summary>
    ''' Подгруппа.
    ''' </summary>
    Public Class TruncatingMenuTool
        Inherits MenuTool

#Region " Distribution Constructors "
        Public Sub New()

        End Sub
#End Region

        Protected Overrides Sub PaintForeground( _
         ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
            ' 13 pixels are kept free beside the image.
            Dim availableWidth As Integer = e.Bounds.Width() - Image.Size.Width - 13
            Dim fullText As String = CStr(Tag)
            Dim caption As String
            caption = fullText
            ' One character is removed at a time until the caption fits. If the available width is
            ' zero or less, the full text is kept.
            While caption.Length > 0 AndAlso availableWidth > 0 AndAlso _
             e.Graphics.MeasureString(caption, MyBase.Font).Width > availableWidth
                caption = caption.Substring(0, caption.Length - 1)
            End While
            ' Text is set before the base paint, so the base draws the shortened caption.
            Text = caption
            MyBase.PaintForeground(e)
        End Sub
    End Class
#End Region

#Region " StatusBar "
    Public Class SpacerPanel
        Inherits SpringPanel

        ''' <summary>
        ''' The empty override draws nothing, so the panel only fills spare width.
        ''' </summary>
        Protected Overrides Sub PaintForeground( _
         ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        End Sub
    End Class
#End Region
End Namespace
