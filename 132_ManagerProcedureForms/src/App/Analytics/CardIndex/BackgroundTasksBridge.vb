' Connects the background task runner to this application. Start and stop calls pass straight to
' BackgroundProcessManager, and status updates are written to the task store. A cancel of an AU or
' AUV2 report-generation task takes a separate path instead of the plain update. That path reads
' the task's JSON and collects the manager procedures whose generation status is still None. In
' batches of ten it deletes their in-processing mass report rows for the current quarter's end
' date and clears their background-task marks, then saves the task with a finish date, all in one
' transaction on the shared connection.
Imports GARTARO.BackgroundTasks.DAO
Imports GARTARO.BackgroundTasks.Interfaces
Imports GARTARO.Data.CS.BackgroundTasks
Imports GARTARO.MassReport.Data
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Domain.BackgroundTasks
Imports OBVEVO.Domain.BackgroundTasks.Operation
Imports OBVEVO.SharpUtils

Namespace App.Analytics.CardIndex
    Public Class BackgroundTasksBridge
        Implements IBackgroundRunnerBridge
        Public Sub RunTasksWorker() Implements IBackgroundRunnerBridge.RunTasksWorker
            BackgroundProcessManager.RunTasksWorker()
        End Sub

        Public Sub StopTasksWorker() Implements IBackgroundRunnerBridge.StopTasksWorker
            BackgroundProcessManager.StopTasksWorker()
        End Sub

        Public Sub UpdateInfo(taskInfo As BackgroundTasksInfo) Implements IBackgroundRunnerBridge.UpdateInfo

            ' Only a canceled task of one of the two AU generation types is diverted. Every other
            ' type or status just has its status and update date stored.
            If taskInfo.TaskOperationType = TaskOperationType.GenerationReportAUV2 OrElse taskInfo.TaskOperationType = TaskOperationType.GenerationReportAU Then
                If taskInfo.TaskCurrentStatus = TaskCurrentStatusType.Canceled Then
                    CancelGeneration(taskInfo)
                    Return
                End If
            End If

            BackgroundTasksDAO.UpdateTaskStatusAndUpdateDate(taskInfo)
        End Sub

        Private Sub CancelGeneration(taskInfo As BackgroundTasksInfo)
            ' Batch size per delete call. For example, 23 pending procedures become batches of 10,
            ' 10 and 3.
            Dim countMaxArguments As Byte = 10
            Dim MaxArguments = JsonConvert.DeserializeObject(Of GenerationReportAU)(taskInfo.TaskOperationJson).ManagerProcedures
            ' Only procedures whose generation status is None are cleaned up; procedures with any
            ' other status are left as they are.
            Dim mpxListForCanceled = From mpx In MaxArguments
                                     Where mpx.Value.GenerationReportStatus = GenerationReportStatusType.None
            Dim mpxPartedLists = New List(Of List(Of Guid))
            Dim litleList = New List(Of Guid)(countMaxArguments)
            For Each itemDepartment In mpxListForCanceled
                litleList.Add(itemDepartment.Key)
                If (litleList.Count = countMaxArguments) Then
                    mpxPartedLists.Add(litleList)
                    litleList = New List(Of Guid)(countMaxArguments)
                End If
            Next
            ' Adds the last partial batch. When the count is an exact multiple of ten, or zero,
            ' nothing is added here, so no empty batch reaches the DAO.
            If litleList.Count > 0 Then
                mpxPartedLists.Add(litleList)
            End If
            Dim tran As IDbTransaction = Nothing
            Try
                ' The deletes, mark clearing and task update commit or roll back together. An
                ' exception is rethrown after rollback, so the caller is told the cancel failed.
                tran = DB.g_Connection.BeginTransaction()
                Dim massReportDao = New MassReportDAO(DB.g_Connection)
                ' Rows are matched on the end date of the quarter that contains today.
                Dim currentQuarter = QuarterHelper.GetQuarterByDate(Date.Now)
                For Each listMpx In mpxPartedLists
                    massReportDao.DeleteByStatus(listMpx, currentQuarter.EndDate, OBVEVO.Domain.MassReport.ReportStatus.BackgroundProcessing, tran)
                    MassReportDAO.ClearBackgroundTasksMark(DB.g_Connection, listMpx, currentQuarter.EndDate, tran)
                Next
                ' The finish date is set before UpdateTaskInfo so it is saved inside the same
                ' transaction.
                taskInfo.TaskDateFinish = Date.Now
                BackgroundTasksDAO.UpdateTaskInfo(taskInfo, DB.g_Connection, tran)
                tran.Commit()
            Catch ex As Exception
                If tran IsNot Nothing Then tran.Rollback()
                Throw
            End Try
        End Sub
    End Class
End Namespace
