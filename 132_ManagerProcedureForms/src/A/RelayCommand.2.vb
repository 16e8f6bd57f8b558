' Wraps a delegate as a WPF ICommand: Execute runs whichever action a constructor stored,
' CanExecute defers to an optional predicate, and CommandManager supplies re-query notifications.
Imports System.Windows.Input

Namespace A
Public Class RelayCommand
    Implements ICommand

    Public Sub New(ByVal action As System.Action)
        ActionVoid = action
    End Sub

    Public Sub New(ByVal action As Action(Of Object))
        ActionObject = action

    End Sub

    Public Sub New(ByVal action As Action(Of Object), ByVal predicate As Predicate(Of Object))
        Me.New(action)
        CanExecutePredicate = predicate
    End Sub

    ''' <summary>
    ''' Handlers subscribe to CommandManager.RequerySuggested, so WPF re-checks CanExecute on its
    ''' own triggers; the empty RaiseEvent means this class never signals changes itself.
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
        ' Each constructor sets at most one action field, so at most one delegate runs.
        If ActionVoid IsNot Nothing Then
            ActionVoid()
        End If
        If ActionObject IsNot Nothing Then
            ActionObject(parameter)
        End If

    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Without a predicate the command is always enabled.
        Return CanExecutePredicate Is Nothing OrElse CanExecutePredicate(parameter)
    End Function

    Private ActionVoid As Action
    Private ActionObject As Action(Of Object)
    Private CanExecutePredicate As Predicate(Of Object)
End Class
End Namespace
