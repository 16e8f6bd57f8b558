Imports System.Windows.Input

Namespace A
	Public Class RelayCommand : Implements ICommand

		Private action As Action
		Private actionWithParameter As Action(Of Object)
		Private canExecutePredicate As Predicate(Of Object)

		''' <summary>
		''' Иницилизация нового экземпляра команду и реализация делегата для выполнения нужных действий
		''' </summary>
		''' <param name="executeAction">Делегат </param>
		Public Sub New(ByVal executeAction As Action)

			Me.action = executeAction

		End Sub

		''' <summary>
		''' Иницилизация нового экземпляра команду и реализация делегата для 
		''' </summary>
		''' <param name="executeAction">Делегат</param>
		Public Sub New(ByVal executeAction As Action(Of Object))

			Me.actionWithParameter = executeAction

		End Sub

		''' <summary>
		''' Иницилизация нового экземпляра команду и реализация делегата для 
		''' </summary>
		''' <param name="executeAction">Делегат</param>
		''' <param name="canExecuteCheck">Предикат дельгата</param>
		Public Sub New(ByVal executeAction As Action(Of Object), ByVal canExecuteCheck As Predicate(Of Object))

			Me.New(executeAction)
			Me.canExecutePredicate = canExecuteCheck

		End Sub

		''' <summary>
		''' Subscriptions go to CommandManager.RequerySuggested, so WPF re-asks CanExecute by
		''' itself; RaiseEvent is empty, so a re-check is forced through
		''' CommandManager.InvalidateRequerySuggested.
		''' </summary>
		Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
			AddHandler(ByVal handler As EventHandler)

				AddHandler CommandManager.RequerySuggested, handler

			End AddHandler

			RemoveHandler(ByVal handler As EventHandler)

				RemoveHandler CommandManager.RequerySuggested, handler

			End RemoveHandler

			RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)

			End RaiseEvent
		End Event

		Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute

			If Me.action IsNot Nothing Then

				Me.action.Invoke()

			End If

			' Each constructor sets only one delegate, so at most one branch runs; if Nothing was
			' passed, Execute does nothing.
			If Me.actionWithParameter IsNot Nothing Then

				Me.actionWithParameter.Invoke(parameter)

			End If

		End Sub

		Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute

			' Without a predicate the command is always enabled.
			Return Me.canExecutePredicate Is Nothing OrElse Me.canExecutePredicate.Invoke(parameter)

		End Function

	End Class
End Namespace
