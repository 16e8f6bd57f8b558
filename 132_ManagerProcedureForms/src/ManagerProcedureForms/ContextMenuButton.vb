Namespace ManagerProcedureForms
''' <summary>
''' Кастомная кнопка со стрелочкой вниз, содержащая меню.
''' </summary>
Public Class ContextMenuButton
    Inherits Button

    ''' <summary>
    ''' Меню.
    ''' </summary>
    Private _menu As ContextMenuStrip = Nothing
    ''' <summary>
    ''' Ожидаем повторный клик для скрытия меню.
    ''' </summary>
    Private _needSecondClick As Boolean = False

    ''' <summary>
    ''' The default menu is assigned through the property, so its Closed handler is attached from
    ''' the start.
    ''' </summary>
    Public Sub New()
        Me.Menu = New ContextMenuStrip()
        _menu.ShowImageMargin = False
        _menu.ShowCheckMargin = False
    End Sub

    ''' <summary>
    ''' Получает или задает свойство меню.
    ''' </summary>
    Public Property Menu As ContextMenuStrip
        Get
            Return _menu
        End Get
        Set(value As ContextMenuStrip)
            ' Detach from the old menu before replacing it, so a discarded menu can no longer call
            ' OnClosed on this button.
            RemoveMenuEventHandlers()
            _menu = value
            AddMenuEventHandlers()
        End Set
    End Property

    ''' <summary>
    ''' Переопределяет событие "нажатие".
    ''' </summary>
    ''' <param name="e">Аргументы события.</param>
    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)

        ' A mouse click arrives as MouseEventArgs; keyboard activation passes plain EventArgs and
        ' is treated like a left click.
        Dim mouseArgs As MouseEventArgs = TryCast(e, MouseEventArgs)

        If mouseArgs Is Nothing OrElse mouseArgs.Button = MouseButtons.Left Then
            ' The flag is set while the menu is open. The click that lands on the button to close
            ' the menu then toggles the flag back instead of reopening the menu.
            If _needSecondClick Then
                CloseMenu()
            Else
                OpenMenu()
            End If

            ' При повторном нажатии на кнопку "Меню" сразу мышью, переводим меню в выключенное состояние (чтобы при закрытии меню по клику мыши не происходило повторное открытие меню).
            _needSecondClick = IIf(Me.Menu IsNot Nothing, Not _needSecondClick, False)
        End If
    End Sub

    ''' <summary>
    ''' Определяет, что нажата кнопка "Меню".
    ''' </summary>
    ''' <param name="e">Событие.</param>
    ''' <returns>Признак.</returns>
    Private Function IsMenuButtonPushed(e As MouseEventArgs) As Boolean
        Dim mousePoint As New Rectangle(e.X, e.Y, 1, 1)

        If e.Button = MouseButtons.Left AndAlso
           mousePoint.IntersectsWith(Me.ClientRectangle) Then

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Открывает меню.
    ''' </summary>
    Private Sub OpenMenu()
        If Menu IsNot Nothing Then
            Me.Menu.Show(Me, 0, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Закрывает меню.
    ''' </summary>
    Private Sub CloseMenu()
        If Menu IsNot Nothing Then
            Menu.Close()
        End If
    End Sub

    ''' <summary>
    ''' Обрабатывает событие "Меню закрылось".
    ''' </summary>
    ''' <param name="sender">Отправитель события.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub OnClosed(sender As Object, e As ToolStripDropDownClosedEventArgs)
        ' Closed fires for any reason. If the cursor is not over the button, no OnClick follows,
        ' so reset the flag here and the next click opens the menu.
        Dim pt = PointToClient(Windows.Forms.Cursor.Position)
        Dim ibX = Me.ClientRectangle.Location.X
        Dim ibY = Me.ClientRectangle.Location.Y
        Dim args As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, pt.X - ibX, pt.Y - ibY, 0)

        If Not IsMenuButtonPushed(args) Then
            _needSecondClick = False
            InvokeLostFocus(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Подписывается на события меню.
    ''' </summary>
    Private Sub AddMenuEventHandlers()
        If _menu IsNot Nothing AndAlso Not _menu.IsDisposed AndAlso Not _menu.Disposing Then
            AddHandler _menu.Closed, AddressOf OnClosed
        End If
    End Sub

    ''' <summary>
    ''' Отписывается от событий меню.
    ''' </summary>
    Private Sub RemoveMenuEventHandlers()
        If _menu IsNot Nothing AndAlso Not _menu.IsDisposed AndAlso Not _menu.Disposing Then
            RemoveHandler _menu.Closed, AddressOf OnClosed
        End If
    End Sub

    ''' <summary>
    ''' Переопределяет функцию "Рисования элемента".
    ''' </summary>
    ''' <param name="e">Аргументы рисования.</param>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        If Menu IsNot Nothing Then
            ' The arrow is 7 px wide and 4 px high, starting 14 px from the right edge. For a
            ' height of 23, y = CInt(10.5) = 10, because CInt rounds half to even.
            Dim x = Me.ClientRectangle.Width - 14
            Dim y As Integer = CInt(Me.ClientRectangle.Height / 2 - 1)
            Dim color As Brush

            If Me.Enabled Then
                color = New SolidBrush(Me.ForeColor)
            Else
                color = New SolidBrush(SystemColors.ControlDark)
            End If
            Dim points As Point() = {New Point(x, y), New Point(x + 7, y), New Point(x + 3, y + 4)}

            e.Graphics.FillPolygon(color, points)
            color.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Переопределяет функцию освобождения ресурсов.
    ''' </summary>
    ''' <param name="disposing">Признак освобождения неуправляемых ресурсов.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Unsubscribe before the base dispose, so the menu holds no handler to this button.
        RemoveMenuEventHandlers()
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
