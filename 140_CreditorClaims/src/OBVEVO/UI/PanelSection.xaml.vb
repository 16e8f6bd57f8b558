' Code-behind for one section tile: a mouse-up sends the bound AMASection's Command to the
' controller.
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
	Partial Public Class PanelSection
		Inherits System.Windows.Controls.UserControl

		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()

		End Sub

		Private ReadOnly Property State() As AMASection
			Get
				' DirectCast throws unless DataContext is an AMASection.
				Return DirectCast(Me.DataContext, AMASection)
			End Get
		End Property

		Private Sub Section_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
			AMABaseController.Instance.DoCommand(State.Command)

		End Sub

	End Class
End Namespace
