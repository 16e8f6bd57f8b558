' Controls the procedure-list lookup dialog. It reads its view as a ProcedureListLookupForm and
' its view state as a ProcedureTemplateState. DoCommand runs only enabled commands and shows a
' wait cursor while a command runs. A double-click or Enter closes the dialog with OK, while
' right-click, delete, insert and resize do nothing here; every other command goes to the base
' controller. Any exception is shown in an error box, and the cursor is reset in every case.
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' ProcedureTemplateController
''' </summary>
Public Class ProcedureTemplateController
    Inherits AMABaseController

    Public ReadOnly Property ParentControl() As ProcedureListLookupForm
        Get
            ' The cast throws if the view is not a ProcedureListLookupForm.
            Return CType(View, ProcedureListLookupForm)
        End Get
    End Property

    Public ReadOnly Property MyState() As ProcedureTemplateState
        Get
            Return CType(View.State, ProcedureTemplateState)
        End Get
    End Property

    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' With only a Case Else branch, every command name is passed straight to the base controller's
    ''' check.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
        Select Case commandName
          Case Else
            Return MyBase.EnabledCommand(commandName)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal commandName As String) As Boolean
        ' No command is ever shown as checked in this view.
        Return False
    End Function

    Public Overrides Sub DoCommand(ByVal commandName As String)
        If EnabledCommand(commandName) Then
            ' The Finally block resets the cursor, so it is restored even when the command throws.
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case "DClick", "BEnter"
                        CheckDialogOK()
                    Case "RClick", "BDelete", "BInsert", "ResizeCtrl"
                        ' ничего не делаем в контроллере
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub
    
    Private Sub CheckDialogOK()
        ' DialogResult is set before Close, so the code that opened the form sees OK as the
        ' outcome.
        ParentControl.DialogResult = DialogResult.OK
        ParentControl.Close()
    End Sub
    
End Class
End Namespace
