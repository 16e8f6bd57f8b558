' Backs a planning page shown in an embedded browser. LoadView loads the manager-procedure set and
' calendar helpers, then exposes this object to page script, which calls the ISchedullerExternal
' members to read procedures, appointments, holidays, options and users and to create, update,
' delete and export tasks, mostly exchanging JSON strings. The appointment reads are filtered
' through the ManagerProcedureDS loaded in LoadView, so LoadView must run before the page queries
' them. Google Calendar login, logout and single-event deletion go through GoogleCalendarClient. A
' full sync runs on a BackgroundWorker whose progress events relay GoogleCalendarSync milestones
' to a progress window, and whose completion calls window.externalObj.success in the page with the
' task id handed out at start.
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports App.Tuples
Imports GARTARO.Domain
Imports CreditorClaims
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.GoogleCalendarAPI
Imports OBVEVO.Analytics.GoogleCalendarAPI.Models
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Appointments
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Interop.GoogleCalendarSync
Imports OBVEVO.SharpUtils
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Scheduller

Namespace App.Payments
    Partial Public Class SchedulerView
        Implements ISchedullerExternal
        Implements IUserPermissionChecker

#Region "Fields"
        ''' <summary>
        ''' Procedures visible to this view, loaded on each LoadView: every procedure in enterprise
        ''' mode, otherwise only the current manager's. GetProcedures iterates it and the
        ''' appointment queries receive it as their filter, so it is Nothing until LoadView has run.
        ''' </summary>
        Private _managerProcedureDS As ManagerProcedureDS
        Private _workCalendarManager As WorkCalendarManager
        ''' <summary>
        ''' Created per LoadView for the current user and used for attach, logout, the authorization
        ''' check and removal of a single event in DeleteTask. It is separate from the
        ''' GoogleCalendarSync object used by the background sync.
        ''' </summary>
        Private _googleCalendarClient As GoogleCalendarClient
        ''' <summary>
        ''' The worker and the sync object exist only while a sync runs: they are set in
        ''' SyncWithGoogleCalendar and its DoWork handler, and reset to Nothing when the worker
        ''' completes. The progress relays dereference _bw, so they rely on it staying set until
        ''' completion.
        ''' </summary>
        Private _bw As BackgroundWorker
        Private _googleCalendarSync As GoogleCalendarSync
        ''' <summary>
        ''' Backing store for the overridden _log property.
        ''' </summary>
        Private m_log As log4net.ILog
#End Region

#Region "Constants"

        ''' <summary>
        ''' The first and the attach/detach labels are passed to GoogleAnalytics.SendAction around
        ''' the fixed "Click" argument; the last one is handed to the sync object as
        ''' SyncSourceForGA.
        ''' </summary>
        Private Const c_GoogleAnalyticsAppointments = "Google Календарь"
        Private Const c_GoogleAnalyticsCategoryAttachNew = "Привязать к Google Календарю"
        Private Const c_GoogleAnalyticsCategoryDetachNew = "Отвязать от Google Календаря"
        Private Const c_googleanalyticsappointmentsAppName = "Синхронизация - запуск из раздела Планирование"

