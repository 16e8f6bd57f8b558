/*
 * Synchronizes a user's appointments with a Google Calendar in both directions through
 * GoogleCalendarClient. SyncAppointments is the entry point. It authorizes, then loads the debtor,
 * procedure and arbitration-manager tables into fields that the helper methods later read, and
 * collects the allowed procedure ids into _manProcIdSet. It then loads appointments and events and
 * runs three phases in a fixed order: UpdateSentFlags stamps extended properties on linked events,
 * ReconcileAppointments pulls newer event data into appointments and unlinks appointments whose
 * event is gone, and PushAppointmentsToGoogle inserts or patches events for appointments that are
 * newer. The _isCanceled flag, set by CancelSync, is polled between and inside the phases and ends
 * a run through OperationCanceledException. Results and failures come back as JSON strings, and
 * the public events report progress to subscribers.
 */
using GARTARO.Domain;
using AmaCore;
using Api;
using App.Resources;
using App.Storage;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using OBVEVO.Analytics.GoogleCalendarAPI.Models;
using OBVEVO.Domain.Efrsb;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace App.Appointments
{
    /// <summary>
    /// Класс, отвечающий за взаимодействие с сервисом GoogleCalendar
    /// </summary>
    [ComVisible(true)]
    public class CalendarSyncService
    {
        #region Поля
        /// <summary>
        /// Журнал всех приложений 
        /// </summary>
        private log4net.ILog _log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Часть строки подключения к базе данных о процедурах
        /// </summary>
        private const string STR_Platform = "ama";

        /// <summary>
        /// Часть строки подключения к базе данных о процедурах
        /// </summary>
        private const string STR_module = "kad";

        /// <summary>
        /// Часть строки подключения к базе данных о ЕФРСБ
        /// </summary>
        private const string STR_BankruptingInfo = "efrsb";

        /// <summary>
        /// Наименование календаря
        /// </summary>
        private const string STR_GoogleCalendar = "Google Календарь";

        /// <summary>
        /// Текущий пользователь
        /// </summary>
        private QueryResult.ProcedureItem _CurrentUser;

        /// <summary>
        /// Идентификатор текущего пользователя
        /// </summary>
        private Guid _currentUserId;

        /// <summary>
        /// Общий менеджер для объектов должников (только, для получения данных) 
        /// </summary>
        private DebtorTable _debtorManager;

        /// <summary>
        /// Общий менеджер для объектов арбитражных процессов (только, для получения данных) 
        /// </summary>
        private ManagerProcedureDataSet _manProcManager;

        /// <summary>
        /// Общий менеджер для объектов арбитражных управляющих (только, для получения данных) 
        /// </summary>
        private RecordSet2 _arbitrManager;

        /// <summary>
        /// Идентификаторы арбитражных процессов
        /// </summary>
        private HashSet<Guid> _manProcIdSet = new HashSet<Guid>();

        /// <summary>
        /// Сервис взаимодействия с календарем
        /// </summary>
        private GoogleCalendarClient _googleCalendarService;

        /// <summary>
        /// Идентификатор календаря
        /// </summary>
        public string CalendarId = StringTable.BIK();

        #region Делегаты для событий

        /// <summary>
        /// Делегат при выгрузке назначения в Google Calendar
        /// </summary>
        /// <param name="appointment"></param>
        public delegate void AppointmentUploadedHandler(Appointment appointment);

        /// <summary>
        /// Событие при выгрузке назначения в Google Calendar
        /// </summary>
        public event AppointmentUploadedHandler AppointmentUploaded;

        /// <summary>
        /// Делегат при загрузке назначения из Google Calendar
        /// </summary>
        /// <param name="appointment"></param>
        public delegate void AppointmentImportedHandler(Appointment appointment);

        /// <summary>
        /// Событие при загрузке назначения из Google Calendar
        /// </summary>
        public event AppointmentImportedHandler AppointmentImported;

        /// <summary>
        /// Делегат при обновлении дополнительных свойств события по назначению
        /// </summary>
        /// <param name="appointment"></param>
        public delegate void AppointmentMergedHandler(Appointment appointment);

        /// <summary>
        /// Событие при обновлении дополнительных свойств события по назначению
        /// </summary>
        public event AppointmentMergedHandler AppointmentMerged;

        /// <summary>
        /// Делегат, срабатывающий при ошибке обработки назначения 
        /// </summary>
        public delegate void AppointmentSyncFailedHandler(Appointment appointment, Exception exception);

        /// <summary>
        /// Событие, срабатывающее при ошибке обработки назначения
        /// </summary>
        public event AppointmentSyncFailedHandler AppointmentSyncFailed;

        /// <summary>
        /// Делегат, срабатывающий при начале обновления свойств событий 
        /// </summary>
        public delegate void MergeStartingHandler();

        /// <summary>
        /// Событие, срабатывающее при начале обновления свойств событий 
        /// </summary>
        public event MergeStartingHandler MergeStarting;

        /// <summary>
        /// Делегат, срабатывающий при завершении обновления свойств событий
        /// </summary>
        public delegate void MergeCompletedHandler();

        /// <summary>
        /// Событие, срабатывающее при завершении обновления свойств событий
        /// </summary>
        public event MergeCompletedHandler MergeCompleted;

        /// <summary>
        /// Делегат, срабатывающий перед обновлением назначений из Google Calendar
        /// </summary>
        public delegate void GoogleEventsFetchedHandler();

        /// <summary>
        /// Событие, срабатывающее перед обновлением назначений из Google Calendar
        /// </summary>
        public event GoogleEventsFetchedHandler GoogleEventsFetched;

        /// <summary>
        /// Делегат, срабатывающий после обновления назначений из Google Calendar
        /// </summary>
        public delegate void LocalChangesPreparedHandler();

        /// <summary>
        /// Событие, срабатывающее после обновления назначений из Google Calendar
        /// </summary>
        public event LocalChangesPreparedHandler LocalChangesPrepared;

        /// <summary>
        /// Делегат, срабатывающий перед выгрузкой назначений из AMA
        /// </summary>
        public delegate void SyncPhaseHandler();

        /// <summary>
        /// Событие, срабатывающее перед выгрузкой назначений из AMA
        /// </summary>
        public event SyncPhaseHandler SyncPhaseCompleted;

        /// <summary>
        /// Делегат, срабатывающий после выгрузки назначений из AMA
        /// </summary>
        public delegate void SyncCompletedHandler();

        /// <summary>
        /// Событие, срабатывающее после выгрузки назначений из AMA
        /// </summary>
        public event SyncCompletedHandler SyncCompleted;
        #endregion

        /// <summary>
        /// Флаг, определяющий, что выполнение прервано
        /// </summary>
        private bool _isCanceled = false;
        #endregion

        #region Свойства
        /// <summary>
        /// Результат входа в учетную запись GoogleCalendar
        /// </summary>
        /// <returns></returns>
        public bool IsAuthorized()
        {
            // Without a client there is nothing to ask, so the answer is false rather than an
            // exception; once the client exists, the client alone decides.
            if (_googleCalendarService != null)
            {
                return _googleCalendarService.IsAuthorized();
            }

            return false;
        }
        #endregion

        #region Методы
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="currentUserId">Идентификатор текущего пользователя</param>
        public CalendarSyncService(Guid currentUserId)
        {
            // The id is stored before the loaders run. InitCurrentUser throws ArgumentException
            // when no record matches, so for an unknown user the constructor fails and no calendar
            // client is created.
            _currentUserId = currentUserId;
            InitCurrentUser(currentUserId);
            InitCalendarService(currentUserId);
        }

        /// <summary>
        /// Отменить
        /// </summary>
        public void CancelSync()
        {
            // This only raises the flag. A running sync notices it at its next check, so a call
            // already in progress, such as a calendar request, completes before the run stops.
            _isCanceled = true;
        }

        /// <summary>
        /// Синхронизировать
        /// </summary>
        /// <param name="manualStart">Ручной запуск синхронизации</param>
        public string SyncAppointments(bool manualStart)
        {
            try
            {
                // Clearing the flag first stops a cancel left over from an earlier run from
                // aborting this one; a CancelSync call made just before this line is discarded as
                // well.
                _isCanceled = false;
                string userCode = StringTable.BIk();
                bool isAuthorized = _googleCalendarService.IsAuthorized();
                // The interactive authorization flow is started only for a manual run. An
                // automatic run that is not authorized returns at once without prompting.
                if (manualStart && !isAuthorized)
                {
                    isAuthorized = _googleCalendarService.StartAuthorization();
                }
                if (!isAuthorized)
                {
                    // This Pair(false, true) has the same shape as the cancellation result below,
                    // so a caller cannot tell "not authorized" from "canceled" by the payload
                    // alone.
                    return new JavaScriptSerializer().Serialize(new Pair<bool, bool>(false, true));
                }
                if (isAuthorized)
                {
                    // Tracking the run is best effort: any exception here is logged and the sync
                    // carries on.
                    try
                    {
                        ReportUploader uploader = new ReportUploader();
                        string eventSource = StringTable.BIL();
                        uploader.Track(StringTable.BIl(), eventSource, CalendarId);
                    }
                    catch (Exception exc)
                    {
                        _log.ErrorFormat(StringTable.BIM(), exc);
                    }
                }
                // Works out the procedure filter. If the user record exists and user.k() is false,
                // procedureId takes user.a; otherwise it stays Guid.Empty, which below means that
                // no procedure filter is applied.
                QueryResult userResult = RecordCommands.LoadById(_currentUserId);
                Guid procedureId = Guid.Empty;
                if (userResult.A.Count > 0)
                {
                    QueryResult.ProcedureItem user = userResult.A[0];
                    if (!user.k())
                    {
                        procedureId = user.a;
                    }
                }
                // These tables are kept in fields because GetDebtor, FillAppointmentByEvent,
                // FillingEventExtendedProperties and FillingAppointmentExtendedProperties look
                // rows up in them. The public ReconcileAppointments and PushAppointmentsToGoogle
                // therefore depend on this loading step having run first.
                _debtorManager = DebtorRepository.LoadDebtorsOnConnection(true, null);
                _manProcManager = ProcedureService.LoadBookings(true, null);

                // Collects the procedure ids that later phases may touch. Rows with FlagValue1 set
                // are skipped. Other rows are taken when there is no filter or when their A equals
                // procedureId. Example: with procedureId empty, every row whose FlagValue1 is
                // false contributes its IdentifierValue4.
                foreach (ManagerProcedureDataSet.ManagerProcedureRow viewPart in _manProcManager.A)
                {
                    if (!viewPart.FlagValue1)
                    {
                        if (procedureId == Guid.Empty || viewPart.A == procedureId)
                        {
                            _manProcIdSet.Add(viewPart.IdentifierValue4);
                        }
                    }
                }

                // The arbitration-manager table is read only by
                // FillingAppointmentExtendedProperties, which uses it to build procedure names.
                _arbitrManager = RecordQueries.LoadAll();
                // Cancellation is checked between the expensive loads, so a cancel during loading
                // stops the run before any calendar call is made.
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                // All appointments are loaded here without the procedure filter.
                // ReconcileAppointments and PushAppointmentsToGoogle later skip any appointment
                // whose ManProcID is not in _manProcIdSet.
                List<Appointment> appointmentList = AppointmentService.BuildAppointmentList(AppointmentService.LoadAllData());
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                // The raw event list for this user code; the false argument is passed through
                // unchanged to the client.
                GoogleEvent[] eventListArray = _googleCalendarService.GetEvents(userCode, false);
                // Grouping by iCalUID and keeping only groups of size one drops every duplicated
                // id entirely rather than keeping one copy. Example: events with ids A, B, B leave
                // only A. An appointment linked to B then finds no event, and the cleanup step in
                // ReconcileAppointments unlinks it if it is marked for sending.
                List<GoogleEvent> eventList = eventListArray.GroupBy(ge => ge.iCalUID)
                                                            .Where(group => group.Count() == 1)
                                                            .Select(group => group.First())
                                                            .ToList();
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                // UpdateSentFlags catches every exception itself, including its own
                // OperationCanceledException. A cancel during that phase is therefore only logged
                // there, and the run actually stops at the next check in ReconcileAppointments or
                // below.
                UpdateSentFlags(appointmentList, eventList, userCode);
                // PushAppointmentsToGoogle fills this list, through its ref parameter, with
                // appointments whose upload raised ApiException2. The list becomes the third item
                // of the success result.
                List<Appointment> updatedAppointmentList = new List<Appointment>();
                // Raised after the property stamping and before reconciliation, so subscribers see
                // the phase boundaries in this order: MergeStarting, MergeCompleted,
                // GoogleEventsFetched, LocalChangesPrepared, SyncPhaseCompleted, SyncCompleted.
                if (GoogleEventsFetched != null)
                {
                    GoogleEventsFetched.Invoke();
                }
                // Returns the appointments that took new data from Google. As a side effect it may
                // replace entries of eventList with patched events and unlink appointments in
                // appointmentList, and the push phase relies on both.
                List<Appointment> downloadedAppointmentList = ReconcileAppointments(appointmentList, eventList);
                if (LocalChangesPrepared != null)
                {
                    LocalChangesPrepared.Invoke();
                }
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                if (SyncPhaseCompleted != null)
                {
                    SyncPhaseCompleted.Invoke();
                }
                // Push must run after reconciliation. Reconciled appointments get UpdatedDate
                // equal to their event's UpdatedRaw, and eventList holds any patched events, so
                // the "appointment is newer" test in the push skips them instead of sending the
                // same data back.
                PushAppointmentsToGoogle(appointmentList, eventList, userCode, ref updatedAppointmentList);
                if (SyncCompleted != null)
                {
                    SyncCompleted.Invoke();
                }
                // On success the result carries true, the appointments updated from Google, and
                // the appointments whose upload failed.
                return new JavaScriptSerializer().Serialize(
                    new Triple<bool, List<Appointment>, List<Appointment>>(true, downloadedAppointmentList, updatedAppointmentList));
            }
            catch (OperationCanceledException)
            {
                // Every cancellation check point in the phases lands here and yields the same
                // Pair(false, true) as an unauthorized run.
                _log.Info(StringTable.BIm());
                return new JavaScriptSerializer().Serialize(new Pair<bool, bool>(false, true));
            }
            catch (Exception e)
            {
                // All other failures end here and return false with the exception message. This
                // includes ApiException2 with other statuses and GoogleAuthException, both of
                // which PushAppointmentsToGoogle rethrows.
                _log.Error(StringTable.BIN(), e);
                return new JavaScriptSerializer().Serialize(new Outcome<bool, string>(false, e.Message));
            }
        }
        #region Вспомогательные методы
        /// <summary>
        /// Обновление дополнительных свойств событий, связанных с назначениями
        /// </summary>
        /// <param name="appointmentList"></param>
        /// <param name="eventList"></param>
        /// <param name="userCode"></param>
        private void UpdateSentFlags(List<Appointment> appointmentList, List<GoogleEvent> eventList, string userCode)
        {
            // Maps GoogleEventId to the first appointment carrying it; later duplicates are
            // ignored. Unlike reconciliation, no procedure filter applies here, so events of every
            // procedure can be stamped.
            Dictionary<string, Appointment> allAppointments = new Dictionary<string, Appointment>();

            try
            {
                // The handler is invoked directly after the null check, so a subscriber that
                // throws ends up in the outer catch and the whole phase stops.
                if (MergeStarting != null)
                {
                    MergeStarting();
                }

                foreach (Appointment appointment in appointmentList)
                {
                    if (_isCanceled == true)
                    {
                        // This exception is caught by the catch at the end of this method, not by
                        // SyncAppointments, so the stop only takes effect at the next check in the
                        // caller's sequence.
                        throw new OperationCanceledException();
                    }
                    if (!string.IsNullOrEmpty(appointment.GoogleEventId)
                        && !allAppointments.ContainsKey(appointment.GoogleEventId))
                    {
                        allAppointments.Add(appointment.GoogleEventId, appointment);
                    }
                }


                // Only events linked to an appointment and not yet independent are patched. A
                // successful patch sets CreatedBy to one of the two values IsIndependentEvent
                // accepts, so once the server has stored it, the event is skipped on later runs
                // and is patched only once.
                foreach (GoogleEvent currentEvent in eventList)
                {
                    if (allAppointments.ContainsKey(currentEvent.iCalUID)
                        && !IsIndependentEvent(currentEvent))
                    {
                        Appointment currentAppointment = allAppointments[currentEvent.iCalUID];
                        try
                        {
                            #region Обновление события в Google Календаре
                            // Если у события нет дополнительных свойств, то добавляем их
                            if (currentEvent.extendedProperties == null)
                            {
                                // Both containers must exist before GetExtendedProperties reads
                                // the private dictionary and SetExtendedProperties writes back
                                // into it.
                                currentEvent.extendedProperties = new GoogleExtendedPropertiesContainer();
                            }
                            if (currentEvent.extendedProperties.@private == null)
                            {
                                currentEvent.extendedProperties.@private = new Dictionary<string, object>();
                            }

                            // Reads the typed view of the private properties so that only the
                            // fields set below change and the rest are written back as they were.
                            GoogleExtendedProperties extendedProperties = currentEvent.extendedProperties.GetExtendedProperties(
                                currentEvent.extendedProperties.@private);
                            // добовление информации о источнике мероприятия
                            extendedProperties.EventSource = StringTable.BIn();
                            // добовление информации о создателе записи в зависимости от типа назначения
                            AppointmentType appointmentType = (AppointmentType)currentAppointment.Type;
                            // Action appointments are marked with CreatedBy BIn and kind BIO.
                            // Every other type gets CreatedBy BIo and kind uq. EventSource is BIn
                            // in both cases.
                            if (appointmentType == AppointmentType.Action)
                            {
                                extendedProperties.CreatedBy = StringTable.BIn();
                                extendedProperties.EventKind = StringTable.BIO();
                            }
                            else
                            {
                                extendedProperties.CreatedBy = StringTable.BIo();
                                extendedProperties.EventKind = StringTable.uq();
                            }

                            // The typed object is separate from the dictionary, so without this
                            // write-back the patch would send the old property values.
                            currentEvent.extendedProperties.SetExtendedProperties(currentEvent.extendedProperties.@private, extendedProperties);

                            // The whole event object is sent as the patch body. The server's
                            // extended properties then replace the local ones, so reconciliation
                            // and the push read the state the server now holds. The event's
                            // UpdatedRaw is not refreshed here.
                            GoogleEvent patchedEvent = _googleCalendarService.PatchEvent(userCode, currentEvent.id, currentEvent, false);
                            currentEvent.extendedProperties = patchedEvent.extendedProperties;

                            if (AppointmentMerged != null)
                            {
                                this.AppointmentMerged(currentAppointment);
                            }
                            #endregion
                        }
                        catch (Exception e)
                        {
                            // Failures are handled per event: the appointment is reported and
                            // logged, and the loop goes on with the next event.
                            if (AppointmentSyncFailed != null)
                            {
                                AppointmentSyncFailedHandler method = this.AppointmentSyncFailed;
                                if (method != null)
                                {
                                    method(currentAppointment, e);
                                }
                            }
                            _log.ErrorFormat(StringTable.BIP(), currentAppointment.ID, e.Message);
                        }
                    }
                }

                if (MergeCompleted != null)
                {
                    MergeCompleted();
                }
            }
            catch (Exception e)
            {
                // An exception outside the per-event handling, such as a cancel or a failing
                // handler, ends the phase after logging; MergeCompleted is then not raised.
                _log.ErrorFormat(StringTable.BIp(), e.Message);
            }
        }

        /// <summary>
        /// Обновление назначений AMA из событий Google Calendar
        /// </summary>
        /// <param name="appointmentList">Назначения из AMA</param>
        /// <param name="eventList">События из GoogleCalendar</param>
        /// <returns>Обновленные назначения</returns>
        public List<Appointment> ReconcileAppointments(List<Appointment> appointmentList, List<GoogleEvent> eventList)
        {
            // Maps GoogleEventId to the first eligible appointment. Appointments without an id are
            // left out. An appointment whose ManProcID is not in _manProcIdSet is skipped
            // completely and never touched by any step below. Appointments without ManProcID are
            // always eligible.
            Dictionary<string, Appointment> allAppointments = new Dictionary<string, Appointment>();
            List<Appointment> updatedAppointments = new List<Appointment>();
            foreach (Appointment appointment in appointmentList)
            {
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                if (!string.IsNullOrEmpty(appointment.GoogleEventId))
                {
                    if (appointment.ManProcID.HasValue)
                    {
                        if (!_manProcIdSet.Contains(appointment.ManProcID.Value))
                        {
                            continue;
                        }
                    }

                    // The first appointment with a given id keeps the link. Each later one is
                    // unlinked, unflagged and marked unread, then saved. Example: two appointments
                    // both linked to X leave the first linked, and the second gets a null id with
                    // SendToGoogleCalendar false, so the push phase skips it.
                    if (!allAppointments.ContainsKey(appointment.GoogleEventId))
                    {
                        allAppointments.Add(appointment.GoogleEventId, appointment);
                    }
                    else
                    {
                        /// если обнаружены события с одинаковыми идентификаторами - очищаем информацию 
                        /// об идентификаторах связанных мероприятий, 
                        /// для последующей коректной выгрузки
                        _log.InfoFormat(StringTable.BIQ(),
                            appointment.ShortDescription,
                            appointment.AppointmentDate,
                            appointment.GoogleEventId);
                        appointment.GoogleEventId = null;
                        appointment.SendToGoogleCalendar = false;
                        appointment.IsUnread = true;
                        // сохранение изменений назначения
                        AppointmentService.UpdateAppointment(appointment);
                    }
                }
            }

            // An index loop is used so that eventList[i] can be replaced with the patched event;
            // PushAppointmentsToGoogle later compares timestamps against that entry.
            for (int i = 0; i < eventList.Count; i++)
            {
                GoogleEvent currentEvent = eventList[i];
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }

                // An event with no linked appointment is considered only if it is independent. A
                // true result from IsIndependentEvent also guarantees that extendedProperties and
                // its private dictionary exist, which GetAppointmentByEvent dereferences without
                // checking. Any other unlinked event is ignored.
                if (!allAppointments.ContainsKey(currentEvent.iCalUID))
                {
                    // проверка на независимое событие
                    if (IsIndependentEvent(currentEvent))
                    {
                        // получение назначения по событию из Google календаря
                        Appointment newAppointment = GetAppointmentByEvent(appointmentList, currentEvent);
                        if (newAppointment != null)
                        {
                            // Linking an unlinked appointment that matches stops
                            // GetAppointmentByEvent from choosing it again for a later event,
                            // because that method only considers appointments with an empty
                            // GoogleEventId. Copying the event's UpdatedRaw keeps the push phase
                            // from patching the event straight back.
                            newAppointment.GoogleEventId = currentEvent.iCalUID;
                            newAppointment.IsUnread = true;
                            newAppointment.UpdatedDate = currentEvent.UpdatedRaw;
                            // сохранение изменений назначения
                            AppointmentService.UpdateAppointment(newAppointment);
                            if (AppointmentImported != null)
                            {
                                AppointmentImportedHandler method = this.AppointmentImported;
                                if (method != null)
                                {
                                    method(newAppointment);
                                }
                            }
                        }
                    }
                }
                else if (allAppointments[currentEvent.iCalUID].SendToGoogleCalendar == false ||
                    allAppointments[currentEvent.iCalUID].Done == true)
                {
                    allAppointments.Remove(currentEvent.iCalUID);
                }
                else
                {
                    Appointment modifedAppointment = null;
                    Appointment currentAppointment = allAppointments[currentEvent.iCalUID];
                    // Data is pulled only when the appointment is older than the event. Example:
                    // appointment 10:00 and event 10:05 gives a negative result and a pull; equal
                    // times fall through to the else branch below.
                    if (DateTime.Compare(currentAppointment.UpdatedDate, currentEvent.UpdatedRaw) < 0)
                    {
                        #region Обновление описания назначения из событий из Google Calendar
                        // FillAppointmentByEvent overwrites dates, address, timestamp and
                        // procedure link, forces SendToGoogleCalendar to true and marks the
                        // appointment unread on the same object.
                        modifedAppointment = FillAppointmentByEvent(currentEvent, currentAppointment);
                        // This branch applies only when the appointment has an EFRSB type and the
                        // event still carries one of the EFRSB kinds. Other combinations take the
                        // plain copy in the else branch below.
                        AppointmentType[] efrsbPublicationDocRepType = new[] { AppointmentType.EfrsbTrade, AppointmentType.EfrsbCommitteeMeeting, AppointmentType.EfrsbCreditorMeeting, AppointmentType.EfrsbParticipantsBuildingMeeting, AppointmentType.EfrsbWorkerMeeting };
                        string[] eventKindArray = new[] {
                                         StringTable.BIq(), StringTable.BIR(),
                                         StringTable.BIr(), StringTable.BIS(), StringTable.BIs(), StringTable.BIT()};
                        string eventKind = GetEventKind(currentEvent);
                        if (efrsbPublicationDocRepType.Contains((AppointmentType)modifedAppointment.Type) && eventKindArray.Contains(eventKind))
                        {
                            DebtorTable.DebtorRow debtor = GetDebtor(modifedAppointment);
                            string description = AppointmentText.BuildDescription(modifedAppointment, debtor);
                            description = GetHtmlDescription(description);
                            // If the event's description differs from the one generated from the
                            // appointment, the event text was edited in Google.
                            // UploadAppointmentToGoogleCalendarForEventsUpdatedInGoogleCalendar
                            // then copies that text into the appointment and patches the event
                            // with kind uq.
                            if (currentEvent.description != description)
                            {
                                try
                                {
                                    // Only ApiException2 is handled here. Any other exception
                                    // leaves ReconcileAppointments and ends the sync through the
                                    // general catch in SyncAppointments.
                                    currentEvent = UploadAppointmentToGoogleCalendarForEventsUpdatedInGoogleCalendar(modifedAppointment, currentEvent);
                                }
                                catch (ApiException2 e)
                                {
                                    _log.Error(StringTable.BIt(), e);
                                    // On an API error the appointment is not saved, and it is
                                    // removed from the dictionary so the cleanup loop keeps its link.
                                    allAppointments.Remove(currentEvent.iCalUID);
                                    continue;
                                }
                                // Storing the patched event matters because its UpdatedRaw is
                                // newer than the fetched one, and the push compares the
                                // appointment against this entry.
                                eventList[i] = currentEvent;
                            }
                            else
                            {
                                // With an unchanged description, an edited summary triggers the
                                // same upload. Example: when the summary still equals
                                // GetDefaultDescription for the type and debtor, nothing is sent,
                                // and the appointment keeps its generated texts apart from what
                                // FillAppointmentByEvent set.
                                DebtorTable.DebtorRow summaryDebtor = GetDebtor(modifedAppointment);
                                string defaultSummary = GetDefaultDescription((AppointmentType)modifedAppointment.Type, summaryDebtor);
                                if (currentEvent.summary != defaultSummary)
                                {
                                    try
                                    {
                                        currentEvent = UploadAppointmentToGoogleCalendarForEventsUpdatedInGoogleCalendar(modifedAppointment, currentEvent);
                                    }
                                    catch (ApiException2 e)
                                    {
                                        _log.Error(StringTable.BIt(), e);
                                        allAppointments.Remove(currentEvent.iCalUID);
                                        continue;
                                    }
                                    eventList[i] = currentEvent;
                                }
                            }
                        }
                        else
                        {
                            // Non-EFRSB appointments simply take the event's summary and its
                            // description converted back from HTML.
                            modifedAppointment.ShortDescription = currentEvent.summary;
                            modifedAppointment.Description = GetRawDescription(currentEvent.description);
                        }
                        // The appointment counts as updated from Google whether or not an upload
                        // happened in the EFRSB branch.
                        updatedAppointments.Add(modifedAppointment);
                        if (AppointmentImported != null)
                        {
                            AppointmentImportedHandler method = this.AppointmentImported;
                            if (method != null)
                            {
                                method(modifedAppointment);
                            }
                        }
                        #endregion
                    }
                    else
                    {
                        // удаление события из словаря для выгрузки нового описания события в Google Календарь 
                        allAppointments.Remove(currentEvent.iCalUID);
                        continue;
                    }
                    // сохранение изменений назначения
                    modifedAppointment.UpdatedDate = currentEvent.UpdatedRaw;
                    AppointmentService.UpdateAppointment(modifedAppointment);
                    // FillAppointmentByEvent set GoogleEventId to the event's iCalUID, so this
                    // removes the same key that was looked up.
                    allAppointments.Remove(modifedAppointment.GoogleEventId);
                }
            }

            // в словаре остались назначения, события которых не найдены в Google Календаре:
            // связь с событием снимается
            foreach (Appointment appointment in allAppointments.Values)
            {
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                if (appointment.SendToGoogleCalendar)
                {
                    appointment.GoogleEventId = string.Empty;
                    appointment.SendToGoogleCalendar = false;
                    appointment.IsUnread = true;
                    // сохранение изменений назначения
                    AppointmentService.UpdateAppointment(appointment);
                }
            }
            return updatedAppointments;
        }

        /// <summary>
        /// Поиск назначения, соответствующего событию из Google Calendar
        /// </summary>
        /// <param name="appointmentList">Назначения из AMA</param>
        /// <param name="currentEvent">Событие Google Календаря</param>
        /// <returns>Найденное назначение или null</returns>
        private Appointment GetAppointmentByEvent(List<Appointment> appointmentList, GoogleEvent currentEvent)
        {
            // Only reached for independent events, so extendedProperties is present. The short
            // description to compare is the summary with every occurrence of the formatted
            // procedure name removed. If the typed properties are null, it stays empty and only
            // appointments with an empty ShortDescription can match.
            GoogleExtendedProperties googleExtendedProperties = currentEvent.extendedProperties.GetExtendedProperties(
                currentEvent.extendedProperties.@private);
            string currentEventShortDescription = string.Empty;
            if (googleExtendedProperties != null)
            {
                if (!string.IsNullOrEmpty(googleExtendedProperties.ProcedureName))
                {
                    currentEventShortDescription = currentEvent.summary.Replace(string.Format(StringTable.BIU(), googleExtendedProperties.ProcedureName), string.Empty);
                }
                else
                {
                    currentEventShortDescription = currentEvent.summary;
                }
            }
            AppointmentType appointmentType = AppointmentType.Custom;
            string appointmentKind = string.Empty;
            if (googleExtendedProperties != null && !string.IsNullOrEmpty(googleExtendedProperties.EventKind))
            {
                appointmentKind = googleExtendedProperties.EventKind;
            }
            // Turns the stored kind back into an appointment type using the same pairs
            // FillingEventExtendedProperties writes. Example: kind BIq becomes
            // EfrsbCreditorMeeting. An empty or unlisted kind becomes Custom.
            if (appointmentKind == StringTable.BIq()) appointmentType = AppointmentType.EfrsbCreditorMeeting;
            else if (appointmentKind == StringTable.BIR()) appointmentType = AppointmentType.EfrsbCommitteeMeeting;
            else if (appointmentKind == StringTable.BIr()) appointmentType = AppointmentType.EfrsbWorkerMeeting;
            else if (appointmentKind == StringTable.BIS()) appointmentType = AppointmentType.EfrsbParticipantsBuildingMeeting;
            else if (appointmentKind == StringTable.BIT()) appointmentType = AppointmentType.EfrsbTrade;
            else if (appointmentKind == StringTable.BIO()) appointmentType = AppointmentType.Action;
            else appointmentType = AppointmentType.Custom;
            // The int form is needed because Appointment.Type is compared as an int below.
            int appointmentTypeVal = (int)appointmentType;
            foreach (Appointment appointment in appointmentList)
            {
                if (string.IsNullOrEmpty(appointment.GoogleEventId))
                {
                    // Only unlinked appointments can match. A Custom kind works as a wildcard that
                    // accepts any appointment type; any other kind requires the types to be equal.
                    if (appointmentTypeVal == (int)AppointmentType.Custom || appointment.Type == appointmentTypeVal)
                    {
                        // Short description, start, end and address must all match exactly, so an
                        // event edited in any of these fields is not matched to its appointment.
                        if (appointment.ShortDescription == currentEventShortDescription &&
                            DateTime.Compare(appointment.AppointmentDate, currentEvent.start.DateTimeRaw) == 0 &&
                            DateTime.Compare(appointment.AppointmentEndDate, currentEvent.end.DateTimeRaw) == 0 &&
                            appointment.Address == currentEvent.location)
                        {
                            // For EFRSB kinds, the event description must equal the HTML generated
                            // from the appointment; on a mismatch the search goes on to the next
                            // candidate. Custom and Action compare the raw event text with the
                            // stored description. The first match in list order wins.
                            if (appointmentTypeVal != (int)AppointmentType.Custom && appointmentTypeVal != (int)AppointmentType.Action)
                            {
                                DebtorTable.DebtorRow debtor = GetDebtor(appointment);
                                string description = AppointmentText.BuildDescription(appointment, debtor);
                                if (GetHtmlDescription(description) != currentEvent.description)
                                    continue;
                                return appointment;
                            }
                            if (this.GetRawDescription(currentEvent.description) == appointment.Description)
                            {
                                return appointment;
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Обновление назначения из события Google Calendar и выгрузка свойств события
        /// </summary>
        /// <param name="appointment">Назначение из AMA</param>
        /// <param name="calendarEvent">Событие Google Календаря</param>
        /// <returns>Обновленное событие</returns>
        private GoogleEvent UploadAppointmentToGoogleCalendarForEventsUpdatedInGoogleCalendar(Appointment appointment, GoogleEvent calendarEvent)
        {
            // Google's text wins. The summary and raw description replace the appointment's texts,
            // and Url is cleared.
            appointment.ShortDescription = calendarEvent.summary;
            appointment.Description = GetRawDescription(calendarEvent.description);
            appointment.Url = string.Empty;

            // A fresh properties object is filled, not the event's current view, so the kind
            // becomes uq and the creator becomes BIn before the procedure information is added.
            GoogleExtendedProperties extendedProperties = new GoogleExtendedProperties();

            extendedProperties.CreatedBy = StringTable.BIn();
            extendedProperties.EventKind = StringTable.uq();

            FillingAppointmentExtendedProperties(appointment, extendedProperties);

            calendarEvent.extendedProperties.SetExtendedProperties(calendarEvent.extendedProperties.@private, extendedProperties);

            // The patch targets the event creator's email, not the sync's user code. The returned
            // event replaces the local one, and its UpdatedRaw becomes the appointment's
            // timestamp.
            calendarEvent = _googleCalendarService.PatchEvent(calendarEvent.creator.email, calendarEvent.id, calendarEvent, false);
            appointment.UpdatedDate = calendarEvent.UpdatedRaw;

            return calendarEvent;
        }

        /// <summary>
        /// Получение типа события Google Календаря
        /// </summary>
        /// <param name="googleEvent">Событие Календаря</param>
        /// <returns>Тип события</returns>
        private string GetEventKind(GoogleEvent googleEvent)
        {
            // Returns an empty string when the event has no private properties, and such a kind
            // matches none of the EFRSB kinds in the callers' checks.
            string result = string.Empty;
            if (googleEvent.extendedProperties != null && googleEvent.extendedProperties.@private != null)
            {
                result = googleEvent.extendedProperties.GetExtendedProperties(googleEvent.extendedProperties.@private).EventKind;
            }
            return result;
        }

        /// <summary>
        /// Проверка события из Google Календаря, на независимость
        /// </summary>
        /// <param name="currentEvent">Событие Google Kалендаря</param>
        /// <returns>Признак независимости события</returns>
        private bool IsIndependentEvent(GoogleEvent currentEvent)
        {
            // An event counts as independent when CreatedBy holds one of the two values this class
            // writes in UpdateSentFlags, GetEventByAppointment and the Google-edit upload. An
            // event without private properties is never independent.
            if (currentEvent.extendedProperties != null && currentEvent.extendedProperties.@private != null)
            {
                Dictionary<string, object> privateProperties = currentEvent.extendedProperties.@private;
                GoogleExtendedProperties extendedProperties = currentEvent.extendedProperties.GetExtendedProperties(privateProperties);
                return (extendedProperties.CreatedBy == StringTable.BIn()
                    || extendedProperties.CreatedBy == StringTable.BIo());
            }

            return false;
        }

        /// <summary>
        /// Выгрузка новых и измененных назначений AMA в Google Calendar
        /// </summary>
        /// <param name="appointmentList">Назначения из AMA</param>
        /// <param name="eventList">События из GoogleCalendar</param>
        /// <param name="userCode">Код пользователя</param>
        /// <param name="updatedAppointmentAMA">Назначения, которые не удалось выгрузить</param>
        /// <returns>Выгруженные назначения</returns>
        public List<Appointment> PushAppointmentsToGoogle(List<Appointment> appointmentList, List<GoogleEvent> eventList, string userCode,
            ref List<Appointment> updatedAppointmentAMA)
        {
            // Maps iCalUID to event. The caller already removed duplicated ids, so the first-wins
            // rule only matters when this public method gets an undeduplicated list.
            List<Appointment> uploadedAppointments = new List<Appointment>();
            Dictionary<string, GoogleEvent> allEvents = new Dictionary<string, GoogleEvent>();
            foreach (GoogleEvent googleEvent in eventList)
            {
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }
                if (!allEvents.ContainsKey(googleEvent.iCalUID))
                {
                    allEvents.Add(googleEvent.iCalUID, googleEvent);
                }
            }

            foreach (Appointment appointment in appointmentList)
            {
                if (_isCanceled == true)
                {
                    throw new OperationCanceledException();
                }

                //пропуск назначений, фильтрованных по процессу
                if (appointment.ManProcID.HasValue)
                {
                    if (!_manProcIdSet.Contains(appointment.ManProcID.Value))
                    {
                        continue;
                    }
                }


                // After reconciliation, a marked appointment whose event was missing has already
                // been unlinked and unmarked, so a marked appointment here has either no link or
                // an event in allEvents.
                if (appointment.SendToGoogleCalendar)
                {
                    try
                    {
                        GoogleEvent uploadedEvent = null;
                        // An unlinked appointment creates a new event. The returned iCalUID and
                        // timestamp are saved so that the next run finds the pair linked and
                        // equal.
                        if (string.IsNullOrEmpty(appointment.GoogleEventId))
                        {
                            GoogleEventRequest eventRequest = GetEventByAppointment(appointment);
                            uploadedEvent = _googleCalendarService.InsertEvent(userCode, eventRequest, false);

                            appointment.GoogleEventId = uploadedEvent.iCalUID;
                            appointment.UpdatedDate = uploadedEvent.UpdatedRaw;
                            AppointmentService.UpdateAppointment(appointment);
                            uploadedAppointments.Add(appointment);
                            if (AppointmentUploaded != null)
                            {
                                AppointmentUploadedHandler method = this.AppointmentUploaded;
                                if (method != null)
                                {
                                    method(appointment);
                                }
                            }
                        }
                        else if (allEvents.ContainsKey(appointment.GoogleEventId))
                        {
                            GoogleEvent existingEvent = allEvents[appointment.GoogleEventId];
                            if (DateTime.Compare(appointment.UpdatedDate, existingEvent.UpdatedRaw) > 0) // проверка на неактуальное событие
                            {
                                // FillingEvent edits the cached event object, and that object is
                                // sent as the whole patch body.
                                FillingEvent(ref existingEvent, appointment);

                                uploadedEvent = _googleCalendarService.PatchEvent(userCode, existingEvent.id, existingEvent, false);
                                appointment.UpdatedDate = uploadedEvent.UpdatedRaw;
                                AppointmentService.UpdateAppointment(appointment);

                                if (AppointmentUploaded != null)
                                {
                                    AppointmentUploadedHandler method = this.AppointmentUploaded;
                                    if (method != null)
                                    {
                                        method(appointment);
                                    }
                                }
                                uploadedAppointments.Add(appointment);
                            }
                        }
                    }
                    catch (ApiException2 e)
                    {
                        // BadRequest, NotFound and Conflict count as problems of a single
                        // appointment: it is recorded and reported, and the loop continues. Any
                        // other status, or an error without details, is rethrown after recording
                        // and ends the sync with a failure result.
                        bool doReThrow = true;

                        if (e.GetApiError() != null)
                        {
                            switch (e.GetApiError().A())
                            {
                                case HttpStatusCode.BadRequest:
                                case HttpStatusCode.NotFound:
                                case HttpStatusCode.Conflict:
                                    doReThrow = false;
                                    break;
                            }
                        }

                        updatedAppointmentAMA.Add(appointment);
                        if (AppointmentSyncFailed != null)
                        {
                            AppointmentSyncFailed(appointment, e);
                        }
                        if (doReThrow)
                        {
                            throw;
                        }
                    }
                    catch (GoogleAuthException e)
                    {
                        if (AppointmentSyncFailed != null)
                        {
                            AppointmentSyncFailed(appointment, e);
                        }
                        throw;
                    }
                }
            }

            return uploadedAppointments;
        }

        /// <summary>
        /// Заполнение назначения значениями из события
        /// </summary>
        /// <param name="calendarEvent">Событие Google Календаря</param>
        /// <param name="appointment">Назначение из AMA (если не задано, создается новое)</param>
        /// <returns>Заполненное назначение</returns>
        private Appointment FillAppointmentByEvent(GoogleEvent calendarEvent, Appointment appointment = null)
        {
            // A missing appointment is created with the current user as author and TaskStatus 0.
            // In this class the method is called only with an existing appointment.
            if (appointment == null)
            {
                appointment = new Appointment();
                appointment.AuthorID = _CurrentUser.A;
                appointment.TaskStatus = 0;
            }
            appointment.GoogleEventId = calendarEvent.iCalUID;
            appointment.AppointmentDate = calendarEvent.start.DateTimeRaw;
            appointment.AppointmentEndDate = calendarEvent.end.DateTimeRaw;
            appointment.UpdatedDate = calendarEvent.UpdatedRaw;
            appointment.IsUnread = true;
            // The appointment is forced back to being synchronized, whatever its earlier flag was.
            appointment.SendToGoogleCalendar = true;
            appointment.Address = calendarEvent.location;
            if (calendarEvent.extendedProperties != null && calendarEvent.extendedProperties.@private != null)
            {
                GoogleExtendedProperties extendedProperties = calendarEvent.extendedProperties.GetExtendedProperties(calendarEvent.extendedProperties.@private);
                string procedureName = extendedProperties.ProcedureName;
                if (!string.IsNullOrEmpty(procedureName))
                {
                    // The suffix is removed once, starting at its first occurrence, and only if
                    // the trimmed summary ends with it. If the suffix text also appears earlier in
                    // the summary, that earlier copy is the one removed. Without a procedure name,
                    // ShortDescription is not changed here.
                    procedureName = string.Format(StringTable.LocalText563(), procedureName);
                    string summary = calendarEvent.summary;
                    if (summary.Trim().EndsWith(procedureName))
                    {
                        summary = summary.Remove(summary.IndexOf(procedureName), procedureName.Length);
                    }
                    appointment.ShortDescription = summary;
                }
                Guid? manProcId = extendedProperties.ManProcIdVal;
                if (manProcId.HasValue)
                {
                    // The procedure link is set only when the id exists in the loaded procedure
                    // table, and the debtor only when a debtor row matches the procedure's B.
                    ManagerProcedureDataSet.ManagerProcedureRow procedure = _manProcManager.A.FirstOrDefault(vp => vp.IdentifierValue4 == manProcId.Value);
                    if (procedure != null)
                    {
                        DebtorTable.DebtorRow debtor = _debtorManager.A.FirstOrDefault(d => d.A == procedure.B);
                        appointment.ManProcID = manProcId.Value;
                        // The debtor is set only when a debtor row matches procedure.B.
                        if (debtor != null)
                        {
                            appointment.DebtorID = debtor.A;
                        }
                    }
                }
            }
            return appointment;
        }

        /// <summary>
        /// Формирование запроса на создание события в Google календаре из назначения
        /// </summary>
        /// <param name="appointment">Назначение из AMA</param>
        /// <returns>Запрос на создание события</returns>
        private GoogleEventRequest GetEventByAppointment(Appointment appointment)
        {
            // Builds a new event request. iCalUID is copied only when the appointment is already
            // linked; the push calls this method only for unlinked appointments.
            GoogleEventRequest googleEvent = new GoogleEventRequest();
            googleEvent.start.DateTimeRaw = appointment.AppointmentDate;
            googleEvent.end.DateTimeRaw = appointment.AppointmentEndDate;
            AppointmentType appointmentType = (AppointmentType)appointment.Type;
            DebtorTable.DebtorRow debtor = GetDebtor(appointment);
            string debtorName = string.Empty;
            if (debtor != null && !debtor.ap())
            {
                debtorName = debtor.B;
            }
            string debtorBrandLCO = DebtorRepository.GetDebtorDisplayName(debtor);
            string defaultDescription = AppointmentService.AppointmentDescriptions.GetDescription(appointment, debtor);
            string appointmentTrueName = GetDefaultDescription(appointmentType, debtor);
            // Done appointments are sent locked. Appointments that are not done leave locked
            // untouched.
            if (appointment.Done)
            {
                googleEvent.locked = true;
            }
            if (!string.IsNullOrEmpty(appointment.GoogleEventId))
            {
                googleEvent.iCalUID = appointment.GoogleEventId;
            }

            googleEvent.location = appointment.Address;

            GoogleExtendedProperties extendedProperties = null;
            // A fresh private dictionary means none of the typed properties read from it are set
            // at first.
            googleEvent.extendedProperties = new GoogleExtendedPropertiesContainer();
            googleEvent.extendedProperties.@private = new Dictionary<string, object>();
            extendedProperties = googleEvent.extendedProperties.GetExtendedProperties(googleEvent.extendedProperties.@private);

            AppointmentType[] efrsbPublicationDocRepType = new[] { AppointmentType.EfrsbTrade, AppointmentType.EfrsbCommitteeMeeting, AppointmentType.EfrsbCreditorMeeting, AppointmentType.EfrsbParticipantsBuildingMeeting, AppointmentType.EfrsbWorkerMeeting };
            bool isEfrsbType = efrsbPublicationDocRepType.Contains(appointmentType);
            // Independent means every non-EFRSB type, plus EFRSB types whose short description and
            // description still equal the generated defaults. Such events get the generated HTML
            // description; an EFRSB appointment with edited texts is sent with its own description
            // unchanged.
            bool isIndependentEvnt = (isEfrsbType &&
                appointmentTrueName == appointment.ShortDescription &&
                defaultDescription == appointment.Description)
                || !isEfrsbType;
            if (isIndependentEvnt)
            {
                string description = AppointmentText.BuildDescription(appointment, debtor);
                googleEvent.description = GetHtmlDescription(description);
            }
            else
            {
                googleEvent.description = appointment.Description;
            }
            // Procedure properties are added only when the short description contains neither the
            // debtor's display name nor the debtor name. When debtorName is empty,
            // Contains(string.Empty) is true, so this condition is false and no procedure name is
            // added.
            if (!appointment.ShortDescription.Contains(debtorBrandLCO) && !appointment.ShortDescription.Contains(debtorName))
            {
                FillingAppointmentExtendedProperties(appointment, extendedProperties);
            }
            if (!string.IsNullOrEmpty(extendedProperties.ProcedureName))
            {
                // With a procedure name, the summary combines the short description and the
                // procedure name through a format string; otherwise it is the short description
                // alone.
                googleEvent.summary = string.Format(StringTable.aLU(), appointment.ShortDescription, extendedProperties.ProcedureName);
            }
            else
            {
                googleEvent.summary = appointment.ShortDescription;
            }
            // CreatedBy is defaulted to BIn when still empty, which makes the created event
            // independent for later runs.
            if (string.IsNullOrEmpty(extendedProperties.CreatedBy))
            {
                extendedProperties.CreatedBy = StringTable.BIn();
            }
            // Independent events get the full per-type properties, including EFRSB message data.
            // Edited EFRSB appointments get kind uq, source BIn and only debtor details.
            if (isIndependentEvnt)
            {
                FillingEventExtendedProperties(ref extendedProperties, appointment);
            }
            else
            {
                extendedProperties.EventKind = StringTable.uq();
                extendedProperties.EventSource = StringTable.BIn();
                FillDebtorInfoExtendedProperties(extendedProperties, GetDebtor(appointment));
            }

            googleEvent.extendedProperties.SetExtendedProperties(googleEvent.extendedProperties.@private, extendedProperties);
            return googleEvent;
        }

        /// <summary>
        /// Заполнение параметров события в Google календаре из назначения
        /// </summary>
        /// <param name="googleEvent">Событие Google календаря</param>
        /// <param name="appointment">Назначение из AMA</param>
        private void FillingEvent(ref GoogleEvent googleEvent, Appointment appointment)
        {
            // Applies the insert rules to an existing event. Two things differ: EFRSB handling
            // depends on the event's current kind, and ProcedureName is cleared when the summary
            // already names the debtor, so an old suffix is not added again.
            DebtorTable.DebtorRow debtor = GetDebtor(appointment);
            string debtorName = string.Empty;
            if (debtor != null && !debtor.ap())
            {
                debtorName = debtor.B;
            }
            string debtorBrandLCO = DebtorRepository.GetDebtorDisplayName(debtor);
            googleEvent.start.DateTimeRaw = appointment.AppointmentDate;
            googleEvent.end.DateTimeRaw = appointment.AppointmentEndDate;
            // Done sets locked. An appointment that is not done keeps whatever locked value the
            // event already had.
            if (appointment.Done)
            {
                googleEvent.locked = true;
            }

            googleEvent.location = appointment.Address;

            // An event fetched without properties gets empty containers, so the typed view can be
            // read and written back.
            if (googleEvent.extendedProperties == null)
            {
                googleEvent.extendedProperties = new GoogleExtendedPropertiesContainer();
            }
            if (googleEvent.extendedProperties.@private == null)
            {
                googleEvent.extendedProperties.@private = new Dictionary<string, object>();
            }
            GoogleExtendedProperties extendedProperties = googleEvent.extendedProperties.GetExtendedProperties(googleEvent.extendedProperties.@private);

            AppointmentType[] efrsbPublicationDocRepType = new[] { AppointmentType.EfrsbTrade, AppointmentType.EfrsbCommitteeMeeting, AppointmentType.EfrsbCreditorMeeting, AppointmentType.EfrsbParticipantsBuildingMeeting, AppointmentType.EfrsbWorkerMeeting };
            string[] eventKindArray = new[] {
                             StringTable.BIq(), StringTable.BIR(),
                             StringTable.BIr(), StringTable.BIS(), StringTable.BIs(), StringTable.BIT()};
            string eventKind = GetEventKind(googleEvent);
            // An event counts as EFRSB only when both the appointment type and the event's stored
            // kind are EFRSB. An event once moved to kind uq therefore keeps the appointment's own
            // description.
            bool isEfrsbEvent = efrsbPublicationDocRepType.Contains((AppointmentType)appointment.Type) && eventKindArray.Contains(eventKind);
            if (isEfrsbEvent)
            {
                // As on the insert path, this description is turned into HTML.
                googleEvent.description = GetHtmlDescription(AppointmentText.BuildDescription(appointment, debtor));
            }
            else
            {
                googleEvent.description = appointment.Description;
            }
            if (!appointment.ShortDescription.Contains(debtorBrandLCO) && !appointment.ShortDescription.Contains(debtorName))
            {
                FillingAppointmentExtendedProperties(appointment, extendedProperties);
            }
            else
            {
                extendedProperties.ProcedureName = string.Empty;
            }
            if (!string.IsNullOrEmpty(extendedProperties.ProcedureName))
            {
                googleEvent.summary = string.Format(StringTable.aLU(), appointment.ShortDescription, extendedProperties.ProcedureName);
            }
            else
            {
                googleEvent.summary = appointment.ShortDescription;
            }
            if (string.IsNullOrEmpty(extendedProperties.CreatedBy))
            {
                extendedProperties.CreatedBy = StringTable.BIn();
            }
            // Only EFRSB events have their kind, source, debtor and message data refreshed. Other
            // events keep their existing kind and source.
            if (isEfrsbEvent)
            {
                FillingEventExtendedProperties(ref extendedProperties, appointment);
            }

            googleEvent.extendedProperties.SetExtendedProperties(googleEvent.extendedProperties.@private, extendedProperties);
        }

        /// <summary>
        /// Заполнение дополнительных свойств события в Google календаре из назначения
        /// </summary>
        /// <param name="extendedProperties">Дополнительные параметры события Google календаря</param>
        /// <param name="appointment">Назначение из AMA</param>
        private void FillingEventExtendedProperties(ref GoogleExtendedProperties extendedProperties, Appointment appointment)
        {
            // Debtor details are written only when the appointment's procedure is in the loaded
            // table. The debtor may still be null, and FillDebtorInfoExtendedProperties then
            // writes nothing.
            if (extendedProperties != null)
            {
                if (appointment.ManProcID.HasValue)
                {
                    ManagerProcedureDataSet.ManagerProcedureRow procedure = _manProcManager.A.FirstOrDefault(vp => vp.IdentifierValue4 == appointment.ManProcID.Value);
                    if (procedure != null)
                    {
                        DebtorTable.DebtorRow debtor = _debtorManager.A.FirstOrDefault(d => d.A == procedure.B);
                        FillDebtorInfoExtendedProperties(extendedProperties, debtor);
                    }
                }
                // Each type writes the kind that GetAppointmentByEvent maps back to the same type.
                // EFRSB types use source BIu and load their message data by the integer form of
                // RefID.
                switch (appointment.Type)
                {
                    case (int)AppointmentType.Action:
                        {
                            extendedProperties.EventKind = StringTable.BIO();
                            extendedProperties.EventSource = StringTable.BIn();
                            return;
                        }
                    case (int)AppointmentType.EfrsbTrade:
                        {
                            extendedProperties.EventKind = StringTable.BIT();
                            extendedProperties.EventSource = StringTable.BIu();
                            FillingEventExtendedPropertiesByTrade(extendedProperties, CommonHelpers.GuidToInt(appointment.RefID));
                            return;
                        }
                    case (int)AppointmentType.EfrsbCreditorMeeting:
                        {
                            extendedProperties.EventKind = StringTable.BIq();
                            extendedProperties.EventSource = StringTable.BIu();
                            FillingEventExtendedPropertiesByMeeting(extendedProperties, CommonHelpers.GuidToInt(appointment.RefID));
                            return;
                        }
                    case (int)AppointmentType.EfrsbCommitteeMeeting:
                        {
                            extendedProperties.EventKind = StringTable.BIR();
                            extendedProperties.EventSource = StringTable.BIu();
                            FillingEventExtendedPropertiesByMeeting(extendedProperties, CommonHelpers.GuidToInt(appointment.RefID));
                            return;
                        }
                    case (int)AppointmentType.EfrsbWorkerMeeting:
                        {
                            extendedProperties.EventKind = StringTable.BIr();
                            extendedProperties.EventSource = StringTable.BIu();
                            FillingEventExtendedPropertiesByMeeting(extendedProperties, CommonHelpers.GuidToInt(appointment.RefID));
                            return;
                        }
                    case (int)AppointmentType.EfrsbParticipantsBuildingMeeting:
                        {
                            extendedProperties.EventKind = StringTable.BIS();
                            extendedProperties.EventSource = StringTable.BIu();
                            FillingEventExtendedPropertiesByMeeting(extendedProperties, CommonHelpers.GuidToInt(appointment.RefID));
                            return;
                        }
                }
                // Reached for every type without a case above, Custom included: kind uq and source
                // BIn.
                extendedProperties.EventKind = StringTable.uq();
                extendedProperties.EventSource = StringTable.BIn();
            }
        }

        /// <summary>
        /// Заполнение дополнительных свойств события в Google календаре из информации о торге
        /// </summary>
        /// <param name="extendedProperties"></param>
        /// <param name="tradeInfoId"></param>
        private void FillingEventExtendedPropertiesByTrade(GoogleExtendedProperties extendedProperties, int tradeInfoId)
        {
            if (extendedProperties != null)
            {
                // If no trade record exists, the properties are left as they were. A found record
                // sets publish date, link, message number and trade type.
                TradeInfo tradeInfo = EfrsbMessageStore.LoadTradeInfo(tradeInfoId, null);
                if (tradeInfo != null)
                {
                    extendedProperties.EfrsbPublishDateRaw = tradeInfo.EfrsbPublishDate;
                    extendedProperties.Url = tradeInfo.EfrsbUrl;
                    extendedProperties.EfrsbMessageNumber = tradeInfo.MessageNumber;
                    extendedProperties.TradeType = tradeInfo.TradeType;
                }
            }
        }

        /// <summary>
        /// Заполнение дополнительных параметров собрания в событие из Google календаря
        /// </summary>
        /// <param name="extendedProperties"></param>
        /// <param name="messageId">ID сообщения</param>
        private void FillingEventExtendedPropertiesByMeeting(GoogleExtendedProperties extendedProperties, int messageId)
        {
            if (extendedProperties != null)
            {
                // Same as the trade case but without a trade type. A missing record leaves the
                // properties unchanged.
                MeetingInfo meetingInfo = EfrsbMessageStore.LoadMeetingInfo(messageId, null);
                if (meetingInfo != null)
                {
                    extendedProperties.EfrsbPublishDateRaw = meetingInfo.EfrsbPublishDate;
                    extendedProperties.Url = meetingInfo.EfrsbUrl;
                    extendedProperties.EfrsbMessageNumber = meetingInfo.MessageNumber;
                }
            }
        }

        /// <summary>
        /// Заполнить информацию о должнике дополнительных параметрах
        /// </summary>
        /// <param name="extendedProperties"></param>
        /// <param name="debtor"></param>
        private void FillDebtorInfoExtendedProperties(GoogleExtendedProperties extendedProperties, DebtorTable.DebtorRow debtor)
        {
            // All four fields are always overwritten. A value whose row check reports it as
            // missing becomes an empty string, so stale details from an earlier sync are cleared.
            if (debtor != null && extendedProperties != null)
            {
                string name = string.Empty;
                string inn = string.Empty;
                string ogrn = string.Empty;
                string snils = string.Empty;
                if (debtor != null)
                {
                    if (!debtor.ap())
                    {
                        name = debtor.B;
                    }
                    if (!debtor.ar())
                    {
                        inn = debtor.C;
                    }
                    if (!debtor.at())
                    {
                        ogrn = debtor.D;
                    }
                    if (!debtor.bk())
                    {
                        snils = debtor.y;
                    }
                }
                extendedProperties.DebtorName = name;
                extendedProperties.DebtorInn = inn;
                extendedProperties.DebtorOgrn = ogrn;
                extendedProperties.DebtorSnils = snils;
            }
        }

        /// <summary>
        /// Заполнение сведений о процедуре в дополнительных параметрах события из назначения
        /// </summary>
        /// <param name="appointment">Назначение из AMA</param>
        /// <param name="extendedProperties">Дополнительные параметры события Google календаря</param>
        private void FillingAppointmentExtendedProperties(Appointment appointment, GoogleExtendedProperties extendedProperties)
        {
            if (extendedProperties != null)
            {
                // инициализация производственного дела
                ManagerProcedureDataSet.ManagerProcedureRow appointmentManProcedure = null;
                DebtorTable.DebtorRow debtor = null;
                RecordSet2.ProcedureTypeRecord arbitr = null;
                // With no procedure, an empty id, or no debtor row for the procedure, nothing is
                // written and any earlier ProcedureName stays.
                if (appointment.ManProcID != null &&
                    appointment.ManProcID != Guid.Empty)
                {
                    appointmentManProcedure = _manProcManager.A.FirstOrDefault(vp => vp.IdentifierValue4 == appointment.ManProcID);
                    if (appointmentManProcedure != null)
                    {
                        debtor = _debtorManager.A.FirstOrDefault(d => d.A == appointmentManProcedure.B);
                        // arbitr can be null, and then an empty value is used below.
                        arbitr = _arbitrManager.A.FirstOrDefault(a => a.A == appointmentManProcedure.a);
                    }
                }
                if (debtor != null &&
                    appointmentManProcedure != null)
                {
                    extendedProperties.ManProcIdVal = appointmentManProcedure.IdentifierValue4;
                    string procedureManName = string.Empty;
                    string debtorName = string.Empty;
                    if (!appointmentManProcedure.Bg())
                    {
                        procedureManName = appointmentManProcedure.G;
                    }
                    if (!debtor.ap())
                    {
                        debtorName = debtor.B;
                    }
                    // Trimming spaces and commas from both ends keeps empty leading or trailing
                    // parts from leaving separators on the procedure name.
                    string procedureName = string.Format(StringTable.BIV(), debtorName, arbitr != null ? (object)arbitr.b : string.Empty, procedureManName)
                                                                    .Trim(new char[] { ' ', ',' });
                    extendedProperties.ProcedureName = procedureName;
                }
            }
        }

        /// <summary>
        /// Получить краткое описание по умолчанию в зависимости от типа назначения и информации о должнике
        /// </summary>
        /// <param name="appointmentType">Тип назначения</param>
        /// <param name="debtor">Должник</param>
        /// <returns></returns>
        private string GetDefaultDescription(AppointmentType appointmentType, DebtorTable.DebtorRow debtor)
        {
            string result;
            // Without a debtor, or for any non-EFRSB type, the default is an empty string.
            // Reconciliation then compares the summary against that empty string.
            if (debtor == null)
            {
                result = string.Empty;
            }
            else
            {
                string text = DebtorRepository.GetDebtorDisplayName(debtor);
                switch (appointmentType)
                {
                    case AppointmentType.EfrsbTrade: result = string.Format(StringTable.wW(), text); break;
                    case AppointmentType.EfrsbCreditorMeeting: result = string.Format(StringTable.XD(), text); break;
                    case AppointmentType.EfrsbCommitteeMeeting: result = string.Format(StringTable.Xd(), text); break;
                    case AppointmentType.EfrsbWorkerMeeting: result = string.Format(StringTable.XE(), text); break;
                    case AppointmentType.EfrsbParticipantsBuildingMeeting: result = string.Format(StringTable.Xe(), text); break;
                    default: result = string.Empty; break;
                }
            }
            return result;
        }

        /// <summary>
        /// Получить html-текст для описания из сырого текста
        /// </summary>
        /// <param name="rawText">Сырой текст описания</param>
        /// <returns>Html-текст описания</returns>
        private string GetHtmlDescription(string rawText)
        {
            string result;
            // Null or empty input gives an empty string. Otherwise each match of the pattern is
            // wrapped through GetEfrsbHrefTemplate, and then line breaks are replaced with the BIW
            // marker.
            if (string.IsNullOrEmpty(rawText))
            {
                result = string.Empty;
            }
            else
            {
                string pattern = StringTable.BIv();
                MatchEvaluator evaluator = new MatchEvaluator(this.GetEfrsbHrefTemplate);
                result = Regex.Replace(rawText, pattern, evaluator).Replace(Environment.NewLine, StringTable.BIW());
            }
            return result;
        }
        /// <summary>
        /// Inserts the matched text as the single argument of the link template.
        /// </summary>
        private string GetEfrsbHrefTemplate(Match m)
        {
            return string.Format(StringTable.BIw(), m.Value);
        }

        /// <summary>
        /// Получить сырой текст описания из html-текста
        /// </summary>
        /// <param name="htmlText">Html-текст описания</param>
        /// <returns>Сырой текст описания</returns>
        private string GetRawDescription(string htmlText)
        {
            // Reverses GetHtmlDescription: BIW markers become line breaks, then every match of the
            // BIX pattern is removed. Null stays null and empty stays empty, unlike
            // GetHtmlDescription, which turns null into an empty string.
            string result;
            if (string.IsNullOrEmpty(htmlText))
            {
                result = htmlText;
            }
            else
            {
                string pattern = StringTable.BIX();
                result = Regex.Replace(htmlText.Replace(StringTable.BIW(), Environment.NewLine), pattern, string.Empty);
            }
            return result;
        }

        /// <summary>
        /// Получить должника, если он есть, из назначения 
        /// </summary>
        /// <param name="appointment"></param>
        /// <returns></returns>
        private DebtorTable.DebtorRow GetDebtor(Appointment appointment)
        {
            // Returns null without a ManProcID or when the procedure is not in the loaded table.
            // Otherwise the debtor lookup by procedure.B is done by the table itself.
            if (appointment.ManProcID.HasValue)
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedure = _manProcManager.A.FirstOrDefault(vp => vp.IdentifierValue4 == appointment.ManProcID.Value);
                if (procedure != null)
                {
                    return _debtorManager.A.A(procedure.B);
                }
            }
            return null;
        }
        #endregion

        #region Регион: инициализация классов 
        /// <summary>
        /// Инициализация текущего пользователя
        /// </summary>
        /// <param name="currentUserId"></param>
        private void InitCurrentUser(Guid currentUserId)
        {
            // The first matching record becomes _CurrentUser and later supplies the author id for
            // new appointments. An empty result aborts construction.
            QueryResult result = RecordCommands.LoadById(currentUserId);
            if (result.A.Count > 0)
            {
                _CurrentUser = result.A[0];
            }
            else
            {
                throw new ArgumentException(StringTable.BIx());
            }
        }

        /// <summary>
        /// Инициализация сервиса Google Calendar
        /// </summary>
        private void InitCalendarService(Guid currentUserId)
        {
            // One client per service instance, bound to the user id; every calendar call in this
            // class goes through it.
            _googleCalendarService = new GoogleCalendarClient(currentUserId);
        }
        #endregion
        #endregion
    }
}
