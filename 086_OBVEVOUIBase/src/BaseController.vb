''' <summary>
''' A minimal controller. Its constructor writes itself into the view's Controller. It reports every
''' command as enabled and checked. DoCommand only shows a warning that the command is not
''' implemented yet, and all three methods can be overridden.
''' </summary>
Public Class BaseController
    Implements IController

    Private pView As IView = Nothing

    Public Sub New(ByVal view As IView)
        pView = view
        Me.pView.Controller = Me
    End Sub
    Public ReadOnly Property View() As IView Implements IController.View
        Get
            Return pView
        End Get
    End Property

    Public Overridable Sub DoCommand(ByVal command As String) Implements IController.DoCommand
        OBVEVO.Common.Alert.Warning(Nothing, "Команда " + command + " пока не реализована!")
    End Sub
    Public Overridable Function EnabledCommand(ByVal command As String) As Boolean Implements IController.EnabledCommand
        Return True
    End Function
    Public Overridable Function CheckedCommand(ByVal command As String) As Boolean Implements IController.CheckedCommand
        Return True
    End Function
End Class
