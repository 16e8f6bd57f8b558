' Checks company news once a day in the background for the selected manager, and retries for a
' while when the first check fails. The worker's DoWork runs LoadCompanyNews, which calls
' TryCheckNews and, on failure, starts a one-minute timer that calls it again.
Imports System.ComponentModel
Imports System.Threading
Imports OBVEVO.Common

Namespace ManagerProcedureForms
    Public Class NewsWorker
        Inherits ScheduledTask
        Private ReadOnly _log As log4net.ILog

        Public Sub New()
            _log = log4net.LogManager.GetLogger(Me.GetType())
            ' One day is 86,400 seconds between runs.
            _repeatSeconds = TimeSpan.FromDays(1).TotalSeconds

        End Sub

        Private Function WaitForSelectedManager() As Guid
            _log.Debug("Начало выбора АУ")
            ' Spins without sleeping until a manager is chosen or cancellation is requested; on
            ' cancellation the returned id is Guid.Empty.
            Do
            Loop While WorkspaceState.CurrentManagerId = Guid.Empty AndAlso Not Worker.CancellationPending
            _log.Debug("АУ выбран")
            Return WorkspaceState.CurrentManagerId
        End Function

        Private Function TryCheckNews() As Boolean
            Try
                ' With news checks turned off, the method reports success, so no retries are
                ' scheduled.
                If OBVEVO.Common.Settings.Instance.ACheckAmaNews Then
                    Dim selectedManagerId As Guid = WaitForSelectedManager()
                    If selectedManagerId = Guid.Empty Then Return False
                    Using Connection As IDbConnection = OBVEVO.Data.DB.GetConnectionByConfig()
                        OBVEVO.Data.DB.OpenDbConnection(Connection)

                        OBVEVO.Data.BO.MessageBO.CheckNews(selectedManagerId, WorkspaceState.ProductEdition, Connection) 'Проверяем новости компании
                        ' Old messages are removed for the current user, while news is fetched for
                        ' the selected manager.
                        OBVEVO.Data.BO.MessageBO.DeleteOldMessages(WorkspaceState.CurrentUser.Id, Connection) 'Удаляем старые новости
                        CreditorClaims.TaskScheduler.Instance.ScheduleCheckTasks()
                        Connection.Close()
                    End Using
                End If
                Return True
            Catch Exception As System.Exception
                _log.Error(Exception.Message)
                ' Any failure, including opening the connection, yields False, which the callers
                ' treat as a reason to try again.
                Return False
            End Try
        End Function

        Private Sub ScheduleNewsRetries()
            Dim countAttempts As Integer = 5
            Dim timer As New Timers.Timer(60000)
            AddHandler timer.Elapsed, Sub(sender, tArgs)
                                          _log.Debug("Пытаемся снова получить новости...")
                                          ' Or evaluates both sides, so the check runs on every
                                          ' tick. The counter starts at 5 and drops by one per
                                          ' tick, so it reaches 0 on the sixth tick, which makes
                                          ' at most six retries a minute apart.
                                          If TryCheckNews() Or (countAttempts = 0) Then
                                              _log.Debug("Ну, хватит получать новости, пойду отдыхать...")
                                              timer.Stop()
                                          End If
                                          countAttempts -= 1
                                          _log.Debug("Ну, не получилось, через некоторое время ещё попробуем...")
                                          _log.DebugFormat("Оставшееся количество попыток {0}", countAttempts)
                                      End Sub
            timer.Start()
            GC.KeepAlive(timer)

        End Sub

        Private Sub LoadCompanyNews() Handles Worker.DoWork
            _log.Debug("Попытаемся получить новости компании...")
            Try
                If Not (TryCheckNews()) Then
                    _log.Debug("Сразу получить все новости не получилось...")
                    ScheduleNewsRetries()
                End If
            Catch Exception As System.Exception
                _log.Error(Exception)
            End Try
        End Sub

        Protected Overrides Sub DoWork()
            StartWorker()
        End Sub

    End Class
End Namespace
