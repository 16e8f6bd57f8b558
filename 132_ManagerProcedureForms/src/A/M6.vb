' Wraps either a parameterless action or a parameter-taking action (optionally guarded by a
' predicate) as a WPF command that runs the stored delegate on Execute.
Imports System.Windows.Input

Namespace A
Public Class M6
    Implements ICommand
    ''' <summary>
    ''' Subscriptions are forwarded to CommandManager.RequerySuggested, so bound controls re-query
    ''' CanExecute whenever WPF suggests it rather than on any signal from this class.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal handler As EventHandler)
            AddHandler CommandManager.RequerySuggested, handler
        End AddHandler
        RemoveHandler(ByVal handler As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, handler
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)

        End RaiseEvent
    End Event

    Public Sub New(ByVal action As Action)
        executeAction = action
    End Sub

    Public Sub New(ByVal execute As Action(Of Object))
        executeWithParameter = execute
    End Sub

    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As System.Predicate(Of Object))
        ' Chains to the one-argument constructor so the execute delegate is stored before the
        ' predicate.
        Me.New(execute)
        canExecutePredicate = canExecute
    End Sub

    ''' <summary>
    ''' Each constructor sets only one delegate, so one runs; the parameterless action ignores
    ''' parameter.
    ''' </summary>
    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        If executeAction IsNot Nothing Then
            executeAction.Invoke()
        End If
        If executeWithParameter IsNot Nothing Then
            executeWithParameter.Invoke(parameter)
        End If
    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Without a predicate the command is always executable; otherwise the predicate decides
        ' per parameter.
        Return canExecutePredicate Is Nothing OrElse canExecutePredicate(parameter)
    End Function

    Private executeAction As Action

    Private executeWithParameter As Action(Of Object)
    Private canExecutePredicate As Predicate(Of Object)

End Class
End Namespace
