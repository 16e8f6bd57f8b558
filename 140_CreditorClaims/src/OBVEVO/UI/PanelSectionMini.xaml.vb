' Code-behind for a compact section tile. A mouse-up sends the section's own command, and a menu
' click sends the command of whichever action or filter item the clicked control is bound to.
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
	Partial Public Class PanelSectionMini
		Inherits System.Windows.Controls.UserControl

		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()
		End Sub

		Private ReadOnly Property State() As AMASection
			Get
				Return DirectCast(Me.DataContext, AMASection)
			End Get
		End Property

		Private Sub Section_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
			AMABaseController.Instance.DoCommand(State.Command)
		End Sub

		Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
			If e IsNot Nothing AndAlso e.OriginalSource IsNot Nothing Then
				Dim menu = TryCast(e.OriginalSource, System.Windows.Controls.Control)
				If menu IsNot Nothing AndAlso menu.DataContext IsNot Nothing Then
					' Any UIActionBase is accepted, so actions, filters and second filters all
					' dispatch their Command. Other data contexts are ignored.
					Dim command = TryCast(menu.DataContext, UIActionBase)
					If command IsNot Nothing Then
						AMABaseController.Instance.DoCommand(command.Command)
					End If
				End If
			End If

		End Sub
	End Class
End Namespace
