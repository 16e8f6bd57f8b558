' Shows the progress of a background worker that either synchronizes with the database or creates
' a replica, and lets the user save the run's log. Attach stores the logger, binds the worker and
' then applies captions from the overridable properties, so a derived control only changes its
' texts and the IsSync flag. The worker's progress, completion and timer-tick events update the
' progress bar, the elapsed and remaining times, the counters and the status line. The save link
' writes the logger's accumulated text to a file.
Imports log4net
Imports GALRIRIX.SyncData

Namespace CreditorClaims
Public Class ReplicaSyncControl

    Private _worker As BackgroundWorkerCreateReplica
    Private _log As ILog = LogManager.GetLogger(GetType(ReplicaSyncControl))
    Private _syncLogger As Logger

    ''' <summary>
    ''' This is Nothing unless the attached worker is a BackgroundWorkerSync. Success and error
    ''' counts are read only through this cast.
    ''' </summary>
    Public ReadOnly Property _workerSync As BackgroundWorkerSync
        Get
            Return TryCast(_worker, BackgroundWorkerSync)
        End Get
    End Property

    Public Overridable ReadOnly Property LogTitleName As String
        Get
            Return "Сохранение лога синхронизации"
        End Get
    End Property

    Protected Overridable ReadOnly Property LogFileName As String
        Get
            Return "Лог синхронизации {0}.txt"
        End Get
    End Property

    Protected Overridable ReadOnly Property Sync As String
        Get
            Return "Синхронизация"
        End Get
    End Property

    Protected Overridable ReadOnly Property GroupBoxText As String
        Get
            Return "Синхронизация с базой"
        End Get
    End Property

    Protected Overridable ReadOnly Property ProcessText As String
        Get
            Return "Идет синхронизация"
        End Get
    End Property

    Protected Overridable ReadOnly Property IsSync As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The worker must also be castable to BackgroundWorkerTimer, because SetWorker and
    ''' ShowSyncData rely on that cast. Each call adds another set of event handlers.
    ''' </summary>
    Public Overridable Sub Attach(worker As BackgroundWorkerCreateReplica, syncLogger As Logger)
        _syncLogger = syncLogger

        SetWorker(worker)

        SetVisibleText()
    End Sub

    Private Sub SetVisibleText()
        Label6.Visible = IsSync
        Label7.Visible = IsSync
        lblErrorSync.Visible = IsSync
        lblSuccessSync.Visible = IsSync
        Label8.Text = Sync
        GroupBox1.Text = GroupBoxText
        lblStatus.Text = ProcessText
    End Sub


    Private Sub SetWorker(worker As BackgroundWorkerCreateReplica)
        _worker = worker

        ' Fills the labels immediately so they are populated before the first timer tick.
        ShowSyncData()

        AddHandler CType(_worker, System.ComponentModel.BackgroundWorker).ProgressChanged, AddressOf WorkerSyncProgressChanged
        AddHandler CType(_worker, System.ComponentModel.BackgroundWorker).RunWorkerCompleted, AddressOf WorkerSyncRunWorkerCompleted
        ' ShowSyncData takes no parameters, but VB relaxed delegate conversion lets it handle the
        ' tick event directly.
        AddHandler CType(_worker, BackgroundWorkerTimer).EventTimerTick, AddressOf ShowSyncData
    End Sub

    Private Sub WorkerSyncProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        ' ProgressPercentage goes straight into the bar, so the worker must report values within
        ' the bar's Minimum to Maximum range.
        progress.Value = e.ProgressPercentage
        lblPercent.Text = String.Format("{0}%", e.ProgressPercentage.ToString)
    End Sub

    Public Sub AppendLog(message As String)
        txtLog.AppendText(message)
        txtLog.AppendText(Environment.NewLine)
    End Sub

    Private Sub ShowSyncData()
        Try
            lblStartTime.Text = CType(_worker, BackgroundWorkerTimer).StartTime.ToString("HH:mm:ss")
            ' Only the Hours, Minutes and Seconds parts are shown, so a span of 1 day, 2 hours and
            ' 5 minutes displays as 02:05:00.
            lblTimePassed.Text = String.Format("{0:00}:{1:00}:{2:00}", CType(_worker, BackgroundWorkerTimer).TimePassed.Hours, CType(_worker, BackgroundWorkerTimer).TimePassed.Minutes, CType(_worker, BackgroundWorkerTimer).TimePassed.Seconds)
            lblTimeLeft.Text = String.Format("{0:00}:{1:00}:{2:00}", CType(_worker, BackgroundWorkerTimer).TimeLeft.Hours, CType(_worker, BackgroundWorkerTimer).TimeLeft.Minutes, CType(_worker, BackgroundWorkerTimer).TimeLeft.Seconds)

            If _workerSync IsNot Nothing Then
                lblSuccessSync.Text = _workerSync.CountSuccess.ToString
                lblErrorSync.Text = _workerSync.CountError.ToString
            End If
        Catch ex As Exception
            _log.Error(ex)
        End Try
    End Sub

    Private Sub WorkerSyncRunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Shows the final times and counts before the status text is replaced.
        ShowSyncData()

        ' An error takes precedence over cancellation. Without an error, Cancelled chooses between
        ' the cancelled text and the finished text.
        If e.Error Is Nothing Then
            lblStatus.Text = IIf(e.Cancelled, "Отменено пользователем", "Завершено")
        Else
            lblStatus.Text = "Произошла ошибка"
        End If
    End Sub

    Private Sub linkSaveLog_Click(sender As Object, e As EventArgs) Handles linkSaveLog.Click
        Using dialog As New SaveFileDialog

        dialog.DefaultExt = "txt"
        dialog.Filter = "Файл txt |*.txt"
        dialog.RestoreDirectory = True
        dialog.Title = LogTitleName
        ' The {0} placeholder receives the current date and time with colons replaced by
        ' underscores, so 12:30:05 becomes 12_30_05, because Windows file names cannot contain
        ' colons.
        dialog.FileName = String.Format(LogFileName, DateTime.Now.ToString.Replace(":", "_"))

        If dialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ' Writes the log in the Windows-1251 Cyrillic code page and overwrites any existing
            ' file.
            System.IO.File.WriteAllText(dialog.FileName, _syncLogger.Log, System.Text.Encoding.GetEncoding(1251))
        End If
        End Using
    End Sub
End Class
End Namespace
