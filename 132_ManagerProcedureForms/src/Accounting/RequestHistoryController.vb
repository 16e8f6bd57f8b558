' Controller that keeps its newest instance in a shared property, offers no right-hand toolbar
' actions, and passes enabled commands to the base controller.
Imports OBVEVO

Namespace Accounting
Public Class RequestHistoryController : Inherits ManagerProcedureForms.AnalyticsController
    ' Основной контролер
    Shared Property AnalyticsRequestHistoryWEBControllerInstance As RequestHistoryController = Nothing

    Public Sub New(ByVal view As UIBase.IView)
        MyBase.New(view)
        AnalyticsRequestHistoryWEBControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Disabled commands are ignored. The empty Select handles no command itself, so each one
    ''' reaches the base class. Any exception is shown in an error box, and Finally restores the
    ''' default cursor even when a command fails.
    ''' </summary>
    Public Overrides Sub DoCommand(command As String)
        ' Determ enabled
        If EnabledCommand(command) Then
            Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Execute command
                Select Case command

                End Select

                ' Пропускаем команду
                MyBase.DoCommand(command)

            Catch ex As Exception
                Common.Alert.ShowErrorBox(ex, Nothing)
            Finally
                Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub


End Class
End Namespace
