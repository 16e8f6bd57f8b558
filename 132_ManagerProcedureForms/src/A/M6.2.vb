' Wraps a delegate as a WPF command, either parameterless or taking the command parameter, with an
' optional predicate gating execution.
Imports System.Windows.Input

Namespace A
Public Class M6
	Implements ICommand
	Sub New(action As Action)
		Me.executeAction = action
	End Sub

	Sub New(objectAction As Action(Of Object))
		Me.parameterAction = objectAction
	End Sub

	Sub New(objectAction As Action(Of Object), canExecutePredicate As Predicate(Of Object))
		' Chains to the one-argument constructor so only the predicate is added here.
		Me.New(objectAction)
		Me.canExecutePredicate = canExecutePredicate
	End Sub

	''' <summary>
	''' Handlers go to CommandManager.RequerySuggested, so RaiseEvent stays empty and WPF decides
	''' when CanExecute is re-queried.
	''' </summary>
	Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
		AddHandler(objectEventHandler As EventHandler)
			AddHandler CommandManager.RequerySuggested, objectEventHandler
		End AddHandler

		RemoveHandler(objectEventHandler As EventHandler)
			RemoveHandler CommandManager.RequerySuggested, objectEventHandler
		End RemoveHandler

		RaiseEvent(sender As Object, e As EventArgs)
		End RaiseEvent
	End Event

	Public Sub Execute(parameter As Object) Implements ICommand.Execute
		' Each constructor sets one delegate, so exactly one invocation runs and the other is
		' skipped as Nothing.
		Me.executeAction?.Invoke()

		Me.parameterAction?.Invoke(parameter)
	End Sub

	Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
		' Without a predicate the command is always enabled.
		Return If(Me.canExecutePredicate Is Nothing, True, Me.canExecutePredicate.Invoke(parameter))
	End Function

	Dim executeAction As Action
	Dim parameterAction As Action(Of Object)
	Dim canExecutePredicate As Predicate(Of Object)
End Class
End Namespace
