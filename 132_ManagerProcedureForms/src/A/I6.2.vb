' Wraps delegates as a WPF ICommand: each constructor stores a parameterless action, or a
' parameter-taking action with an optional predicate. Execute runs whichever action is set, and
' CanExecute asks the predicate.
Imports System.Windows.Input

Namespace A
Public Class I6
    Implements ICommand

    Public Sub New(action As Action)
        Me._action = action
    End Sub

    Sub New(execute As Action(Of Object))
        Me._execute = execute
    End Sub

    Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        MyClass.New(execute)
        Me._canExecute = canExecute
    End Sub

    ''' <summary>
    ''' Handlers are forwarded to CommandManager.RequerySuggested, so WPF decides when to re-query
    ''' CanExecute; the empty RaiseEvent means this class never signals a change itself.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Sub Execute(parameter As Object) Implements ICommand.Execute
        If Me._action IsNot Nothing Then Me._action()
        If _execute IsNot Nothing Then _execute(parameter)
    End Sub

    Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate, which is the case for the first two constructors, the command is
        ' always enabled.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    ' Данные-члены. 
    Private ReadOnly _action As Action
    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Predicate(Of Object)
End Class
End Namespace
