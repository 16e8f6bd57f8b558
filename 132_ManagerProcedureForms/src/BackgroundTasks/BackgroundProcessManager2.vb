' Refreshes the open background-tasks window and the mass-report window when a background task
' reports a new status. The work runs on a thread-pool task, so the caller is not blocked. For a
' Completed or CompletedWithWarning status, DelayAsync runs before the refresh, and it waits only
' under one configured connection type. The class is compiled only when the AMAP symbol is not
' "5".
#If Not AMAP = "5" Then
Imports OBVEVO.Common
Imports OBVEVO.Domain.BackgroundTasks
Imports BackgroundTasksInfo = OBVEVO.Domain.BackgroundTasks.BackgroundTasksInfo

Namespace BackgroundTasks
    Public Class BackgroundProcessManager2
        Implements GARTARO.Data.CS.BackgroundTasks.IBackgroundProcessManagerBridge

        Private Const TimeoutInMilliseconds As Integer = 8000

        Public Function GetForm(Of T As System.Windows.Forms.Form)() As T
            ' Returns the first open form of type T, or Nothing when no such form is open; callers
            ' use ?. so that a closed form is skipped.
            Return Application.OpenForms.OfType(Of T)().FirstOrDefault()
        End Function

        Public Async Function DelayAsync() As Task
            ' Returns at once unless the configured connection type is "MA"; only then does the
            ' 8000 ms wait apply.
            If Not GARTARO.DBHelpers.DbConnectionUtils.GetConnectionTypeByConfig() = "MA" Then Return

            Await Task.Delay(TimeoutInMilliseconds)
        End Function

        Public Sub UpdateViewForNewData(ByVal statusinfo As BackgroundTasksInfo) Implements GARTARO.Data.CS.BackgroundTasks.IBackgroundProcessManagerBridge.UpdateViewForNewData

            ' The task is not awaited, so UpdateViewForNewData returns before any form is
            ' refreshed.
            Task.Run(
                Async Function()
                    ' With a null statusinfo, ?. yields Nothing, neither comparison is True, and
                    ' the refresh runs with no delay.
                    If statusinfo?.TaskCurrentStatus = TaskCurrentStatusType.Completed OrElse
                            statusinfo?.TaskCurrentStatus = TaskCurrentStatusType.CompletedWithWarning Then
                        Await DelayAsync()
                    End If


                    Dim backgroundTasksForm As GARTARO.MassReport.Forms.Forms.BackgroundTasks.FormBackgroundTasks = GetForm(Of GARTARO.MassReport.Forms.Forms.BackgroundTasks.FormBackgroundTasks)()
                    backgroundTasksForm?.UpdateTabData()
                    Dim massReportForm As GARTARO.MassReport.Forms.FormMassReport = GetForm(Of GARTARO.MassReport.Forms.FormMassReport)()
                    massReportForm?.UpdateDataInForm()
                End Function
            )
        End Sub
    End Class
End Namespace
#End If
