' Wraps delegates as a WPF command that the UI can bind to. Execute runs whichever action the
' constructor stored. CanExecute asks the optional predicate, or allows execution when there is
' none. CanExecuteChanged hands subscribers to CommandManager, so WPF decides when to re-check the
' command.
Namespace A
Public Class CCommand
  Implements System.Windows.Input.ICommand 'Наследование от интерфейса ICommand

  Public Sub New(ByVal executeAction As Action)
    Me._executeAction = executeAction
  End Sub

  Public Sub New(ByVal executeWithParameter As Action(Of Object))
    _executeWithParameter = executeWithParameter
  End Sub

  Public Sub New(ByVal executeWithParameter As Action(Of Object), ByVal canExecutePredicate As Predicate(Of Object))
    ' Chaining to the one-argument constructor stores the action before the predicate is added.
    Me.New(executeWithParameter)
    _canExecutePredicate = canExecutePredicate
  End Sub

  'Присоединяем обработчик события на изменение возможности выполнения
  Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
    AddHandler(ByVal value As EventHandler)
      ' WPF calls CanExecute again on each RequerySuggested; the empty RaiseEvent block means this
      ' class never raises the event itself.
      AddHandler System.Windows.Input.CommandManager.RequerySuggested, value
    End AddHandler
    RemoveHandler(ByVal value As EventHandler)
      RemoveHandler System.Windows.Input.CommandManager.RequerySuggested, value
    End RemoveHandler
    RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
    End RaiseEvent
  End Event

  'Команда выполнена
  Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
    ' Each constructor sets only one action delegate, so only one branch runs; a parameterless
    ' action ignores the parameter.
    If _executeAction IsNot Nothing Then
      _executeAction.Invoke()
    End If
    If _executeWithParameter IsNot Nothing Then
      _executeWithParameter.Invoke(parameter)
    End If
  End Sub

  'Проверка, можно ли выполнять команду?
  Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
    ' With no predicate the result is always True, whatever the parameter is.
    Return _canExecutePredicate Is Nothing OrElse _canExecutePredicate.Invoke(parameter)
  End Function

  Private ReadOnly _executeAction As Action
  Private _executeWithParameter As Action(Of Object)
  Private _canExecutePredicate As Predicate(Of Object)

End Class

End Namespace
