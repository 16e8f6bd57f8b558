' Code-behind for the filter panel. Its menu click handler turns the filter item bound to the
' clicked control into a controller command.
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
	Partial Public Class PanelFilters
		Inherits System.Windows.Controls.UserControl

		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()
		End Sub

		Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
			If e IsNot Nothing AndAlso e.OriginalSource IsNot Nothing Then
				Dim menu = TryCast(e.OriginalSource, System.Windows.Controls.Control)
				If menu IsNot Nothing AndAlso menu.DataContext IsNot Nothing Then
					Dim filter = TryCast(menu.DataContext, FilterSimple)
					' Items titled like FilterSimpleNew are not dispatched here. Any other
					' FilterSimple sends its Command, such as "Filter.Open".
					If filter IsNot Nothing AndAlso filter.Title <> "Новый фильтр" Then
						AMABaseController.Instance.DoCommand(filter.Command)
					End If
				End If
			End If

		End Sub

	End Class
End Namespace