#End Region

        Public Sub New()
            MyBase.New()
            ' Assigned through the overridden _log property, which stores it in m_log, so every
            ' later _log call in this class writes to a logger named after SchedulerView.
            _log = log4net.LogManager.GetLogger(GetType(SchedulerView))
            IsShowInstruction = True
        End Sub

        ''' <summary>
        ''' Workspace state of the MainController singleton; the cast throws InvalidCastException if
        ''' AMABaseController.Instance holds any other controller type.
        ''' </summary>
        Private ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        Public Overrides Sub LoadView(reload As Boolean)
            ' Enterprise mode loads every manager procedure and GetProcedures later narrows it by
            ' permissions; otherwise only the current manager's procedures are loaded.
            If Common.g_IsEnterprise Then
                _managerProcedureDS = ManagerProcedureBO.GetAll(Nothing)
            Else
                _managerProcedureDS = ManagerProcedureBO.GetByManagerId(WorkspaceState.CurrentManagerId, Nothing)
            End If
            ' Both helpers are rebuilt on each LoadView; the work calendar is built from the
            ' configured root path and backs GetHolidaysByDate.
            _workCalendarManager = New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
            _googleCalendarClient = New GoogleCalendarClient(WorkspaceState.CurrentUser.Id)

            ' Exposing this object lets the page's script reach the public ISchedullerExternal
            ' members through window.external; it is set before Navigate so it is in place when
            ' the page first runs script.
            _browser.ObjectForScripting = Me

            ' The planning page is shown only when a debtor, a manager procedure and a procedure
            ' are all selected; if any of the three ids is Guid.Empty the browser stays hidden and
            ' the page is not loaded.
            If AMAState.DebtorID <> Guid.Empty AndAlso AMAState.ManProcId <> Guid.Empty AndAlso AMAState.ProcedureID <> Guid.Empty Then
                _browser.Visible = True
                _browser.Navigate(PathHelper.PlanningSectionPath)

                ' Context menu hookup and toolbar setup happen only on the visible path.
                MyBase.AttachContextMenuHandler()

                InitToolbar()

            Else
                _browser.Visible = False
            End If
        End Sub

        Public Overrides Property Controller As IController
            Get
                ' The getter always returns the SchedullerController singleton, whatever the
                ' setter stored in the base class; the SchedullerController property below and
                ' ShowUserList go through this getter.
                Return App.Tuples.SchedullerController.SchedullerControllerInstance
            End Get
            Set(value As IController)
                MyBase.Controller = value
            End Set
        End Property

        Private ReadOnly Property SchedullerController As SchedullerController
            Get
                Return CType(Me.Controller, SchedullerController)
            End Get
        End Property

        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                ' A fresh ContentState wrapping this view is built on every read.
                Return New ContentState(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                ' Casts whatever the base class holds in State; throws InvalidCastException if it
                ' is not a ContentState.
                Return CType(Me.State, ContentState)
            End Get
        End Property

        Protected Overrides Property _log As log4net.ILog
            Get
                Return m_log
            End Get
            Set(value As log4net.ILog)
                m_log = value
            End Set
        End Property

        Public Overrides Function GetViewName() As String
            Throw New NotImplementedException()
        End Function

        Public Overrides Function GetViewContent() As String
            Throw New NotImplementedException()
        End Function

        Public Overrides Sub SaveToAMA(content As String)
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Выдаем процедуры
        ''' </summary>
        ''' <returns></returns>
        Public Function GetProcedures() As String Implements ISchedullerExternal.GetProcedures
            ' Read once so each row below can be flagged IsSelected for the page.
            Dim selectedManProc = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            Dim avMpList As List(Of Guid) = Nothing
            ' In enterprise mode the rows are narrowed to procedures of project groups the user
            ' may access. Outside enterprise mode avMpList stays Nothing, and every loaded row
            ' passes the check below.
            If Common.g_IsEnterprise Then
                Dim userPermController As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
                Dim projectGrouplist As List(Of ProjectGroup) = userPermController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, 3) '3-Ведение
                avMpList = userPermController.GetAvailableProceduresIdByProjectGroupList(projectGrouplist)
            End If

            Dim proceduresList As New List(Of InternalProcedureInfo)
            ' Nullable columns are copied only when set, so absent dates keep
            ' InternalProcedureInfo's defaults; order number and order date are always sent empty,
            ' and session time is always zero.
            For Each manProc As ManagerProcedureDS.ManagerProcedureRow In _managerProcedureDS.ManagerProcedure
                If IsNothing(avMpList) OrElse avMpList.Contains(manProc.manproc_id) Then
                    Dim procInfo As New InternalProcedureInfo
                    procInfo.ManProcID = manProc.manproc_id
                    procInfo.Debtor = manProc.d_name
                    procInfo.ManagerID = manProc.manager_id
                    procInfo.OrderNumber = ""
                    procInfo.OrderDate = ""
                    procInfo.IsClosed = manProc.closed
                    If Not manProc.Isnext_session_dateNull Then procInfo.NextSessionDate = manProc.next_session_date
                    procInfo.NextSessionTimeHours = 0
                    procInfo.NextSessionTimeMinutes = 0
                    If Not manProc.Isprocedure_finishNull Then procInfo.FinishDate = manProc.procedure_finish
                    If Not manProc.Isproc_start_resoluteNull Then procInfo.ResolutionDate = manProc.proc_start_resolute
                    procInfo.ProcedureType = manProc.procedure_id
                    ' Template label is name plus short name in brackets: p_name "X" with
                    ' p_shortname "Y" gives "X (Y)".
                    procInfo.ProcedureTpl = String.Format("{0} ({1})", manProc.p_name, manProc.p_shortname)
                    If Not manProc.Isassigned_manager_dateNull Then procInfo.ResolutioManagerAssignDatenDate = manProc.assigned_manager_date
                    If selectedManProc = manProc.manproc_id Then
                        procInfo.IsSelected = True
                    Else
                        procInfo.IsSelected = False
                    End If
                    proceduresList.Add(procInfo)
                End If
            Next

            ' Sorted with TitleComparer before serializing to a JSON array; an empty list
            ' serializes as "[]".
            proceduresList.Sort(New TitleComparer)
            Dim serializer = New JavaScriptSerializer()
            Return serializer.Serialize(proceduresList)
        End Function

        ''' <summary>
        ''' выдаем мероприятия
        ''' </summary>
        ''' <param name="Parameters"></param>
        ''' <returns></returns>
        Public Function GetAppointmentsForPeriod(Parameters As String) As String Implements ISchedullerExternal.GetAppointmentsForPeriod
            Dim serializer = New JavaScriptSerializer
            ' Parameters must be a JSON object; DeserializeObject returns a Dictionary(Of String,
            ' Object) for an object, and the cast throws for an array or a bare value.
            Dim dictionary = CType(serializer.DeserializeObject(Parameters), Dictionary(Of String, Object))

            If dictionary.ContainsKey("startDate") AndAlso dictionary.ContainsKey("finishDate") Then
                ' CDate accepts either a string, parsed with the current culture's date rules, or
                ' a value the serializer already turned into a Date.
                Dim startDate = CDate(dictionary("startDate"))
                Dim finishDate = CDate(dictionary("finishDate"))
                'Если дата окончания события с временем 00:00 то преобразуем в 23:59
                'чтобы не показывать мероприятие на день больше чем на самом деле
                'см. DoSchedullerReport
                If startDate.TimeOfDay.TotalSeconds = 0 Then
                    If finishDate.TimeOfDay.TotalSeconds = 0 Then finishDate = finishDate.AddDays(1).AddMinutes(-1)
                End If
                ' _managerProcedureDS is passed as the procedure filter, so results follow the
                ' procedures loaded in LoadView.
                Dim appointmentsList = AppointmentBO.GetAppointmentsForPeriod(startDate, finishDate, _managerProcedureDS, Nothing)
                ' Nothing and empty results both yield the literal "[]", so the page receives a
                ' JSON array in either case.
                If IsNothing(appointmentsList) OrElse appointmentsList.Count = 0 Then Return "[]"
                Return serializer.Serialize(appointmentsList)
            Else
                ' A request missing either date key gets an empty array instead of an error.
                Return "[]"
            End If
        End Function

        ''' <summary>
        ''' Переключение признака отправки всех событий в гугл календарь
        ''' </summary>
        ''' <param name="json"></param>
        ''' <remarks></remarks>
        Public Sub SetSendToGoogleCalendarAll(json As String) Implements ISchedullerExternal.SetSendToGoogleCalendarAll
            Dim serializer = New JavaScriptSerializer()
            ' The body must be a bare JSON boolean such as true or false; anything else makes
            ' Deserialize throw, and the exception is not caught here.
            Dim flag = serializer.Deserialize(Of Boolean)(json)
            AppointmentBO.UpdateSendToGoogleCalendarAll(flag)
        End Sub

        ''' <summary>
        ''' Очистка информации об авторизации в Google календаре
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub GoogleCalendarLogout() Implements ISchedullerExternal.GoogleCalendarLogout
            ' Logout runs first; the analytics call is wrapped so a tracking failure is only
            ' logged and does not undo the logout.
            _googleCalendarClient.Logout()
            Try
                Dim ga = New GoogleAnalytics()
                ga.SendAction(c_GoogleAnalyticsAppointments, "Click", c_GoogleAnalyticsCategoryDetachNew)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
            End Try
        End Sub

        Public Function CheckGoogleCalendarAttach() As Boolean Implements ISchedullerExternal.CheckGoogleCalendarAttach
            ' Delegates to the client created in LoadView, so LoadView must have run first.
            Return _googleCalendarClient.IsAuthorized()
        End Function

        ''' <summary>
        ''' Авторизация в Google календаре
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AttachToGoogleCalendar() Implements ISchedullerExternal.AttachToGoogleCalendar
            ' Tracking (analytics and the datamart statistic) runs only when Login returns True;
            ' an exception from either tracking call is logged and swallowed.
            If _googleCalendarClient.Login() Then
                Try
                    Dim ga = New GoogleAnalytics()
                    ga.SendAction(c_GoogleAnalyticsAppointments, "Click", c_GoogleAnalyticsCategoryAttachNew)
                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerAttachGoogleCalendar, Nothing)
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Синхронизация событий в Google календаре
        ''' </summary>
        ''' <remarks></remarks>
        Public Function SyncWithGoogleCalendar() As String Implements ISchedullerExternal.SyncWithGoogleCalendar
            ' Shows a progress window on the main form, starts the worker and returns the new task
            ' id at once. The page then waits for window.externalObj.success to be invoked with
            ' that same id when the worker completes.
            Progress.Start(AMAState.MainForm, "Синхронизация с Google календарём", "Загружаем события из Google календаря..", True, False)
            _bw = New BackgroundWorker
            _bw.WorkerReportsProgress = True

            Dim taskId = Guid.NewGuid

            ' The two SyncWithGoogleCalendarComplete overloads are bound by delegate signature:
            ' the RunWorkerCompleted one finishes the sync, the ProgressChanged one only shows
            ' text. Every handler is attached before RunWorkerAsync, so no event is raised before
            ' its handler exists, and all are detached in the completion handler.
            AddHandler _bw.DoWork, AddressOf SyncWithGoogleCalendar
            AddHandler _bw.RunWorkerCompleted, AddressOf SyncWithGoogleCalendarComplete
            AddHandler _bw.ProgressChanged, AddressOf SyncWithGoogleCalendarComplete
            ' While the sync runs, F5 presses in the browser go through Browser_PreviewKeyDown.
            AddHandler _browser.PreviewKeyDown, AddressOf Browser_PreviewKeyDown
            ' The request carries only the id; Summary is filled in later by the DoWork result.
            _bw.RunWorkerAsync(New SyncRequest(taskId, String.Empty))
            Return taskId.ToString()
        End Function

        ''' <summary>
        ''' DoWork handler. It runs on a thread-pool thread, so UI updates go through
        ''' _bw.ReportProgress, which raises ProgressChanged on the thread that started the worker.
        ''' </summary>
        Private Sub SyncWithGoogleCalendar(sender As Object, e As DoWorkEventArgs)
            Dim state As SyncRequest = CType(e.Argument, SyncRequest)
            Dim taskId = state.RequestId

            'Делаем синхронизацию
            _googleCalendarSync = New GoogleCalendarSync(WorkspaceState.CurrentUser.Id)
            ' Milestones of the sync are relayed to the progress window by the handlers attached
            ' below; they must be attached before DoSync, which raises them while it runs.
            _googleCalendarSync.SyncSourceForGA = c_googleanalyticsappointmentsAppName
            AddHandler _googleCalendarSync.DownloadEnded, AddressOf SyncWithGoogleCalendarDownloadEnded
            AddHandler _googleCalendarSync.SendingStarted, AddressOf SyncWithGoogleCalendarSendingStarted
            AddHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf SyncWithGoogleCalendarDownloadedFromGoogle
            AddHandler _googleCalendarSync.SentToGoogle, AddressOf SyncWithGoogleCalendarSentToGoogle
            AddHandler _googleCalendarSync.UpdateStarted, AddressOf SyncWithGoogleCalendarUpdateStarted
            AddHandler _googleCalendarSync.UpdateFinished, AddressOf SyncWithGoogleCalendarUpdateFinished
            AddHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf SyncWithGoogleCalendarUpdatedEvent
            Try
                ' The returned string becomes the Summary the completion handler passes to the
                ' page.
                Dim result = _googleCalendarSync.DoSync(False)
                e.Result = New SyncRequest(taskId, result)
            Catch ex As Exception
                ' The page still gets the id, with an empty summary, so it stops waiting.
                _log.ErrorFormat("Ошибка при синхронизации с Google календарём: {0}", ex)
                e.Result = New SyncRequest(taskId, String.Empty)
            Finally
                ' Handlers are detached in Finally so the sync object stops calling into this view
                ' whether DoSync returned or threw.
                RemoveHandler _googleCalendarSync.DownloadEnded, AddressOf SyncWithGoogleCalendarDownloadEnded
                RemoveHandler _googleCalendarSync.SendingStarted, AddressOf SyncWithGoogleCalendarSendingStarted
                RemoveHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf SyncWithGoogleCalendarDownloadedFromGoogle
                RemoveHandler _googleCalendarSync.SentToGoogle, AddressOf SyncWithGoogleCalendarSentToGoogle
                RemoveHandler _googleCalendarSync.UpdateStarted, AddressOf SyncWithGoogleCalendarUpdateStarted
                RemoveHandler _googleCalendarSync.UpdateFinished, AddressOf SyncWithGoogleCalendarUpdateFinished
                RemoveHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf SyncWithGoogleCalendarUpdatedEvent
            End Try
        End Sub

        ''' <summary>
        ''' ProgressChanged handler, sharing its name with the completion handler but taking a
        ''' different argument type. UserState holds the text given to ReportProgress; the
        ''' percentage is ignored.
        ''' </summary>
        Private Sub SyncWithGoogleCalendarComplete(sender As Object, e As ProgressChangedEventArgs)
            If e.UserState IsNot Nothing Then
                Progress.ShowMessage(e.UserState.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Runs on the thread that called RunWorkerAsync once DoWork ends, and closes the progress
        ''' window before calling into the page. e.Error is set only when code in DoWork outside its
        ''' Try throws, for example while constructing GoogleCalendarSync; in that case the error is
        ''' logged and the page script is not invoked.
        ''' </summary>
        Private Sub SyncWithGoogleCalendarComplete(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.ShowMessage("..закончили отправку событий в Google календарь")
            Progress.CloseP()
            Try
                If e.Error IsNot Nothing Then
                    _log.ErrorFormat("Ошибка при синхронизации с Google календарём: {0}", e.Error)
                Else
                    Dim state As SyncRequest = CType(e.Result, SyncRequest)
                    Dim taskId = state.RequestId
                    ' Passes the id returned earlier by SyncWithGoogleCalendar plus the summary,
                    ' so the page can match this result to its request.
                    BrowserExtension.InvokeScript(_browser, "window.externalObj.success", taskId, state.Summary)
                End If
            Finally
                ' Detaching everything and clearing both fields returns the view to its idle
                ' state, so the next SyncWithGoogleCalendar starts with fresh objects.
                RemoveHandler _bw.DoWork, AddressOf SyncWithGoogleCalendar
                RemoveHandler _bw.RunWorkerCompleted, AddressOf SyncWithGoogleCalendarComplete
                RemoveHandler _bw.ProgressChanged, AddressOf SyncWithGoogleCalendarComplete
                RemoveHandler _browser.PreviewKeyDown, AddressOf Browser_PreviewKeyDown
                _bw = Nothing
                _googleCalendarSync = Nothing
            End Try
        End Sub

        Private Sub SyncWithGoogleCalendarDownloadEnded()
            ' Each relay reports 0 percent with a message. ReportProgress throws
            ' InvalidOperationException unless WorkerReportsProgress is True, which
            ' SyncWithGoogleCalendar sets before starting the worker.
            _bw.ReportProgress(0, "..закончили загрузку событий из Google календаря")
        End Sub

        Private Sub SyncWithGoogleCalendarSendingStarted()
            _bw.ReportProgress(0, "Отправляем события в Google календарь..")
        End Sub

        Private Sub SyncWithGoogleCalendarUpdateStarted()
            _bw.ReportProgress(0, "Начало обновления событий Google календаря..")
        End Sub

        Private Sub SyncWithGoogleCalendarUpdateFinished()
            _bw.ReportProgress(0, "..окончание обновления событий Google календаря")
        End Sub

        Private Sub SyncWithGoogleCalendarUpdatedEvent(app As Appointment)
            ' The format is fixed rather than culture-based: short description "Hearing" at 14:30
            ' on day 5 of month 3 gives "> Hearing - 05.03.yyyy 14:30" with the four-digit year.
            Dim summary = String.Format("> {0} - {1}", app.ShortDescription, app.AppointmentDate.ToString("dd.MM.yyyy HH:mm"))
            _bw.ReportProgress(0, summary)
        End Sub

        Public Function GetSchedullerOptions() As String Implements ISchedullerExternal.GetSchedullerOptions
            ' Only the first row of the user's record is read; a stored non-empty options string
            ' is returned verbatim, so the page gets back exactly the JSON saved earlier.
            Dim userData = UserBO.GetById(WorkspaceState.CurrentUser.Id)
            If userData.User.Count > 0 AndAlso Not userData.User(0).Isscheduller_optionsNull() Then
                Dim options As String = userData.User(0).scheduller_options
                If Not String.IsNullOrEmpty(options) Then Return options
            End If
            'Настройки по умолчанию
            Dim defaultOptions = New SchedullerSettings With {
                .SyncAssembly = True,
                .SyncCourtDates = True,
                .SyncTrades = True
                }
            ' With no stored options the page gets the three sync switches (assembly, court dates,
            ' trades) all on, serialized by Newtonsoft.Json.
            Return JsonConvert.SerializeObject(defaultOptions)
        End Function


        ''' <summary>
        ''' выдаем мероприятия
        ''' </summary>
        ''' <param name="month"></param>
        ''' <param name="year"></param>
        ''' <returns></returns>
        Public Function GetAppointmentsForMonth(month As Integer, year As Integer) As String Implements ISchedullerExternal.GetAppointmentsForMonth
            ' Same contract as GetAppointmentsForPeriod: a JSON array filtered by the procedures
            ' loaded in LoadView, or "[]" when there are none.
            Dim appointmentsList = AppointmentBO.GetAppointmentsForMonth(month, year, _managerProcedureDS, Nothing)
            If appointmentsList IsNot Nothing AndAlso appointmentsList.Count > 0 Then
                Dim serializer = New JavaScriptSerializer
                Return serializer.Serialize(appointmentsList)
            Else
                Return "[]"
            End If
        End Function

        ''' <summary>
        ''' Получаем мероприятия за определенную дату
        ''' </summary>
        ''' <param name="json"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAppointmentForDate(json As String) As String Implements ISchedullerExternal.GetAppointmentForDate
            Try
                Dim appList = AppointmentBO.GetAppointmentsForDate(Nothing, Nothing)
                Return String.Empty
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Updates the action linked to the appointment and returns its ID; any failure surfaces as
        ''' a BOException with the original as inner exception.
        ''' </summary>
        Public Function UpdateAppointmentAction(appointment As Appointment) As Guid
            Try
                AppointmentBO.UpdateActionByAppointment(appointment)
                Return appointment.ID
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try

        End Function

        ''' <summary>
        ''' Обновление задачи
        ''' </summary>
        ''' <param name="json"></param>
        ''' <remarks></remarks>
        Public Sub UpdateTask(json As String) Implements ISchedullerExternal.UpdateTask
            Try
                Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
                ' The whole appointment comes from the page as JSON; UpdatedDate is then
                ' overwritten with local time, so the stored value does not come from the client.
                Dim appointment As Appointment = serializer.Deserialize(Of Appointment)(json)
                appointment.UpdatedDate = Date.Now
                ' Holds the Done value as sent by the page, after the user's change; this is the
                ' value passed on to ChangeToDoneAction.
                Dim oldDoneValue As Boolean = appointment.Done
                'если мероприятие созданы на основе действий, то делаем заглушку
                If appointment.Type = AppointmentType.Action Then
                    UpdateAppointmentAction(appointment)
                    Dim actionID = appointment.RefID
                    ActionStatusBO.ChangeToDoneAction(appointment.ManProcID.Value, actionID, oldDoneValue, Date.Now)
                End If
                AppointmentBO.UpdateAppointment(appointment)

                ' The statistic is sent only after all updates succeed.
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerTaskUpdatePeriodSaved, Nothing)

            Catch ex As Exception
                ' Callers see a BOException with the original error inside; nothing is logged
                ' here.
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try

        End Sub


        ''' <summary>
        ''' Обновление признака прочтения задачи загруженной из гугла
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub UpdateTaskReadStatus(json As String) Implements ISchedullerExternal.UpdateTaskReadStatus
            Try
                Dim serializer As New JavaScriptSerializer
                Dim fields = serializer.Deserialize(Of Dictionary(Of String, Object))(json)
                ' Both keys are required. A body with a guid string under "id" and true under
                ' "isUnread" works, because the deserialized true prints as "True" and
                ' Boolean.Parse accepts that; a non-guid id or a value such as "yes" makes the
                ' parsers throw.
                If Not fields.ContainsKey("id") OrElse Not fields.ContainsKey("isUnread") Then
                    Throw New Exception("Неверные входные данные")
                End If
                Dim ID = New Guid(fields("id").ToString())
                Dim IsUnread = Boolean.Parse(fields("isUnread").ToString())
                AppointmentBO.UpdateAppointmentReadStatus(ID, IsUnread)
            Catch ex As Exception
                ' Every failure, including the missing-key one above, is rethrown as a plain
                ' Exception wrapping the cause.
                Throw New Exception("Ошибка при обновлении данных признака определяющего были ли прочитаны сведения по мероприятию загруженному из Google", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Создание новой задачи
        ''' </summary>
        ''' <param name="json"></param>
        ''' <remarks></remarks>
        Public Sub CreateNewTask(json As String) Implements ISchedullerExternal.CreateNewTask
            Try
                ' Parsed with Newtonsoft.Json into TaskCreate. A missing begin or end date falls
                ' back to the current local time, so a task sent without dates starts and ends
                ' now.
                Dim creator As TaskCreate = JsonConvert.DeserializeObject(Of TaskCreate)(json)
                Dim dateBegin = Date.Now
                If creator.BeginDate.HasValue Then dateBegin = creator.BeginDate.Value
                Dim dateFinish = Date.Now
                If creator.EndDate.HasValue Then dateFinish = creator.EndDate.Value

                ' New tasks are stored as Manual, not done and unread, with Guid.Empty as ID and
                ' no Google event id yet; the history is built by TaskHistoryHelper for the
                ' current user. AuthorId.Value and AssigneeId.Value throw
                ' InvalidOperationException when the page omits them, and that is wrapped below.
                AppointmentBO.CreateAppointment(New Appointment With {
                                                    .ID = Guid.Empty,
                                                    .AuthorID = creator.AuthorId.Value,
                                                    .DebtorID = Guid.Empty,
                                                    .ManProcID = creator.ManProcId,
                                                    .AppointmentDate = dateBegin,
                                                    .ShortDescription = creator.Title,
                                                    .Description = creator.Description,
                                                    .LawText = String.Empty,
                                                    .Notes = String.Empty,
                                                    .Done = False,
                                                    .Type = AppointmentType.Manual,
                                                    .RefID = Guid.Empty,
                                                    .Debtor = String.Empty,
                                                    .GoogleEventId = String.Empty,
                                                    .SendToGoogleCalendar = creator.SendToGoogleCalendar,
                                                    .AppointmentEndDate = dateFinish,
                                                    .UpdatedDate = Date.Now,
                                                    .IsUnread = True,
                                                    .TaskStatus = creator.TaskStatus,
                                                    .AssigneeId = creator.AssigneeId.Value,
                                                    .Histories = TaskHistoryHelper.CreateHistoryItem(WorkspaceState.CurrentUser),
                                                    .Address = creator.Address
                                                }, Nothing)

                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerTaskCreateSaveClick, Nothing)

            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Sub

        Public Function GetManagerList() As String Implements ISchedullerExternal.GetManagerList
            Dim result = "[]"

            Return result
        End Function

        ''' <summary>
        ''' Удаление мероприязтия
        ''' </summary>
        ''' <param name="json"></param>
        ''' <remarks></remarks>
        Public Sub DeleteTask(json As String) Implements ISchedullerExternal.DeleteTask
            Dim id As Guid
            Try
                Dim serializer As JavaScriptSerializer = New JavaScriptSerializer
                ' The body must be a JSON object of string values; without an "id" key the call
                ' returns without deleting anything.
                Dim parameters As IDictionary(Of String, String) = serializer.Deserialize(Of IDictionary(Of String, String))(json)
                If Not parameters.ContainsKey("id") Then Return
                id = New Guid(parameters("id"))
                ' The row is read before deletion because the event log and the Google cleanup
                ' below need its type, procedure, description and Google fields after the database
                ' record is gone.
                Dim appDs As AppointmentDS = AppointmentBO.GetAppointmentByID(id, Nothing)
                ' A failed delete throws into the Catch below, which logs it and passes it on to
                ' the page.
                If Not AppointmentBO.DeleteByID(id, Nothing) Then Throw New Exception("Ошибка при удалении")

                ' When no row was found the delete has still been attempted, and nothing more is
                ' done.
                If appDs.Appointments.Count = 0 Then
                    Return
                End If
                Dim appointmentRow = appDs.Appointments(0)

                ' Only tasks tied to a procedure and not created from incoming or outgoing
                ' correspondence get a manager event-log entry describing the deletion.
                If Not (appointmentRow.type = AppointmentType.IncomingCorrespondence Or
                        appointmentRow.type = AppointmentType.OutgoingCorrespondence) AndAlso
                       Not appointmentRow.Ismanproc_idNull() AndAlso appointmentRow.manproc_id <> Guid.Empty Then
                    Dim managerEventLog = New LogsController()
                    managerEventLog.AddLogsToRow(appointmentRow, DescribeDeletedAppointment(appointmentRow, WorkspaceState.CurrentUser), "Удалена запись", WorkspaceState.CurrentUser, appDs.Appointments(0).manproc_id)
                    managerEventLog.SaveLogsToDB(Nothing)
                End If

                If Not appointmentRow.Issend_to_google_calendarNull() AndAlso
                    appointmentRow.send_to_google_calendar AndAlso
                    Not String.IsNullOrEmpty(appointmentRow.google_event_id) Then
                    ' The Google copy is removed only when the task was marked for sending and has
                    ' a stored event id. That id is looked up as an iCal UID in the primary
                    ' calendar, and the found event's own id is used for the delete; an event no
                    ' longer present in Google is skipped.
                    Dim googleEvent As GoogleEvent = _googleCalendarClient.GetEventByICalUID("primary", appointmentRow.google_event_id, True)
                    If googleEvent IsNot Nothing Then
                        _googleCalendarClient.DeleteEvent("primary", googleEvent.id, False)
                    End If
                End If

            Catch ex As Exception
                ' Any failure here is logged and passed on to the page. The id is still Guid.Empty
                ' if parsing failed, and the local row may already be deleted when the Google step
                ' fails.
                _log.ErrorFormat("Ошибка при удалении - {0}: {1}", id, ex)
                Throw New BOException("Ошибка при удалении мероприятия", ex)
            End Try
        End Sub

        ''' <summary>
        ''' загрузка праздников
        ''' </summary>
        ''' <param name="year"></param>
        ''' <param name="month"></param>
        ''' <returns></returns>
        Public Function GetHolidaysByDate(year As Integer, month As Integer) As String Implements ISchedullerExternal.GetHolidaysByDate
            ' Returns an empty string, not "[]", when the work calendar has no entry for the year;
            ' otherwise a JSON list of that month's holidays from the year's calendar.
            Dim selectedYearIndex = _workCalendarManager.GetCalendarIndexByYear(year)

            If selectedYearIndex = -1 Then Return ""

            ' The holiday list is serialized twice, once for the debug log and once for the
            ' result.
            _log.DebugFormat("Запрашиваем календарь на: {0}, {1}, календарь: {2}", year, month, New JavaScriptSerializer().Serialize(_workCalendarManager.Years(selectedYearIndex).GetHolidaysInMonth(month)))
            Return New JavaScriptSerializer().Serialize(_workCalendarManager.Years(selectedYearIndex).GetHolidaysInMonth(month))
        End Function

        Public Sub OpenKadArbitrUrl(caseNumber As String) Implements ISchedullerExternal.OpenKadArbitrUrl
            ' The statistic is sent before the URL is built, so it is recorded even if opening
            ' fails.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KadArbitrOpenedFromTaskForm, Nothing)

            ' Trailing slashes are trimmed from the configured base so the join adds exactly one:
            ' base "B/" with case number "A1/2" gives "B/Card?number=A1%2F2", the case number
            ' being escaped by EscapeDataString.
            Dim kadArbitrUrl As String = Settings.Instance.ALinkArbitr.TrimEnd(New Char() {"/"c})
            Dim url As String = String.Format("{0}/Card?number={1}", kadArbitrUrl, System.Uri.EscapeDataString(caseNumber))
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии сайта kad.arbitr. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                ' If the shell cannot open the URL, the fallback starts iexplore.exe directly with
                ' it; an exception from that fallback is not caught.
                System.Diagnostics.Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Public Sub OpenDocumentByUrl(url As String) Implements ISchedullerExternal.OpenDocumentByUrl
            Dim documentUri As Uri = Nothing
            ' Only absolute http or https URLs are opened; empty or relative input, or any other
            ' scheme, is logged and ignored.
            If String.IsNullOrEmpty(url) OrElse
                Not Uri.TryCreate(url, UriKind.Absolute, documentUri) OrElse
                Not (documentUri.Scheme = Uri.UriSchemeHttp OrElse documentUri.Scheme = Uri.UriSchemeHttps) Then
                _log.ErrorFormat("Ошибка при открытии документа URL: {0}, Сообщение об ошибке: {1}", url, "Недопустимый адрес")
                Return
            End If
            ' AbsoluteUri is the parsed, escaped form, so the shell receives the normalized URL
            ' rather than the raw input.
            url = documentUri.AbsoluteUri
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии документа URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

#Region "ExportTasks"

        Public Sub ExportTasks(json As String) Implements ISchedullerExternal.ExportTasks
            Try
                Dim serializer As New JavaScriptSerializer()
                ' Expects a flat JSON object of strings. The startDate and endDate keys must
                ' exist, since indexing a missing key throws into the wrapped error below; an
                ' empty value means no bound and is kept as Date.MinValue.
                Dim jsonParameters = serializer.Deserialize(Of Dictionary(Of String, String))(json)
                Dim exportRows As New List(Of String())
                Dim header = New String() {"Дата начала", "Время начала", "Дата окончания", "Время окончания", "Процедура", "Тип процедуры", "Краткое описание", "Ответственный"}
                ' The header row always comes first; the Append methods add one row per
                ' appointment in the same column order.
                exportRows.Add(header)

                Dim startDate As Date = Date.MinValue
                If Not String.IsNullOrEmpty(jsonParameters("startDate")) Then startDate = CType(jsonParameters("startDate"), Date)
                Dim endDate As Date = Date.MinValue
                If Not String.IsNullOrEmpty(jsonParameters("endDate")) Then endDate = CType(jsonParameters("endDate"), Date)

                Dim MpDs As ManagerProcedureDS
                ' The branch depends on which filters are non-empty. Manager and procedure export
                ' that single procedure, but only if it belongs to that manager; manager alone
                ' exports all of that manager's procedures; procedure alone exports that
                ' procedure; neither exports every appointment.
                If jsonParameters.ContainsKey("selectedManager") And Not String.IsNullOrEmpty(jsonParameters("selectedManager")) And
                    jsonParameters.ContainsKey("selectedProcedure") And Not String.IsNullOrEmpty(jsonParameters("selectedProcedure")) Then
                    MpDs = ManagerProcedureBO.GetByManProcId(New Guid(jsonParameters("selectedProcedure")))
                    ' When the procedure's manager differs from the selected one, only the header
                    ' row remains, and the file is still generated.
                    If New Guid(jsonParameters("selectedManager")) = MpDs.ManagerProcedure(0).manager_id Then
                        exportRows = AppendAppointmentsForProcedures(MpDs, exportRows, startDate, endDate)
                    End If
                ElseIf jsonParameters.ContainsKey("selectedManager") And Not String.IsNullOrEmpty(jsonParameters("selectedManager")) And
                    jsonParameters.ContainsKey("selectedProcedure") And String.IsNullOrEmpty(jsonParameters("selectedProcedure")) Then
                    MpDs = ManagerProcedureBO.GetByManagerId(New Guid(jsonParameters("selectedManager")), Nothing)
                    exportRows = AppendAppointmentsForProcedures(MpDs, exportRows, startDate, endDate)
                ElseIf jsonParameters.ContainsKey("selectedManager") And String.IsNullOrEmpty(jsonParameters("selectedManager")) And
                    jsonParameters.ContainsKey("selectedProcedure") And Not String.IsNullOrEmpty(jsonParameters("selectedProcedure")) Then
                    MpDs = ManagerProcedureBO.GetByManProcId(New Guid(jsonParameters("selectedProcedure")))
                    exportRows = AppendAppointmentsForProcedures(MpDs, exportRows, startDate, endDate)
                ElseIf jsonParameters.ContainsKey("selectedManager") And String.IsNullOrEmpty(jsonParameters("selectedManager")) And
                    jsonParameters.ContainsKey("selectedProcedure") And String.IsNullOrEmpty(jsonParameters("selectedProcedure")) Then
                    exportRows = AppendAllAppointments(exportRows, startDate, endDate)
                Else
                    Return
                End If

                ' Files go into a "Мероприятия" folder under the current manager's storage folder,
                ' created on the first export.
                Dim folder As String = FileStorageBO.GetManagerFolderPath(WorkspaceState.CurrentManagerId, Nothing)
                folder = System.IO.Path.Combine(folder, "Мероприятия")
                If Not System.IO.Directory.Exists(folder) Then System.IO.Directory.CreateDirectory(folder)

                Dim fileName = String.Empty
                'Тип файла
                If jsonParameters.ContainsKey("exportType") And jsonParameters("exportType") = "excel" Then
                    ExportAppointments.GenerationFile(AMAState.MainForm, exportRows, folder, startDate, endDate)
                ElseIf jsonParameters.ContainsKey("exportType") And jsonParameters("exportType") = "csv" Then
                    ExportAppointments.GenerateCSV(AMAState.MainForm, exportRows, fileName, folder, startDate, endDate)
                End If

                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ActionCommunication, Nothing)
            Catch ex As Exception
                ' All failures surface as a plain Exception wrapping the cause.
                Throw New Exception("Ошибка при экспорте процедуры", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds one row per appointment of each given procedure to exportRows and returns that same
        ''' list.
        ''' </summary>
        Public Function AppendAppointmentsForProcedures(managerProcedures As ManagerProcedureDS, exportRows As List(Of String()), startDate As Date, endDate As Date) As List(Of String())
            Dim userPermController As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            Dim users As List(Of User)
            ' Assignee names are resolved from the whole user list in enterprise mode, otherwise
            ' from the current manager's users; an assignee outside that list gets an empty cell.
            If Common.g_IsEnterprise Then
                users = userPermController.GetUserList()
            Else
                users = userPermController.GetUserList(WorkspaceState.CurrentManagerId)
            End If
            For Each manProc As ManagerProcedureDS.ManagerProcedureRow In managerProcedures.ManagerProcedure
                Dim appointmentsData As AppointmentDS
                ' With neither bound set, every appointment of the procedure is taken. If at least
                ' one bound is set, the export query receives both, including Date.MinValue for
                ' the missing one.
                If startDate = Date.MinValue And endDate = Date.MinValue Then
                    appointmentsData = AppointmentBO.GetAppoinmentsByManProcID(manProc.manproc_id, Nothing)
                Else
                    appointmentsData = AppointmentBO.GetAppointmentForExport(startDate, endDate, manProc.manproc_id, Nothing)
                End If
                For Each appointmentRow As AppointmentDS.AppointmentsRow In appointmentsData.Appointments
                    ' Procedure type name and debtor name are read for each appointment row from
                    ' the outer procedure's ids.
                    Dim procedureTable As ProcedureDS.ProcedureDataTable = ProcedureBO.GetById(manProc.procedure_id, Nothing).Procedure
                    Dim nameProcedure As String = CType(IIf(procedureTable.Count > 0,
                                                            procedureTable(0).name,
                                                            String.Empty), String)
                    'Получаем должника, для вывода в Excel
                    Dim nameDebtor = DeptorBO.GetDeptorName(manProc.deptor_id, Nothing, Nothing)
                    ''
                    'Получаем дату, время, дату и время конца для вывода в Excel
                    Dim appointmentDate As DateTime = appointmentRow.appointment_date
                    'начало события
                    Dim appointmentDateBegin As String = appointmentDate.ToShortDateString()
                    ' Short date and time strings follow the current culture, so the exported text
                    ' depends on the machine's regional settings.
                    Dim appointmentTimeBegin As String = appointmentDate.ToShortTimeString()
                    'конец события
                    Dim appointmentEndDate As Date = Date.MinValue
                    ' A missing end date leaves both end columns as empty strings rather than the
                    ' text of Date.MinValue.
                    If Not appointmentRow.Isappointment_end_dateNull Then appointmentEndDate = appointmentRow.appointment_end_date
                    Dim appointmentDateEnd As String = ""
                    If Not appointmentRow.Isappointment_end_dateNull Then appointmentDateEnd = appointmentEndDate.ToShortDateString()
                    Dim appointmentTimeEnd As String = ""
                    If Not appointmentRow.Isappointment_end_dateNull Then
                        appointmentTimeEnd = appointmentEndDate.ToShortTimeString()
                    End If
                    ''
                    Dim assigneeName As String = String.Empty
                    ' The cell shows the full name, or the login when the full name is empty; a
                    ' null or unknown assignee gives an empty cell.
                    If Not appointmentRow.Isassignee_idNull Then
                        Dim assignee As User = users.FirstOrDefault(Function(u) u.Id = appointmentRow.assignee_id)
                        If assignee IsNot Nothing Then
                            If assignee.FullName <> String.Empty Then
                                assigneeName = assignee.FullName
                            Else
                                assigneeName = assignee.Login
                            End If
                        End If
                    End If
                    ' The debtor name fills the "Процедура" column and the procedure name the "Тип
                    ' процедуры" column, matching the header order.
                    exportRows.Add(New String() {appointmentDateBegin, appointmentTimeBegin, appointmentDateEnd, appointmentTimeEnd, nameDebtor, nameProcedure, appointmentRow.short_description, assigneeName})
                Next
            Next
            Return exportRows
        End Function

        Public Function AppendAllAppointments(exportRows As List(Of String()), startDate As Date, endDate As Date) As List(Of String())
            ' Guid.Empty as the procedure id asks for appointments across procedures; the dates
            ' are passed as received, Date.MinValue included.
            Dim appointmentsData = AppointmentBO.GetAppointmentForExport(startDate, endDate, Guid.Empty, Nothing)
            Dim userPermController As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            Dim users As List(Of User)
            If Common.g_IsEnterprise Then
                users = userPermController.GetUserList()
            Else
                users = userPermController.GetUserList(WorkspaceState.CurrentManagerId)
            End If
            ' Caches the procedure name and debtor name per manager-procedure id, so each found
            ' procedure is fetched once. Ids whose procedure is not found are not cached and are
            ' looked up again on their next row.
            Dim cashProcedure = New Dictionary(Of Guid, String())()
            For Each appointmentRow As AppointmentDS.AppointmentsRow In appointmentsData.Appointments

                Dim nameProcedure As String = String.Empty
                Dim nameDebtor As String = String.Empty
                ' Appointments without a procedure get empty procedure and debtor columns.
                If Not appointmentRow.Ismanproc_idNull Then
                    If cashProcedure.ContainsKey(appointmentRow.manproc_id) Then
                        nameProcedure = cashProcedure(appointmentRow.manproc_id)(0)
                        nameDebtor = cashProcedure(appointmentRow.manproc_id)(1)
                    Else
                        Dim manProc = ManagerProcedureBO.GetByManProcId(appointmentRow.manproc_id)
                        If manProc.ManagerProcedure.Count > 0 Then
                            Dim manProcRow = manProc.ManagerProcedure(0)
                            Dim procedureTable As ProcedureDS.ProcedureDataTable = ProcedureBO.GetById(manProcRow.procedure_id, Nothing).Procedure
                            nameProcedure = CType(procedureTable(0).name, String)
                            nameDebtor = DeptorBO.GetDeptorName(manProcRow.deptor_id, Nothing, Nothing)
                            cashProcedure.Add(appointmentRow.manproc_id, New String() {nameProcedure, nameDebtor})
                        End If

                    End If
                End If

                'Получаем дату, время, дату и время конца для вывода в Excel
                Dim appointmentDate As DateTime = appointmentRow.appointment_date
                'начало события
                Dim appointmentDateBegin As String = appointmentDate.ToShortDateString()
                Dim appointmentTimeBegin As String = appointmentDate.ToShortTimeString()
                'конец события
                Dim appointmentEndDate As Date = Date.MinValue
                If Not appointmentRow.Isappointment_end_dateNull Then appointmentEndDate = appointmentRow.appointment_end_date
                Dim appointmentDateEnd As String = ""
                If Not appointmentRow.Isappointment_end_dateNull Then appointmentDateEnd = appointmentEndDate.ToShortDateString()
                Dim appointmentTimeEnd As String = ""
                If Not appointmentRow.Isappointment_end_dateNull Then appointmentTimeEnd = appointmentEndDate.ToShortTimeString()

                Dim assigneeName As String = String.Empty
                If Not appointmentRow.Isassignee_idNull Then
                    Dim assignee As User = users.FirstOrDefault(Function(u) u.Id = appointmentRow.assignee_id)
                    If assignee IsNot Nothing Then
                        If assignee.FullName <> String.Empty Then
                            assigneeName = assignee.FullName
                        Else
                            assigneeName = assignee.Login
                        End If
                    End If
                End If
                ' Same column order as the header: the debtor goes under "Процедура" and the
                ' procedure name under "Тип процедуры".
                exportRows.Add(New String() {appointmentDateBegin, appointmentTimeBegin, appointmentDateEnd, appointmentTimeEnd, nameDebtor, nameProcedure, appointmentRow.short_description, assigneeName})
            Next
            Return exportRows
        End Function

#End Region

        ''' <summary>
        ''' Stops a running sync: it cancels the sync object, detaches every handler from it, from
        ''' the worker and from the browser, disposes the worker and closes the progress window.
        ''' With RunWorkerCompleted detached, the page's success callback is not invoked for that
        ''' task.
        ''' </summary>
        Private Sub CancelAllBackgroundTasks()
            If _googleCalendarSync IsNot Nothing Then
                _googleCalendarSync.Cancel()
                RemoveHandler _googleCalendarSync.DownloadEnded, AddressOf SyncWithGoogleCalendarDownloadEnded
                RemoveHandler _googleCalendarSync.SendingStarted, AddressOf SyncWithGoogleCalendarSendingStarted
                RemoveHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf SyncWithGoogleCalendarDownloadedFromGoogle
                RemoveHandler _googleCalendarSync.SentToGoogle, AddressOf SyncWithGoogleCalendarSentToGoogle
                RemoveHandler _googleCalendarSync.UpdateStarted, AddressOf SyncWithGoogleCalendarUpdateStarted
                RemoveHandler _googleCalendarSync.UpdateFinished, AddressOf SyncWithGoogleCalendarUpdateFinished
                RemoveHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf SyncWithGoogleCalendarUpdatedEvent
            End If

            If _bw IsNot Nothing Then
                RemoveHandler _bw.DoWork, AddressOf SyncWithGoogleCalendar
                RemoveHandler _bw.RunWorkerCompleted, AddressOf SyncWithGoogleCalendarComplete
                RemoveHandler _bw.ProgressChanged, AddressOf SyncWithGoogleCalendarComplete
                _bw.Dispose()
            End If
            RemoveHandler _browser.PreviewKeyDown, AddressOf Browser_PreviewKeyDown
            Progress.CloseP()
        End Sub

        Private Sub Browser_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            ' KeyData.ToString() is "F5" only for the bare key; with a modifier it reads, for
            ' example, "F5, Shift" and does not match. Setting IsInputKey marks the key as regular
            ' input for the browser control.
            If e.KeyData.ToString() = "F5" Then
                e.IsInputKey = True
            End If
        End Sub

        ''' <summary>
        ''' Проверка доступности операции для текущего пользователя
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsOperationAvailable(operationName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            ' Outside enterprise mode every operation is allowed; otherwise the check uses the
            ' current user and the project group from the workspace state.
            If Not Common.g_IsEnterprise Then Return True
            Dim operation = operationName
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, operation)
        End Function

        ''' <summary>
        ''' Получение списка пользователей
        ''' </summary>
        Public Function GetUserList() As String Implements ISchedullerExternal.GetUserList
            Dim operators As New List(Of PlanningSectionUser)()
            Try
                Dim userData = UserBO.GetAll(Nothing)
                If userData.User.Count = 0 Then Throw New Exception("Не найден ни один пользователь")
                'Получаем только пользователей организации
                Dim queryOrganizationResult As List(Of UserDS.UserRow) = userData.User.Where(Function(x) Not x.Ismanager_idNull() AndAlso WorkspaceState.CurrentManagerId = x.manager_id).ToList()

                For Each op In queryOrganizationResult
                    Dim planningSectionUser As New PlanningSectionUser()
                    planningSectionUser.Id = op.user_id
                    ' FullName falls back to the login when empty, so the page always has a
                    ' display name.
                    If String.IsNullOrEmpty(op.fullname) Then
                        planningSectionUser.FullName = op.login
                    Else
                        planningSectionUser.FullName = op.fullname
                    End If
                    planningSectionUser.Login = op.login
                    operators.Add(planningSectionUser)
                Next
            Catch ex As Exception
                ' On any failure the error is logged and the users gathered so far are still
                ' returned; an empty user table therefore yields "[]".
                _log.ErrorFormat("Ошибка при получении списка пользователей: {0}", ex)
            End Try

            Return JsonConvert.SerializeObject(operators)
        End Function

        ''' <summary>
        ''' Получение текущего пользователя
        ''' </summary>
        Public Function GetCurrentUserId() As String Implements ISchedullerExternal.GetCurrentUserId
            Try
                ' Returns the id as text, or an empty string when it cannot be read.
                Return WorkspaceState.CurrentUser.Id.ToString()
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении текущего пользователя: {0}", ex)
                Return String.Empty
            End Try
        End Function

        Public Function GetAppVersion() As String Implements ISchedullerExternal.GetAppVersion
            Return "PRO"
        End Function

        ''' <summary>
        ''' Отображение списка пользователей
        ''' </summary>
        Public Function ShowUserList() As Boolean Implements ISchedullerExternal.ShowUserList
            Try
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerAssigneeListClick, Nothing)
                ' Returns True whether or not the command succeeded; failures are only logged.
                Controller.DoCommand(GARTARO.Common.CS.AppCommands.User.ShowAll)

            Catch ex As Exception
                _log.ErrorFormat("Ошибка при показе списка пользователей: {0}", ex)
            End Try

            Return True
        End Function

        Public Sub OnChangeDescriptionMode() Implements ISchedullerExternal.OnChangeDescriptionMode
            ' This and the following On... members only record a usage statistic for the matching
            ' page action.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerToggleDescription, Nothing)
        End Sub

        Public Sub OnChangeAssignee() Implements ISchedullerExternal.OnChangeAssignee
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerChangeAssignee, Nothing)
        End Sub

        Public Sub OnChangeTaskStatus() Implements ISchedullerExternal.OnChangeTaskStatus
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerChangeTaskStatus, Nothing)
        End Sub

        Public Sub OnAcceptSendToGoogleCalendar() Implements ISchedullerExternal.OnAcceptSendToGoogleCalendar
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerToggleSendToGoogleCalendar, Nothing)
        End Sub

        Public Sub OnSelectHistoryTab() Implements ISchedullerExternal.OnSelectHistoryTab
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SchedullerHistoryTabClick, Nothing)
        End Sub

        ''' <summary>
        ''' Builds the event-log text: short description "Call" gives Задача "Call" удалена, and a
        ''' null or empty description gives "Задача удалена".
        ''' </summary>
        Public Function DescribeDeletedAppointment(appointmentRow As AppointmentDS.AppointmentsRow, currentUser As User) As String
            Dim description As String = String.Empty
            If Not appointmentRow.Isshort_descriptionNull() Then
                description = appointmentRow.short_description
            End If
            If Not String.IsNullOrEmpty(description) Then
                Return String.Format("Задача ""{0}"" удалена", description)
            Else
                Return "Задача удалена"
            End If
        End Function

        Private Class TitleComparer
            Implements IComparer(Of InternalProcedureInfo)

            Public Function Compare(x As InternalProcedureInfo, y As InternalProcedureInfo) As Integer Implements IComparer(Of InternalProcedureInfo).Compare
                ' String.Compare here is culture-sensitive and case-sensitive, and a Nothing title
                ' sorts before any text.
                Return String.Compare(x.Title, y.Title)
            End Function
        End Class

        Private Class ContactPerson
            Public Property ID As Guid
            Public Property LastName As String
            Public Property FirstName As String
            Public Property MiddleName As String
        End Class

        ''' <summary>
        ''' Passed as the worker's argument and result. RequestId ties the page's request to the
        ''' success callback, and Summary carries DoSync's text, which is empty when the sync
        ''' failed.
        ''' </summary>
        Private Structure SyncRequest
            Public RequestId As Guid
            Public Summary As String

            Public Sub New(id As Guid, data As String)
                RequestId = id
                Summary = data
            End Sub
        End Structure

    End Class


End Namespace
