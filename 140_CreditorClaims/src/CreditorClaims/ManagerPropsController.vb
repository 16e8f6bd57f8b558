' Drives commands for the FormManagerProps view. While a command runs, the wait cursor is shown
' and any exception goes into an error box. Double-click and Enter confirm the dialog with OK.
' Right-click, Delete, Insert and resize are ignored, and every other command goes to the base
' controller.
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class ManagerPropsController

    Inherits OBVEVO.UIBase.AMABaseController

    Public ReadOnly Property ParentControl() As FormManagerProps
        Get
            Return DirectCast(View, FormManagerProps)
        End Get
    End Property

    Public ReadOnly Property MyState() As ManagerState
        Get
            Return DirectCast(View.State, ManagerState)
        End Get
    End Property

    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return DirectCast(Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
        EnabledCommand = MyBase.EnabledCommand(commandId)
    End Function

    Public Overrides Function CheckedCommand(ByVal commandId As String) As Boolean
        Return False
    End Function

    Public Overrides Sub DoCommand(ByVal commandId As String)
        If EnabledCommand(commandId) Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case commandId
                    Case "DClick", "BEnter" : DoOk()
                    ' These commands fall into an empty case on purpose, so they never reach
                    ' MyBase.DoCommand.
                    Case "RClick", "BDelete", "BInsert", "ResizeCtrl"
                    Case Else : MyBase.DoCommand(commandId)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                ' The Finally block restores the cursor even when the command throws.
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub DoOk()
        ParentControl.DialogResult = DialogResult.OK
        ParentControl.Close()
    End Sub

End Class
End Namespace
