' Hosts the planning page in an embedded browser and makes itself the page's scripting object, so
' the page's script calls these public methods to read procedures, appointments, holidays, users
' and options as JSON strings, and to create, update, delete and export tasks. LoadView must run
' first, because it fills m_DS, the work calendar and the calendar client that most other methods
' read. Calendar sync runs on a BackgroundWorker. Events from the sync object are turned into
' progress text, and the completion handler calls back into the page's script with the operation
' id that SyncWithGoogleCalendar returned. Dispose detaches every handler and cancels a sync that
' is still running.
Imports System.ComponentModel
Imports System.IO
Imports System.Web.Script.Serialization
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.GoogleCalendarAPI
Imports OBVEVO.Analytics.GoogleCalendarAPI.Models
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Appointments
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Domain.UserPermission.CommonItem
Imports OBVEVO.Interop.GoogleCalendarSync
Imports OBVEVO.SharpUtils
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase
Imports OBVEVO.Common.WinAPIWrapper
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Scheduller
Imports Newtonsoft.Json
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain.UserPermission
Imports GARTARO.Common.CS
Imports Interop.Datamart
Imports ManagerProcedureForms
Imports Approvals
Imports Hashing

Namespace BackgroundTasks
    ''' <summary>
    ''' Browser content view for the planning section. Because LoadView sets it as
    ''' ObjectForScripting, every public member implementing ISchedullerExternal is callable from
    ''' the page's script, and IsOperationAvailable answers the page's permission questions.
    ''' </summary>
    Public Class SchedulerView
        Inherits BrowserContentView
        Implements ISchedullerExternal
        Implements IUserPermissionChecker

        ''' <summary>
        ''' Manager-procedure rows loaded by LoadView. GetProcedures builds its list from these
        ''' rows, and the appointment queries receive the dataset as an argument. It stays Nothing
        ''' until LoadView has run, so any page call that reads it before then fails.
        ''' </summary>
        Private m_DS As ManagerProcedureDS
        ''' <summary>
        ''' Source of holiday data for GetHolidaysByDate. LoadView builds it from the configured
        ''' root path, and the years it knows come from that source.
        ''' </summary>
        Private m_work_calendar_manager As WorkCalendarManager
        ''' <summary>
        ''' Calendar client bound to the current user's id. LoadView creates it, and it is used for
        ''' login, logout and the authorization check, and by DeleteTask to remove the remote copy
        ''' of a deleted task.
        ''' </summary>
        Private _GoogleCalendarClient As GoogleCalendarClient
        ''' <summary>
        ''' Holds a value only while a sync runs. SyncWithGoogleCalendar creates it and the
        ''' completion handler clears it, so a non-Nothing value means a sync is running or its
        ''' completion is still pending.
        ''' </summary>
        Private m_background_worker As BackgroundWorker
        ''' <summary>
        ''' Created on the worker thread inside DoWork and cleared by the completion handler.
        ''' RemoveAllEventHendler uses it to cancel a sync that is still running when the view is
        ''' disposed.
        ''' </summary>
        Private m_GoogleCalendarSync As GoogleCalendarSync
        ''' <summary>
        ''' Backing field for the overridden Logger property. The constructor assigns it before
        ''' anything else can log.
        ''' </summary>
        Private m_log As log4net.ILog
        ''' <summary>
        ''' Category and labels sent with the analytics events raised on attach and detach. The
        ''' trailing comments repeat the values.
        ''' </summary>
        Private Const GA_CATEGORY As String = "Google Календарь" 'Google Календарь
        Private Const GA_ACTION_ATTACH As String = "Привязать к Google Календарю" 'Привязать к Google Календарю
        Private Const GA_ACTION_DETACH As String = "Отвязать от Google Календаря"  'Отвязать от Google Календаря
        ''' <summary>
        ''' Assigned to the sync object's SyncSourceForGA property before each run started from this
        ''' view.
        ''' </summary>
        Private Const GA_SyncSourceForGA As String = "Синхронизация - запуск из раздела Планирование"

        ''' <summary>
        ''' Assigns the logger first so that later members can log, and turns on the instruction
        ''' display inherited from the base view.
        ''' </summary>
        Public Sub New()
            Logger = log4net.LogManager.GetLogger(GetType(SchedulerView))
            Me.IsShowInstruction = True
        End Sub
        ''' <summary>
        ''' Shared workspace state of the main controller. The selected debtor, manager-procedure
        ''' and procedure ids, the main form and the project group are all read from it, so the cast
        ''' requires the shared controller to be a MainController.
        ''' </summary>
        Private ReadOnly Property AppState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' ProPlus installs load every manager-procedure row. Other installs load only the rows of
        ''' the current manager, and that choice then limits what GetProcedures and the appointment
        ''' queries see.
        ''' </summary>
        Public Overrides Sub LoadView(ByVal refresh As Boolean)
            If OBVEVO.Common.Common.g_IsProPlus Then
                m_DS = BO.ManagerProcedureBO.GetAll
            Else
                m_DS = BO.ManagerProcedureBO.GetByManagerId(WorkspaceState.CurrentManagerId)
            End If
            Me.m_work_calendar_manager = New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)

            Me._GoogleCalendarClient = New GoogleCalendarClient(WorkspaceState.CurrentUser.Id)

            ' Set before navigating so that the page's script can reach this object as soon as the
            ' page loads.
            _browser.ObjectForScripting = Me

            ' The page is shown only when a debtor, a manager procedure and a procedure are all
            ' selected. If any of the three ids is Guid.Empty, the browser is hidden and no
            ' navigation, context menu or toolbar is set up.
            If AppState.DebtorID <> System.Guid.Empty AndAlso _
                AppState.ManProcID <> System.Guid.Empty AndAlso _
                AppState.ProcedureID <> System.Guid.Empty Then

                _browser.Visible = True
                _browser.Navigate(PathHelper.PlanningSectionPath)

                MyBase.AttachContextMenuHandler()
                Me.InitToolbar()
            Else
                _browser.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' The getter ignores any assigned value and returns the shared controller instance. The
        ''' setter still stores the value in the base class, so base code that reads its own field
        ''' can see a different controller.
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                Return Global.App.Tuples.SchedullerController.SchedullerControllerInstance
            End Get
            Set(value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Typed access to Controller. The cast holds because the getter returns the shared
        ''' SchedullerController instance.
        ''' </summary>
        Private ReadOnly Property SchedullerController() As Global.App.Tuples.SchedullerController
            Get
                Return CType(Controller, Global.App.Tuples.SchedullerController)
            End Get
        End Property

        ''' <summary>
        ''' Builds a new content-state snapshot of this view on each read. Nothing is cached.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New Global.App.Tuples.ContentState(Me)
            End Get
        End Property
        ''' <summary>
        ''' Casts the stored State to ContentState. If State holds some other GridViewState type,
        ''' the cast throws an InvalidCastException.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(State, Global.App.Tuples.ContentState)
            End Get
        End Property

        Protected Overrides Property Logger As log4net.ILog
            Get
                Return m_log
            End Get
            Set(value As log4net.ILog)
                m_log = value
            End Set
        End Property

        ''' <summary>
        ''' The view has no name or text content of its own. Both getters return an empty string and
        ''' SaveToAMA does nothing, so callers of the base contract get empty results.
        ''' </summary>
        Public Overrides Function GetViewName() As String
            Return String.Empty
        End Function

        Public Overrides Function GetViewContent() As String
            Return String.Empty
        End Function

        Public Overrides Sub SaveToAMA(content As String)
        End Sub

        Private Class PersonName
            Public Property ID As Guid
            Public Property LastName As String
            Public Property FirstName As String
            Public Property MiddleName As String
        End Class
        ''' <summary>
        ''' Получение списка процедур
        ''' </summary>
        Public Function GetProcedures() As String Implements ISchedullerExternal.GetProcedures
            ' The selected manager procedure is read from the shared state and not from m_DS. At
            ' most the row with the matching id is marked IsSelected, and if that id is not in the
            ' filtered list, nothing is marked.
            Dim currentManProcId = CType(AMABaseController.Instance, MainController).AMAState.ManProcID

            ' Nothing means no permission filter. Outside ProPlus it stays Nothing, so every row
            ' of m_DS passes the check in the loop.
            Dim availableProcedureIds As List(Of Guid) = Nothing
            Dim availableProjectGroups As List(Of GARTARO.Domain.ProjectGroup)
            If OBVEVO.Common.Common.g_IsProPlus Then
                Dim uep As GARTARO.Data.CS.UserPermission.UserPermissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
                ' In ProPlus, the project groups available to the current user are looked up first
                ' and then mapped to the procedure ids that the user may see.
                availableProjectGroups = uep.GetAvailableProjectGroup(WorkspaceState.CurrentUser, 3)
                availableProcedureIds = uep.GetAvailableProceduresIdByProjectGroupList(availableProjectGroups)
            End If

            Dim lstProcedures = New List(Of InternalProcedureInfo)()
            For Each manProc As ManagerProcedureDS.ManagerProcedureRow In m_DS.ManagerProcedure

                'If procedure ID is in available list or list is Nothing then add procedure into listProcedures
                If (IsNothing(availableProcedureIds) OrElse availableProcedureIds.Contains(manProc.manproc_id)) Then
                    ' Order number and date are always sent blank, and the next session time is
                    ' always 0:00. Nullable columns are copied only when they are not null, so
                    ' otherwise their properties keep their defaults.
                    Dim procedure As New InternalProcedureInfo()
                    procedure.ManProcID = manProc.manproc_id
                    procedure.Debtor = manProc.d_name
                    procedure.ManagerID = manProc.manager_id
                    procedure.OrderNumber = ""
                    procedure.OrderDate = ""
                    procedure.IsClosed = manProc.closed
                    If Not manProc.Isnext_session_dateNull Then procedure.NextSessionDate = manProc.next_session_date
                    procedure.NextSessionTimeHours = 0
                    procedure.NextSessionTimeMinutes = 0
                    If Not manProc.Isprocedure_finishNull Then procedure.FinishDate = manProc.procedure_finish
                    If Not manProc.Isproc_start_resoluteNull Then procedure.ResolutionDate = manProc.proc_start_resolute

                    procedure.ProcedureType = manProc.procedure_id
                    ' Combines the full and short template names, so name X with short name Y
                    ' gives "X (Y)".
                    procedure.ProcedureTpl = String.Format("{0} ({1})", manProc.p_name, manProc.p_shortname)
                    If Not manProc.Isassigned_manager_dateNull Then procedure.ResolutioManagerAssignDatenDate = manProc.assigned_manager_date
                    If currentManProcId = manProc.manproc_id Then
                        procedure.IsSelected = True
                    Else
                        procedure.IsSelected = False
                    End If
                    lstProcedures.Add(procedure)
                End If
            Next
            ' Sorted by Title with a culture-sensitive compare before serializing, so the page
            ' receives the list already in order.
            lstProcedures.Sort(New TitleComparer())
            Return New JavaScriptSerializer().Serialize(lstProcedures)
        End Function

        ''' <summary>
        ''' Orders procedure entries by their Title text. String.Compare puts Nothing before any
        ''' string, so untitled entries sort first.
        ''' </summary>
        Private Class TitleComparer
            Implements IComparer(Of InternalProcedureInfo)

            Public Function Compare(ByVal x As InternalProcedureInfo, ByVal y As InternalProcedureInfo) As Integer _
                Implements IComparer(Of InternalProcedureInfo).Compare
                Return String.Compare(x.Title, y.Title)
            End Function
        End Class

        ''' <summary>
        ''' Получение списка событий для периода
        ''' </summary>
        Public Function GetAppointmentsForPeriod(periodDate As String) As String Implements ISchedullerExternal.GetAppointmentsForPeriod
            Dim json As String
            Dim jss = New JavaScriptSerializer()
            ' The argument is a JSON object. DeserializeObject yields a dictionary, and the
            ' startDate and finishDate values are converted to DateTime with CType.
            Dim values = CType(jss.DeserializeObject(periodDate), Dictionary(Of String, [Object]))
            ' If either key is missing, the page gets an empty JSON array rather than an error.
            If values.ContainsKey("startDate") AndAlso values.ContainsKey("finishDate") Then
                Dim startDate = CType(values("startDate"), DateTime)
                Dim finishDate = CType(values("finishDate"), DateTime)
                ' The finish is moved to the end of its day only when both bounds fall exactly at
                ' midnight. A finish of day D at 00:00 becomes D at 23:59, so appointments on the
                ' last day are included. A start with a time of day leaves the finish unchanged.
                If (startDate.TimeOfDay.TotalSeconds = 0) Then
                    If (finishDate.TimeOfDay.TotalSeconds = 0) Then
                        finishDate = finishDate.AddDays(1).AddMinutes(-1)
                    End If
                End If
                Dim appointments As List(Of GARTARO.Domain.Appointment) = BO.AppointmentBO.GetAppointmentsForPeriod(startDate, finishDate, m_DS)
                ' Nothing and an empty list both become "[]", so the page always receives a JSON
                ' array from this method.
                If appointments Is Nothing OrElse appointments.Count = 0 Then
                    json = "[]"
                Else
                    json = jss.Serialize(appointments)
                End If
            Else
                json = "[]"
            End If

            Return json
        End Function

        Public Sub SetSendToGoogleCalendarAll(jsonValue As String) Implements ISchedullerExternal.SetSendToGoogleCalendarAll
            ' The argument must be a JSON boolean literal such as true or false. Any other text
            ' makes the deserializer throw, and that exception goes back to the page.
            Dim sendToGoogle As Boolean = New JavaScriptSerializer().Deserialize(Of Boolean)(jsonValue)
            BO.AppointmentBO.UpdateSendToGoogleCalendarAll(sendToGoogle)
        End Sub

        ''' <summary>
        ''' Отвязка от Google Календарь
        ''' </summary>
        Public Sub GoogleCalendarLogout() Implements ISchedullerExternal.GoogleCalendarLogout
            ' Logout runs first and outside the Try. If it fails, the exception propagates and no
            ' analytics event is sent. A failure in analytics is only logged.
            Me._GoogleCalendarClient.Logout()
            Try
                Dim anal = New OBVEVO.Analytics.GoogleAnalytics
                Dim ga_action As String = "Click"
                anal.SendAction(GA_CATEGORY, ga_action, GA_ACTION_DETACH)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Проверка авторизации в Google календарь
        ''' </summary>
        Public Function CheckGoogleCalendarAttach() As Boolean Implements ISchedullerExternal.CheckGoogleCalendarAttach
            ' Reflects the client's current authorization state and makes no call of its own.
            Return Me._GoogleCalendarClient.IsAuthorized
        End Function

        ''' <summary>
        ''' Привязка к Google Календарь
        ''' </summary>
        Public Sub AttachToGoogleCalendar() Implements ISchedullerExternal.AttachToGoogleCalendar
            ' Analytics and the statistics call run only when Login returns True. Their failures
            ' are logged and do not undo the login.
            If Me._GoogleCalendarClient.Login Then
                Try
                    Dim anal = New OBVEVO.Analytics.GoogleAnalytics
                    Dim ga_action As String = "Click"
                    anal.SendAction(GA_CATEGORY, ga_action, GA_ACTION_ATTACH)
                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.GoogleCalendarAttach)
                Catch ex As Exception
                    Logger.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Запуск синхронизации с Google Календарём
        ''' </summary>
        Public Function SyncWithGoogleCalendar() As String Implements ISchedullerExternal.SyncWithGoogleCalendar
            ' Returns at once with a new operation id. The page later receives the same id through
            ' window.externalObj.success, which lets it match that callback to this call. The
            ' progress window is opened on the main form before the worker starts, so early
            ' messages have somewhere to appear.
            Progress.Start(Me.AppState.MainForm, "Синхронизация с Google календарём", "Загружаем события из Google календаря..", True, False)
            ' Each call creates a new worker and attaches fresh handlers. The completion handler
            ' detaches them and clears the field.
            Me.m_background_worker = New BackgroundWorker()
            Me.m_background_worker.WorkerReportsProgress = True
            Dim operationId = Guid.NewGuid()
            AddHandler Me.m_background_worker.DoWork, AddressOf Me.m_background_worker_DoWork
            AddHandler Me.m_background_worker.RunWorkerCompleted, AddressOf Me.m_background_worker_RunWorkerCompleted
            AddHandler Me.m_background_worker.ProgressChanged, AddressOf Me.m_background_worker_ProgressChanged
            ' F5 is blocked only while a sync runs. The key handler is removed again on completion
            ' or on dispose.
            AddHandler Me._browser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown
            ' The initial state carries only the id. DoWork builds the result state with the
            ' message.
            Me.m_background_worker.RunWorkerAsync(New SyncState(operationId, String.Empty))

            Return operationId.ToString()
        End Function

        ''' <summary>
        ''' Runs on a worker thread. The sync object is created here, and its events go to handlers
        ''' that call ReportProgress, so their text reaches the UI thread through ProgressChanged
        ''' instead of touching the progress window directly.
        ''' </summary>
        Private Sub m_background_worker_DoWork(sender As Object, e As DoWorkEventArgs)
            Dim param As SyncState = CType(e.Argument, SyncState)
            Dim operationId As Guid = param.SyncId
            Me.m_GoogleCalendarSync = New GoogleCalendarSync(WorkspaceState.CurrentUser.Id)
            Me.m_GoogleCalendarSync.SyncSourceForGA = GA_SyncSourceForGA
            AddHandler Me.m_GoogleCalendarSync.DownloadEnded, AddressOf Me.m_GoogleCalendarSync_DownloadEnded
            AddHandler Me.m_GoogleCalendarSync.SendingStarted, AddressOf Me.m_GoogleCalendarSync_SendingStarted
            ' Downloaded, sent and updated events all share one handler, which formats the
            ' appointment's short description and start time.
            AddHandler Me.m_GoogleCalendarSync.DownloadedFromGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
            AddHandler Me.m_GoogleCalendarSync.SentToGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
            AddHandler Me.m_GoogleCalendarSync.UpdateStarted, AddressOf Me.m_GoogleCalendarSync_UpdateStarted
            AddHandler Me.m_GoogleCalendarSync.UpdateFinished, AddressOf Me.m_GoogleCalendarSync_UpdateFinished
            AddHandler Me.m_GoogleCalendarSync.UpdatedGoogleEvent, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced

            Try
                ' The string that DoSync(False) returns becomes the message that the completion
                ' handler passes to the page alongside the id.
                Dim addedEventIds As String = Me.m_GoogleCalendarSync.DoSync(False)
                e.Result = New SyncState(operationId, addedEventIds)
            Catch ex As Exception
                ' The page still receives the id, with an empty message, so it stops waiting.
                Logger.ErrorFormat("Ошибка при синхронизации с Google календарём: {0}", ex)
                e.Result = New SyncState(operationId, String.Empty)
            Finally
                ' The handlers are detached whether DoSync succeeds or throws, so the sync object
                ' raises nothing into this view after the worker finishes.
                RemoveHandler Me.m_GoogleCalendarSync.DownloadEnded, AddressOf Me.m_GoogleCalendarSync_DownloadEnded
                RemoveHandler Me.m_GoogleCalendarSync.SendingStarted, AddressOf Me.m_GoogleCalendarSync_SendingStarted
                RemoveHandler Me.m_GoogleCalendarSync.DownloadedFromGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
                RemoveHandler Me.m_GoogleCalendarSync.SentToGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
                RemoveHandler Me.m_GoogleCalendarSync.UpdateStarted, AddressOf Me.m_GoogleCalendarSync_UpdateStarted
                RemoveHandler Me.m_GoogleCalendarSync.UpdateFinished, AddressOf Me.m_GoogleCalendarSync_UpdateFinished
                RemoveHandler Me.m_GoogleCalendarSync.UpdatedGoogleEvent, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the UI thread. Every report in this file passes 0 as the percentage, so only the
        ''' text in UserState is used, and a report without text is ignored.
        ''' </summary>
        Private Sub m_background_worker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
            If e.UserState IsNot Nothing Then
                Progress.ShowMessage(e.UserState.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Runs on the UI thread after DoWork. It writes the final message, closes the progress
        ''' window, then hands the id and message to the page's success function.
        ''' </summary>
        Private Sub m_background_worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.ShowMessage("..закончили отправку событий в Google календарь")
            Progress.CloseP()

            ' DoWork sets e.Result both when DoSync succeeds and when it throws, so the page
            ' always gets the id it is waiting for.
            Dim param As SyncState = CType(e.Result, SyncState)

            _browser.InvokeScript("window.externalObj.success", param.SyncId, param.Message)

            ' Detaching the handlers and clearing both fields returns the view to the idle state
            ' that RemoveAllEventHendler checks for. A later sync then starts from scratch.
            RemoveHandler Me.m_background_worker.DoWork, AddressOf Me.m_background_worker_DoWork
            RemoveHandler Me.m_background_worker.RunWorkerCompleted, AddressOf Me.m_background_worker_RunWorkerCompleted
            RemoveHandler Me.m_background_worker.ProgressChanged, AddressOf Me.m_background_worker_ProgressChanged
            RemoveHandler Me._browser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown
            Me.m_background_worker = Nothing
            Me.m_GoogleCalendarSync = Nothing
        End Sub

        ''' <summary>
        ''' Sync event handlers run on the worker thread and only forward a fixed message through
        ''' ReportProgress. They need m_background_worker to be set, which holds while DoSync runs.
        ''' </summary>
        Private Sub m_GoogleCalendarSync_DownloadEnded()
            Me.m_background_worker.ReportProgress(0, "..закончили загрузку событий из Google календаря")
        End Sub
        Private Sub m_GoogleCalendarSync_SendingStarted()
            Me.m_background_worker.ReportProgress(0, "Отправляем события в Google календарь..")
        End Sub
        Private Sub m_GoogleCalendarSync_UpdateStarted()
            Me.m_background_worker.ReportProgress(0, "Начало обновления событий Google календаря..")
        End Sub
        Private Sub m_GoogleCalendarSync_UpdateFinished()
            Me.m_background_worker.ReportProgress(0, "..окончание обновления событий Google календаря")
        End Sub

        ''' <summary>
        ''' A task "Hearing" starting at 14:30 shows as "&gt; Hearing - DD.MM.YYYY 14:30". The date
        ''' is in day.month.year order and the time uses the 24-hour clock.
        ''' </summary>
        Private Sub m_GoogleCalendarSync_AppointmentSynced(appointment As GARTARO.Domain.Appointment)
            Dim progressDescription = String.Format("> {0} - {1}", appointment.ShortDescription, appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm"))
            Me.m_background_worker.ReportProgress(0, progressDescription)
        End Sub

        ''' <summary>
        ''' Настройки планировщика по пользователю
        ''' </summary>
        Public Function GetSchedullerOptions() As String Implements ISchedullerExternal.GetSchedullerOptions
            ' Saved options are returned as stored when the user row exists and holds a non-empty
            ' value. Otherwise defaults are built, with the assembly, court-date and trade sync
            ' flags all set.
            Dim userData As UserDS = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)
            If userData.User.Count > 0 AndAlso Not userData.User(0).Isscheduller_optionsNull Then
                Dim JSONValue As String = userData.User(0).scheduller_options
                If Not String.IsNullOrEmpty(JSONValue) Then
                    Return JSONValue
                End If
            End If

            ' Serialized with Json.NET, while most other methods here use JavaScriptSerializer, so
            ' property naming follows Json.NET's defaults.
            Return JsonConvert.SerializeObject(New GARTARO.Domain.SchedullerSettings() With {.SyncAssembly = True, .SyncCourtDates = True, .SyncTrades = True})
        End Function

        ''' <summary>Keeps the scheduler options in the user's row, where GetSchedullerOptions reads them.</summary>
        Public Sub SaveSchedullerOptions(optionsString As String) Implements ISchedullerExternal.SaveSchedullerOptions
            ' Stores the text as received. When no row is found for the current user, nothing is
            ' saved and no error is raised.
            Dim userData As UserDS = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)
            If userData.User.Count > 0 Then
                userData.User(0).scheduller_options = optionsString
                BO.UserBO.Update(userData)
            End If
        End Sub

        ''' <summary>
        ''' Получение списка мероприятий за месяц
        ''' </summary>
        Public Function GetAppointmentsForMonth(ByVal month As Integer, ByVal year As Integer) As String Implements ISchedullerExternal.GetAppointmentsForMonth
            ' Month and year go straight to the business layer together with m_DS. An empty or
            ' missing result becomes "[]".
            Dim appointments = BO.AppointmentBO.GetAppointmentsForMonth(month, year, m_DS)
            If Not appointments Is Nothing AndAlso appointments.Count > 0 Then
                Return New JavaScriptSerializer().Serialize(appointments)
            End If

            Return "[]"
        End Function

        Public Function GetAppointmentForDate(dateJson As String) As String Implements ISchedullerExternal.GetAppointmentForDate
            Try
                BO.AppointmentBO.GetAppointmentsForDate(Nothing)
                Return String.Empty
            Catch ex As Exception
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Обновление задачи
        ''' </summary>
        Public Function UpdateAppointmentAction(appointment As GARTARO.Domain.Appointment) As Guid
            ' Updates the action linked to the appointment and returns the appointment's ID. Any
            ' failure is wrapped in BOException with the original as its inner exception.
            Try
                BO.AppointmentBO.UpdateActionByAppointment(appointment)
                Return appointment.ID
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Function

        ''' <summary>
        ''' Обновление задачи
        ''' </summary>
        Public Sub UpdateTask(ByVal json As String) Implements ISchedullerExternal.UpdateTask
            Try
                ' JavaScriptSerializer builds the appointment from the page's JSON. UpdatedDate is
                ' then stamped with the local clock, whatever value the page sent.
                Dim appointment = New JavaScriptSerializer().Deserialize(Of GARTARO.Domain.Appointment)(json)
                appointment.UpdatedDate = DateTime.Now
                ' The Done flag as sent by the page becomes the new done state of the linked
                ' action.
                Dim isNewDone As Boolean = appointment.Done
                ' нормаьный таск (не связан с действием)
                If appointment.Type = 1 Then
                    ' For type 1 the linked action is updated first, then its done status is
                    ' changed with the current time. ManProcID.Value throws if the page sent no
                    ' procedure id, and that failure surfaces as BOException.
                    UpdateAppointmentAction(appointment)
                    BO.ActionStatusBO.ChangeToDoneAction(appointment.ManProcID.Value, appointment.RefID, isNewDone, DateTime.Now)
                End If

                ' Every type is then saved as an appointment, and a statistics event is sent only
                ' after the save succeeds.
                BO.AppointmentBO.UpdateAppointment(appointment)
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.EditAppointment)
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Обновление задачи - изменение состояяния прочтения
        ''' </summary>
        Public Sub UpdateTaskReadStatus(ByVal json As String) Implements ISchedullerExternal.UpdateTaskReadStatus
            Try
                Dim jss = New JavaScriptSerializer()
                ' Expects an object with id and isUnread. Both are read through ToString, so
                ' isUnread may be a JSON boolean or the text true or false, and id may be any text
                ' form that Guid accepts.
                Dim d = jss.Deserialize(Of Dictionary(Of String, Object))(json)
                ' Missing keys throw here, and the Catch below wraps that exception with the
                ' general message, as it does for parse failures.
                If (Not d.ContainsKey("id")) OrElse (Not d.ContainsKey("isUnread")) Then
                    Throw New Exception("Неверные входные данные")
                End If

                Dim rowid = New Guid(d("id").ToString())
                Dim isUnread = Boolean.Parse(d("isUnread").ToString())
                BO.AppointmentBO.UpdateAppointmentReadStatus(rowid, isUnread)
            Catch ex As Exception
                Throw New Exception("Ошибка при обновлении данных признака определяющего были ли прочитаны сведения по мероприятию загруженному из Google", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Создание новой задачи
        ''' </summary>
        Public Sub CreateNewTask(ByVal json As String) Implements ISchedullerExternal.CreateNewTask
            Try
                ' Json.NET builds the TaskCreate. Begin defaults to now when absent. AuthorId,
                ' AssigneeId and EndDate are read through .Value, so each must be present in the
                ' JSON or the call fails with BOException.
                Dim obj As OBVEVO.Domain.Appointments.TaskCreate = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Appointments.TaskCreate)(json)
                Dim appBeginDate As DateTime = DateTime.Now
                Dim appEndDate As DateTime = DateTime.Now
                If obj.BeginDate.HasValue Then
                    appBeginDate = obj.BeginDate.Value
                End If
                If obj.EndDate.HasValue Then
                    appEndDate = obj.EndDate.Value
                End If
                ' ID stays Guid.Empty for a new record. The task is created as Type 0 with no
                ' linked action or debtor, not done, marked unread, and with one history item for
                ' the current user.
                Dim appointment = New GARTARO.Domain.Appointment With {.ID = Guid.Empty,
                                                        .AuthorID = obj.AuthorId.Value,
                                                        .DebtorID = Guid.Empty,
                                                        .ManProcID = obj.ManProcId,
                                                        .AppointmentDate = appBeginDate,
                                                        .ShortDescription = obj.Title,
                                                        .Description = obj.Description,
                                                        .LawText = String.Empty,
                                                        .Notes = String.Empty,
                                                        .Done = False,
                                                        .Type = 0,
                                                        .RefID = Guid.Empty,
                                                        .Debtor = String.Empty,
                                                        .GoogleEventId = String.Empty,
                                                        .SendToGoogleCalendar = obj.SendToGoogleCalendar,
                                                        .AppointmentEndDate = obj.EndDate.Value,
                                                        .UpdatedDate = System.DateTime.Now,
                                                        .IsUnread = True,
                                                        .TaskStatus = obj.TaskStatus,
                                                        .AssigneeId = obj.AssigneeId.Value,
                                                        .Histories = BO.TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser),
                                                        .Address = obj.Address}

                BO.AppointmentBO.CreateAppointment(appointment)
                ' The statistics event is sent only after CreateAppointment succeeds.
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateAppointment)
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Sub

        Public Function GetManagerList() As String Implements ISchedullerExternal.GetManagerList
            Return "[]"
        End Function

        ''' <summary>
        ''' Удаление задачи
        ''' </summary>
        Public Sub DeleteTask(ByVal json As String) Implements ISchedullerExternal.DeleteTask
            ' Declared outside the Try so that the Catch can include it in the log message.
            Dim rowid As Guid
            Try
                Dim jss = New JavaScriptSerializer()
                ' The body must be an object whose values are strings. Without an id key, the
                ' method returns quietly and deletes nothing.
                Dim d = jss.Deserialize(Of IDictionary(Of String, String))(json)
                If Not d.ContainsKey("id") Then
                    Return
                End If
                rowid = New Guid(d("id"))
                ' The row is read before deleting because its type, procedure, description and
                ' calendar fields are needed afterwards, for the log entry and for the remote
                ' event.
                Dim adapter = BO.AppointmentBO.GetAppointmentByID(rowid)
                If Not BO.AppointmentBO.DeleteByID(rowid) Then
                    Throw New Exception("Ошибка при удалении")
                End If

                ' An empty read result skips logging and remote deletion after the local delete.
                If adapter.Appointments.Count = 0 Then
                    Return
                End If
                Dim rowAppointment = adapter.Appointments(0)
                ' Types 21 and 22 produce no log entry. Other types are logged against their
                ' manager procedure, and only when that id is set and not Guid.Empty.
                Select Case rowAppointment.type
                    Case 21, 22
                    Case Else
                        If Not rowAppointment.Ismanproc_idNull AndAlso rowAppointment.manproc_id <> System.Guid.Empty Then
                            Dim logs = New LogsController()
                            logs.AddLogsToRow(rowAppointment, BuildDeletedMessage(rowAppointment, WorkspaceState.CurrentUser), "Удалена запись", WorkspaceState.CurrentUser.Id, adapter.Appointments(0).manproc_id)
                            logs.SaveLogsToDB()
                        End If
                End Select

                ' The remote event is removed only when the row was flagged for sending and holds
                ' an event id. That id is looked up as an iCal UID in the primary calendar, and if
                ' an event is found it is deleted by its own id.
                If Not rowAppointment.Issend_to_google_calendarNull AndAlso _
                    rowAppointment.send_to_google_calendar AndAlso _
                    Not String.IsNullOrEmpty(rowAppointment.google_event_id) Then

                    Dim ev = Me._GoogleCalendarClient.GetEventByICalUID("primary", rowAppointment.google_event_id, True)
                    If Not ev Is Nothing Then
                        Me._GoogleCalendarClient.DeleteEvent("primary", ev.id, False)
                    End If
                End If


            Catch ex As Exception
                ' Every failure ends here, including a failed DeleteByID or a bad id. It is logged
                ' and rethrown to the page. rowid stays Guid.Empty if the id could not be parsed.
                Logger.ErrorFormat("Ошибка при удалении - {0}: {1}", rowid, ex)
                Throw New BOException("Ошибка при удалении", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Получение списка выходных и праздничных дней для месяца
        ''' </summary>
        ''' <param name="year">Год</param>
        ''' <param name="month">Месяц</param>
        Public Function GetHolidaysByDate(ByVal year As Integer, ByVal month As Integer) As String Implements ISchedullerExternal.GetHolidaysByDate
            ' Returns an empty string, not a JSON array, when the year has no calendar (index -1).
            ' Otherwise the holidays of the month are serialized, and the same list is also
            ' written to the debug log.
            Dim yearIndex = Me.m_work_calendar_manager.GetCalendarIndexByYear(year)
            If yearIndex = -1 Then
                Return ""
            End If

            Logger.DebugFormat("Запрашиваем календарь на: {0}, {1}, календарь: {2}", year, month, New JavaScriptSerializer().Serialize(Me.m_work_calendar_manager.Years(yearIndex).GetHolidaysInMonth(month)))
            Return New JavaScriptSerializer().Serialize(Me.m_work_calendar_manager.Years(yearIndex).GetHolidaysInMonth(month))
        End Function

        ''' <summary>
        ''' Открыть ссылку kad.arbitr
        ''' </summary>
        ''' <param name="caseNumber">Номер дела</param>
        Public Sub OpenKadArbitrUrl(ByVal caseNumber As String) Implements ISchedullerExternal.OpenKadArbitrUrl
            ' Statistics are sent before the link is built. Trailing slashes are trimmed from the
            ' base, and the case number is percent-encoded, so base B/ and number A1/2 give
            ' B/Card?number=A1%2F2.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerGoCaseUrl)
            Dim baseUrl = Settings.Instance.ALinkArbitr.TrimEnd("/"c)
            Dim targetUrl = String.Format("{0}/Card?number={1}", baseUrl, Uri.EscapeDataString(caseNumber))
            Try
                ' If ShellExecute throws, the failure is logged and the same URL is passed to
                ' iexplore.exe.
                ShellExecute(targetUrl)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при открытии сайта kad.arbitr. URL: {0}, Сообщение об ошибке: {1}", targetUrl, ex.Message)
                Process.Start("iexplore.exe", targetUrl)
            End Try

        End Sub

        ''' <summary>
        ''' Открыть документ по ссылка
        ''' </summary>
        ''' <param name="url">Ссылка на документ</param>
        Public Sub OpenDocumentByUrl(ByVal url As String) Implements ISchedullerExternal.OpenDocumentByUrl
            Dim documentUri As Uri = Nothing
            ' Only absolute http or https URLs go further. Anything else, including relative paths
            ' and file URIs, is logged and ignored.
            If Not Uri.TryCreate(url, UriKind.Absolute, documentUri) OrElse
                (documentUri.Scheme <> Uri.UriSchemeHttp AndAlso documentUri.Scheme <> Uri.UriSchemeHttps) Then
                Logger.ErrorFormat("Неподдерживаемая ссылка на документ: {0}", url)
                Return
            End If
            ' AbsoluteUri gives the normalized, escaped form, and that form is what gets opened.
            url = documentUri.AbsoluteUri
            Try
                ShellExecute(url)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при открытии документа URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        ''' <summary>
        ''' Экспорт планирования в Excel формат
        ''' </summary>
        Public Sub ExportTasks(ByVal json As String) Implements ISchedullerExternal.ExportTasks
            Try
                Dim jss As New JavaScriptSerializer()
                ' The parameters are a flat string dictionary. The startDate and endDate keys must
                ' exist, because indexing a missing key throws. An empty value leaves that bound
                ' at DateTime.MinValue.
                Dim parameters As Dictionary(Of String, String) = jss.Deserialize(Of Dictionary(Of String, String))(json)
                Dim exportTaskList As List(Of String()) = New List(Of String())
                ' The header row goes in first, so the list always holds at least one row, and the
                ' data rows follow the same eight-column order.
                Dim colHeader As String() = New String() {"Дата начала", "Время начала", "Дата окончания", "Время окончания", "Процедура", "Тип процедуры", "Краткое описание", "Ответственный"}
                exportTaskList.Add(colHeader)
                Dim startDate As DateTime = DateTime.MinValue
                If Not String.IsNullOrEmpty(parameters("startDate")) Then
                    startDate = CType(parameters("startDate"), DateTime)
                End If
                Dim endDate As DateTime = DateTime.MinValue
                If Not String.IsNullOrEmpty(parameters("endDate")) Then
                    endDate = CType(parameters("endDate"), DateTime)
                End If

                Dim manadapter As ManagerProcedureDS
                ' Four cases, chosen by which of selectedManager and selectedProcedure are filled:
                ' both, only the manager, only the procedure, or neither. Both keys must be
                ' present, or the Else exits without exporting.
                If parameters.ContainsKey("selectedManager") AndAlso Not String.IsNullOrEmpty(parameters("selectedManager")) _
                    AndAlso parameters.ContainsKey("selectedProcedure") AndAlso Not String.IsNullOrEmpty(parameters("selectedProcedure")) Then
                    manadapter = BO.ManagerProcedureBO.GetByManProcId(New Guid(parameters("selectedProcedure")))
                    ' With both filled, the procedure's rows are added only when it belongs to
                    ' that manager. Otherwise the file is still written with just the header row.
                    If New Guid(parameters("selectedManager")) = manadapter.ManagerProcedure(0).manager_id Then
                        exportTaskList = ExportProcedure(manadapter, exportTaskList, startDate, endDate)
                    End If
                ElseIf parameters.ContainsKey("selectedManager") AndAlso Not String.IsNullOrEmpty(parameters("selectedManager")) _
                    AndAlso parameters.ContainsKey("selectedProcedure") AndAlso String.IsNullOrEmpty(parameters("selectedProcedure")) Then
                    manadapter = BO.ManagerProcedureBO.GetByManagerId(New Guid(parameters("selectedManager")))
                    exportTaskList = ExportProcedure(manadapter, exportTaskList, startDate, endDate)
                ElseIf parameters.ContainsKey("selectedManager") AndAlso String.IsNullOrEmpty(parameters("selectedManager")) _
                    AndAlso parameters.ContainsKey("selectedProcedure") AndAlso Not String.IsNullOrEmpty(parameters("selectedProcedure")) Then
                    manadapter = BO.ManagerProcedureBO.GetByManProcId(New Guid(parameters("selectedProcedure")))
                    exportTaskList = ExportProcedure(manadapter, exportTaskList, startDate, endDate)
                ElseIf parameters.ContainsKey("selectedManager") AndAlso String.IsNullOrEmpty(parameters("selectedManager")) _
                    AndAlso parameters.ContainsKey("selectedProcedure") AndAlso String.IsNullOrEmpty(parameters("selectedProcedure")) Then
                    ' With neither filled, the appointments of the period across procedures are
                    ' exported through the overload that takes no procedure dataset.
                    exportTaskList = ExportProcedure(exportTaskList, startDate, endDate)
                Else
                    Exit Sub
                End If

                ' Files go into a subfolder of the current manager's storage folder, which is
                ' created when it does not exist.
                Dim pathFolderManager = BO.FileStorageBO.GetManagerFolderPath(WorkspaceState.CurrentManagerId)
                pathFolderManager = Path.Combine(pathFolderManager, "Мероприятия")

                'Создание папки с именем Мероприятия
                If Not System.IO.Directory.Exists(pathFolderManager) Then
                    System.IO.Directory.CreateDirectory(pathFolderManager)
                End If

                ' This stays empty and is passed only to the CSV generator.
                Dim pathTemplate As String = String.Empty

                ' exportType chooses excel or csv. Any other value writes no file but still sends
                ' the statistics event.
                If parameters.ContainsKey("exportType") AndAlso parameters("exportType") = "excel" Then
                    ExportAppointments.GenerationFile(Me.AppState.MainForm, exportTaskList, pathFolderManager, startDate, endDate)
                ElseIf parameters.ContainsKey("exportType") AndAlso parameters("exportType") = "csv" Then
                    ExportAppointments.GenerateCSV(Me.AppState.MainForm, exportTaskList, pathTemplate, pathFolderManager, startDate, endDate)
                End If
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ExportAppointments)
            Catch ex As Exception
                ' Every failure is rethrown as a plain Exception with the original exception
                ' inside.
                Throw New Exception("Ошибка при экспорте процедуры", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Экспорт действий процедуры за период
        ''' </summary>
        ''' <param name="manadapter"></param>
        ''' <param name="exportTaskList"></param>
        ''' <param name="startDate"></param>
        ''' <param name="endDate"></param>
        Public Function ExportProcedure(ByVal manadapter As ManagerProcedureDS, ByVal exportTaskList As List(Of String()), ByVal startDate As DateTime, ByVal endDate As DateTime) As List(Of String())
            'получаем всех пользователей
            Dim permissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            ' Assignee names are resolved from this user list. ProPlus takes all users; other
            ' installs take only the users of the current manager.
            Dim users As List(Of GARTARO.Domain.User)
            If OBVEVO.Common.Common.g_IsProPlus Then
                users = permissionController.GetUserList()
            Else
                users = permissionController.GetUserList(WorkspaceState.CurrentManagerId)
            End If

            For Each manproc As ManagerProcedureDS.ManagerProcedureRow In manadapter.ManagerProcedure
                Dim adapter As AppointmentDS
                ' When both bounds are MinValue, no period was given, so all appointments of the
                ' procedure are taken. Otherwise the period query is used, even when only one side
                ' is empty, with MinValue on that side.
                If Date.Compare(startDate, DateTime.MinValue) = 0 And Date.Compare(endDate, DateTime.MinValue) = 0 Then
                    adapter = BO.AppointmentBO.GetAppoinmentsByManProcID(manproc.manproc_id)
                Else
                    adapter = BO.AppointmentBO.GetAppointmentForExport(startDate, endDate, manproc.manproc_id)
                End If

                For Each app As AppointmentDS.AppointmentsRow In adapter.Appointments
                    ' The procedure type and debtor name are read once for each appointment inside
                    ' the inner loop. A missing procedure row gives an empty type name.
                    Dim procedureDataTable As ProcedureDS.ProcedureDataTable = BO.ProcedureBO.GetById(manproc.procedure_id).Procedure
                    Dim procedureTypeName As String = CType(IIf(procedureDataTable.Count > 0, procedureDataTable(0).name, String.Empty), String)
                    Dim deptorName As String = BO.DeptorBO.GetDeptorName(manproc.deptor_id)

                    ' The start date and time are always filled. The end columns stay empty when
                    ' the row has no end date, so such a row exports as date, time, "", "".
                    Dim appBeginDate As DateTime = app.appointment_date
                    Dim appEndDate As DateTime = DateTime.MinValue
                    If Not app.Isappointment_end_dateNull Then
                        appEndDate = app.appointment_end_date
                    End If
                    Dim beginDateExport As String = appBeginDate.ToShortDateString
                    ' ToShortDateString and ToShortTimeString use the current culture, so the
                    ' exported text follows the regional format of the machine.
                    Dim beginTimeExport As String = appBeginDate.ToShortTimeString
                    Dim endDateExport As String = ""
                    If Not app.Isappointment_end_dateNull Then
                        endDateExport = appEndDate.ToShortDateString
                    End If
                    Dim endTimeExport As String = ""
                    If Not app.Isappointment_end_dateNull Then
                        endTimeExport = appEndDate.ToShortTimeString
                    End If
                    Dim assigneeName = String.Empty
                    If Not app.Isassignee_idNull() Then
                        ' The assignee is shown by full name, or by login when the full name is
                        ' empty. An unknown id or a null column leaves the cell empty.
                        Dim us = users.FirstOrDefault(Function(x) x.Id = app.assignee_id)
                        If Not us Is Nothing Then
                            If Not us.FullName = String.Empty Then
                                assigneeName = us.FullName
                            Else
                                assigneeName = us.Login
                            End If
                        End If
                    End If

                    ' Same column order as the header: start date, start time, end date, end time,
                    ' debtor, procedure type, short description and assignee.
                    exportTaskList.Add(New String() {beginDateExport, beginTimeExport, endDateExport, endTimeExport, deptorName, procedureTypeName, app.short_description, assigneeName})
                Next
            Next
            ' Rows are appended to the list that was passed in, and that same list is returned.
            Return exportTaskList
        End Function

        ''' <summary>
        ''' Экспорт всех действий процедуры
        ''' </summary>
        ''' <param name="exportTaskList"></param>
        ''' <param name="startDate"></param>
        ''' <param name="endDate"></param>
        Public Function ExportProcedure(ByVal exportTaskList As List(Of String()), ByVal startDate As DateTime, ByVal endDate As DateTime) As List(Of String())
            ' Reads the appointments of the period across procedures. Procedure and debtor names
            ' are cached by manager-procedure id, so each procedure is looked up only once even
            ' when it owns many rows.
            Dim adapter = BO.AppointmentBO.GetAppointmentForExport(startDate, endDate)
            'получаем всех пользователей
            Dim permissionController = New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            Dim users As List(Of GARTARO.Domain.User)
            If OBVEVO.Common.Common.g_IsProPlus Then
                users = permissionController.GetUserList()
            Else
                users = permissionController.GetUserList(WorkspaceState.CurrentManagerId)
            End If
            Dim dictionaryProceduresInfo = New Dictionary(Of Guid, String())
            For Each app As AppointmentDS.AppointmentsRow In adapter.Appointments
                Dim procedureName As String = String.Empty
                Dim deptorName As String = String.Empty
                ' Rows without a manager procedure, or whose procedure is not found, export with
                ' empty procedure and debtor names. An id that was not found is not cached, so it
                ' is looked up again on its next row.
                If Not app.Ismanproc_idNull Then
                    If dictionaryProceduresInfo.ContainsKey(app.manproc_id) Then
                        procedureName = dictionaryProceduresInfo(app.manproc_id)(0)
                        deptorName = dictionaryProceduresInfo(app.manproc_id)(1)
                    Else
                        Dim manadapter = BO.ManagerProcedureBO.GetByManProcId(app.manproc_id)

                        If manadapter.ManagerProcedure.Count > 0 Then
                            Dim row = manadapter.ManagerProcedure(0)
                            procedureName = BO.ProcedureBO.GetById(row.procedure_id).Procedure(0).name
                            deptorName = BO.DeptorBO.GetDeptorName(row.deptor_id)

                            dictionaryProceduresInfo.Add(app.manproc_id, New String() {procedureName, deptorName})
                        End If
                    End If
                End If

                Dim appBeginDate As DateTime = app.appointment_date
                Dim appEndDate As DateTime = DateTime.MinValue
                If Not app.Isappointment_end_dateNull Then
                    appEndDate = app.appointment_end_date
                End If

                Dim beginDateExport As String = appBeginDate.ToShortDateString
                Dim beginTimeExport As String = appBeginDate.ToShortTimeString
                Dim endDateExport As String = ""
                If Not app.Isappointment_end_dateNull Then
                    endDateExport = appEndDate.ToShortDateString
                End If
                Dim endTimeExport As String = ""
                If Not app.Isappointment_end_dateNull Then
                    endTimeExport = appEndDate.ToShortTimeString
                End If
                Dim assigneeName = String.Empty
                If Not app.Isassignee_idNull() Then
                    Dim us = users.FirstOrDefault(Function(x) x.Id = app.assignee_id)
                    If Not us Is Nothing Then
                        If Not us.FullName = String.Empty Then
                            assigneeName = us.FullName
                        Else
                            assigneeName = us.Login
                        End If
                    End If
                End If

                ' Appended in the same eight-column order as the header row, with the cached or
                ' empty names filled in.
                exportTaskList.Add(New String() {beginDateExport, beginTimeExport, endDateExport, endTimeExport, deptorName, procedureName, app.short_description, assigneeName})
            Next

            Return exportTaskList
        End Function

        ''' <summary>
        ''' Detaches handlers and cancels any running sync before the base class disposes, so no
        ''' callback reaches a disposed view.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Me.RemoveAllEventHendler()
            MyBase.Dispose(disposing)

        End Sub

        ''' <summary>
        ''' Удаление всех обработчиков событий
        ''' </summary>
        Private Sub RemoveAllEventHendler()
            ' A sync still in flight is cancelled and its events are detached, so it cannot report
            ' progress to this view afterwards.
            If Not Me.m_GoogleCalendarSync Is Nothing Then
                Me.m_GoogleCalendarSync.Cancel()
                RemoveHandler Me.m_GoogleCalendarSync.DownloadEnded, AddressOf Me.m_GoogleCalendarSync_DownloadEnded
                RemoveHandler Me.m_GoogleCalendarSync.SendingStarted, AddressOf Me.m_GoogleCalendarSync_SendingStarted
                RemoveHandler Me.m_GoogleCalendarSync.DownloadedFromGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
                RemoveHandler Me.m_GoogleCalendarSync.SentToGoogle, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
                RemoveHandler Me.m_GoogleCalendarSync.UpdateStarted, AddressOf Me.m_GoogleCalendarSync_UpdateStarted
                RemoveHandler Me.m_GoogleCalendarSync.UpdateFinished, AddressOf Me.m_GoogleCalendarSync_UpdateFinished
                RemoveHandler Me.m_GoogleCalendarSync.UpdatedGoogleEvent, AddressOf Me.m_GoogleCalendarSync_AppointmentSynced
            End If
            ' The worker is detached and disposed. The fields themselves are not cleared here.
            If Not Me.m_background_worker Is Nothing Then
                RemoveHandler Me.m_background_worker.DoWork, AddressOf Me.m_background_worker_DoWork
                RemoveHandler Me.m_background_worker.RunWorkerCompleted, AddressOf Me.m_background_worker_RunWorkerCompleted
                RemoveHandler Me.m_background_worker.ProgressChanged, AddressOf Me.m_background_worker_ProgressChanged
                Me.m_background_worker.Dispose()
            End If
            ' RemoveHandler for a handler that was never added has no effect, so this runs the
            ' same way when no sync took place. The progress window is closed in either case.
            RemoveHandler Me._browser.PreviewKeyDown, AddressOf WebBrowser_PreviewKeyDown
            Progress.CloseP()
        End Sub

        Private Sub WebBrowser_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            ' Matches only a plain F5 by the text of KeyData. Combinations such as Ctrl+F5 give a
            ' different text and pass through unchanged.
            If e.KeyData.ToString() = "F5" Then
                ' Override StandardShortcuts to diable F5 (Refresh) and the confirmation prompt
                e.IsInputKey = True
            End If
        End Sub

        ''' <summary>
        ''' Проверка прав пользователя на редактирование задач в календарике
        ''' </summary>
        Public Function IsOperationAvailable(ByVal operationName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            ' Outside ProPlus every operation is allowed. In ProPlus the named operation is
            ' checked for the current project group.
            If Not OBVEVO.Common.Common.g_IsProPlus Then
                Return True
            Else
                ' The operation name is passed on unchanged as the operation id, together with the
                ' current user and the project group from the workspace state.
                Dim operationId As String = operationName
                Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me.AppState.ProjectGroup, operationId)
            End If
        End Function

        ''' <summary>
        ''' Получание списка пользователей
        ''' </summary>
        Public Function GetUserList() As String Implements ISchedullerExternal.GetUserList
            Dim result = New List(Of PlanningSectionUser)
            Try
                ' Any failure, including finding no users at all, is logged, and the list gathered
                ' so far, possibly empty, is still serialized.
                Dim userData As UserDS = BO.UserBO.GetAll()
                If userData.User.Count = 0 Then
                    Throw New Exception("Не найден ни один пользователь")
                End If
                ' Only users bound to the current manager are listed, and rows with a null manager
                ' id are skipped.
                Dim listUsers = userData.User _
                                .Where(Function(o) Not o.Ismanager_idNull AndAlso WorkspaceState.CurrentManagerId = o.manager_id) _
                                .ToList()
                For Each userRow As UserDS.UserRow In listUsers
                    Dim planningUser = New PlanningSectionUser()
                    planningUser.Id = userRow.user_id
                    ' The display name falls back to the login when the full name is empty or
                    ' null.
                    If String.IsNullOrEmpty(userRow.fullname) Then
                        planningUser.FullName = userRow.login
                    Else
                        planningUser.FullName = userRow.fullname
                    End If
                    planningUser.Login = userRow.login
                    result.Add(planningUser)
                Next
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при получении списка пользователей: {0}", ex)
            End Try

            Return JsonConvert.SerializeObject(result)
        End Function

        ''' <summary>
        ''' Получение Id текущего пользователя
        ''' </summary>
        Public Function GetCurrentUserId() As String Implements ISchedullerExternal.GetCurrentUserId
            Try
                ' If reading the current user fails, the error is logged and an empty string is
                ' returned instead of an exception.
                Return WorkspaceState.CurrentUser.Id.ToString()
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при получении текущего пользователя: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Получение названия версии программы
        ''' </summary>
        Public Function GetAppVersion() As String Implements ISchedullerExternal.GetAppVersion
            ' The page always receives this fixed edition name.
            Return "PRO"
        End Function

        ''' <summary>
        ''' Отображение списка пользователей
        ''' </summary>
        Public Function ShowUserList() As Boolean Implements ISchedullerExternal.ShowUserList
            ' Returns True even when the command fails. The failure is only logged, so the page
            ' cannot tell the two apart.
            Try
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenUserListFromScheduleContentView)
                Me.Controller.DoCommand(GARTARO.Common.CS.AppCommands.User.ShowAll)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при показе списка пользователей: {0}", ex)
            End Try

            Return True
        End Function


#Region "Статистика"
        ''' <summary>
        ''' Отправка собыйтий статистики по смене режима отображения описания
        ''' </summary>
        Public Sub OnChangeDescriptionMode() Implements ISchedullerExternal.OnChangeDescriptionMode
            ' Each of these handlers only forwards one page event to the statistics call, with its
            ' own section value.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerShowReport)
        End Sub

        ''' <summary>
        ''' Отправка собыйтий статистики по смене ответственного
        ''' </summary>
        Public Sub OnChangeAssignee() Implements ISchedullerExternal.OnChangeAssignee
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerSelectAssignee)
        End Sub

        ''' <summary>
        ''' Отправка собыйтий статистики по смене состояния задачи
        ''' </summary>
        Public Sub OnChangeTaskStatus() Implements ISchedullerExternal.OnChangeTaskStatus
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerChangeTaskStatus)
        End Sub

        ''' <summary>
        ''' Отправка собыйтий статистики по принятию значения Отправка в Google Календарь
        ''' </summary>
        Public Sub OnAcceptSendToGoogleCalendar() Implements ISchedullerExternal.OnAcceptSendToGoogleCalendar
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerSetSyncGoogleCalendar)
        End Sub

        ''' <summary>
        ''' Отправка собыйтий статистики по активации вкладки История
        ''' </summary>
        Public Sub OnSelectHistoryTab() Implements ISchedullerExternal.OnSelectHistoryTab
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SchedullerShowHistoryTab)
        End Sub

