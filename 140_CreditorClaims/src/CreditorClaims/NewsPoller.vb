' Fetches company news once a day as a scheduled task on a background worker. DoWork starts the
' worker, and the worker's DoWork event calls LoadNews. LoadNews makes one immediate attempt
' through TryCheckNews and, if it fails, starts a one-minute timer that retries a limited number
' of times. When the news-check setting is on, each attempt waits for a current manager id, then
' checks news, deletes old messages and reschedules check tasks over one connection.
Imports System.ComponentModel
Imports log4net
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class NewsPoller
    Inherits ScheduledTask

    Private ReadOnly Logger As ILog = LogManager.GetLogger(Me.GetType)

    Public Sub New()
        MyBase.New()
        ' 86400 seconds is 24 hours between runs of this task.
        _repeatSeconds = 86400
    End Sub

    Private Function GetEFRSBManagerSelector() As Guid
        Logger.Debug("Начало выбора АУ")

        ' Spins without sleeping until WorkspaceState has a manager id or cancellation is
        ' requested; after cancellation the id may still be Guid.Empty.
        Do
        Loop While WorkspaceState.CurrentManagerId = Guid.Empty AndAlso Not Worker.CancellationPending

        Logger.Debug("АУ выбран")
        Return WorkspaceState.CurrentManagerId
    End Function

    Private Function TryCheckNews() As Boolean
        Try
            ' With the setting off, nothing is fetched and True is returned, so LoadNews schedules
            ' no retries.
            If Settings.Instance.ACheckAmaNews Then
                Dim managerId = GetEFRSBManagerSelector()

                ' No manager was selected before cancellation, so the attempt counts as failed.
                If managerId = Guid.Empty Then Return False

                Using connection = OBVEVO.Data.DB.GetConnectionByConfig()

                    ' The connection must be open before the MessageBO calls, which all share it.
                    OBVEVO.Data.DB.OpenDbConnection(connection)
                    OBVEVO.Data.BO.MessageBO.CheckNews(managerId, WorkspaceState.ProductEdition, connection)
                    OBVEVO.Data.BO.MessageBO.DeleteOldMessages(WorkspaceState.CurrentUser.Id, connection)

                    TaskScheduler.Instance.ScheduleCheckTasks()

                    connection.Close()
                End Using
            End If

            Return True
        Catch ex As Exception
            Logger.Error(ex.Message)
            Return False
        End Try

    End Function

    Private Sub ScheduleRetries()
        ' 60000 ms gives one retry per minute.
        Dim runTimer = New System.Timers.Timer(60000)
        Dim retriesLeft As Integer = 5

        AddHandler runTimer.Elapsed,
            Sub(sender, e)
                Logger.Debug("Пытаемся снова получить новости...")
                ' Or evaluates both sides, so each tick calls TryCheckNews. Starting from 5, the
                ' counter reaches 0 after five failed ticks, and the sixth tick stops the timer
                ' whatever its result.
                If TryCheckNews() Or retriesLeft = 0 Then
                    Logger.Debug("Ну, хватит получать новости, пойду отдыхать...")
                    runTimer.Stop()
                End If
                retriesLeft -= 1
                Logger.Debug("Ну, не получилось, через некоторое время ещё попробуем...")
                Logger.DebugFormat("Оставшееся количество попыток {0}", retriesLeft)
            End Sub

        runTimer.Start()

        ' Keeps runTimer reachable at least until this call; the Elapsed handler also refers to
        ' it.
        GC.KeepAlive(runTimer)
    End Sub

    Private Sub LoadNews()
        Logger.Debug("Попытаемся получить новости компании...")
        Try
            If Not TryCheckNews() Then
                Logger.Debug("Сразу получить все новости не получилось...")
                ScheduleRetries()
            End If
        Catch ex As Exception
            Logger.Error(ex)
        End Try
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        LoadNews()
    End Sub
End Class
End Namespace
