' Wraps delegates as a WPF ICommand: Execute runs the action a constructor stored, and CanExecute
' checks an optional predicate that WPF re-queries via CommandManager.
Imports System.Windows.Input

Namespace Commands
Public Class RelayCommand : Implements ICommand

    Sub New(ByVal doAction As Action)
        Me._action = doAction
    End Sub

    Sub New(ByVal doAction As Action(Of Object))
        Me._do = doAction
    End Sub

    ''' <summary>
    ''' Chains to the Action(Of Object) constructor; the other constructors leave the predicate
    ''' Nothing, so CanExecute then always returns True.
    ''' </summary>
    Sub New(ByVal doAction As Action(Of Object), canExecutePredicate As Predicate(Of Object))
        Me.New(doAction)
        Me._canExecute = canExecutePredicate
    End Sub

    ''' <summary>
    ''' Forwarding to CommandManager.RequerySuggested lets bound controls re-check CanExecute
    ''' automatically; raising this event directly does nothing.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)

        End RaiseEvent
    End Event

    Sub Execute(ByVal _managerInn As Object) Implements System.Windows.Input.ICommand.Execute
        ' Each constructor sets only one action, so at most one runs; only the Action(Of Object)
        ' form receives the parameter.
        If Me._action IsNot Nothing Then Me._action.Invoke()
        If Me._do IsNot Nothing Then Me._do.Invoke(_managerInn)
    End Sub

    Function CanExecute(ByVal _managerInn As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return Me._canExecute Is Nothing OrElse Me._canExecute.Invoke(_managerInn)
    End Function

    Private _action As Action
    Private _do As Action(Of Object)
    Private _canExecute As Predicate(Of Object)

End Class
End Namespace
