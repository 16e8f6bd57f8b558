' Adapts delegates to a WPF ICommand: a constructor stores either a parameterless or a
' parameter-taking action, Execute invokes it, and CanExecute consults an optional predicate.
Imports System.Windows.Input

Namespace A
	Public Class DelegateCommand : Implements ICommand
		Public Sub New(ByVal action As Action)
			executeAction = action
		End Sub
		Public Sub New(ByVal execute As Action(Of Object))
			executeWithParameter = execute
		End Sub
		Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
			Me.New(execute)
			canExecutePredicate = canExecute
		End Sub

		''' <summary>
		''' Subscribers attach to CommandManager.RequerySuggested, so WPF decides when to requery;
		''' raising this event does nothing.
		''' </summary>
		Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
			AddHandler(value As EventHandler)
				AddHandler CommandManager.RequerySuggested, value
			End AddHandler
			RemoveHandler(value As EventHandler)
				RemoveHandler CommandManager.RequerySuggested, value
			End RemoveHandler
			RaiseEvent(sender As Object, e As EventArgs)
			End RaiseEvent
		End Event

		Public Sub Execute(parameter As Object) Implements ICommand.Execute
			' Each constructor stores only one action, so only one of these two lines runs.
			If executeAction IsNot Nothing Then executeAction()
			If executeWithParameter IsNot Nothing Then executeWithParameter(parameter)
		End Sub

		Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
			' Without a predicate, the command is always enabled.
			Return canExecutePredicate Is Nothing OrElse canExecutePredicate(parameter)
		End Function

		Dim executeAction As Action
		Dim executeWithParameter As Action(Of Object)
		Dim canExecutePredicate As Predicate(Of Object)
	End Class
End Namespace
