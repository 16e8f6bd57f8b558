' Adapts delegates to WPF's ICommand: Execute runs a parameterless or parameterized action, an
' optional predicate gates CanExecute, and WPF's CommandManager supplies the re-query
' notifications.
Imports System.Windows.Input

Namespace CommandProvider
Public Class RelayCommand
    Implements ICommand

    Private _execute As Action
    Private _executeWithParameter As Action(Of Object)
    ''' <summary>
    ''' When no predicate is given, CanExecute returns True for every parameter.
    ''' </summary>
    Private _canExecute As Predicate(Of Object)

    Public Sub New(ByVal execute As Action)
        _execute = execute
    End Sub
    Public Sub New(ByVal execute As Action(Of Object))
        _executeWithParameter = execute
    End Sub
    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
        ' Chains to the Action(Of Object) constructor, so the action is stored before the
        ' predicate.
        Me.New(execute)
        _canExecute = canExecute
    End Sub
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            ' Handlers go to the global RequerySuggested event, so WPF decides when bound controls
            ' re-check CanExecute.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler

        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event
    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        ' Each constructor sets just one action, so only one runs; a parameterless action ignores
        ' the parameter.
        If _execute IsNot Nothing Then
            _execute.Invoke()
        End If

        If _executeWithParameter IsNot Nothing Then
            _executeWithParameter.Invoke(parameter)
        End If
    End Sub
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return _canExecute Is Nothing OrElse _canExecute.Invoke(parameter)
    End Function
End Class
End Namespace