#End Region


#Region "Log"
        ''' <summary>
        ''' Builds the log text for a deleted task. When the row has a short description, that
        ''' description is quoted in the text; a null or empty description gives the fixed text with
        ''' no name.
        ''' </summary>
        Public Function BuildDeletedMessage(ByVal appointment As AppointmentDS.AppointmentsRow, ByVal user As GARTARO.Domain.User) As String
            Dim taskName = String.Empty
            If (Not appointment.Isshort_descriptionNull()) Then
                taskName = appointment.short_description
            End If

            If Not String.IsNullOrEmpty(taskName) Then
                Return String.Format("Задача ""{0}"" удалена", taskName)
            Else
                Return "Задача удалена"
            End If
        End Function
#End Region

        ''' <summary>
        ''' Пользуется ли план, лицензией с одним должником
        ''' </summary>
        Public Function IsOneDebtorLicense() As Boolean Implements ISchedullerExternal.IsOneDebtorLicense
            ' False when no license is loaded. True only when the license allows exactly one
            ' debtor.
            Return (Not LicenseManager2.CurrentLicense Is Nothing) AndAlso LicenseManager2.CurrentLicense.debtors_count = 1
        End Function


        ''' <summary>
        ''' Отобразить сообщение пользователю
        ''' </summary>
        ''' <param name="message">Текст сообщения</param>
        Public Sub ShowInfo(ByVal message As String) Implements ISchedullerExternal.ShowInfo
            ' Shows the page's text in an info dialog owned by the main form.
            Alert.Info(Me.AppState.MainForm, message)
        End Sub

        ''' <summary>
        ''' Carries the operation id into the worker and back out through e.Result, along with the
        ''' sync message. As a structure it is copied by value each time it is passed or cast.
        ''' </summary>
        Private Structure SyncState
            Public SyncId As Guid
            Public Message As String

            Public Sub New(ByVal id As Guid, ByVal text As String)
                Me.SyncId = id
                Me.Message = text
            End Sub
        End Structure

    End Class
End Namespace
