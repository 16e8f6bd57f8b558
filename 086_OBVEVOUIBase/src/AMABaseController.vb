' Provides a default controller that links itself to a view and runs string commands. Its
' constructor writes itself into the view's Controller, so the view and the controller refer to
' each other. Instance creates a shared controller around a new BaseView on first access and
' returns that same object afterwards. DoCommand shows a wait cursor on the main form and then
' picks a branch: "BImport" does nothing, and any other command shows a warning that it is not
' implemented yet.
Imports OBVEVO.Common
Public Class AMABaseController
    Implements IController

    Private pView As IView = Nothing

    Protected Shared m_Inst As AMABaseController = Nothing

    Public Shared ReadOnly Property Instance() As AMABaseController
        Get
            If m_Inst Is Nothing Then
                m_Inst = New AMABaseController(New BaseView)
            End If
            Return m_Inst
        End Get
    End Property

    Public ReadOnly Property View() As IView Implements IController.View
        Get
            Return pView
        End Get
    End Property

    Public Sub New(ByVal view As IView)
        pView = view
        Me.pView.Controller = Me
    End Sub
    Public Overridable Function EnabledCommand(ByVal command As String) As Boolean Implements IController.EnabledCommand
        Return True
    End Function
    Public Overridable Function CheckedCommand(ByVal command As String) As Boolean Implements IController.CheckedCommand
        Return True
    End Function
    Public Overridable Sub DoCommand(ByVal command As String) Implements IController.DoCommand
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case "BImport"
                Case Else
                    OBVEVO.Common.Alert.Warning(Nothing, "Команда " + command + " пока не реализована!")
            End Select
        Catch ex As Exception
            ' Exceptions thrown by a command go to an error box instead of reaching the caller.
            OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
        Finally
            ' Finally resets the cursor even when the command throws, so the main form is never
            ' left with the wait cursor.
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try


    End Sub

    Public Overridable Sub DoCommand(ByVal command As String, ByVal params As Object)
        ' The call is forwarded only when params is Nothing. For any other params, this base
        ' version does nothing.
        If params Is Nothing Then
            DoCommand(command)
        End If
    End Sub
End Class
