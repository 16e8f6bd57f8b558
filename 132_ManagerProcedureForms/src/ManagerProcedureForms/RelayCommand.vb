' Adapts delegates to WPF's ICommand: Execute runs the stored parameterless action and then the
' parameterized one, CanExecute asks the optional predicate, and change notification is routed
' through CommandManager rather than raised by the class.
Imports System.Windows.Input
Namespace ManagerProcedureForms

Public Class RelayCommand
    Implements ICommand

#Region "Constructors"

    ''' <summary>
    ''' With only this constructor no predicate is stored, so CanExecute always returns true.
    ''' </summary>
    Public Sub New(ByVal action As Action)
        Me._action = action
    End Sub

    Public Sub New(ByVal execute As Action(Of Object))
        Me._execute = execute
    End Sub

    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
        Me.New(execute)
        Me._canExecute = canExecute
    End Sub

#End Region

#Region "ICommand Members"

    ''' <summary>
    ''' Handlers are attached to CommandManager.RequerySuggested, so WPF re-evaluates CanExecute
    ''' when it requeries; the RaiseEvent block is empty and the class raises nothing itself.
    ''' </summary>
    Public Custom Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

        AddHandler(ByVal value As System.EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler

        RemoveHandler(ByVal value As System.EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)

        End RaiseEvent

    End Event


    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute

        If _action IsNot Nothing Then
            _action.Invoke()
        End If


        If _execute IsNot Nothing Then

            _execute.Invoke(parameter)

        End If

    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute

        Return _canExecute Is Nothing OrElse _canExecute.Invoke(parameter)

    End Function

#End Region

#Region "Data"

    Dim _execute As Action(Of Object)
    Dim _canExecute As Predicate(Of Object)
    Dim _action As Action
#End Region

End Class

End Namespace
