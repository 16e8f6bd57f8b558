Imports OBVEVO

Namespace Accounting
Public Class RequestHistoryController : Inherits ManagerProcedureForms.AnalyticsController
    ' Основной контролер
    Shared Property AnalyticsRequestHistoryWEBControllerInstance As RequestHistoryController = Nothing

    Public Sub New(ByVal assport As UIBase.IView)
        MyBase.New(assport)
        ' The shared property holds the most recently constructed instance.
        AnalyticsRequestHistoryWEBControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Disabled commands are ignored. Every enabled command passes to the base. Errors are shown,
    ''' not rethrown, and the cursor is always restored.
    ''' </summary>
    Public Overrides Sub DoCommand(sonDoc As String)
        ' Determ enabled
        If EnabledCommand(sonDoc) Then
            Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Execute command
                Select Case sonDoc

                End Select

                ' Пропускаем команду
                MyBase.DoCommand(sonDoc)

            Catch ex As Exception
                Common.Alert.ShowErrorBox(ex, Nothing)
            Finally
                Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub


End Class
End Namespace
