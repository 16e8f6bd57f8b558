/*
 * Links stored demand records to EFRSB messages of the same debtor and writes each matched
 * message's number, publish date and identity back to the database. Each of the three public sync
 * methods loads the whole candidate set once through GetData, then walks the given procedures,
 * reporting progress through the supplied callbacks. Each picks its matches in a different way: by
 * the court act kind tied to the procedure type, by termination-type court acts, or by meeting
 * message type. Where a demand and a related procedure or meeting record change together, both
 * updates share one transaction on the shared connection. A failure for any procedure ends that
 * sync run, which reports one error message and logs the exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;
using Newtonsoft.Json;
using OBVEVO.DataExchange;
using OBVEVO.Domain.CreditorMeetings;
using App.Data4;
using App.Efrsb.CreditorReport;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace App.CreditorDemands
{
    /// <summary>
    /// Сопоставление потребностей с сообщениями ЕФРСБ.
    /// </summary>
    internal class EfrsbSync
    {
        /// <summary>
        /// Pairs every demand with every message of the same debtor published strictly after the
        /// demand's need-occurrence date and strictly before its estimated date. Only demands whose
        /// message number is not yet filled are kept, so a demand that has received a number drops
        /// out of later runs. One demand can come back several times: a demand with a window from 1
        /// to 31 March and two messages of that debtor published on 10 and 20 March yields two rows
        /// with the same ed.Id.
        /// </summary>
        private const string SelectDemandsQuery = @"SELECT ed.Id AS ed_id, ed.manager_procedure_id AS ed_manager_procedure_id, ed.item_id AS ed_item_id, ed.message_type AS ed_message_type, ed.date_need_occurrence AS ed_date_need_occurrence, ed.date_estimated AS ed_date_estimated, em.message_number AS em_message_number, em.publish_date AS em_publish_date, em.message_guid AS em_message_guid, em.message_type AS em_message_type, em.arbitral_decree_type AS em_arbitral_decree_type FROM ElrolorMessages AS em INNER JOIN EfrsbDemand AS ed ON em.debtor_id = ed.debtor_id WHERE ed.date_need_occurrence < em.publish_date AND em.publish_date < ed.date_estimated AND (ed.message_number is null or '' = ed.message_number)";
        /// <summary>
        /// Read by GetMessageWithJson to fetch the serialized meeting that SetMessageNumber edits.
        /// </summary>
        private const string SelectMeetingJsonQuery = @"SELECT json FROM Assembly WHERE assembly_id=@assembly_id";
        /// <summary>
        /// Run by UpdateDemand. It writes the matched message's number, date and identity onto one
        /// demand row, found by its id.
        /// </summary>
        private const string UpdateDemandQuery = @"UPDATE EfrsbDemand SET message_number=@message_number, message_date=@message_date, message_efrsb_identity=@message_efrsb_identity WHERE id=@id";
        /// <summary>
        /// Run by UpdateManagerProcedure inside the same transaction as UpdateDemand when SetDate
        /// stores a match.
        /// </summary>
        private const string UpdateManagerProcedureQuery = @"UPDATE ManagerProcedure SET fedresurs_number=@fedresurs_number, fedresurs_date=@fedresurs_date WHERE manproc_id=@manproc_id";
        /// <summary>
        /// Run by UpdateMeetingJson to store the edited meeting back into the Assembly row it was
        /// read from.
        /// </summary>
        private const string UpdateMeetingJsonQuery = @"UPDATE Assembly SET json=@json WHERE assembly_id=@assembly_id";

        /// <summary>
        /// Дата Обнаружения Потребности и Дата Расчетная
        /// </summary>
        public static void SyncProcedures(List<DataTransferProcedureInfo> infos, Action setprogress, Action<string> addmessage, Action<string> adderrormessage)
        {
            // The data load and the whole loop sit in this try, so a failure for any procedure
            // stops the remaining ones. The caller gets one generic error message, and the
            // exception goes to the log.
            try
            {
                // With no procedures or no candidate rows there is nothing to do, and setprogress
                // is never called.
                if (!infos.Any())
                    return;

                // The candidate set is loaded once and reused for every procedure, so matches are
                // found in memory rather than by one query per procedure.
                var data = GetData();
                if (!data.Any())
                    return;

                int count = 0;
                foreach (var info in infos)
                {
                    // Progress advances once per procedure before its work starts, including
                    // procedures that are later skipped.
                    setprogress();
                    count = count + 1;
                    // count is the 1-based position shown in the message; the third procedure
                    // reports 3.
                    addmessage(string.Format(StringTable.LocalText599(), count, info.ProcType, info.DebtorInfo.ShortName));

                    // Picks the row for this procedure whose court act kind fits the procedure's
                    // type. A procedure with no such row is reported and skipped.
                    var item = GetItem(data, info.ManProcID, info.ProcedureId);

                    if (item == null)
                    {
                        addmessage(string.Format(StringTable.LocalText600(), info.ProcType, info.DebtorInfo.ShortName));
                        continue;
                    }

                    // SetDate writes both the demand row and the procedure row. Its exceptions
                    // reach the catch below and end the loop.
                    SetDate(item);

                    addmessage(string.Format(StringTable.LocalText601(), info.ProcType, info.DebtorInfo.ShortName));
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText602();
                adderrormessage(message);
                log.Error((object)message, ex);
            }
        }

        /// <summary>
        /// Номер и дата сообщения ЕФРСБ для потребностей, найденных по виду судебного акта.
        /// </summary>
        public static void SyncProceduresByType(List<DataTransferProcedureInfo> infos, Action setprogress, Action<string> addmessage, Action<string> adderrormessage)
        {
            // Same flow as SyncProcedures, except that only termination-type court acts count as a
            // match and only the demand row is updated.
            try
            {
                if (!infos.Any())
                    return;

                var data = GetData();
                if (!data.Any())
                    return;

                int count = 0;
                foreach (var info in infos)
                {
                    setprogress();
                    count = count + 1;
                    addmessage(string.Format(StringTable.LocalText603(), count, info.ProcType, info.DebtorInfo.ShortName));

                    var item = GetItemByStatus(data, info.ManProcID, info.ProcedureId);

                    if (item == null)
                    {
                        addmessage(string.Format(StringTable.LocalText604(), info.ProcType, info.DebtorInfo.ShortName));
                        continue;
                    }

                    // A null transaction makes the update run on its own. ManagerProcedure is left
                    // unchanged here, unlike the path through SetDate.
                    UpdateDemand(item, null);

                    addmessage(string.Format(StringTable.LocalText605(), info.ProcType, info.DebtorInfo.ShortName));
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText606();
                adderrormessage(message);
                log.Error((object)message, ex);
            }
        }

        /// <summary>
        /// Найти элемент в коллекции.
        /// </summary>
        /// <param name="collection">Коллекция.</param>
        /// <param name="managerProcedureId">Идентификатор процедуры.</param>
        /// <param name="procedureId">Идентификатор процедуры для определения её типа.</param>
        static SubLevelContainer GetItem(List<SubLevelContainer> collection, Guid managerProcedureId, Guid procedureId)
        {
            // Null or empty input yields null, which the callers report as no match.
            if (collection == null || !collection.Any()) return null;

            // The procedure type comes from procedureId; managerProcedureId only filters rows.
            var procedureType = RecordHelper.FindAssetType(procedureId, null);
            var courtActKind = GetCourtActKind(procedureType);
            // Several messages can fit the same procedure and kind. Only the first in reader order
            // is taken, and the others are not used.
            return
                collection
                    .Where(x => x.Record.ManagerProcedureId == managerProcedureId && x.Details.ArbitralDecreeType == courtActKind)
                    .FirstOrDefault();
        }

        /// <summary>
        /// Найти элемент в коллекции по виду судебного акта о завершении.
        /// </summary>
        /// <param name="collection">Коллекция.</param>
        /// <param name="managerProcedureId">Идентификатор процедуры.</param>
        /// <param name="procedureId">Идентификатор процедуры для определения её типа.</param>
        static SubLevelContainer GetItemByStatus(List<SubLevelContainer> collection, Guid managerProcedureId, Guid procedureId)
        {
            if (collection == null || !collection.Any()) return null;

            var procedureType = RecordHelper.FindAssetType(procedureId, null);
            // A row matches if its court act kind is TerminateProceedings or the secondary kind.
            // The secondary kind is the CourtActKind with numeric value 21 for Restructuring
            // procedures and 25 for every other procedure type.
            var primaryKind = CourtActKind.TerminateProceedings;
            var secondaryKind = (CourtActKind)(procedureType == RecordHelper.OwnershipType2.Restructuring ? 21 : 25);
            return
                collection
                    .Where(x => x.Record.ManagerProcedureId == managerProcedureId
                        && (x.Details.ArbitralDecreeType == primaryKind || x.Details.ArbitralDecreeType == secondaryKind))
                    .FirstOrDefault();
        }

        /// <summary>
        /// Установить значения измененного объекта.
        /// </summary>
        static void SetDate(SubLevelContainer demand)
        {
            try
            {
                // Loads the stored procedure row. If none is found, nothing is written and no
                // error is raised.
                var row = ProcedureService.LoadByIdentifier(demand.Record.ManagerProcedureId).ManagerProcedure.FirstOrDefault();
                if (row == null)
                    return;

                // The number is copied even when it is null. The date is replaced only when the
                // message has one; otherwise the row keeps its loaded date, and that is the date
                // UpdateManagerProcedure writes.
                row.TextValue15 = demand.Details.Number;
                if (demand.Details.PublishDate.HasValue)
                    row.DateValue12 = demand.Details.PublishDate.Value;

                SaveProcedure(demand, row);
            }
            catch (Exception ex)
            {
                // The exception is logged here and wrapped again. It is logged a second time by
                // SyncProcedures, whose loop then stops.
                var message = StringTable.LocalText607();
                log.Error((object)message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Обновить данные об EfrsbDemand и ManagerProcedure в БД.
        /// </summary>
        static void SaveProcedure(SubLevelContainer demand, ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            // Declared outside the try so the catch can roll back only when BeginTransaction
            // returned a transaction.
            IDbTransaction transaction = null;

            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction();

                // Both updates are bound to one transaction, so a failure in the procedure update
                // also undoes the demand update.
                UpdateDemand(demand, transaction);
                UpdateManagerProcedure(row, transaction);

                transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction != null)
                    transaction.Rollback();
                var message = StringTable.LocalText607();
                log.Error((object)message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Вид судебного акта, соответствующий типу процедуры.
        /// </summary>
        static CourtActKind GetCourtActKind(RecordHelper.OwnershipType2 procedureType)
        {
            // Maps each procedure type to the court act kind that GetItem looks for; a
            // CompetitionSimplified procedure, for example, matches DeclareLiquidation messages.
            // Types not listed fall back to Unspecified.
            switch (procedureType)
            {
                case RecordHelper.OwnershipType2.Observation:
                case RecordHelper.OwnershipType2.ObservationLegacy:
                    return CourtActKind.IntroduceObservation;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Competition:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.CompetitionSimplified:
                    return CourtActKind.DeclareLiquidation;
                case RecordHelper.OwnershipType2.ExternalManagement:
                case RecordHelper.OwnershipType2.FinancialRecovery:
                    return CourtActKind.IntroduceExternalManagement;
                case RecordHelper.OwnershipType2.Restructuring:
                    return CourtActKind.IndividualRestructuring;
                case RecordHelper.OwnershipType2.AssetSale:
                case RecordHelper.OwnershipType2.AssetSaleLegacy:
                    return CourtActKind.IndividualAssetSale;
                default:
                    return CourtActKind.Unspecified;
            }
        }

        /// <summary>
        /// Добавить в РСМ данные из ЕФРСБ: номер и дату публикации сообщения.
        /// </summary>
        public static void SyncProceduresGrouped(List<DataTransferProcedureInfo> infos, Action setprogress, Action<string> addmessage, Action<string> adderrormessage)
        {
            try
            {
                if (!infos.Any())
                    return;

                // As in the other sync methods, an empty candidate set ends the run before any
                // progress is reported.
                var data = GetData();
                if (!data.Any())
                    return;

                int count = 0;
                foreach (var info in infos)
                {
                    setprogress();
                    count = count + 1;
                    addmessage(string.Format(StringTable.LocalText608(), count, info.ProcType, info.DebtorInfo.ShortName));

                    // Only this procedure's meeting-type demands are considered; court act kind
                    // plays no role in this path.
                    var items = GetMeetingItems(data, info.ManProcID);
                    if (!items.Any())
                    {
                        // A procedure with no meeting demands in the window is reported and
                        // skipped.
                        addmessage(string.Format(StringTable.LocalText614(), info.ProcType, info.DebtorInfo.ShortName));
                        continue;
                    }

                    // Grouping by demand id finds the demands that the query paired with more than
                    // one message.
                    var groups = items.GroupBy(x => x.Record.Id);
                    var duplicatedIds = new List<Guid>();

                    // Each demand id is handled once. The first row of a duplicated id reports it
                    // and records the id, and later rows with that id are skipped.
                    foreach (var item in items)
                    {
                        if (duplicatedIds.Contains(item.Record.Id))
                            continue;

                        // item comes from items, so its group exists. The null branch would count
                        // it as a single row.
                        var group = groups.FirstOrDefault(g => g.Key == item.Record.Id);
                        var groupCount = group == null ? 1 : group.Count();

                        // Ambiguous demands are not written. With two messages in one window,
                        // groupCount is 2 and the error names the debtor, procedure type, window
                        // dates, count with its plural noun form, and message type; neither
                        // message is stored.
                        if (groupCount > 1)
                        {
                            duplicatedIds.Add(item.Record.Id);
                            adderrormessage(string.Format(StringTable.LocalText609(),
                                info.DebtorInfo.ShortName,
                                info.ProcType,
                                item.Record.DateNeedOccurrence.ToShortDateString(),
                                item.Record.DateEstimated.ToShortDateString(),
                                groupCount,
                                PluralForm.ChooseForm(groupCount, StringTable.LocalText610(), StringTable.LocalText611(), StringTable.LocalText612()),
                                GetMessageTypeDescription(item.Record.MessageType)));
                        }
                        else
                        {
                            // Exactly one message matched this demand, so its number and date go
                            // into the meeting and the demand.
                            SetMessageNumber(item);
                        }
                    }

                    // The completion message is sent even when some demands of this procedure were
                    // reported as ambiguous.
                    addmessage(string.Format(StringTable.LocalText613(), info.ProcType, info.DebtorInfo.ShortName));
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText615();
                adderrormessage(message);
                log.Error((object)message, ex);
            }
        }

        /// <summary>
        /// Описание типа сообщения ЕФРСБ.
        /// </summary>
        public static string GetMessageTypeDescription(EfrsbMessageType type)
        {
            // Gives display text for the meeting message types; any other type gives an empty
            // string.
            switch (type)
            {
                case EfrsbMessageType.CreditorsMeeting:
                    return StringTable.LocalText616();
                case EfrsbMessageType.CreditorsMeetingResults:
                    return StringTable.LocalText617();
                case EfrsbMessageType.WorkersMeeting:
                    return StringTable.LocalText618();
                case EfrsbMessageType.WorkersMeetingResults:
                    return StringTable.LocalText619();
                case EfrsbMessageType.CommitteeMeeting:
                    return StringTable.LocalText620();
                case EfrsbMessageType.CommitteeMeetingResults:
                    return StringTable.LocalText621();
                case EfrsbMessageType.ParticipantsMeeting:
                    return StringTable.LocalText622();
                case EfrsbMessageType.ParticipantsMeetingResults:
                    return StringTable.LocalText623();
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Относится ли сообщение к собраниям.
        /// </summary>
        static bool IsMeetingMessage(EfrsbMessageType type)
        {
            // The same eight meeting types that GetMessageTypeDescription describes.
            // GetMeetingItems uses this to limit the grouped sync to meeting demands.
            return type == EfrsbMessageType.CreditorsMeeting
                || type == EfrsbMessageType.CreditorsMeetingResults
                || type == EfrsbMessageType.WorkersMeeting
                || type == EfrsbMessageType.WorkersMeetingResults
                || type == EfrsbMessageType.CommitteeMeeting
                || type == EfrsbMessageType.CommitteeMeetingResults
                || type == EfrsbMessageType.ParticipantsMeeting
                || type == EfrsbMessageType.ParticipantsMeetingResults;
        }

        /// <summary>
        /// Найти сообщения о собраниях по идентификатору процедуры.
        /// </summary>
        /// <param name="collection">Данные из ЕФРСБ.</param>
        /// <param name="manProcID">Идентификатор процедуры.</param>
        static List<SubLevelContainer> GetMeetingItems(List<SubLevelContainer> collection, Guid manProcID)
        {
            var result = new List<SubLevelContainer>();

            if (collection == null || !collection.Any())
                return result;

            // Filters on the demand's own message type; GetData has already kept only rows where
            // it equals the message's type.
            return collection
                .Where(x => x.Record.ManagerProcedureId == manProcID && IsMeetingMessage(x.Record.MessageType))
                .ToList();
        }

        /// <summary>
        /// Внести данные в объект.
        /// </summary>
        static void SetMessageNumber(SubLevelContainer demand)
        {
            // A demand without an item id has no meeting to update and is skipped without a
            // message.
            if (!demand.Record.ItemId.HasValue)
                return;

            try
            {
                // ItemId is used as the Assembly id whose json column holds the meeting.
                var sm = GetMessageWithJson(demand.Record.ItemId.Value);

                // A missing row or a null json column gives an empty string, and then nothing is
                // written, not even the demand.
                if (string.IsNullOrEmpty(sm)) return;

                var meeting = JsonConvert.DeserializeObject<Meeting>(sm);

                // Results messages fill the results number and date; the other meeting messages
                // fill the announcement fields. Because GetData requires equal types, checking
                // Details here gives the same answer as checking Record.
                if (IsStateInformMessageOrInformResultsMessage(demand.Details.MessageType))
                {
                    meeting.ResultsNumberMessageEFRSB = demand.Details.Number;
                    meeting.ResultsPublicationDateEFRSB = demand.Details.PublishDate;
                }
                else
                {
                    meeting.NumberMessageEFRSB = demand.Details.Number;
                    meeting.PublicationDateEFRSB = demand.Details.PublishDate;
                }

                // The whole edited meeting is serialized again and replaces the stored text.
                sm = JsonConvert.SerializeObject(meeting);

                SaveMeeting(demand, sm);
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText607();
                log.Error((object)message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Обновить данные в БД.
        /// </summary>
        static void SaveMeeting(SubLevelContainer demand, string sm)
        {
            // Declared outside the try so the catch rolls back only a transaction that was
            // actually begun.
            IDbTransaction transaction = null;

            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction();

                // The demand and the meeting JSON change in one transaction, so a failure in
                // either leaves both as they were.
                UpdateDemand(demand, transaction);

                // ItemId has a value here because SetMessageNumber returns earlier when it has
                // none.
                UpdateMeetingJson(demand.Record.ItemId.Value, sm, transaction);

                transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction != null)
                    transaction.Rollback();
                var message = StringTable.LocalText607();
                log.Error((object)message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Является ли сообщение сообщением о результатах собрания.
        /// </summary>
        static bool IsStateInformMessageOrInformResultsMessage(EfrsbMessageType type)
        {
            // The four results types only; announcement types fall through to false.
            return type == EfrsbMessageType.CreditorsMeetingResults
                || type == EfrsbMessageType.WorkersMeetingResults
                || type == EfrsbMessageType.CommitteeMeetingResults
                || type == EfrsbMessageType.ParticipantsMeetingResults;
        }

        /// <summary>
        /// Найти данные из ЕФРСБ.
        /// </summary>
        static List<SubLevelContainer> GetData()
        {
            try
            {
                var result = new List<SubLevelContainer>();

                // Runs on the shared connection without a transaction. The reader is closed before
                // the type filter below runs.
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = SelectDemandsQuery;

                    // Each row becomes one container, so a demand paired with several messages
                    // appears several times.
                    using (var reader = command.ExecuteReader())
                        while (reader.Read())
                            result.Add(GetContainerFromReader(reader));

                    // Rows whose demand type differs from the message's type are dropped here
                    // rather than in SQL.
                    return result.Where(x => x.Record.MessageType == x.Details.MessageType).ToList();
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText625();
                log.Error((object)message, ex);
                // Wrapped as DataAccessException and rethrown; the sync methods' catch blocks
                // report it.
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Создать из данных извлеченных из ЕФРСБ обертку.
        /// </summary>
        static SubLevelContainer GetContainerFromReader(IDataReader reader)
        {
            // Fields are filled by column name, so column order in the query does not matter. Each
            // name is compared with string-table entries, the first equal entry decides which
            // property gets the value, and names with no match are ignored.
            var container = new SubLevelContainer();

            for (var i = 0; i < reader.FieldCount; i++)
            {
                // A NULL column is skipped, so the property keeps whatever value the new container
                // starts with.
                if (reader.IsDBNull(i))
                    continue;

                var name = reader.GetName(i);

                if (name == StringTable.LocalText626())
                    container.Record.Id = reader.GetGuid(i);
                else if (name == StringTable.LocalText627())
                    container.Record.ManagerProcedureId = reader.GetGuid(i);
                else if (name == StringTable.LocalText628())
                    container.Record.ItemId = reader.GetGuid(i);
                else if (name == StringTable.LocalText629())
                {
                    // The type is read as a 16-bit integer and parsed from its decimal text.
                    // Enum.TryParse accepts any numeric text this way, even one with no named
                    // member, and its result is not checked.
                    var typeValue = reader.GetInt16(i);
                    EfrsbMessageType messageType;
                    Enum.TryParse(typeValue.ToString(), out messageType);
                    container.Record.MessageType = messageType;
                }
                else if (name == StringTable.LocalText630())
                    container.Record.DateNeedOccurrence = reader.GetDateTime(i);
                else if (name == StringTable.LocalText631())
                    container.Record.DateEstimated = reader.GetDateTime(i);
                else if (name == StringTable.LocalText632())
                    container.Details.Number = reader.GetString(i);
                else if (name == StringTable.LocalText633())
                {
                    // The same conversion for the court act kind that GetItem and GetItemByStatus
                    // compare.
                    var typeValue = reader.GetInt16(i);
                    CourtActKind arbitralDecreeType;
                    Enum.TryParse(typeValue.ToString(), out arbitralDecreeType);
                    container.Details.ArbitralDecreeType = arbitralDecreeType;
                }
                else if (name == StringTable.LocalText634())
                    container.Details.MessageTypeText = reader.GetString(i);
                else if (name == StringTable.LocalText635())
                    container.Details.PublishDate = reader.GetDateTime(i);
                else if (name == StringTable.LocalText636())
                    container.Details.MessageGuid = reader.GetGuid(i);
            }

            return container;
        }

        /// <summary>
        /// Найти значение json из Assembly по его идентификатору.
        /// </summary>
        /// <param name="meetingId">Значение поля assembly_id.</param>
        static string GetMessageWithJson(Guid meetingId)
        {
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = SelectMeetingJsonQuery;
                    // UpdateMeetingJson uses the same string-table entry as the name of the id
                    // parameter.
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText638(), meetingId, DbType.Guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Returns the first non-null json value. An id with no row, or only null
                        // values, gives an empty string, which SetMessageNumber treats as nothing
                        // to do.
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                                return reader.GetString(0);
                        }
                    }

                    return string.Empty;
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText639();
                log.Error((object)message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Обновить данные об EfrsbDemand в БД.
        /// </summary>
        static void UpdateDemand(SubLevelContainer demand, IDbTransaction transaction)
        {
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = UpdateDemandQuery;

                    // A null transaction, as passed by SyncProceduresByType, runs the update on
                    // its own.
                    command.Transaction = transaction;

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText641(), demand.Details.Number, DbType.String);

                    // A missing date or identity is sent as DBNull, so those columns become NULL.
                    if (demand.Details.PublishDate.HasValue)
                        DbAdapterHelper.AddParameter(command, StringTable.LocalText642(), demand.Details.PublishDate, DbType.DateTime);
                    else
                        DbAdapterHelper.AddParameter(command, StringTable.LocalText642(), DBNull.Value, DbType.DateTime);

                    if (demand.Details.MessageGuid.HasValue)
                        DbAdapterHelper.AddParameter(command, StringTable.LocalText643(), demand.Details.MessageGuid, DbType.Guid);
                    else
                        DbAdapterHelper.AddParameter(command, StringTable.LocalText643(), DBNull.Value, DbType.Guid);

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText644(), demand.Record.Id, DbType.Guid);

                    // The affected row count is not checked, so an id with no row gives no error.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText645();
                log.Error((object)message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Обновить номер и дату сообщения в ManagerProcedure.
        /// </summary>
        static void UpdateManagerProcedure(ManagerProcedureDataSet.ManagerProcedureRow row, IDbTransaction transaction)
        {
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = UpdateManagerProcedureQuery;

                    command.Transaction = transaction;

                    // Values come from the row SetDate changed; the date is written even when
                    // SetDate kept the stored one.
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText647(), row.TextValue15, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText648(), row.DateValue12, DbType.DateTime);
                    // The row to update is chosen by IdentifierValue4 of the loaded row, not by
                    // the demand's procedure id.
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), row.IdentifierValue4, DbType.Guid);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                var message = StringTable.LocalText650();
                log.Error((object)message, ex);
                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// Обновить json собрания в Assembly.
        /// </summary>
        static void UpdateMeetingJson(Guid meetingId, string json, IDbTransaction transaction)
        {
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = UpdateMeetingJsonQuery;

                    command.Transaction = transaction;

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText652(), json, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText638(), meetingId, DbType.Guid);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Uses the same string-table entry as the failure text in UpdateManagerProcedure.
                var message = StringTable.LocalText650();

                log.Error((object)message, ex);

                throw new DataAccessException(message, ex);
            }
        }

        /// <summary>
        /// One logger shared by all static methods; every catch block logs before it rethrows or
        /// reports.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(EfrsbSync));
    }
}
