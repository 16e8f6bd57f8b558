' Adapts WPF's ICommand to plain delegates, with an optional predicate deciding whether the
' command may run.
Imports System.Windows.Input

Namespace CreditorClaims
Public Class RelayCommand
    Implements ICommand

    ''' <summary>
    ''' Each constructor sets only one of the two actions, so Execute runs exactly one of them.
    ''' </summary>
    Private _action As Action
    Private _executeWithParameter As Action(Of Object)
    Private _canExecute As Predicate(Of Object)

    Public Sub New(execute As Action)
        Me._action = execute
    End Sub
    Public Sub New(execute As Action(Of Object))
        _executeWithParameter = execute
    End Sub


    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        Me.New(execute)
        _canExecute = canExecute
    End Sub


    ''' <summary>
    ''' Handlers are forwarded to CommandManager.RequerySuggested, so WPF's requery raises the
    ''' event; the RaiseEvent block does nothing.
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

        If Me._action IsNot Nothing Then
            Me._action.Invoke()
        End If

        If _executeWithParameter IsNot Nothing Then
            _executeWithParameter.Invoke(parameter)
        End If

    End Sub


    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate, the command can always execute.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

End Class
End Namespace
