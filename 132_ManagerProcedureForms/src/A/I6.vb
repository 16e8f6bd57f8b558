' Adapts delegates to the WPF ICommand interface: Execute runs the supplied parameterless or
' parameterized action, and CanExecute consults an optional predicate.
Imports System.Windows.Input

Namespace A
Partial Public Class I6
    Implements ICommand

    Public Sub New(execute As Action)
        Me.A = execute
    End Sub

    Public Sub New(execute As Action(Of Object))
        esz = execute
    End Sub
    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        ' Chaining stores the action first, so only the predicate is assigned here.
        Me.New(execute)
        eta = canExecute
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            ' Handlers attach to WPF's global requery event, so CanExecute is re-queried
            ' automatically; the empty RaiseEvent block means raising it does nothing.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        If Not Me.A Is Nothing Then :Me.A.Invoke() : End If
        If Not Me.esz Is Nothing Then : esz.Invoke(parameter) : End If
    End Sub
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate, the command is always enabled.
        Return eta Is Nothing OrElse eta(parameter)
    End Function
End Class

End Namespace
