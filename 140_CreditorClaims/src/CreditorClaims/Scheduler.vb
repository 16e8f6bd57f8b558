' Runs the program's periodic background jobs: a single TaskScheduler keeps a list of
' ScheduledTask objects, and on each RemoveFinishedTasks pass every listed task decides through
' TryRun whether it is due. A task either works inline on the calling thread or starts its own
' BackgroundWorker and handles that worker's events. Tasks with a non-negative repeat interval
' stay listed, while one-shot tasks call DisableRepeat and are dropped after their first run.
' MessagesUpdateTask chains into MainFormRefreshTask through ScheduleCheckTasks once a message
' check finishes without cancellation.
Imports System.ComponentModel
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports log4net
Imports OBVEVO.Common.Utils

Namespace CreditorClaims
''' <summary>
''' Keeps one instance per task type in _tasksByType, so the object registered at startup is the
''' same one later returned by TaskExistsDB, TaskCheckQueries or ScheduleCheckTasks; _tasks is the
''' run list walked on each pass.
''' </summary>
Public Class TaskScheduler
    Private logger As ILog = log4net.LogManager.GetLogger("Scheduler")
    Private _tasksByType As Dictionary(Of Type, ScheduledTask) = New Dictionary(Of Type, ScheduledTask)(
        )
    Private _tasks As List(Of ScheduledTask) = New List(Of ScheduledTask)()
    ''' <summary>
    ''' Holds one-shot tasks that ran during the current pass; they are removed after the loop,
    ''' because removing from _tasks inside its For Each would break the enumeration.
    ''' </summary>
    Private _finishedTasks As List(Of ScheduledTask) = New List(Of ScheduledTask)()


    Private Shared _instance As TaskScheduler

    ''' <summary>
    ''' Requests cancellation of each worker and deactivates the task so TryRun skips it until
    ''' ActivateAll; a running worker stops only where its code checks CancellationPending.
    ''' </summary>
    Public Sub CancelAll()
        For Each task As ScheduledTask In _tasks
            task.Cancel()
            task.IsActive = False
        Next
    End Sub

    Public Sub ActivateAll()
        For Each task As ScheduledTask In _tasks
            task.IsActive = True
        Next
    End Sub

    Public Sub WaitUntilIdle()
        ' On an STA thread the message loop is pumped so worker completions posted back to this
        ' thread can run and clear IsBusy, which a plain sleep would block; other threads poll
        ' every 100 ms.
        If Threading.Thread.CurrentThread.GetApartmentState() = Threading.ApartmentState.STA Then
            While IsBusy
                System.Windows.Forms.Application.DoEvents()
            End While
        Else
            While IsBusy
                Threading.Thread.Sleep(100)
            End While
        End If
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            ' Only BackgroundWorker activity counts, so tasks that work inline are never busy once
            ' TryRun has returned.
            Return _tasks.LongCount(Function(task As ScheduledTask) task.IsBusy) > 0
        End Get
    End Property


    Public ReadOnly Property TaskExistsDB() As DatabaseCheckTask
        Get
            Return GetTask(GetType(DatabaseCheckTask))
        End Get
    End Property

    Public ReadOnly Property TaskCheckQueries() As CheckQueriesTask
        Get
            Return GetTask(GetType(CheckQueriesTask))
        End Get
    End Property

    ''' <summary>
    ''' Created lazily on first access; because the constructor registers the startup tasks, the
    ''' first access also builds all of them.
    ''' </summary>
    Public Shared ReadOnly Property Instance As TaskScheduler
        Get
            If _instance Is Nothing Then
                _instance = New TaskScheduler()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' The order here is the order in which TryRun is tried on every pass.
    ''' </summary>
    Public Sub New()
        Add(GetTask(GetType(FormCleanupTask)))
        Add(GetTask(GetType(DatabaseCheckTask)))
        Add(GetTask(GetType(LicenseCheckTask)))
        Add(GetTask(GetType(WorkCalendarUpdater)))
        Add(GetTask(GetType(MessagesUpdateTask)))
        Add(GetTask(GetType(CheckQueriesTask)))
        Add(GetTask(GetType(NewsPoller)))
        Add(GetTask(GetType(PauProfileUpdater)))
    End Sub

    ''' <summary>
    ''' Each call builds a new DiagnosticsSendTask, so Add never treats it as a duplicate; it runs
    ''' once and is then dropped.
    ''' </summary>
    Public Sub QueueEvent(e As EventArgs)
        Add(New DiagnosticsSendTask(e))
    End Sub

    Public Sub QueueMessage(exceptionClassName As String, exceptionMessage As String, exceptionStackTrace As String, Optional moduleName As String = Nothing)
        Add(New DiagnosticsSendTask(exceptionClassName, exceptionMessage, exceptionStackTrace, moduleName))
    End Sub

    ''' <summary>
    ''' With SQL Server the refresh is not queued while the main form owns other forms and some
    ''' other form is active. MessagesUpdateTask calls this when its worker has completed.
    ''' </summary>
    Public Sub ScheduleCheckTasks()
        ' Under a PostgreSQL connection the refresh is skipped while a MainForm2 owns at least one
        ' form and the active form is a different one; with other connection types it is always
        ' queued.
        If DB.GConnectionType = DB.DBConnectionType.PostgreSQL Then
            For Each f As Form In Application.OpenForms
                If f.[GetType]().Equals(GetType(MainForm2)) AndAlso f.OwnedForms IsNot Nothing AndAlso f.OwnedForms.Any() AndAlso
                   Form.ActiveForm IsNot Nothing AndAlso Not Form.ActiveForm.Equals(f) Then
                    Return
                End If
            Next
        End If
        ' GetTask returns the cached MainFormRefreshTask, so queuing it while it is still listed
        ' does nothing; once it has run and been removed it can be queued again.
        Add(GetTask(GetType(MainFormRefreshTask)))
    End Sub

    ''' <summary>
    ''' Contains uses ScheduledTask's default reference equality, so one instance is never listed
    ''' twice, but two instances of the same type can be.
    ''' </summary>
    Public Sub Add(task As ScheduledTask)
        If Not _tasks.Contains(task) Then _tasks.Add(task)
    End Sub

    ''' <summary>
    ''' Has an event-handler signature so it can be attached to a periodic tick; each tick is one
    ''' scheduling pass.
    ''' </summary>
    Public Sub OnTasksTick(sender As Object, e As EventArgs)
        RemoveFinishedTasks()
    End Sub

    Public Sub RemoveFinishedTasks()
        Try
            ' TryRun returns True only when the task actually ran; a repeating task stays listed
            ' either way, and a one-shot task is collected once it has run.
            For Each task As ScheduledTask In _tasks
                If task.TryRun() AndAlso Not task.IsRepeat Then _finishedTasks.Add(task)
            Next
            For Each task As ScheduledTask In _finishedTasks
                _tasks.Remove(task)
            Next
            _finishedTasks.Clear()
        Catch ex As Exception
            logger.[Error](ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the task through its parameterless constructor on first request and returns that
    ''' same instance afterwards; the type must derive from ScheduledTask for the CType to succeed.
    ''' </summary>
    Private Function GetTask(taskType As Type) As ScheduledTask
        If Not _tasksByType.[ContainsKey](taskType) Then
            Dim task As ScheduledTask = CType(Activator.CreateInstance(taskType), ScheduledTask)
            _tasksByType.[Add](taskType, task)
        End If
        Return _tasksByType(taskType)
    End Function
End Class

''' <summary>
''' Base for scheduled jobs: TryRun uses IsActive, _forceRun, _lastRun and _repeatSeconds to decide
''' whether to call DoWork, and subclasses either work inline or call StartWorker and handle
''' Worker.DoWork.
''' </summary>
Public MustInherit Class ScheduledTask
    Implements OBVEVO.Data.BO.ICancelable

    Protected _log As ILog = log4net.LogManager.GetLogger(Me.GetType())

    Protected _debugLogging As Boolean = False

    ''' <summary>
    ''' Starts a year in the past, so any non-negative interval is already due on the first pass.
    ''' </summary>
    Protected _lastRun As DateTime = DateTime.Now.AddYears(-1)
    ''' <summary>
    ''' Interval in seconds: 0 means due on every pass, a positive value waits that long after the
    ''' last run, and -1 (set by DisableRepeat) marks a one-shot task.
    ''' </summary>
    Protected _repeatSeconds As Long = 0

    Protected WithEvents Worker As BackgroundWorker = New BackgroundWorker()

    Private _forceRun As Boolean = False

    Public Sub New()
        Worker.WorkerSupportsCancellation = True
    End Sub

    Protected MustOverride Sub DoWork()

    Public Sub Cancel()
        Worker.CancelAsync()
    End Sub

    Public ReadOnly Property _
        CancellationPending As Boolean _
        Implements ICancelable.CancellationPending
        Get
            Return Worker.CancellationPending
        End Get
    End Property

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return Worker.IsBusy
        End Get
    End Property

    Public Property IsActive As Boolean = True

    Public ReadOnly Property IsRepeat As Boolean
        Get
            ' Zero counts as repeating, so a task with _repeatSeconds = 0 stays listed and runs on
            ' every pass.
            Return _repeatSeconds >= 0
        End Get
    End Property

    Protected Sub DisableRepeat()
        ' With -1, _lastRun.AddSeconds(-1) is already past, so the task is due at once and, since
        ' IsRepeat is then False, it is removed after that run.
        _repeatSeconds = -1
    End Sub

    Public Function TryRun() As Boolean
        ' Example: with _repeatSeconds = 20 and _lastRun at 10:00:00, a pass at 10:00:15 returns
        ' False and a pass at 10:00:21 runs DoWork.
        If IsActive AndAlso (_forceRun OrElse Date.Now >= _lastRun.AddSeconds(_repeatSeconds)) Then
            If _debugLogging Then _log.Debug("Запуск")
            Dim now As DateTime = DateTime.Now
            DoWork()
            If _debugLogging Then _log.DebugFormat("Работа выполнена: {0}", DateTime.Now - now)
            ' For tasks that only start a worker, this records when the worker was started, not
            ' when it finished.
            _lastRun = DateTime.Now
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs DoWork regardless of the interval but not when IsActive is False; it acts on this task
    ''' alone and leaves the scheduler's list untouched.
    ''' </summary>
    Public Sub RunNow()
        _forceRun = True
        TryRun()
        _forceRun = False
    End Sub

    Protected Sub StartWorker()
        ' A worker still running from an earlier pass is left alone, so an overlapping run is
        ' skipped rather than queued, while TryRun still returns True and resets _lastRun.
        If Not Worker.IsBusy Then Worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Logs exceptions that escaped a worker's DoWork handler; subclasses may add their own
    ''' RunWorkerCompleted handlers alongside this one.
    ''' </summary>
    Protected Sub OnWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        If e.Error IsNot Nothing Then _log.[Error](e.Error)
    End Sub
End Class

''' <summary>
''' Every 20 seconds, inline on the scheduler's thread, checks that the Access database file still
''' exists; other connection types are not checked.
''' </summary>
Public Class DatabaseCheckTask
    Inherits ScheduledTask

    Public Sub New()
        _repeatSeconds = 20
    End Sub

    Protected Overrides Sub DoWork()
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess AndAlso
           Not IO.File.Exists(Settings.Instance.AConnectedDBPath) Then
            ' The global connection is cleared before the prompt; Cancel exits the application,
            ' while OK continues and the check repeats on the next due pass.
            DB.g_Connection = Nothing
            Dim message As String =
                    "Не найден файл базы данных:" & vbNewLine & Settings.Instance.AConnectedDBPath & vbNewLine & vbNewLine &
                    "Если используется разделяемый файл базы данных, расположенный на сервере, проверьте соединение." & vbNewLine &
                    "Нажмите ОК для продолжения, либо Отменить для завершения работы."
            If Not Alert.OkCancel(Nothing, message) Then
                Application.Exit()
            End If
        End If
    End Sub
End Class

Public Class LicenseCheckTask
    Inherits ScheduledTask

    Public Sub New()
        _repeatSeconds = 20
    End Sub

    Protected Overrides Sub DoWork()
        Dim isTrialValidChecking = Launcher.Host IsNot Nothing AndAlso Launcher.Host.IsTrial
        ' Only trial hosts are checked, and a missing or non-trial host gives True; And (not
        ' AndAlso) calls both license checks, and the app exits unless both return True.
        Dim verificationResult = If(Not isTrialValidChecking, True, LicenseManager2.IsTrialExpired() And LicenseManager.IsLicenseDateValid())
        If Not verificationResult Then
            Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой." & vbNewLine & "Приложение будет закрыто.")
            Application.Exit()
        End If
    End Sub
End Class

''' <summary>
''' Polls for new notifications on a background worker at the Settings.MessagesUpdateTime interval
''' and, after a run that was not cancelled, triggers a main-form refresh.
''' </summary>
Public Class MessagesUpdateTask
    Inherits ScheduledTask

    Private _lastMaintenanceCheck As Date

    ''' <summary>
    ''' Set on the worker thread and consumed in OnCheckCompleted after the worker finishes, so the
    ''' scheduler call happens outside the worker.
    ''' </summary>
    Private _checkTasksDue As Boolean = False

    Public Sub New()
        _repeatSeconds = Settings.Instance.MessagesUpdateTime
        ' Date.MinValue makes the first run perform the maintenance check.
        _lastMaintenanceCheck = Date.MinValue.Date
    End Sub

    Protected Overrides Sub DoWork()
        ' Without a signed-in user no check starts, yet TryRun still counts the pass as a run.
        If WorkspaceState.CurrentUser IsNot Nothing Then
            StartWorker()
        End If
    End Sub

    Private Sub CheckNewMessages() Handles Worker.DoWork
        _log.Debug("Начало выполнения CheckNewMessages.")
        Dim mp As ManagerProcedureDS = Nothing
        Try
            ' Uses a connection of its own rather than DB.g_Connection; each check below is
            ' skipped once cancellation is requested, so CancelAll stops the sequence between
            ' checks.
            Using cn As IDbConnection = DB.GetConnectionByConfig()
                DB.OpenDbConnection(cn)
                Dim debtor As DeptorDS = Nothing
                mp = ManagerProcedureBO.GetByManagerId(WorkspaceState.CurrentManagerId, False, cn)
                debtor = DeptorBO.GetByManagerId(WorkspaceState.CurrentManagerId, False, cn, Nothing)

                If Not CancellationPending Then MessageBO.CheckNewAssembly(mp, debtor, WorkspaceState.CurrentUser.Id, Settings.Instance.AMessageDays, Settings.Instance.ACheckMsgPerDay, cn, Date.MinValue)
                If Not CancellationPending Then MessageBO.CheckNewReportFinManager(mp, debtor, WorkspaceState.CurrentUser.Id, cn, Date.MinValue)
                If Not CancellationPending Then MessageBO.CheckNewReportKP(mp, debtor, WorkspaceState.CurrentUser.Id, cn, Date.MinValue)
                If Settings.Instance.ACheckMessageAction AndAlso Not CancellationPending Then MessageBO.CheckNewAction(mp, WorkspaceState.CurrentUser.Id, Settings.Instance.AMessageDays, Settings.Instance.ACheckMsgPerDay, cn)
                If Not CancellationPending Then MessageBO.CheckNewProcedureImplementationFedresurse(mp, debtor, WorkspaceState.CurrentUser.Id, cn, Date.MinValue)
                If Not CancellationPending Then MessageBO.CheckNewAssignedManager(mp, debtor, WorkspaceState.CurrentUser.Id, DBCommon.MessageObjectType.AssignedCaseArbitr, cn, Date.MinValue)
                If Not CancellationPending Then MessageBO.CheckNewFinishProcedure(mp, debtor, WorkspaceState.CurrentUser.Id, Settings.Instance.AMessageDays, cn, Date.MinValue)
                If Not CancellationPending Then MessageBO.CheckNewMessageInvalidDeal(mp, debtor, WorkspaceState.CurrentUser.Id, cn, Date.MinValue)
                'Проверяем наличие СПС
                If Not CancellationPending AndAlso IsSpsSupported() Then
                    ' Maintenance messages are checked at most once per calendar day, and only for
                    ' a host with support that is active, non-trial and unexpired.
                    If DateTime.Now.Date > _lastMaintenanceCheck Then
                        MessageBO.CheckMaintenanceMessages(WorkspaceState.CurrentUser.Id, cn)
                        _lastMaintenanceCheck = DateTime.Now.Date
                    End If
                End If
                If Not CancellationPending Then MessageBO.DeleteOldMessages(WorkspaceState.CurrentUser.Id, cn)
                cn.Close()

                ' A cancelled run does not request the refresh.
                If Not CancellationPending Then
                    _checkTasksDue = True
                End If
            End Using
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the base OnWorkerCompleted sees no e.Error
            ' for this task.
            _log.Error("Ошибка при обновлении уведомлений", ex)
        Finally
            _log.Debug("Окончание выполнения CheckNewMessages.")
        End Try
    End Sub

    Private Sub OnCheckCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' Clearing the flag before scheduling means one completed check queues at most one
        ' refresh.
        If _checkTasksDue Then
            _checkTasksDue = False
            TaskScheduler.Instance.ScheduleCheckTasks()
        End If
    End Sub

    Private Function IsSpsSupported() As Boolean
        Return Launcher.Host IsNot Nothing AndAlso Not Launcher.Host.IsSupportExpired AndAlso Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsExpired
    End Function
End Class

''' <summary>
''' Runs inline on every pass (_repeatSeconds = 0), registering each newly seen open form and
''' disposing tracked forms that are no longer in Application.OpenForms.
''' </summary>
Public Class FormCleanupTask
    Inherits ScheduledTask

    ''' <summary>
    ''' Shared across instances; weak references keep tracking from holding a form alive.
    ''' </summary>
    Private Shared _formReferences As List(Of WeakReference) = New List(Of WeakReference)()

    Public Sub New()
        _repeatSeconds = 0
        Me._debugLogging = False
    End Sub

    Protected Overrides Sub DoWork()
        For Each f As Form In Application.OpenForms
            If CancellationPending Then
                Return
            End If
            ' WeakReferences.Instance records which forms have been seen, so each form is tracked
            ' once.
            If Not WeakReferences.Instance.Contains(f) Then
                WeakReferences.Instance.Add(f)
                TrackForm(f)
            End If
        Next
    End Sub

    Private Shared Sub TrackForm(form As Form)
        ' Cleanup runs only when a new form is tracked, so a closed form is disposed on a later
        ' pass that finds some new open form.
        DisposeClosedForms()
        _formReferences.Add(New WeakReference(form))
    End Sub

    Private Shared Sub DisposeClosedForms()
        ' The bound is the count at entry, and the check below stops early because items are
        ' removed inside the loop.
        Dim count As Integer = _formReferences.Count
        For i As Integer = 0 To count
            If i >= _formReferences.Count Then
                Exit For
            End If
            Dim reference As WeakReference = _formReferences(i)
            ' A collected form's reference is dropped; a live form missing from
            ' Application.OpenForms is disposed, but its reference stays in the list.
            If Not reference.IsAlive Then
                _formReferences.Remove(reference)
            Else
                Dim f As Form = CType(reference.Target, Form)
                If Application.OpenForms.Cast(Of Form)().LongCount(Function(openForm) openForm.Equals(f)) = 0 Then
                    f.Dispose()
                End If
            End If
        Next
    End Sub
End Class

''' <summary>
''' One-shot task queued by ScheduleCheckTasks that refreshes the main form's toolbar on a
''' background worker.
''' </summary>
Public Class MainFormRefreshTask
    Inherits ScheduledTask

    Public Sub New()
        DisableRepeat()
    End Sub

    Protected Overrides Sub DoWork()
        ' If the global connection is missing or not open nothing runs, yet the task counts as run
        ' and is removed, so the refresh waits for the next ScheduleCheckTasks.
        If DB.g_Connection IsNot Nothing AndAlso DB.g_Connection.[State] = ConnectionState.Open Then
            StartWorker()
        End If
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        CType(AMABaseController.Instance, MainController).AMAState.MainForm.RefreshToolbar()
    End Sub
End Class

''' <summary>
''' Repeats at the messages interval, starting a worker that runs MessageBO.CheckQuery for the
''' current analytics email and refreshes the toolbar through progress reports.
''' </summary>
Public Class CheckQueriesTask
    Inherits ScheduledTask

    Private ReadOnly Logger As log4net.ILog =
            log4net.LogManager.GetLogger(Me.GetType())

    Public Sub New()
        _repeatSeconds = Settings.Instance.MessagesUpdateTime
        '21-04-2016 Worker.WorkerReportsProgress нужен чтобы отделить
        ' работающий код в потоке Worker.DoWork и не работающий Worker.ProgressChanged который работает в UI потоке
        'при этом КОД UI_потока не блокирует основной, а блокируя получает сообщение)
        Worker.WorkerReportsProgress = True
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    ''' <summary>
    ''' Passed to MessageBO.CheckQuery as a callback; ReportProgress needs WorkerReportsProgress,
    ''' set in the constructor, and raises ProgressChanged through the worker's synchronization
    ''' context rather than on the worker thread.
    ''' </summary>
    Private Sub Worker_Progress(sender As Object, e As EventArgs)
        'Если результаты запроса проверок изменились - инициируем обновление
        Worker.ReportProgress(0)
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        ' A cancellation requested before the worker body starts skips the whole check.
        If CancellationPending Then Return


        _log.Debug("Начало выполнения CheckQueries.")


        Try
            Dim userEmail As String = OBVEVO.Analytics.API.AnalyticsAPI.Instance.GetCurrentEmail()
            ' Without an analytics email no query is made.
            If Not String.IsNullOrEmpty(userEmail) Then
                Using cn As IDbConnection = DB.GetConnectionByConfig()
                    DB.OpenDbConnection(cn)
                    MessageBO.CheckQuery(userEmail, AddressOf Worker_Progress, Me, WorkspaceState.CurrentUser.Id, cn)
                    cn.Close()
                End Using
            End If
        Catch ex As Exception
            ' Failures are logged only at Debug level.
            Logger.Debug(ex)
        Finally
            _log.Debug("Окончание выполнения CheckQueries.")
        End Try
    End Sub

    Private Sub Worker_ProgressChanged() Handles Worker.ProgressChanged
        ' The refresh is skipped when the controller has no state.
        Dim procedureVM As WorkspaceState = CType(AMABaseController.Instance, MainController).AMAState
        If procedureVM IsNot Nothing Then procedureVM.MainForm.RefreshToolbar()
    End Sub
End Class

''' <summary>
''' One-shot task that sends a diagnostic report on a background worker; reports of unhandled
''' exceptions also run a local collector and attach its archive, while reports from QueueMessage
''' send only the given fields.
''' </summary>
Public Class DiagnosticsSendTask
    Inherits ScheduledTask

    Private Shared ReadOnly Logger As log4net.ILog =
        log4net.LogManager.GetLogger(GetType(DiagnosticsSendTask))

    Private _exceptionClassName As String = Nothing
    Private _exceptionMessage As String = Nothing
    Private _exceptionStackTrace As String = Nothing
    Private _module As String = Nothing
    ''' <summary>
    ''' True for the EventArgs constructor and False for the explicit one; it decides whether the
    ''' collector runs.
    ''' </summary>
    Private _isUnhandled As Boolean = True

    Public Sub New(e As EventArgs)
        'Перемещено на новый поток, т.к. в некоторых случаях работа сопряжена с выходом в сеть
        Dim unhandledExceptionEventArgs As UnhandledExceptionEventArgs = TryCast(e, UnhandledExceptionEventArgs)
        ' Any other kind of EventArgs leaves every exception field Nothing, and the report is
        ' still sent as unhandled.
        If unhandledExceptionEventArgs IsNot Nothing AndAlso unhandledExceptionEventArgs.ExceptionObject IsNot Nothing Then
            Dim exception As Exception = CType(unhandledExceptionEventArgs.ExceptionObject, Exception)
            _exceptionClassName = exception.[GetType]().FullName
            _exceptionMessage = exception.Message
            _exceptionStackTrace = exception.StackTrace.ToString()
        End If
        DisableRepeat()
    End Sub

    Public Sub New(exceptionClassName As String, exceptionMessage As String, exceptionStackTrace As String, Optional moduleName As String = Nothing)
        _exceptionClassName = exceptionClassName
        _exceptionMessage = exceptionMessage
        _exceptionStackTrace = exceptionStackTrace
        _module = moduleName
        _isUnhandled = False
        DisableRepeat()
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    ''' <summary>
    ''' Falls back from the current manager to the last manager in Settings; with neither, or on any
    ''' error, a fixed placeholder is returned, and with no stored manager row the result is empty.
    ''' </summary>
    Public Shared Function GetCurrentUserName() As String
        Try
            Dim managerId As Guid = WorkspaceState.CurrentManagerId
            If Guid.Empty = managerId Then managerId = Settings.Instance.ALastManager
            If Guid.Empty = managerId Then Return "Неизвестно"
            Dim ds As ManagerDS = ManagerBO.GetById(managerId)
            If ds.Manager.Count = 0 Then Return String.Empty
            Dim managerRow As ManagerDS.ManagerRow = ds.Manager(0)
            If managerRow Is Nothing Then
                Return String.Empty
            End If
            Dim firstname As String = String.Empty
            Dim middlename As String = String.Empty
            Dim lastname As String = String.Empty
            If Not managerRow.IsfirstnameNull() Then firstname = managerRow.firstname
            If Not managerRow.IsmiddlenameNull() Then middlename = managerRow.middlename
            If Not managerRow.IslastnameNull() Then lastname = managerRow.lastname

            ' Order is last, first, middle, and a null part leaves an empty slot: lastname L,
            ' firstname F and a null middlename give "L F " with a trailing space.
            Return String.Format("{0} {1} {2}", lastname, firstname, middlename)
        Catch ex As Exception
            Logger.Error(ex)
        End Try
        Return "Неизвестно"
    End Function

    Private Sub SendDiagnostics(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        Try
            Logger.Debug("Начало отправки диагностики!")
            ' No report is sent when the access check fails.
            If Not Settings.VerifyingAccessLink(String.Empty) Then
                Logger.Debug("Отправка диагностики прервана. Нет соединение с интернетом.")
                Return
            End If

            OBVEVO.Support.DiagnosticAPI.URLToUploadDiagnostic = Settings.Instance.ALinkToDiagnostic
            ' A missing upload URL is only logged; sending is still attempted.
            If String.IsNullOrEmpty(OBVEVO.Support.DiagnosticAPI.URLToUploadDiagnostic) Then
                Logger.Error("Не указан url для передачи диагностики")
            End If
            Dim diagnosticExtraInfo As New OBVEVO.Support.DiagnosticExtraInfo(GetCurrentUserName(), "AMA",
                                                                       Settings.Instance.PRODUCT_VERSION_FULL) With {
                    .Exception_ClassName = _exceptionClassName,
                    .Exception_Message = _exceptionMessage,
                    .Exception_StackTrace = _exceptionStackTrace,
                    .[Module] = _module,
                   .ContractNumber = LicenseManager2.DefaultContractNumber
                }

            ' The collector runs hidden and is awaited, and its archive is expected as
            ' diagnostic.zip in the temp folder; if that archive is absent nothing is sent.
            If _isUnhandled Then
                Dim pathDiagnosticBin As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserInfo.exe")
                ' A missing executable is only logged; Start is still called, and any exception it
                ' throws is caught and logged below.
                If Not IO.File.Exists(pathDiagnosticBin) Then
                    Logger.ErrorFormat("Файл {0} (файл запуска диагностики) не найден", pathDiagnosticBin)
                End If
                'Запуск диагностики
                Using diagnosticProcess = New Process()
                    diagnosticProcess.StartInfo.FileName = pathDiagnosticBin
                    diagnosticProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    diagnosticProcess.Start()
                    diagnosticProcess.WaitForExit()
                End Using

                Dim pathArchiveDiagnostic As String = IO.Path.Combine(IO.Path.GetTempPath(), "diagnostic.zip")
                If Not IO.File.Exists(pathArchiveDiagnostic) Then
                    Logger.Error(String.Format("Файл {0} (архив диагностики) не найден", pathArchiveDiagnostic))
                    Return
                End If
                diagnosticExtraInfo.Files.Add(pathArchiveDiagnostic)
            End If
            OBVEVO.Support.DiagnosticAPI.Send(diagnosticExtraInfo)
        Catch ex As Exception
            Logger.Error(ex)
        Finally
            Logger.Debug("Конец отправки диагностики!")
        End Try
    End Sub
End Class
End Namespace
