/*
 * Fetches control persons for debtors from the Mimelio service and writes them into each
 * procedure's records, in two phases. The request phase walks every procedure and checks its saved
 * task state: task id, load date and stored details hash. From that it skips the procedure, queues
 * it for polling, or sends a new task request keyed by OGRN and INN. The poll phase checks the
 * queued tasks for up to three rounds, loads the person list for completed ones, adds only persons
 * not already present, and stores a load date so later runs stop polling them. Progress and
 * failures go out through the InfoMessage and ErrorMessage events, so handlers must be attached
 * before SyncProcedures is called. A subscription failure or a non-protocol network failure aborts
 * the whole run.
 */
namespace DataTransferSync
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.Threading;
    using Api;
    using App.Calendar2;
    using App.Data4;
    using App.Grid;
    using App.Messages;
    using App.Resources;
    using DataAccess2;
    using DataSync;
    using Interop.Mimelio.Subsidiary.Model;
    using OBVEVO.DataExchange;
    using NTaskData = Interop.Mimelio.Subsidiary.Model.ControlPersonTaskData;
    using NContactTypes = Interop.Mimelio.Subsidiary.Model.ControlPersonContactTypes;
    using NContactInfoV2 = Interop.Mimelio.Subsidiary.Model.MimelioControlPersonV2;

    internal class ControlPersonSynchronizer : SyncServiceBase
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ControlPersonSynchronizer));

        /// <summary>
        /// Used only to check the debtor's OGRN before a request is sent; one instance serves all
        /// procedures.
        /// </summary>
        private FormValidator validator = new FormValidator();

        /// <summary>
        /// Обработка процедуры передачи данных <see cref="DataTransferProcedureInfo"/>.
        /// </summary>
        /// <param name="infos">Обрабатываемые процедура СМЭВ передача данных.</param>
        /// <param name="certificateThumbprint">Отпечаток сертификата для создания подписи документа.</param>
        public bool SyncProcedures(IList<DataTransferProcedureInfo> infos, string certificateThumbprint)
        {
            // Both phases share one client and one data-access object, so the saved task state
            // written in the request phase is what the poll phase reads back.
            try
            {
                var MimelioClient = new ControlPersonTaskClient(certificateThumbprint);
                var lastCallTime = new ControlPersonTaskPoller();
                var ControlPersonDA = new GARTARO.Subsidiary.Data.BO.MimelioControlPersonBO(DbConnectionManager.Connection);
                var ToRepeat = new List<DataTransferProcedureInfo>();

                var result =
                    // запрос и сохранение контрольных лиц c Mimelio
                    TransferLogic(MimelioClient, ControlPersonDA, infos, ToRepeat);

                // When no procedure has a task to poll, the poll phase and its sleeps are skipped
                // entirely.
                if (ToRepeat.Count == 0)
                {
                    return result;
                }
                else
                {
                    var _resul2 = TransferLogic(MimelioClient, ControlPersonDA, ToRepeat);
                    // Both values are already computed, so & just combines them: the run reports
                    // false if either phase had any failure.
                    return result & _resul2;
                }
            }
            catch (MimelioSubscriptionException exc)
            {
                // Reached when an inner loop rethrows, so the remaining procedures are not
                // processed. Exception types not caught here pass out to the caller.
                AddErrorMessage(StringTable.RequestAborted(), exc.Message);
                AddErrorMessage(StringTable.ServiceRequestFailed(), exc.Message);
                return false;
            }
            catch (WebException exc)
            {
                AddErrorMessage(StringTable.RequestAborted(), exc.Message);
                AddErrorMessage(StringTable.ServiceRequestFailed(), exc.Message);
                return false;
            }
        }

        private void AddLogMessage(string message) => InfoMessage?.Invoke(message);
        /// <summary>
        /// The overloads without args pass the text through unchanged. The args overloads run
        /// string.Format, so text with literal braces must go through the one-argument form.
        /// </summary>
        private void AddLogMessage(string message, params object[] args) => AddLogMessage(string.Format(message, args));
        public event Action<string> InfoMessage;
        public event Action<string> ErrorMessage;
        private void AddErrorMessage(string message) => ErrorMessage?.Invoke(message);
        private void AddErrorMessage(string message, params object[] args) => AddErrorMessage(string.Format(message, args));

        /// <summary>
        /// Отправка запросов на создание контрольных лиц и сохранение идентификаторов заданий.
        /// </summary>
        /// <param name="mimelioClient">Клиент Пробили.</param>
        /// <param name="infos">Обрабатываемые процедура СМЭВ передача данных.</param>
        /// <param name="ReadyForMimelio">Процедуры успешно переданных запросов в Пробили</param>
        private bool TransferLogic(ControlPersonTaskClient mimelioClient, GARTARO.Subsidiary.Data.BO.MimelioControlPersonBO ControlPersonDA, IList<DataTransferProcedureInfo> infos, IList<DataTransferProcedureInfo> ReadyForMimelio)
        {
            // Starts true and is set false for any skipped or failed procedure. The loop goes on
            // either way unless an exception is rethrown. Procedures whose tasks should be polled
            // are appended to ReadyForMimelio, which the caller owns.
            bool result = true;

            AddLogMessage(StringTable.TaskRequestHeader());

            // перебор процедур передачи данных
            foreach (DataTransferProcedureInfo info in infos)
            {
                // Read outside the try, so a procedure whose DebtorInfo is null throws out of the
                // loop instead of being reported on its own.
                string debtorName = info.DebtorInfo.ShortName;
                AddLogMessage(StringTable.CheckingDebtor(), debtorName);

                try
                {
                    var manProcId = info.ManProcID;
                    string debtorInn = info.DebtorInfo.INN;
                    string debtorOgrn = info.DebtorInfo.OGRN;

                    // Only the OGRN is required; an empty INN is still sent with the request.
                    if (string.IsNullOrEmpty(debtorOgrn))
                    {
                        AddLogMessage(StringTable.DebtorDetailsMissing());
                        result = false;
                        continue;
                    }
                    if (!validator.IsValidBarcode(debtorOgrn))
                    {
                        AddLogMessage(StringTable.DebtorDetailsInvalid());
                        result = false;
                        continue;
                    }

                    // Получаем данные состояния запроса в Mimelio
                    var MimelioRequestStatus = ControlPersonDA.GetMimelioControlPersonSavedTaskData(manProcId);

                    bool MimelioRequestWasSent = MimelioRequestStatus != null && MimelioRequestStatus.TaskId.HasValue;
                    bool DebtorChangedSinceRequest = false;
                    bool RequestWasSentRecently = false;

                    if (MimelioRequestStatus != null)
                    {
                        // Проверяем изменялись ли реквизиты организации после запроса
                        var Inn = MimelioRequestStatus.InnOgrnHash;
                        // Compares the stored hash with the current INN and OGRN. A change forces
                        // a new request, even if a task id exists or an attempt was recent.
                        DebtorChangedSinceRequest = !ControlPersonDA.IsCurrentDebtorDataActual(Inn, debtorInn, debtorOgrn);

                        // The 24-hour window applies only to a failed attempt: a load date with no
                        // task id is exactly what the failure branches save.
                        if (MimelioRequestStatus.LoadDate.HasValue && !DebtorChangedSinceRequest && MimelioRequestStatus.TaskId == null)
                        {
                            var RequestSentTime = MimelioRequestStatus.LoadDate.Value;
                            var timePassedSinceRequest = (DateTime.Now - RequestSentTime).TotalHours;
                            // Example: an attempt saved 10 hours ago gives 10 < 24, so no request
                            // is sent; at 30 hours a new one goes out. Both times use local
                            // DateTime.Now.
                            RequestWasSentRecently = timePassedSinceRequest < 24;
                        }
                    }

                    // A task id with unchanged details means no new request. The procedure is
                    // queued for polling only while no load date is set; the poll phase sets one
                    // once the persons are stored, so finished procedures are not polled again.
                    if (MimelioRequestWasSent && !DebtorChangedSinceRequest)
                    {
                        AddLogMessage(StringTable.InfoAlreadyReceived(), debtorName);
                        if (!MimelioRequestStatus.LoadDate.HasValue)
                        {
                            ReadyForMimelio.Add(info);
                        }
                    }
                    else if (RequestWasSentRecently)
                    {
                        // Skipped during the back-off window without marking the result as failed.
                        AddLogMessage(StringTable.RequestInProgress(), debtorName);
                    }
                    else
                    {
                        NTaskData TaskData = null;

                        // отправка запроса в Пробили
                        TaskData = GetTaskData_WithLogMessages(mimelioClient, debtorInn, debtorOgrn);
                        // Only a Create status gives a task id worth storing and polling. Any other
                        // status stores just the attempt time, which starts the 24-hour back-off.
                        if (TaskData.StatusId == ControlPersonTaskStatuses.Create)
                        {
                            // создание задания на получение контрольных лиц
                            ControlPersonDA.SaveMimelioControlPersonSavedTaskData(manProcId, TaskData.Id.Value, debtorInn, debtorOgrn);
                            AddLogMessage(StringTable.RequestSent());
                            ReadyForMimelio.Add(info);
                        }
                        else if (TaskData.StatusId == ControlPersonTaskStatuses.Error && mimelioClient.IsPermanentError(TaskData))
                        {
                            // если ошибка в запросе, то сохраним время запроса
                            ControlPersonDA.SaveMimelioControlPersonLoadDateIfFail(manProcId, debtorInn, debtorOgrn, DateTime.Now);
                            // A permanent error only logs a retry notice. The error details go out
                            // through ErrorMessage only in the other branch.
                            AddLogMessage(StringTable.RequestRetryNotice());
                            result = false;
                        }
                        else
                        {
                            // сохранение времени НЕуспешного запроса
                            ControlPersonDA.SaveMimelioControlPersonLoadDateIfFail(manProcId, debtorInn, debtorOgrn, DateTime.Now);
                            // When the status came from an exception, TaskData.Error is not empty
                            // here, because the helper fills it from the exception message.
                            AddErrorMessage(StringTable.RequestSendError(), debtorName);
                            AddErrorMessage(StringTable.RequestErrorDetails(), TaskData.Error);
                            result = false;
                        }
                    }
                }
                catch (MimelioSubscriptionException)
                {
                    result = false;
                    // Rethrown so the whole run stops; SyncProcedures reports it.
                    throw;
                }
                catch (WebException exc)
                {
                    result = false;
                    // Only an HTTP error response is reported here, and the loop moves on. Other
                    // WebException statuses, such as timeouts or connection failures, are rethrown
                    // and end the run.
                    if (exc.Status == WebExceptionStatus.ProtocolError)
                    {
                        // handle protocol error
                        AddErrorMessage(StringTable.RequestAborted(), exc.Message);
                        AddErrorMessage(StringTable.ServiceRequestFailed(), exc.Message);
                    }
                    else
                    {
                        throw;
                    }
                }
                catch (RelocationException exc)
                {
                    result = false;
                    // Handled as a database failure: logged with the exception and reported by
                    // debtor name.
                    log.Error(StringTable.TaskIdSaveError(), exc);
                    AddErrorMessage(StringTable.DatabaseWorkError(), debtorName);
                }
                catch (Exception exc)
                {
                    result = false;
                    // Any other failure for this procedure is logged and reported, and the next
                    // procedure is still tried.
                    log.Error(StringTable.ProcedureProcessingError(), exc);
                    AddErrorMessage(StringTable.RequestSendError(), debtorName);
                    AddErrorMessage(StringTable.ControlPersonRequestError(), exc.Message);
                }
            }

            AddLogMessage(StringTable.TaskRequestFooter());

            return result;
        }

        private NTaskData GetTaskData_WithLogMessages(ControlPersonTaskClient mimelioClient, string Inn, string Ogrn)
        {
            try
            {
                // Arguments go OGRN first, then INN. A ControlPersonTaskDataException carries task
                // data, which is returned as a normal result, with its Error filled from the
                // exception message when empty.
                return mimelioClient.GetTaskByKey(Ogrn, Inn);
            }
            catch (ControlPersonTaskDataException exception)
            {
                if (string.IsNullOrEmpty(exception.TaskData.Error))
                {
                    exception.TaskData.Error = exception.Message;
                }
                return exception.TaskData;
            }
        }

        /// <summary>
        /// Проверка статуса заданий процедур
        /// </summary>
        private bool TransferLogic(ControlPersonTaskClient mimelioClient, GARTARO.Subsidiary.Data.BO.MimelioControlPersonBO ControlPersonDA, List<DataTransferProcedureInfo> infos)
        {
            // infos is the caller's list and is shrunk in place as procedures reach a final
            // status; whatever remains at the end never got one.
            bool result = true;

            AddLogMessage(StringTable.StatusCheckHeader());

            // количество повторений в цикле
            int repeatCount = 3;

            // Up to three rounds. The first runs at once and a 10-second sleep precedes each later
            // one, so waiting totals at most 20 seconds. The loop ends early once the list is
            // empty.
            TimeSpan delayStep = TimeSpan.FromSeconds(10);
            new ControlPersonTaskPoller();

            for (; repeatCount > 0 && infos.Count > 0; repeatCount--)
            {
                if (repeatCount < 3)
                {
                    // Thread.Sleep blocks the calling thread for the whole delay.
                    Thread.Sleep(delayStep);
                }

                // записи, которые исключаются из списка в текущем цикле
                List<DataTransferProcedureInfo> toRemove = new List<DataTransferProcedureInfo>();

                // A false from any procedure in any round makes the whole phase false, even if a
                // later round succeeds for it.
                foreach (DataTransferProcedureInfo info in infos)
                {
                    if (!TransferLogic(mimelioClient, ControlPersonDA, info, toRemove))
                    {
                        result = false;
                    }
                }
                // Removal happens after the foreach because changing a List<T> while enumerating
                // it throws InvalidOperationException.
                foreach (DataTransferProcedureInfo info in toRemove)
                {
                    infos.Remove(info);
                }
            }

            // Procedures still listed keep their saved task id, so a later run's request phase
            // queues them again if the debtor details are unchanged.
            if (infos.Count > 0)
            {
                AddLogMessage(StringTable.StatusCheckTimeout());
                AddLogMessage(StringTable.RecordsNotUpdated());
            }

            AddLogMessage(StringTable.StatusCheckFooter());
            return result;
        }

        /// <summary>
        /// Checks one procedure's task. When the persons are saved, or the task has expired or
        /// failed, the procedure is added to toRemove. Still-running statuses count as success and stay queued
        /// for the next round.
        /// </summary>
        private bool TransferLogic(ControlPersonTaskClient mimelioClient, GARTARO.Subsidiary.Data.BO.MimelioControlPersonBO ControlPersonDA, DataTransferProcedureInfo info, List<DataTransferProcedureInfo> toRemove)
        {
            bool result;
            string debtorName;

            try
            {
                debtorName = info.DebtorInfo.ShortName;
                var ManProcID = info.ManProcID;

                // идентификатор задачи, сохраненный при отправке запроса
                var MimelioRequestStatus = ControlPersonDA.GetMimelioControlPersonSavedTaskData(ManProcID);
                uint taskDataId;
                NTaskData taskData;
                IList<NContactInfoV2> controlPersonList;

                // извлекаем данные из пакета по идентификатору
                taskData = GetTaskData_WithLogMessages(mimelioClient, MimelioRequestStatus.TaskId.Value, debtorName);

                switch (taskData.StatusId)
                {
                    case ControlPersonTaskStatuses.Complete:
                        // Complete is the only status that downloads and stores persons.
                        taskDataId = taskData.Id.Value;

                        // загружаем список с сервиса
                        controlPersonList = GetControlPersonList_WithLogMessages(mimelioClient, debtorName, taskDataId);

                        // записываем в базу
                        if (controlPersonList != null && AddControlPersonTask(info, controlPersonList))
                        {
                            // если успешно, то запись будет исключена из списка в следующем цикле
                            string INN = info.DebtorInfo.INN;
                            string OGRN = info.DebtorInfo.OGRN;
                            // Saving the load date alongside the task id marks the task as loaded,
                            // so the request phase no longer queues it.
                            ControlPersonDA.SaveMimelioControlPersonSavedTaskData(ManProcID, taskDataId, INN, OGRN, DateTime.Now);
                            toRemove.Add(info);
                        }
                        // True even when the list could not be loaded or stored; the procedure
                        // then stays queued and is tried again in the next round.
                        result = true;
                        break;
                    case ControlPersonTaskStatuses.Delete:
                        // удаляем идентификатор, чтобы создать новый запрос
                        ControlPersonDA.DeleteMimelioSavedTaskData(ManProcID);

                        // также исключаем из цикла
                        toRemove.Add(info);

                        // Counted as a failure even though the expired task is dropped from
                        // polling.
                        result = false;
                        break;
                    case ControlPersonTaskStatuses.Error:
                        // The task id is cleared and the failure time recorded, which starts the 24-hour
                        // back-off, and polling stops.
                        ControlPersonDA.DeleteMimelioSavedTaskData(ManProcID);
                        ControlPersonDA.SaveMimelioControlPersonLoadDateIfFail(ManProcID, info.DebtorInfo.INN, info.DebtorInfo.OGRN, DateTime.Now);
                        toRemove.Add(info);
                        result = false;
                        break;
                    // In-progress statuses return true and the procedure stays queued.
                    default:
                        result = true;
                        break;
                }
            }
            catch (MimelioSubscriptionException)
            {
                throw;
            }
            catch (WebException exc)
            {
                // A protocol error leaves the procedure out of toRemove, so it is polled again in
                // the next round. Other network failures end the run.
                if (exc.Status == WebExceptionStatus.ProtocolError)
                {
                    // handle protocol error
                    log.Error(StringTable.ServiceRequestErrorLog(), exc);
                    // Single-argument overload, so braces in the exception text are not treated as
                    // format items.
                    AddErrorMessage(exc.Message);
                    result = false;
                }
                else
                {
                    throw;
                }
            }
            catch (RelocationException exc)
            {
                // Database failures are reported the same way and also keep the procedure queued.
                // Exception types not caught here leave the poll phase.
                log.Error(StringTable.DatabaseErrorLog(), exc);
                AddErrorMessage(StringTable.DatabaseErrorDetails(), exc.Message);
                result = false;
            }
            return result;
        }

        /// <summary>
        /// проверка статуса получения информации о контрольных лицах и получение информации, если пакет выгружен.
        /// </summary>
        private NTaskData GetTaskData_WithLogMessages(ControlPersonTaskClient mimelioClient, uint taskDataId, string debtorName)
        {
            AddLogMessage(StringTable.CheckingTaskStatus(), debtorName);

            try
            {
                NTaskData taskData = mimelioClient.GetTaskById(taskDataId);
                // Only logs; every status is returned unchanged for the caller's switch. On this
                // path, Error and any unlisted status log nothing.
                switch (taskData.StatusId)
                {
                    case ControlPersonTaskStatuses.Complete:
                        AddLogMessage(StringTable.TaskInfoReceived());
                        break;

                    case ControlPersonTaskStatuses.Create:
                    case ControlPersonTaskStatuses.Wait:
                    case ControlPersonTaskStatuses.Work:
                        AddLogMessage(StringTable.TaskStillProcessing());
                        break;

                    case ControlPersonTaskStatuses.Delete:
                        AddErrorMessage(StringTable.PackageDownloadExpired());
                        AddErrorMessage(StringTable.RequestingNewPackage());
                        AddErrorMessage(StringTable.PackageExpired());
                        break;
                }
                return taskData;
            }
            catch (ControlPersonTaskDataException exception)
            {
                if (string.IsNullOrEmpty(exception.TaskData.Error))
                {
                    // Filled so the description line below always has text.
                    exception.TaskData.Error = exception.Message;
                }
                switch (exception.TaskData.StatusId)
                {
                    case ControlPersonTaskStatuses.Error:
                        AddErrorMessage(StringTable.PackageDownloadError());
                        AddErrorMessage(StringTable.ErrorDescription(), exception.TaskData.Error);
                        AddErrorMessage(StringTable.RequestingNewPackage());
                        AddErrorMessage(StringTable.PackageExpired());
                        break;
                    case ControlPersonTaskStatuses.Delete:
                        AddErrorMessage(StringTable.PackageDownloadExpired());
                        AddErrorMessage(StringTable.RequestingNewPackage());
                        AddErrorMessage(StringTable.PackageExpired());
                        break;
                }

                return exception.TaskData;
            }
        }

        /// <summary>
        /// получение информации о контрольных лицах из сервиса
        /// </summary>
        private IList<NContactInfoV2> GetControlPersonList_WithLogMessages(ControlPersonTaskClient mimelioClient, string debtorName, uint taskDataId)
        {
            AddLogMessage(StringTable.LoadingControlPersons(), debtorName);
            IList<NContactInfoV2> controlPersonList = null;
            try
            {
                // A null reply becomes an empty list, so only a failure returns null and the
                // caller can tell "no data" apart from an error.
                controlPersonList = mimelioClient.GetCofounders(taskDataId);

                if (controlPersonList == null)
                {
                    controlPersonList = new List<NContactInfoV2>();
                }

                if (controlPersonList.Count > 0)
                {
                    AddLogMessage(StringTable.ControlPersonsFound());
                }
                else
                {
                    // An empty list is still returned, so the caller stores nothing yet marks the
                    // task as loaded.
                    AddLogMessage(StringTable.RequestRetryNotice());
                }

                return controlPersonList;
            }
            catch (ControlPersonTaskDataException exception)
            {
                if (!string.IsNullOrEmpty(exception.TaskData.Error))
                {
                    AddErrorMessage(StringTable.ControlPersonListError(), exception.TaskData.Error);
                }
                else
                {
                    AddErrorMessage(StringTable.ControlPersonListError(), exception.Message);
                }
                // null keeps the procedure queued for the next poll round.
                return null;
            }
            catch (Exception exception)
            {
                AddErrorMessage(StringTable.ControlPersonListError(), exception.Message);
                return null;
            }
        }

        private Boolean AddControlPersonTask(DataTransferProcedureInfo transferInfo, IList<NContactInfoV2> controlPersonList)
        {
            String debtorName = transferInfo.DebtorInfo.ShortName;
            AddLogMessage(StringTable.FillingControlPersons(), debtorName);

            // Existing persons are read before the try, so a RelocationException from these two
            // calls is not caught by this method.
            var info = new ControlPersonRepository(DbConnectionManager.Connection, transferInfo.ManProcID);
            var manDebtorControlPersonList = info.GetAllPersons();

            try
            {
                foreach (NContactInfoV2 controlPerson in controlPersonList)
                {
                    // BirthPlace and Notes are where ContactInfo2DebtorInfo stores the INN and
                    // OGRN, so these checks find persons this code created before.
                    if (!string.IsNullOrEmpty(controlPerson.Inn) &&
                        manDebtorControlPersonList.FirstOrDefault(x => x.Member.BirthPlace == controlPerson.Inn) != null)
                    {// уже есть в процедуре
                        continue;
                    }
                    if (!string.IsNullOrEmpty(controlPerson.Ogrn) &&
                        manDebtorControlPersonList.FirstOrDefault(x => x.Member.Notes == controlPerson.Ogrn) != null)
                    {// уже есть в процедуре
                        continue;
                    }

                    MemberRecord debtorInfo = null;

                    // Looks up an existing member record by INN first, then by OGRN only if INN
                    // found nothing; the first match wins.
                    if (!string.IsNullOrEmpty(controlPerson.Inn))
                    {
                        debtorInfo = info.SearchRecords(controlPerson.Inn)?.FirstOrDefault();
                    }
                    if (!string.IsNullOrEmpty(controlPerson.Ogrn) && debtorInfo == null)
                    {
                        debtorInfo = info.SearchRecordsByCode(controlPerson.Ogrn)?.FirstOrDefault();
                    }

                    MeetingRecord person;
                    if (debtorInfo == null)
                    {
                        person = AddControlPersonNewDebtor(controlPerson);
                    }
                    else
                    {
                        person = AddControlPersonKnownDebtor(controlPerson, debtorInfo);
                    }

                    // The equivalence check runs only for newly built members. For a found record,
                    // the INN and OGRN checks above have already run.
                    if (debtorInfo == null && manDebtorControlPersonList.FirstOrDefault(x => info.ArePersonsEquivalent(person, x)) != null)
                    {// найден в процедуре
                        continue;
                    }

                    // A member without an id is created first and the new id written back before
                    // the person is inserted.
                    Nullable<Guid> ControlPersonMDId = person.Member.Id;
                    if (ControlPersonMDId == null)
                    {// не занесено в МД
                        ControlPersonMDId = info.CreateRecord(person.Member);
                        person.Member.Id = ControlPersonMDId;
                    }
                    info.InsertPerson(person);
                    var _ContactTypeString = person.Member.FirstName;
                    // Uses the three-part format when either extra name part is set; otherwise
                    // only FirstName is logged.
                    if (!string.IsNullOrEmpty(person.Member.MiddleName) || !string.IsNullOrEmpty(person.Member.LastName))
                    {
                        _ContactTypeString = string.Format(StringTable.CachedString710(), person.Member.FirstName, person.Member.MiddleName, person.Member.LastName);
                    }
                    AddLogMessage(StringTable.ControlPersonAdded(), _ContactTypeString);
                }
                AddLogMessage(StringTable.FillingCompleted());
                return true;
            }
            catch (RelocationException exc)
            {
                log.Error(StringTable.AddControlPersonErrorLog(), exc);
                AddErrorMessage(StringTable.NotSavedToDatabase());
                AddErrorMessage(StringTable.AddControlPersonError(), exc.Message);
                // Persons inserted before the failure stay in place. The false return keeps the
                // procedure queued for another round.
                return false;
            }
        }
        private MeetingRecord AddControlPersonNewDebtor(NContactInfoV2 controlPerson)
        {
            var debtorInf = ContactInfo2DebtorInfo(controlPerson);
            return AddControlPersonKnownDebtor(controlPerson, debtorInf);
        }
        private MeetingRecord AddControlPersonKnownDebtor(NContactInfoV2 controlPerson, MemberRecord debtorInfo)
        {
            MeetingRecord person;
            person = new MeetingRecord();
            person.Member = debtorInfo;

            person.Code = controlPerson.WorkPosition;
            person.Description = controlPerson.InformationSource;
            person.Remarks = controlPerson.WorkPositionChangeLog;

            // Dates are parsed by the contact's own GetDateTime. A null result leaves CreatedAt or
            // ClosedAt at its default.
            var _DateFrom = controlPerson.GetDateTime(controlPerson.DateFromStr);
            if (_DateFrom != null)
                person.CreatedAt = _DateFrom.Value;

            var _DateTo = controlPerson.GetDateTime(controlPerson.DateToStr);
            if (_DateTo != null)
                person.ClosedAt = _DateTo;

            person.Title = controlPerson.ItemsData;

            return person;
        }
        private MemberRecord ContactInfo2DebtorInfo(NContactInfoV2 controlPerson)
        {
            var debtorInfo = new MemberRecord();
            // For a person, Lastname, Firstname and Middlename go into FirstName, MiddleName and
            // LastName in that order. An organisation keeps only Name, in FirstName.
            if (controlPerson.ContactType == NContactTypes.Person)
            {
                debtorInfo.FirstName = controlPerson.Lastname;
                debtorInfo.MiddleName = controlPerson.Firstname;
                debtorInfo.LastName = controlPerson.Middlename;
            }
            else
            {
                debtorInfo.FirstName = controlPerson.Name;
            }
            // IsActive is true only for the person contact type.
            debtorInfo.IsActive = controlPerson.ContactType == NContactTypes.Person;
            // INN and OGRN go into BirthPlace and Notes, the fields that AddControlPersonTask's
            // duplicate checks compare.
            debtorInfo.BirthPlace = controlPerson.Inn;
            debtorInfo.Notes = controlPerson.Ogrn;

            return debtorInfo;
        }
    }
}
