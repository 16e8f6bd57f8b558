' Adapts delegates into a WPF ICommand: Execute runs whichever action was supplied, CanExecute
' consults the optional predicate, and CanExecuteChanged hands subscriptions to
' CommandManager.RequerySuggested so that bindings re-query on WPF's schedule.
Option Explicit On

Imports System.Windows.Input

Namespace A
Public Class RelayCommand : Implements ICommand
    ' These constructors wrap 'Execute' into an ICommand wrapper.
    Public Sub New(action As Action)
        Me._action = action
    End Sub

    Public Sub New(action As Action(Of Object))
        Me._parameterAction = action
    End Sub

    Public Sub New(action As Action(Of Object), canExecutePredicate As Predicate(Of Object))
        ' Chains to the parameter-taking constructor, so only the parameter action and the
        ' predicate are set.
        Me.New(action)
        Me._canExecutePredicate = canExecutePredicate
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(handler As EventHandler)
            AddHandler CommandManager.RequerySuggested, handler
        End AddHandler
        RemoveHandler(handler As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, handler
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Overloads Sub Execute(parameter As Object) Implements ICommand.Execute
        ' Each constructor sets at most one of the two actions, so at most one runs; the
        ' parameterless action ignores the parameter.
        If Me._action IsNot Nothing Then
            Me._action()
        End If
        If Me._parameterAction IsNot Nothing Then
            Me._parameterAction(parameter)
        End If
    End Sub

    Public Overloads Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate the command is always enabled.
        Return Me._canExecutePredicate Is Nothing OrElse Me._canExecutePredicate(parameter)
    End Function

    Private ReadOnly _action As Action
    Private ReadOnly _parameterAction As Action(Of Object)
    Private ReadOnly _canExecutePredicate As Predicate(Of Object)
End Class
End Namespace
