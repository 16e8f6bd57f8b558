' Controller that keeps its newest instance in a shared property, offers no right-hand toolbar
' actions, and runs enabled commands through the base controller under a wait cursor.
Imports OBVEVO

Namespace Hashing
Public Class ProfileController : Inherits ManagerProcedureForms.AnalyticsController
    ' Основной контролер
    Shared Property AnalyticsProfileControllerInstance As ProfileController = Nothing

    Public Sub New(ByVal view As UIBase.IView)
        MyBase.New(view)
        AnalyticsProfileControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Sub DoCommand(command As String)
        ' Disabled commands are ignored. The empty Select leaves all handling to the base class,
        ' errors are shown in an error box, and Finally resets the cursor.
        If EnabledCommand(command) Then
            Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                End Select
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
