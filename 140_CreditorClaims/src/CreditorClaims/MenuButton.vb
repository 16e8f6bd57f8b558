Namespace CreditorClaims
	''' <summary>
	''' Кнопка, добавляющая возземожность показа контекстного меню при клике на неё.
	''' </summary>
	Public Class MenuButton
		Inherits Button

		Private _contextMenuStrip As ContextMenuStrip = Nothing
		Private _ownMenu As ContextMenuStrip = Nothing

		''' <summary>
		''' True while the menu is taken to be open; toggled by left clicks and reset when the menu
		''' closes from a click outside the button, from the keyboard or from focus loss.
		''' </summary>
		Private isDropdowned As Boolean = False

		''' <summary>
		''' Кнопка, добавляющая возможность показа внутреннего контекстного меню при клике на неё.
		''' </summary>
		Public Sub New()
			' Assigned through the property so the Closed handler is attached; the next two lines
			' rely on the setter having filled the field.
			_ownMenu = New ContextMenuStrip()
			Me.Menu = _ownMenu
			_contextMenuStrip.ShowImageMargin = False
			_contextMenuStrip.ShowCheckMargin = False
		End Sub

		''' <summary>
		''' Контекстное меню кнопки.
		''' </summary>
		''' <seealso cref="Menu"/>
		Public Property Menu() As ContextMenuStrip
			Get
				Return _contextMenuStrip
			End Get
			Set(value As ContextMenuStrip)
				' The handler is removed from the old menu first, so it no longer resets this
				' button's state. Disposed menus are skipped.
				RemoveHandlerContextMenuIfNeed()
				_contextMenuStrip = value
				AddHandlerContextMenuIfNeed()
			End Set
		End Property

		Protected Overrides Sub OnClick(e As EventArgs)
			MyBase.OnClick(e)

			Dim ev As MouseEventArgs = TryCast(e, MouseEventArgs)
			' Clicks from the keyboard arrive as plain EventArgs, so a missing MouseEventArgs is
			' treated as a left click.
			If ev Is Nothing OrElse ev.Button = Windows.Forms.MouseButtons.Left Then
				If isDropdowned Then RemoveDropDown() Else AddDropDown()
				' Without a menu the state always stays False.
				isDropdowned = IIf(Menu IsNot Nothing, Not isDropdowned, False)

			End If
		End Sub

		Private Function IsMouseEventInsideBounds(e As MouseEventArgs) As Boolean
			Dim rect As New Rectangle(e.X, e.Y, 1, 1)
			Return e.Button = Windows.Forms.MouseButtons.Left AndAlso rect.IntersectsWith(ClientRectangle)
		End Function

		Private Sub AddDropDown()
			If Menu IsNot Nothing Then
				Menu.Show(Me, 0, Height)
			End If
		End Sub

		Private Sub RemoveDropDown()
			If Menu IsNot Nothing Then
				Menu.Close()
			End If
		End Sub

		Private Sub ContextMenu_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs)
			Dim screenPos = PointToClient(Cursor.Position)
			Dim clickLocationX As Integer = ClientRectangle.Location.X
			Dim clickLocationY As Integer = ClientRectangle.Location.Y
			Dim mouseClicks As Integer = 1
			Dim mouseDelta As Integer = 0
			Dim e1 = New MouseEventArgs(Windows.Forms.MouseButtons.Left, mouseClicks, screenPos.X - clickLocationX, screenPos.Y - clickLocationY, mouseDelta)

			' If the menu closed because the button itself was clicked, the state stays True so
			' the following OnClick closes rather than reopens.
			If e.CloseReason = ToolStripDropDownCloseReason.Keyboard OrElse e.CloseReason = ToolStripDropDownCloseReason.AppFocusChange OrElse Not IsMouseEventInsideBounds(e1) Then
				isDropdowned = False
				InvokeLostFocus(Me, EventArgs.Empty)
			End If
		End Sub

		Private Sub AddHandlerContextMenuIfNeed()
			If _contextMenuStrip IsNot Nothing AndAlso Not _contextMenuStrip.IsDisposed AndAlso Not _contextMenuStrip.Disposing Then
				AddHandler _contextMenuStrip.Closed, New ToolStripDropDownClosedEventHandler(AddressOf Me.ContextMenu_Closed)
			End If
		End Sub

		Private Sub RemoveHandlerContextMenuIfNeed()
			If _contextMenuStrip IsNot Nothing AndAlso Not _contextMenuStrip.IsDisposed AndAlso Not _contextMenuStrip.Disposing Then
				RemoveHandler _contextMenuStrip.Closed, New ToolStripDropDownClosedEventHandler(AddressOf Me.ContextMenu_Closed)
			End If
		End Sub

		Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
			MyBase.OnPaint(pevent)

			' Рисование индикатора наличия контекстного меню кнопки
			If Menu IsNot Nothing Then
				' Настраиваем место для рисования
				Dim x As Integer = Me.ClientRectangle.Width - 14
				' Double is rounded to even: a height of 23 gives 11.5 - 1 = 10.5, stored as 10.
				Dim y As Integer = Me.ClientRectangle.Height / 2.0 - 1

				' Для рисования стрелочки нужно выбрать кисть и координаты вершин треугольника
				Dim brush As Brush
				If Enabled Then
					brush = New SolidBrush(ForeColor)
				Else
					brush = New SolidBrush(SystemColors.ControlDark)
				End If
				' The arrow is 7 px wide and 4 px tall, starting 14 px from the right edge.
				Dim points As Point() = {New Point(x, y), New Point(x + 7, y), New Point(x + 3, y + 4)}

				' Рисуем стрелочку
				pevent.Graphics.FillPolygon(brush, points)
				brush.Dispose()
			End If

		End Sub

		Protected Overrides Sub Dispose(disposing As Boolean)
			' Unhooks Closed so the menu no longer calls back into a disposed button.
			RemoveHandlerContextMenuIfNeed()
			If disposing AndAlso _ownMenu IsNot Nothing Then _ownMenu.Dispose()

			MyBase.Dispose(disposing)
		End Sub

	End Class
End Namespace
