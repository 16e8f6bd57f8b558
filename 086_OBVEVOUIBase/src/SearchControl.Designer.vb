Public Class SearchControl : Inherits Xceed.SmartUI.Controls.ToolBar.TextBoxTool

    Public Event SelectItemEvent()
#Region "Размеры"

    Public menu As SearchMenuControl
    Public ReadOnly Property IsWatermark As Boolean
        Get
            Return Me.VirtualTextBox.Text = mWatermarkText AndAlso Me.VirtualTextBox.ForeColor = mWatermarkColor
        End Get
    End Property

    Private mIsSearch As Boolean = False
    ''' <summary>
    ''' Признак использования элемента управления для поиска
    ''' </summary>
    Public ReadOnly Property IsSearch As Boolean
        Get
            Return Me.mIsSearch
        End Get
    End Property

    Public ReadOnly Property MinWidth As Integer
        Get
            Return 200
        End Get
    End Property
    Public ReadOnly Property CalculateWidth As Integer
        Get
            Return Me.Width + Me.menu.Bounds.Width
        End Get
    End Property

    Public Sub SetIsSearch(ByVal value As Boolean)
        mIsSearch = value
    End Sub

    Public Sub SetWidth(ByVal width As Integer)
        If width < MinWidth Then
            width = MinWidth
        End If
        Me.Width = width - Me.menu.Bounds.Width
    End Sub

#End Region

    Protected Overrides Sub OnAddedToCollection(ByVal e As System.EventArgs)
        Me.ParentSmartControl.Items.Add(Me.menu)
        Me.menu.Index = Me.Index

        MyBase.OnAddedToCollection(e)
    End Sub

    Public Sub AddItem(ByVal text As String, ByVal tag As String)
        Dim mi As New Xceed.SmartUI.Controls.MenuBar.CheckMenuItem(text)
        mi.Tag = tag
        AddHandler mi.Click, AddressOf SelectItem
        Me.menu.Items.Add(mi)

        If Me.SelectItemIndex < 0 Then
            mi.DoClick()
        End If
    End Sub

    Public Sub ClearItems()
        Me.menu.Items.Clear()
    End Sub

    Private Sub SelectItem(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)
        Dim cmi As Xceed.SmartUI.Controls.MenuBar.CheckMenuItem = DirectCast(sender, Xceed.SmartUI.Controls.MenuBar.CheckMenuItem)

        For Each mi As Xceed.SmartUI.Controls.MenuBar.CheckMenuItem In Me.menu.Items
            mi.Checked = False
        Next mi
        cmi.Checked = True

        RaiseEvent SelectItemEvent()
    End Sub

    Public Sub SetItemCheched(ByVal index As Integer)
        SelectItem(Me.menu.Items(index), Nothing)
    End Sub

    Public ReadOnly Property SelectItemIndex As Integer
        Get
            For Each mi As Xceed.SmartUI.Controls.MenuBar.CheckMenuItem In Me.menu.Items
                If mi.Checked Then
                    Return mi.Index
                End If
            Next

            Return -1
        End Get
    End Property

    Public ReadOnly Property SelectItemName As String
        Get
            Dim index As Integer = Me.SelectItemIndex
            If index >= 0 Then
                Return CStr(Me.menu.Items(index).Tag)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Sub SetWatermarkText(watermark As String, color As System.Drawing.Color)
        mWatermarkText = watermark
        mWatermarkColor = color
    End Sub

    Private mWatermarkText As String = String.Empty
    Private mWatermarkColor As System.Drawing.Color

    Private Sub SetWatermark()
        'Если текст не введен клиентом, то выводим "water mark" сообщение
        mIsSearch = False
        Me.VirtualTextBox.ForeColor = mWatermarkColor
        Me.VirtualTextBox.Text = mWatermarkText
    End Sub

    Private Sub RemoveWatermark()
        Me.VirtualTextBox.Text = String.Empty
        Me.VirtualTextBox.ForeColor = Drawing.Color.Black
        mIsSearch = True
    End Sub

    Sub New()
        MyBase.New("")
        Me.menu = New SearchMenuControl(Me)
        Me.menu.ToolTipText = "Поиск по столбцу"
        SetWatermark()
    End Sub

    Public Sub SetIndex(ByVal idx As Integer)
        Me.menu.Index = idx
        Me.Index = idx + 1
    End Sub

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        If Me.Focused AndAlso Not Me.IsSearch Then
            RemoveWatermark()
        ElseIf Not Me.Focused AndAlso Me.VirtualTextBox.Text = String.Empty Then
            SetWatermark()
        End If

        MyBase.PaintForeground(e)

        Dim recPaint As New System.Drawing.Rectangle(e.Bounds.X - Me.menu.Bounds.Width, e.Bounds.Y, Me.menu.Bounds.Width + 4, Me.menu.Bounds.Height)
        Me.menu.PaintButton(recPaint, e, Me.Font)
    End Sub

    Public Class SearchMenuControl : Inherits Xceed.SmartUI.Controls.ToolBar.MenuTool
        Private mForm As Xceed.SmartUI.Controls.ToolBar.TextBoxTool

        Public Sub New(txtBox As Xceed.SmartUI.Controls.ToolBar.TextBoxTool)
            Me.FitHeightToLayout = True
            Me.mForm = txtBox
        End Sub

        Public Sub PaintButton(recPaint As System.Drawing.Rectangle, e As Xceed.SmartUI.SmartItemPaintEventArgs, f As System.Drawing.Font)
            Dim h As Integer = f.Height + 7
            Dim top As Integer = recPaint.Y + (recPaint.Height - h) \ 2
            Dim r As New System.Drawing.Rectangle(recPaint.X, top, recPaint.Width, h)
            e.SmartPaint.DrawThemePart(Xceed.SmartUI.UIStyle.ThemePart.TextBox, r)

            Dim rr As New Drawing.Rectangle(r.X + 1, r.Y + 1, r.Width, r.Height - 2)
            e.Graphics.FillRectangle(SystemBrushes.Window, rr)

            Dim r2 As New Drawing.Rectangle(r.X + 19, r.Y + 1, 5, r.Height - 2)
            e.SmartPaint.DrawThemePart(Xceed.SmartUI.UIStyle.ThemePart.LineNumberDivider, r2)

            Dim img As Image = OBVEVO.UIBase.IconList.GetImage("control_search.png")
            e.Graphics.DrawImage(OBVEVO.UIBase.IconList.GetImage("control_search.png"), r.X + 5, r.Y + (r.Height - img.Height) \ 2)
        End Sub

        Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
            Dim recPaint As New System.Drawing.Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width + 4, e.Bounds.Height)
            PaintButton(recPaint, e, Me.mForm.Font)
        End Sub

        Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
            Dim s As System.Drawing.Size = MyBase.CalculateSize(graphics, font, format)
            Return New System.Drawing.Size(24, s.Height)
        End Function
    End Class
End Class
