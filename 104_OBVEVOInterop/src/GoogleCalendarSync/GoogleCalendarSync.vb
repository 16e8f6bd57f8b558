' Two-way synchronisation between the application's appointments and one user's primary Google
' Calendar. DoSync checks authorisation, loads debtors, manager procedures, procedures and
' appointments, then fetches the Google events and drops every event whose iCalUID occurs more
' than once. It then runs three stages in a fixed order: marking Google events that are already
' linked to appointments, downloading Google changes, and exporting local appointments. The loaded
' datasets and the active-procedure set are instance state that the Fill* and lookup helpers read,
' so those helpers only work after DoSync has loaded them. Cancel sets a flag that each stage
' checks, and the outcome is always returned as a JSON string rather than thrown.
Imports OBVEVO.Data
Imports GARTARO.Domain
Imports OBVEVO.Analytics.GoogleCalendarAPI.Models
Imports System.Web.Script.Serialization
Imports OBVEVO.Analytics
Imports System.Text.RegularExpressions
Imports System.Net

Namespace OBVEVO.Interop.GoogleCalendarSync
    Partial Public Class GoogleCalendarSync
        Private logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(GoogleCalendarSync))
        ''' <summary>
        ''' Written into the EventSource and CreatedBy extended properties. IsCreatedByAma
        ''' recognises the literal "ama", and "ama_old", when reading them back.
        ''' </summary>
        Private Const AmaSource As String = "ama"
        Private Const KadSource As String = "kad"
        Private Const EfrsbSource As String = "efrsb"

        ''' <summary>
        ''' Set once by the constructor through LoadUser, which throws instead of leaving this
        ''' empty. FillAppointment uses it as the author of appointments created from Google events.
        ''' </summary>
        Private _user As UserDS.UserRow
        ''' <summary>
        ''' These three datasets are reloaded on every DoSync. FillEventProperties,
        ''' FillProcedureName, FillAppointment and GetAppointmentDeptor dereference them, so calling
        ''' those helpers before DoSync has loaded the data fails.
        ''' </summary>
        Private _deptors As DeptorDS
        Private _managerProcedures As ManagerProcedureDS
        Private _procedures As ProcedureDS
        ''' <summary>
        ''' IDs of open manager procedures that belong to the user's manager, or of all open
        ''' procedures when the user has no manager. ExportGoogleCalendarEvents skips appointments
        ''' tied to any other procedure.
        ''' </summary>
        Private _activeManProcIds As New HashSet(Of Guid)
        ''' <summary>
        ''' Created in the constructor. IsAuthorized tolerates Nothing here, but DoSync calls it
        ''' without a check.
        ''' </summary>
        Private _client As GoogleCalendarAPI.GoogleCalendarClient

        ''' <summary>
        ''' Set by Cancel and reset at the start of DoSync. It is polled between stages and inside
        ''' loops, which throw OperationCanceledException when it is set.
        ''' </summary>
        Private _cancelled As Boolean = False
        Private _userID As Guid

        ''' <summary>
        ''' Sent as the Google Analytics label on each authorised sync. Callers may overwrite it
        ''' before DoSync to report where the sync was started.
        ''' </summary>
        Public SyncSourceForGA As String = "Синхронизация - запуск из Обмена данными / Фонового обмена"

        Private Const GoogleAnalyticsCategory As String = "Google Календарь"

        ''' <summary>
        ''' Raised after an appointment is added to Google or an existing Google event is edited
        ''' from it.
        ''' </summary>
        Public Event SentToGoogle(ByVal task As Appointment)

        ''' <summary>
        ''' Raised for per-event failures both in the marking stage (UpdateCalendarEvents) and in
        ''' the export stage.
        ''' </summary>
        Public Event SentToGoogleFailed(ByVal task As Appointment, ByVal ex As Exception)

        Public Event DownloadedFromGoogle(ByVal task As Appointment)

        Public Event UpdatedGoogleEvent(ByVal task As Appointment)

        ''' <summary>
        ''' These start/end pairs bracket the download and export stages in DoSync. UpdateStarted
        ''' and UpdateFinished bracket the marking stage.
        ''' </summary>
        Public Event SendingStarted()
        Public Event SendingEnded()
        Public Event DownloadStarted()
        Public Event DownloadEnded()

        Public Event UpdateStarted()
        Public Event UpdateFinished()

        ''' <summary>
        ''' Order matters here: LoadUser throws ArgumentException for an unknown user before any
        ''' client is created, so a constructed instance always has both _user and _client.
        ''' </summary>
        Public Sub New(ByVal userID As Guid)
            _userID = userID
            LoadUser(userID)
            CreateClient(userID)
        End Sub

        ''' <summary>
        ''' Only sets the flag. The running DoSync stops at its next check and returns the cancelled
        ''' JSON result.
        ''' </summary>
        Public Sub Cancel()
            _cancelled = True
        End Sub

        ''' <summary>
        ''' Returns False instead of throwing when no client exists.
        ''' </summary>
        Public Function IsAuthorized() As Boolean
            If _client IsNot Nothing Then
                Return _client.IsAuthorized()
            End If

            Return False
        End Function

        ''' <summary>
        ''' Синхронизирует события пользователя с Google календарём
        ''' </summary>
        ''' <param name="showLoginForm">Показывать окно входа, если приложение не авторизовано</param>
        ''' <returns>Результат синхронизации в формате JSON</returns>
        Public Function DoSync(ByVal showLoginForm As Boolean) As String
            ' Every path returns JSON. Cancellation produces Success=False with Cancaled=True, and
            ' any other exception produces Success=False with ErrorMessage.
            Try
                _cancelled = False

                ' "primary" is the Google Calendar API alias for the account's main calendar.
                Dim calendarName As String = "primary"

                'Авторизация в Google
                Dim isAuth As Boolean = _client.IsAuthorized()

                ' The interactive login is attempted only when the caller allows it. Otherwise an
                ' unauthorised client yields the same Cancaled=True result as a user cancellation.
                If showLoginForm AndAlso Not isAuth Then
                    isAuth = _client.Login()
                End If

                ' The property name Cancaled is serialised exactly as spelled, so consumers must
                ' read that key.
                If Not isAuth Then Return New JavaScriptSerializer().Serialize(New With {.Success = False, .Cancaled = True})

                'Открытие страницы в GoogleAnalytics
                If isAuth Then
                    Try
                        Dim ga As New GoogleAnalytics()
                        ga.SendAction(GoogleAnalyticsCategory, "Click", SyncSourceForGA)
                    Catch ex As Exception
                        logger.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                    End Try
                End If
                ' The manager is read from a fresh user query. An empty Guid means either no user
                ' row or a null manager_id, and the filter below then accepts every open
                ' procedure.
                Dim user As UserDS = BO.UserBO.GetById(_userID)
                Dim managerID As Guid = Guid.Empty
                If user.User.Count > 0 Then
                    With user.User(0)
                        If Not .Ismanager_idNull Then
                            managerID = .manager_id
                        End If
                    End With
                End If

                'Загрузка всех данных
                _deptors = BO.DeptorBO.GetAll(True)
                _managerProcedures = BO.ManagerProcedureBO.GetAll(True)
                ' The set is cleared and rebuilt on each run, so procedures closed since the last
                ' sync are excluded.
                _activeManProcIds.Clear()
                For Each manproc As ManagerProcedureDS.ManagerProcedureRow In _managerProcedures.ManagerProcedure
                    If manproc.closed = False Then
                        If managerID = Guid.Empty OrElse manproc.manager_id = managerID Then
                            _activeManProcIds.Add(manproc.manproc_id)
                        End If
                    End If
                Next
                _procedures = BO.ProcedureBO.GetAll()
                ' Cancellation is checked after each load, so a cancelled run never reaches the
                ' Google calls that write.
                If _cancelled = True Then Throw New OperationCanceledException

                Dim allApp As List(Of Appointment) = BO.AppointmentBO.DSToList(BO.AppointmentBO.GetAll())
                If _cancelled = True Then Throw New OperationCanceledException

                Dim events As GoogleEvent() = _client.GetCalendarEventsList(calendarName, False) 'Получение событий из Google Календаря
                ' Events whose iCalUID occurs more than once are dropped entirely rather than
                ' reduced to one. With UIDs A, A and B, only B remains, and appointments linked to
                ' A are neither updated nor exported against an event.
                Dim loadedEvents As List(Of GoogleEvent) = events.GroupBy(Function(ev) ev.iCalUID).Where(Function(grp) grp.Count = 1).Select(Function(grp) grp.First()).ToList()
                If _cancelled = True Then Throw New OperationCanceledException

                'Обновление событий LORDATEC в Google календаре
                UpdateCalendarEvents(allApp, loadedEvents, calendarName)

                ' This list is passed as erroredEvents and collects the appointments whose upload
                ' failed with 400, 404 or 409.
                Dim oldEvents As New List(Of Appointment)()
                Dim updatedEvents As List(Of Appointment)

                ' The download runs before the export and receives the same allApp list. Changes
                ' it makes to those appointments are therefore what the export later compares
                ' against Google's timestamps.
                RaiseEvent DownloadStarted()
                updatedEvents = GetGoogleCalendarEvents(allApp, loadedEvents)

                RaiseEvent DownloadEnded()

                If _cancelled = True Then Throw New OperationCanceledException

                RaiseEvent SendingStarted()

                ' oldEvents starts empty and is filled inside the export, but only sentEvents goes
                ' into the result.
                Dim sentEvents As List(Of Appointment) = ExportGoogleCalendarEvents(allApp, loadedEvents, calendarName, oldEvents)

                RaiseEvent SendingEnded()

                ' EventFromGoogle holds what the download stage returned and EventToGoogle holds
                ' every appointment that was added or edited in Google.
                Return New JavaScriptSerializer().Serialize(New With {.Success = True, .EventFromGoogle = updatedEvents, .EventToGoogle = sentEvents})

            Catch oce As OperationCanceledException
                ' OperationCanceledException is handled before the general catch, so cancellation
                ' is logged at Info level and not reported as an error.
                logger.Info("Синхронизация с Google календарём была прервана")
                Return New JavaScriptSerializer().Serialize(New With {.Success = False, .Cancaled = True})
            Catch ex As Exception
                logger.Error("Ошибка синхронизации Google календаря", ex)
                Return New JavaScriptSerializer().Serialize(New With {.Success = False, .ErrorMessage = ex.Message})
            End Try
        End Function

        ''' <summary>
        ''' Обновление событий LORDATEC в google календаре
        ''' </summary>
        ''' <param name="allDbApp">Все существующие у пользователя события карточек и файлов</param>
        ''' <param name="gAppointments">События в google календаре</param>
        ''' <param name="userCalendar">Аккаунт google</param>
        Private Sub UpdateCalendarEvents(ByVal allDbApp As List(Of Appointment), ByVal gAppointments As List(Of GoogleEvent), ByVal userCalendar As String)
            ' Maps a Google iCalUID to the first appointment that stores it. Later appointments
            ' with the same GoogleEventId are ignored.
            Dim existedEvents As New Dictionary(Of String, Appointment)

            Try

                RaiseEvent UpdateStarted()

                For Each dbApp As Appointment In allDbApp
                    If _cancelled = True Then Throw New OperationCanceledException

                    ' Appointments that have never been sent to Google have no GoogleEventId and
                    ' cannot be matched here.
                    If Not String.IsNullOrEmpty(dbApp.GoogleEventId) AndAlso Not existedEvents.ContainsKey(dbApp.GoogleEventId) Then
                        existedEvents.Add(dbApp.GoogleEventId, dbApp)
                    End If
                Next

                For Each ev As GoogleEvent In gAppointments
                    ' Only linked events not yet tagged "ama" or "ama_old" are edited, so each
                    ' linked event is tagged once and skipped on later runs.
                    If existedEvents.ContainsKey(ev.iCalUID) AndAlso Not IsCreatedByAma(ev) Then
                        Dim app As Appointment = existedEvents(ev.iCalUID)
                        Try
                            ' Both containers are created on demand because GetExtendedProperties
                            ' and SetExtendedProperties work on the private dictionary.
                            If ev.extendedProperties Is Nothing Then ev.extendedProperties = New GoogleExtendedPropertiesContainer()
                            If ev.extendedProperties.[private] Is Nothing Then ev.extendedProperties.[private] = New Dictionary(Of String, Object)()
                            Dim prop As GoogleExtendedProperties = ev.extendedProperties.GetExtendedProperties(ev.extendedProperties.[private])

                            prop.EventSource = AmaSource
                            ' Action appointments get CreatedBy "ama" and kind "М". Every other
                            ' type gets "ama_old" and kind "П", the kind that
                            ' FindDuplicateAppointment maps back to Custom.
                            Select Case CType(app.Type, AppointmentType)

                                Case AppointmentType.Action
                                    prop.CreatedBy = "ama"
                                    prop.EventKind = "М"
                                Case Else
                                    prop.CreatedBy = "ama_old"
                                    prop.EventKind = "П"
                            End Select

                            ev.extendedProperties.SetExtendedProperties(ev.extendedProperties.[private], prop)

                            Dim res As GoogleEvent = _client.EditEvent(userCalendar, ev.id, ev, False)

                            ' Only the extended properties are copied back into the in-memory
                            ' event, so the download and export stages see the new tags on this
                            ' same object.
                            ev.extendedProperties = res.extendedProperties

                            RaiseEvent UpdatedGoogleEvent(app)
                        Catch ex As Exception
                            ' A failure for one event is reported and logged, and the loop moves
                            ' on to the next event.
                            RaiseEvent SentToGoogleFailed(app, ex)
                            logger.ErrorFormat("Произошла ошибка при обновлении события LORDATEC в Google календаре, ID: {0}, ошибка: {1}", app.ID, ex.Message)
                        End Try
                    End If
                Next
                RaiseEvent UpdateFinished()
            Catch x As Exception
                ' The outer catch also swallows a cancellation thrown by the first loop, and
                ' UpdateFinished is then not raised. DoSync next checks the flag after the
                ' download stage.
                logger.ErrorFormat("Произошла ошибка при обновлении событий LORDATEC в Google календаре, ошибка: {0}", x.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Ищет среди событий пользователя, ещё не связанных с Google, событие с таким же временем,
        ''' кратким описанием, адресом и описанием, как у события из Google
        ''' </summary>
        ''' <param name="allDbApp">Все существующие карточки/задачи у этого юзера</param>
        ''' <param name="dtEvent">Событие из Google</param>
        ''' <returns>Найденное событие или Nothing</returns>
        Private Function FindDuplicateAppointment(ByVal allDbApp As List(Of Appointment), ByVal dtEvent As GoogleEvent) As Appointment
            ' Expects dtEvent.extendedProperties to be set, since it is dereferenced without a
            ' check. When no properties are found, lotName stays empty and only appointments with
            ' an empty short description can match.
            Dim dtEventProp As GoogleExtendedProperties = dtEvent.extendedProperties.GetExtendedProperties(dtEvent.extendedProperties.[private])

            Dim lotName As String = String.Empty
            If dtEventProp IsNot Nothing Then
                If Not String.IsNullOrEmpty(dtEventProp.ProcedureName) Then
                    ' Removes the " (procedure)" suffix that outgoing events carry. For example,
                    ' with ProcedureName "Ivanov, X", the summary "Meeting (Ivanov, X)" becomes
                    ' "Meeting".
                    lotName = dtEvent.summary.Replace(String.Format(" ({0})", dtEventProp.ProcedureName), String.Empty)
                Else
                    lotName = dtEvent.summary
                End If
            End If

            Dim appType As AppointmentType = AppointmentType.Custom

            Dim eventKind As String = String.Empty
            If dtEventProp IsNot Nothing AndAlso Not String.IsNullOrEmpty(dtEventProp.EventKind) Then
                eventKind = dtEventProp.EventKind
            End If

            ' This is the reverse of the kind codes written by FillEventProperties. Both Select
            ' Case blocks must use the same strings, or round-tripped events come back as Custom.
            Select Case eventKind
                Case "СК"
                    appType = AppointmentType.EfrsbCreditorMeeting
                Case "КК"
                    appType = AppointmentType.EfrsbCommitteeMeeting
                Case "СР"
                    appType = AppointmentType.EfrsbWorkerMeeting
                Case "СД"
                    appType = AppointmentType.EfrsbParticipantsBuildingMeeting
                Case "Т"
                    appType = AppointmentType.EfrsbTrade
                Case "М"
                    appType = AppointmentType.Action
                Case Else
                    appType = AppointmentType.Custom
            End Select

            ' A Custom kind matches an appointment of any type. Any other kind requires the
            ' appointment's Type to equal it exactly.
            Dim intAppType As Integer = appType
            Dim noneType As Integer = AppointmentType.Custom
            Dim meetingType As Integer = AppointmentType.Action
            For Each exstApp As Appointment In allDbApp
                ' Candidates must still be unlinked and have an equal short description, start,
                ' end and location. Equality is exact, so a one-second difference in either date
                ' rejects the match.
                If String.IsNullOrEmpty(exstApp.GoogleEventId) AndAlso
                                (intAppType = noneType OrElse exstApp.Type = intAppType) AndAlso
                                exstApp.ShortDescription = lotName AndAlso
                                exstApp.AppointmentDate = dtEvent.start.DateTimeRaw AndAlso
                                exstApp.AppointmentEndDate = dtEvent.end.DateTimeRaw AndAlso
                                exstApp.Address = dtEvent.location Then
                    ' Efrsb kinds are compared by regenerating the appointment text and converting
                    ' its links to HTML. Action and Custom kinds are compared by stripping HTML
                    ' from the Google description. A mismatch moves on to the next candidate, and
                    ' the first full match is returned.
                    If intAppType <> noneType AndAlso intAppType <> meetingType Then
                        Dim tmpDeptor As DeptorDS.DeptorRow = GetAppointmentDeptor(exstApp)
                        Dim tmpShortDesc As String = AppointmentDescriptions.AppointmentTextBuilder.GetAppointmentText(exstApp, tmpDeptor)
                        If ConvertLinksToHtml(tmpShortDesc) <> dtEvent.description Then
                            Continue For
                        End If
                    ElseIf ConvertHtmlToText(dtEvent.description) <> exstApp.Description Then
                        Continue For
                    End If
                    Return exstApp
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Overwrites the appointment's summary and description from Google, clears its Url and
        ''' rewrites the event's private properties as an "ama" event of kind "П". The changes to
        ''' app stay in memory here.
        ''' </summary>
        Private Function ApplyGoogleEvent(ByVal app As Appointment, ByVal gEvent As GoogleEvent) As GoogleEvent
            app.ShortDescription = gEvent.summary
            app.Description = ConvertHtmlToText(gEvent.description)
            app.Url = String.Empty
            Dim extProp As New GoogleExtendedProperties()
            extProp.CreatedBy = AmaSource
            extProp.EventKind = "П"
            FillProcedureName(app, extProp)
            ' Replaces the event's private properties with a fresh set, so only CreatedBy,
            ' EventKind and the procedure fields are written. Requires gEvent.extendedProperties
            ' to be non-null.
            gEvent.extendedProperties.SetExtendedProperties(gEvent.extendedProperties.[private], extProp)

            ' This edits the event in the user's primary calendar, the same one DoSync reads.
            gEvent = _client.EditEvent("primary", gEvent.id, gEvent, False)

            ' Storing Google's own updated time makes the export's strict comparison skip this
            ' appointment until it changes locally again.
            app.UpdatedDate = gEvent.UpdatedRaw

            Return gEvent
        End Function

        ''' <summary>
        ''' Returns an empty string when the event has no private properties.
        ''' </summary>
        Private Function GetEventKind(ByVal gEvent As GoogleEvent) As String
            Dim updateProp As String = String.Empty
            If gEvent.extendedProperties IsNot Nothing AndAlso gEvent.extendedProperties.[private] IsNot Nothing Then
                updateProp = gEvent.extendedProperties.GetExtendedProperties(gEvent.extendedProperties.[private]).EventKind
            End If

            Return updateProp
        End Function

        ''' <summary>
        ''' Events without extended properties count as not created by this application.
        ''' </summary>
        Private Function IsCreatedByAma(ByVal gEvent As GoogleEvent) As Boolean
            If gEvent.extendedProperties IsNot Nothing AndAlso gEvent.extendedProperties.[private] IsNot Nothing Then
                Dim prop As Dictionary(Of String, Object) = gEvent.extendedProperties.[private]

                Dim extProp As GoogleExtendedProperties = gEvent.extendedProperties.GetExtendedProperties(prop)

                If (extProp.CreatedBy = "ama" OrElse extProp.CreatedBy = "ama_old") Then Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Выгрузка всех событий в Google календарь
        ''' </summary>
        ''' <param name="existEvents">Все существующие события пользователя</param>
        ''' <param name="loadedEvents">Все существующие события в Google календаре</param>
        ''' <param name="userCalendar">Календарь google</param>
        ''' <param name="erroredEvents">События, которые не удалось выгрузить</param>
        ''' <returns>Выгруженные события</returns>
        Public Function ExportGoogleCalendarEvents(ByVal existEvents As List(Of Appointment), ByVal loadedEvents As List(Of GoogleEvent), ByVal userCalendar As String, ByRef erroredEvents As List(Of Appointment)) As List(Of Appointment)
            ' Results and Google events are collected fresh on each call. Only appointments that
            ' were actually added or edited are returned.
            Dim newEvents As New List(Of Appointment)()
            Dim gEventsDict As New Dictionary(Of String, GoogleEvent)()

            ' Keyed by iCalUID, which is what the appointments store as GoogleEventId. The first
            ' event wins if a UID repeats.
            For Each ev As GoogleEvent In loadedEvents
                If _cancelled = True Then Throw New OperationCanceledException

                If Not gEventsDict.ContainsKey(ev.iCalUID) Then
                    gEventsDict.Add(ev.iCalUID, ev)
                End If
            Next

            For Each dbEvent As Appointment In existEvents
                If _cancelled = True Then Throw New OperationCanceledException

                ' Appointments without a procedure are always considered. Those tied to a closed
                ' or foreign procedure are skipped.
                If dbEvent.ManProcID.HasValue Then
                    ' Выгружаем только активные задачи
                    If Not _activeManProcIds.Contains(dbEvent.ManProcID.Value) Then Continue For
                End If

                ' Если стоит флаг отправлять в гугл
                If dbEvent.SendToGoogleCalendar = True Then
                    Try
                        Dim resEvent As GoogleEvent = Nothing
                        ' An appointment with no GoogleEventId is created in Google, linked and
                        ' saved, then the loop continues so it is not also treated as an update in
                        ' the same pass.
                        If String.IsNullOrEmpty(dbEvent.GoogleEventId) Then 'Если событие еще не отправлено в гугл календарь
                            Dim eventRequest As GoogleEventRequest = CreateEventRequest(dbEvent)
                            resEvent = _client.AddEvent(userCalendar, eventRequest, False)

                            ' Сохраняем ИД события гугл в наше событие
                            dbEvent.GoogleEventId = resEvent.iCalUID
                            ' Keeping Google's updated time equal to the local one is what stops
                            ' the next sync from re-uploading unchanged appointments.
                            dbEvent.UpdatedDate = resEvent.UpdatedRaw
                            BO.AppointmentBO.UpdateAppointment(dbEvent)

                            newEvents.Add(dbEvent)
                            RaiseEvent SentToGoogle(dbEvent)
                            Continue For
                        End If

                        ' Обновляем событие в гугл календаре
                        If Not gEventsDict.ContainsKey(dbEvent.GoogleEventId) Then Continue For
                        ' Linked appointments whose event was not fetched, including events
                        ' dropped for repeated iCalUIDs, are left alone.
                        Dim gEvent As GoogleEvent = gEventsDict(dbEvent.GoogleEventId)

                        ' The local copy must be strictly newer. Equal times mean Google already
                        ' holds this version, for example 10:00 locally and 10:00 in Google.
                        If dbEvent.UpdatedDate <= gEvent.UpdatedRaw Then Continue For

                        ' Modifies the fetched event in place before it is sent back with
                        ' EditEvent using its Google id.
                        UpdateGoogleEvent(dbEvent, gEvent)
                        resEvent = _client.EditEvent(userCalendar, gEvent.id, gEvent, False)

                        dbEvent.UpdatedDate = resEvent.UpdatedRaw
                        BO.AppointmentBO.UpdateAppointment(dbEvent)

                        RaiseEvent SentToGoogle(dbEvent)

                        newEvents.Add(dbEvent)
                    Catch webEx As GoogleCalendarAPI.GoogleCalendarAPIException
                        ' Every API exception adds the appointment to erroredEvents and raises
                        ' SentToGoogleFailed. Only 400, 404 and 409 responses let the loop
                        ' continue, and any other code, or a missing response, aborts the export.
                        Dim needThrow As Boolean = True
                        If webEx.InnerResponseException IsNot Nothing Then
                            Select Case webEx.InnerResponseException.Code
                                Case HttpStatusCode.BadRequest, HttpStatusCode.NotFound, HttpStatusCode.Conflict
                                    needThrow = False
                            End Select
                        End If
                        erroredEvents.Add(dbEvent)
                        RaiseEvent SentToGoogleFailed(dbEvent, webEx)
                        If needThrow Then Throw

                    Catch ex As GoogleCalendarAPI.GQuotaLimitExceededException
                        ' A quota error is reported and rethrown without being added to
                        ' erroredEvents, which ends the whole sync with an error result.
                        RaiseEvent SentToGoogleFailed(dbEvent, ex)
                        Throw
                    End Try
                End If
            Next

            Return newEvents
        End Function

        ''' <summary>
        ''' Добавляет информацию события в объект задачи
        ''' </summary>
        Private Function FillAppointment(ByVal gEvent As GoogleEvent, Optional ByVal app As Appointment = Nothing) As Appointment
            ' New appointments are authored by the loaded user and start as Opened. An existing
            ' appointment passed in keeps its author and status.
            If app Is Nothing Then
                app = New Appointment()
                app.AuthorID = _user.user_id
                app.TaskStatus = CInt(TaskStatus.Opened)
            End If

            app.GoogleEventId = gEvent.iCalUID
            app.AppointmentDate = gEvent.start.DateTimeRaw
            app.AppointmentEndDate = gEvent.end.DateTimeRaw
            ' Taking Google's updated time means the export will not push this appointment back
            ' until it is edited locally.
            app.UpdatedDate = gEvent.UpdatedRaw
            app.IsUnread = True
            app.SendToGoogleCalendar = True

            app.Address = gEvent.location

            app.Address = gEvent.location

            If gEvent.extendedProperties IsNot Nothing AndAlso gEvent.extendedProperties.[private] IsNot Nothing Then
                Dim prop As GoogleExtendedProperties = gEvent.extendedProperties.GetExtendedProperties(gEvent.extendedProperties.[private])

                ' ShortDescription is set only when a procedure name is present. The "(name)" part
                ' is removed but the space before it stays, so "Meeting (Ivanov, X)" becomes
                ' "Meeting ".
                Dim lotName As String = prop.ProcedureName

                If Not String.IsNullOrEmpty(lotName) Then
                    lotName = String.Format("({0})", lotName)
                    Dim descText As String = gEvent.summary
                    If descText.Trim().EndsWith(lotName) Then
                        descText = descText.Remove(descText.IndexOf(lotName), lotName.Length)
                    End If
                    app.ShortDescription = descText
                End If

                ' The procedure link is set only when the procedure exists in the loaded dataset.
                ' DebtorID is set only when its debtor is also found.
                Dim manID As Guid? = prop.ManProcIdVal
                If manID.HasValue Then
                    Dim manProc As ManagerProcedureDS.ManagerProcedureRow = _managerProcedures.ManagerProcedure.FirstOrDefault(Function(mp) mp.manproc_id = manID.Value)
                    If manProc IsNot Nothing Then
                        Dim debtor As DeptorDS.DeptorRow = _deptors.Deptor.FirstOrDefault(Function(debtd) debtd.deptor_id = manProc.deptor_id)

                        app.ManProcID = manID.Value
                        If debtor IsNot Nothing Then app.DebtorID = debtor.deptor_id
                    End If
                End If
            End If

            Return app
        End Function

        ''' <summary>
        ''' Fills debtor fields when the appointment's procedure and debtor can be resolved, then
        ''' sets the kind code and source by appointment type.
        ''' </summary>
        Private Sub FillEventProperties(ByVal app As Appointment, ByVal prop As GoogleExtendedProperties)
            If prop IsNot Nothing Then
                If app.ManProcID.HasValue Then
                    Dim manProc As ManagerProcedureDS.ManagerProcedureRow = _managerProcedures.ManagerProcedure.FirstOrDefault(Function(mp) mp.manproc_id = app.ManProcID.Value)
                    If manProc IsNot Nothing Then
                        Dim debtor As DeptorDS.DeptorRow = _deptors.Deptor.FirstOrDefault(Function(d) d.deptor_id = manProc.deptor_id)

                        FillDebtorProperties(prop, debtor)
                    End If
                End If

                Select Case app.Type
                    Case AppointmentType.Action
                        prop.EventKind = "М"
                        prop.EventSource = AmaSource
                    Case AppointmentType.EfrsbTrade
                        prop.EventKind = "Т"
                        prop.EventSource = EfrsbSource
                        ' For Efrsb types, RefID is converted to an integer and used to load the
                        ' trade or meeting details.
                        FillTradeProperties(prop, OBVEVO.Common.Util.ConvertGuidToInt(app.RefID))
                    Case AppointmentType.EfrsbCreditorMeeting
                        prop.EventKind = "СК"
                        prop.EventSource = EfrsbSource
                        FillMeetingProperties(prop, OBVEVO.Common.Util.ConvertGuidToInt(app.RefID))
                    Case AppointmentType.EfrsbCommitteeMeeting
                        prop.EventKind = "КК"
                        prop.EventSource = EfrsbSource
                        FillMeetingProperties(prop, OBVEVO.Common.Util.ConvertGuidToInt(app.RefID))
                    Case AppointmentType.EfrsbWorkerMeeting
                        prop.EventKind = "СР"
                        prop.EventSource = EfrsbSource
                        FillMeetingProperties(prop, OBVEVO.Common.Util.ConvertGuidToInt(app.RefID))
                    Case AppointmentType.EfrsbParticipantsBuildingMeeting
                        prop.EventKind = "СД"
                        prop.EventSource = EfrsbSource
                        FillMeetingProperties(prop, OBVEVO.Common.Util.ConvertGuidToInt(app.RefID))
                    Case Else
                        prop.EventKind = "П"
                        prop.EventSource = AmaSource
                End Select
            End If
        End Sub

        Private Sub FillTradeProperties(ByVal prop As GoogleExtendedProperties, ByVal tradeID As Integer)
            If prop IsNot Nothing Then
                Dim tradeInfo As OBVEVO.Domain.Efrsb.TradeInfo = BO.ElrolorMessagesBO.GetTradeInfo(tradeID)

                ' When no trade info is found, the properties are left unchanged.
                If tradeInfo IsNot Nothing Then
                    prop.EfrsbPublishDateRaw = tradeInfo.EfrsbPublishDate
                    prop.Url = tradeInfo.EfrsbUrl
                    prop.EfrsbMessageNumber = tradeInfo.MessageNumber
                    prop.TradeType = tradeInfo.TradeType
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same as FillTradeProperties but for meetings, which have no trade type.
        ''' </summary>
        Private Sub FillMeetingProperties(ByVal prop As GoogleExtendedProperties, ByVal meetingID As Integer)
            If prop IsNot Nothing Then
                Dim meetInfo As OBVEVO.Domain.Efrsb.MeetingInfo = BO.ElrolorMessagesBO.GetMeetingInfo(meetingID)

                If meetInfo IsNot Nothing Then
                    prop.EfrsbPublishDateRaw = meetInfo.EfrsbPublishDate
                    prop.Url = meetInfo.EfrsbUrl
                    prop.EfrsbMessageNumber = meetInfo.MessageNumber
                End If
            End If
        End Sub

        ''' <summary>
        ''' Null columns become empty strings, so all four debtor keys are written whenever a debtor
        ''' row exists.
        ''' </summary>
        Private Sub FillDebtorProperties(ByVal prop As GoogleExtendedProperties, ByVal debt As DeptorDS.DeptorRow)
            If debt IsNot Nothing AndAlso prop IsNot Nothing Then
                Dim debtName As String = String.Empty
                Dim debtInn As String = String.Empty
                Dim debtOgrn As String = String.Empty
                Dim debtSnils As String = String.Empty

                If debt IsNot Nothing Then
                    If Not debt.IsnameNull() Then debtName = debt.name
                    If Not debt.IsinnNull() Then debtInn = debt.inn
                    If Not debt.IsogrnNull() Then debtOgrn = debt.ogrn
                    If Not debt.IssnilsNull() Then debtSnils = debt.snils
                End If

                prop.DebtorName = debtName
                prop.DebtorInn = debtInn
                prop.DebtorOgrn = debtOgrn
                prop.DebtorSnils = debtSnils
            End If
        End Sub

        ''' <summary>
        ''' Sets ManProcIdVal and ProcedureName only when both the procedure and its debtor are
        ''' found. The procedure row itself is optional.
        ''' </summary>
        Private Sub FillProcedureName(ByVal app As Appointment, ByVal prop As GoogleExtendedProperties)
            If prop IsNot Nothing Then
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = Nothing
                Dim debt As DeptorDS.DeptorRow = Nothing
                Dim proc As ProcedureDS.ProcedureRow = Nothing

                ' When ManProcID is Nothing, the comparison yields Nothing, which If treats as
                ' False, so unlinked appointments are skipped.
                If app.ManProcID <> Guid.Empty Then
                    manProc = _managerProcedures.ManagerProcedure.FirstOrDefault(Function(mp) mp.manproc_id = app.ManProcID)
                    If manProc IsNot Nothing Then
                        debt = _deptors.Deptor.FirstOrDefault(Function(d) d.deptor_id = manProc.deptor_id)
                        proc = _procedures.Procedure.FirstOrDefault(Function(p) p.procedure_id = manProc.procedure_id)
                    End If
                End If

                If debt IsNot Nothing AndAlso manProc IsNot Nothing Then
                    prop.ManProcIdVal = manProc.manproc_id

                    Dim verdictNumber As String = String.Empty
                    Dim debtName As String = String.Empty
                    If Not manProc.Isverdict_idNull Then verdictNumber = manProc.verdict_id
                    If Not debt.IsnameNull() Then debtName = debt.name

                    ' Trimming spaces and commas drops empty trailing or leading parts. For
                    ' example, name "Ivanov" with no procedure and no verdict gives "Ivanov, , "
                    ' and then "Ivanov".
                    Dim procName As String = $"{debtName}, {If(proc Is Nothing, String.Empty, proc.shortname)}, {verdictNumber}".Trim(" "c, ","c)

                    prop.ProcedureName = procName
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns a prefix per Efrsb type plus the debtor's short name, for example "СК: "
        ''' followed by the name for a creditor meeting. Other types and a missing debtor give an
        ''' empty string.
        ''' </summary>
        Private Function GetShortDescription(ByVal type As AppointmentType, ByVal debtor As DeptorDS.DeptorRow) As String
            If debtor Is Nothing Then Return String.Empty

            Dim debtName As String = BO.DeptorBO.GetShortDebtorName(debtor)

            Select Case type
                Case AppointmentType.EfrsbTrade
                    Return $"Торги: {debtName}"
                Case AppointmentType.EfrsbCreditorMeeting
                    Return $"СК: {debtName}"
                Case AppointmentType.EfrsbCommitteeMeeting
                    Return $"КК: {debtName}"
                Case AppointmentType.EfrsbWorkerMeeting
                    Return $"СР: {debtName}"
                Case AppointmentType.EfrsbParticipantsBuildingMeeting
                    Return $"СД: {debtName}"
            End Select
            Return String.Empty
        End Function

        Private Function ConvertLinksToHtml(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return String.Empty

            ' Matches "http" with optional "s" characters, then "://" and everything up to the
            ' next whitespace.
            Dim pattern As String = "http(s)*\:\/\/[^\s]*"

            Dim evaluator = New MatchEvaluator(AddressOf MakeLink)

            Return Regex.Replace(text, pattern, evaluator).Replace(Environment.NewLine, "<br>")
        End Function

        Private Function MakeLink(ByVal match As Match) As String
            ' Получили совпадение, формируем ссылку
            Return String.Format("<a href=""{0}"">{0}</a>", match.Value)
        End Function

        ''' <summary>
        ''' Null or empty input is returned unchanged.
        ''' </summary>
        Private Function ConvertHtmlToText(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text

            Dim pattern As String = "<.*?>"
            ' <br> is replaced before tags are stripped, otherwise it would vanish without a
            ' newline: "a<br><b>b</b>" becomes "a\r\nb".
            Return (Regex.Replace(text.Replace("<br>", Environment.NewLine), pattern, String.Empty))
        End Function

        ''' <summary>
        ''' Returns Nothing when the appointment has no procedure or the procedure is not in the
        ''' loaded dataset. The debtor is found by its key.
        ''' </summary>
        Private Function GetAppointmentDeptor(ByVal app As Appointment) As DeptorDS.DeptorRow
            If app.ManProcID.HasValue Then
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = _managerProcedures.ManagerProcedure.FirstOrDefault(Function(mp) mp.manproc_id = app.ManProcID.Value)
                If manProc IsNot Nothing Then
                    Return _deptors.Deptor.FindBydeptor_id(manProc.deptor_id)
                End If
            End If

            Return Nothing
        End Function

        Private Sub LoadUser(ByVal userID As Guid)
            Dim userData As UserDS = BO.UserBO.GetById(userID)
            If userData.User.Count > 0 Then
                _user = userData.User(0)

                Return
            End If

            ' Thrown from the constructor, so no instance exists for an unknown user.
            Throw New ArgumentException("Пользователя с таким идентификатором нет в базе данных")
        End Sub

        ''' <summary>
        ''' The client is bound to the user ID, which it presumably uses to look up that user's
        ''' stored Google authorisation.
        ''' </summary>
        Private Sub CreateClient(ByVal userID As Guid)
            _client = New GoogleCalendarAPI.GoogleCalendarClient(userID)
        End Sub

    End Class
End Namespace
