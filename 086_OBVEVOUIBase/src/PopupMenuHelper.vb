' Builds and shows a context menu from an array of Action objects. It asks the IController which
' commands are checked and visible, and runs the chosen command through it. FillMenuItems turns
' actions into separators, plain or checked items and nested pop-ups, recursing for sub-actions.
' SetWidthImage then gives image-less items a circle so icons line up. ShowPopupMenu wraps the
' result in a free-floating SmartMenuBar placed relative to the point and opens it.
Imports System.Linq
Imports OBVEVO.Common
Imports Xceed.SmartUI.Controls
Imports Xceed.SmartUI.Controls.MenuBar

''' <summary>
''' Помощник создания контекстного меню
''' </summary>
''' <remarks></remarks>
Public Class PopupMenuHelper

    Private _actions As Action() = Nothing
    Private _controller As IController = Nothing
    ''' <summary>
    ''' Type whose resources supply menu icons; the handler constructor leaves it unset.
    ''' </summary>
    Private _image_resurce As Type
    ''' <summary>
    ''' When set, it replaces Click_Menu as the handler for every leaf item.
    ''' </summary>
    Private _handler As Xceed.SmartUI.SmartItemClickEventHandler = Nothing

    Public Sub New(ByVal actions As Action(), ByVal controller As IController, ByVal imageResurce As Type)
        _controller = controller
        _actions = actions
        _image_resurce = imageResurce
    End Sub

    Public Sub New(ByVal actions As Action(), ByVal controller As IController, ByVal handler As Xceed.SmartUI.SmartItemClickEventHandler)
        _handler = handler
        _controller = controller
        _actions = actions
    End Sub

    ''' <summary>
    ''' Нарисовать кружок
    ''' </summary>
    ''' <param name="diameter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DrawCircle(ByVal diameter As Integer) As Image
        Return ImageHelper.DrawCirle(Color.Transparent, diameter, 0)
    End Function

    ''' <summary>
    ''' Изменил ширину изображения
    ''' </summary>
    ''' <param name="menu"></param>
    ''' <remarks></remarks>
    Private Sub SetWidthImage(ByVal menu As MenuBar.MenuItem)
        'Выставил размеры картинок. Но в случае, если картинка не нарисована
        Dim arr = menu.Items.Cast(Of Xceed.SmartUI.SmartItem).ToArray()
        ' Tallest image height in this level, or 0 for an empty level. With 16-px icons, items
        ' without an image get 8-px circles.
        Dim max As Integer = arr.Select(Function(x) x.ImageSize.Height).DefaultIfEmpty(0).Max()

        If max > 0 Then
            arr = arr.Where(Function(x) x.Image Is Nothing).ToArray()
            If arr.Any Then
                'нарисую кружочек
                max /= 2
                For Each item In arr
                    item.Image = DrawCircle(max)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    '''Строю состав меню по Action
    ''' </summary>
    ''' <param name="menu">Сарый состав</param>
    ''' <param name="actions">Новые элементы меню</param>
    ''' <remarks></remarks>
    Private Sub FillMenuItems(ByVal menu As MenuBar.MenuItem, ByVal actions As IEnumerable)
        For Each actn As Action In actions
            Dim item As MenuBar.MenuItem = Nothing

            If actn.ActionType = ActionTypes.Empty Then
                item = New SeparatorMenuItem
            Else
                If actn.SubActions.Count = 0 Then
                    ' Leaf actions become checked items when the controller reports them checked.
                    ' Visibility follows EnabledCommand, so disabled commands are hidden rather
                    ' than greyed.
                    If _controller.CheckedCommand(actn.Command) Then
                        item = New CheckMenuItem(actn.Title)
                        CType(item, CheckMenuItem).Checked = True
                    Else
                        item = New MenuItem(actn.Title)
                    End If

                    item.Tag = actn
                    item.Visible = _controller.EnabledCommand(actn.Command)

                    AddHandler item.Click, If(_handler, New Xceed.SmartUI.SmartItemClickEventHandler(AddressOf Click_Menu))
                Else
                    ' Actions with sub-actions become a pop-up filled recursively; these get no
                    ' Tag and no click handler.
                    item = New PopupMenuItem(actn.Title)
                    FillMenuItems(item, actn.SubActions)
                End If

                Dim img As Image = Nothing
                ' Mark actions whose image name starts with "#" get a 10-px circle drawn from that
                ' name; every other action loads the named image from the resource type.
                If actn.ActionType = ActionTypes.Mark AndAlso Not String.IsNullOrEmpty(actn.ImageName) AndAlso actn.ImageName.StartsWith("#") Then
                    img = ImageHelper.DrawCirle(actn.ImageName, 10, 1)
                Else
                    img = ImageHelper.LoadImageFromResource(_image_resurce, actn.ImageName)
                End If

                If Not img Is Nothing Then item.Image = img
            End If

            menu.Items.Add(item)
        Next
        ' Runs after each level is filled, nested pop-ups included.
        SetWidthImage(menu)
    End Sub

    ''' <summary>
    ''' Показывает контекстное меню в заданных координатах
    ''' </summary>
    ''' <param name="point"></param>
    ''' <remarks></remarks>
    Public Sub ShowPopupMenu(ByVal point As Point)
        If Not _actions Is Nothing Then
            Dim popupMenu As New MenuBar.PopupMenuItem
            FillMenuItems(popupMenu, _actions)

            Dim menuBar As New SmartMenuBar
            menuBar.UIStyle = CType(1, Xceed.SmartUI.UIStyle.UIStyle)
            menuBar.Items.Add(popupMenu)
            menuBar.Dock = DockStyle.None

            ' Moves the point up and left by the pop-up's size plus the bar's margins and 3 px.
            point.Offset(-popupMenu.Bounds.Width - menuBar.Items.Margins.Left - 3,
                         -popupMenu.Bounds.Height - menuBar.Items.Margins.Top - 3)

            menuBar.Location = point

            ' The menu is opened only when the pop-up reports a drop-down.
            If popupMenu.HasDropDown Then
                popupMenu.OpenDropDown()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Показывает контекстное меню
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowPopupMenu()
        ' Uses the mouse's current screen position.
        ShowPopupMenu(Cursor.Position)
    End Sub

    Private Sub Click_Menu(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)
        ' The wait cursor is restored in Finally even if the command throws; the Action stored in
        ' Tag by FillMenuItems supplies the command.
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim item As Xceed.SmartUI.Controls.MenuBar.MenuItem = TryCast(sender, Xceed.SmartUI.Controls.MenuBar.MenuItem)
            If Not item Is Nothing Then
                _controller.DoCommand(CType(item.Tag, Action).Command)
            End If
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
End Class
