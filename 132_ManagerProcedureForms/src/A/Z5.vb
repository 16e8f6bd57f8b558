' Wraps delegates as a WPF ICommand. Execute runs whichever action a constructor stored, and
' CanExecute consults the optional predicate. CanExecuteChanged hands subscriptions to
' CommandManager.RequerySuggested, so WPF re-queries CanExecute on its own schedule.
Imports System.Windows.Input

Namespace A
    Public Class Z5 : Implements ICommand

#Region "Constructors"
        Public Sub New(action As Action)
            Me.z_action = action
        End Sub

        Public Sub New(action As Action(Of Object))
            Me.z_executeAction = action
        End Sub

        Public Sub New(action As Action(Of Object), canExecute As Predicate(Of Object))
            ' Chains to the Action(Of Object) constructor, so z_action stays Nothing.
            Me.New(action)
            Me.z_canExecuteAction = canExecute
        End Sub

#End Region
#Region "Variables"
        Private ReadOnly z_action As Action
        Private ReadOnly z_executeAction As Action(Of Object)
        Private ReadOnly z_canExecuteAction As Predicate(Of Object)
#End Region
#Region "Events"

        ''' <summary>
        ''' Raising this event does nothing; re-evaluation happens only when CommandManager raises
        ''' RequerySuggested.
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
#End Region
#Region "Methods"

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' Each constructor sets only one of the two actions, so only that one runs; the
            ' null-conditional skips the other.
            Me.z_action?.Invoke()
            Me.z_executeAction?.Invoke(parameter)
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' With no predicate the command is always enabled, whatever the parameter.
            Return Me.z_canExecuteAction Is Nothing OrElse Me.z_canExecuteAction(parameter)
        End Function

#End Region
    End Class
End Namespace
