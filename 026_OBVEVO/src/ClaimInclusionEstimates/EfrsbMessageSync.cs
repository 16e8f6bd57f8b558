using EmailAndPropertyEstimates;
using Interop.Elrolor.Model;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.DataExchange;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using static OBVEVO.Data.DBCommon;
using static OBVEVO.Data.ManagerProcedureDS;

namespace ClaimInclusionEstimates
{
    /// <summary>
    /// Every member is static, and the logger is the only state it holds.
    /// </summary>
    class EfrsbMessageSync
    {
    /// <summary>Объявления ЕФРСБ</summary>
    private const string NotUpdatedDemandsQuery = "SELECT ed.Id AS ed_id, ed.manager_procedure_id AS ed_manager_procedure_id, ed.item_id AS ed_item_id, ed.message_type AS ed_message_type, ed.date_need_occurrence AS ed_date_need_occurrence, ed.date_estimated AS ed_date_estimated, em.message_number AS em_message_number, em.publish_date AS em_publish_date, em.message_guid AS em_message_guid, em.message_type AS em_message_type, em.arbitral_decree_type AS em_arbitral_decree_type FROM ElrolorMessages AS em INNER JOIN EfrsbDemand AS ed ON em.debtor_id = ed.debtor_id WHERE ed.date_need_occurrence < em.publish_date AND em.publish_date < ed.date_estimated AND (ed.message_number is null or '' = ed.message_number)";
    /// <summary>Получить собрание</summary>
    private const string MeetingJsonQuery = "SELECT json FROM Assembly WHERE assembly_id=@assembly_id";
    /// <summary>Обновление данных объявлений ЕФРСБ</summary>
    private const string UpdateDemandQuery = "UPDATE EfrsbDemand SET message_number=@message_number, message_date=@message_date, message_efrsb_identity=@message_efrsb_identity WHERE id=@id";
    /// <summary>Обновление данных о собрании</summary>
    private const string UpdateManagerProcedureQuery = "UPDATE ManagerProcedure SET fedresurs_number=@fedresurs_number, fedresurs_date=@fedresurs_date WHERE manproc_id=@manproc_id";
    /// <summary>Обновление собрания</summary>
    private const string UpdateMeetingJsonQuery = "UPDATE Assembly SET json=@json WHERE assembly_id=@assembly_id";
    /// <summary>Лог</summary>
    private static readonly ILog Log = LogManager.GetLogger(typeof(EfrsbMessageSync));
    /// <summary>Учесть объявления ЕФРСБ о введении процедуры в свойствах процедуры</summary>
    /// <param name="dataTransferProcedureInfos">Список процедур, по которым необходима сверка состояний.</param>
    public static void ApplyProcedureStartMessages(List<DataTransferProcedureInfo> dataTransferProcedureInfos, Action totalDelegate, Action<string> SetStatusText, Action<string> SetErrorStatusText)
        {
            // Any exception below, including one thrown while writing a single procedure, ends the
            // whole pass: it is logged and shown through SetErrorStatusText but not rethrown, so
            // later procedures in the list wait for another run.
            try
            {
                // An empty list returns before any database query runs; a null list throws here
                // and lands in the catch below.
                if (!dataTransferProcedureInfos.Any())
                    return;

                // Loaded once for the whole pass, so the list is a snapshot: a pair written in
                // this loop stays in the list, but its demand row no longer has an empty
                // message_number and is left out of the next snapshot.
                List<EfrsbExchange> efrsbDemandInfos = GetEfrsbNotUpdate();
                if (!efrsbDemandInfos.Any())
                    return;

                // Running number shown in the status text; the first procedure is shown as 1.
                int row = 0;

                foreach (DataTransferProcedureInfo dataTransferProcedureInfo in dataTransferProcedureInfos)
                {
                    // Progress tick, raised once per procedure before matching, whether or not a
                    // message is found.
                    totalDelegate.Invoke();
                    row++;
                    SetStatusText($"{row}) Добавляем параметры опубликованного сообщения о введении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"..");

                    // Takes the first snapshot pair for this ManProcID whose message carries the
                    // decree type that opens this kind of procedure; ProcedureId is used only to
                    // look up the procedure type.
                    EfrsbExchange efrsbDemandInfo = GetMessageRecord(efrsbDemandInfos, dataTransferProcedureInfo.ManProcID, dataTransferProcedureInfo.ProcedureId);

                    if (efrsbDemandInfo == null)
                    {
                        // A procedure with no matching pair is only reported; nothing is written
                        // for it.
                        SetStatusText($"..Не удалось обнаружить сообщения о введении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                        continue;
                    }

                    // Writes the demand row and the procedure's fedresurs fields together. If the
                    // ManagerProcedure row is not found, nothing is written and the demand keeps
                    // its empty number, yet the next line still reports completion.
                    UpdateEfrsbDemandRecord(efrsbDemandInfo);
                    SetStatusText($"..Завершили добавление параметров опубликованного сообщения о введении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                }
            }
            catch (Exception ex)
            {
                // The exception details go only to the log; the status shows this fixed text.
                string message = "Произошла ошибка во время учёта объявлений ЕФРСБ в свойствах процедуры";
                SetErrorStatusText(message);
                Log.Error(message, ex);
            }
        }

        /// <summary>Учесть объявления ЕФРСБ о завершении процедуры</summary>
        /// <param name="dataTransferProcedureInfos">Список процедур, по которым необходима сверка состояний.</param>
        public static void ApplyProcedureEndMessages(List<DataTransferProcedureInfo> dataTransferProcedureInfos, Action totalDelegate, Action<string> SetStatusText, Action<string> SetErrorStatusText)
        {
            // Same error handling as the start pass: the first failure ends the loop and is
            // reported, not rethrown.
            try
            {
                if (!dataTransferProcedureInfos.Any())
                    return;

                // Uses the same snapshot query as the start and meeting passes; only the
                // decree-type filter below selects end messages.
                List<EfrsbExchange> efrsbDemandInfos = GetEfrsbNotUpdate();
                if (!efrsbDemandInfos.Any())
                    return;

                int row = 0;

                foreach (DataTransferProcedureInfo dataTransferProcedureInfo in dataTransferProcedureInfos)
                {
                    totalDelegate.Invoke();
                    row++;
                    SetStatusText($"{row}) Добавляем параметры опубликованного сообщения о завершении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"..");

                    // Accepts a pair whose message carries ArbitralDecree8 or a second decree type
                    // chosen by procedure type; the first such pair in reader order wins.
                    EfrsbExchange efrsbDemandInfo = GetMessageRecordForFinishProcedure(efrsbDemandInfos, dataTransferProcedureInfo.ManProcID, dataTransferProcedureInfo.ProcedureId);

                    if (efrsbDemandInfo == null)
                    {
                        SetStatusText($"..Не удалось обнаружить сообщения о завершении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                        continue;
                    }

                    // Only the EfrsbDemand row is updated, and the null transaction means the
                    // command is not enlisted in one; unlike the start pass, the ManagerProcedure
                    // fedresurs fields are not touched.
                    UpdateRecord(efrsbDemandInfo, null);
                    SetStatusText($"..Завершили добавление параметров опубликованного сообщения о завершении процедуры для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка во время учета объявлений ЕФРСБ о завершении процедуры";
                SetErrorStatusText(message);
                Log.Error(message, ex);
            }
        }

        /// <summary>
        /// Получить ссылку на запись для обновления с учётом параметров
        /// </summary>
        /// <param name="efrsbDemandInfos">Список объявлений о собраниях.</param>
        /// <param name="manProcId">Идентификатор производства.</param>
        /// <param name="procId">Идентификатор процедуры.</param>
        /// <returns>Обновляемая запись.</returns>
        private static EfrsbExchange GetMessageRecord(List<EfrsbExchange> efrsbDemandInfos, Guid manProcId, Guid procId)
        {
            // A null or empty list yields null, which the caller reports as no message found.
            if (efrsbDemandInfos?.Any() != true)
                return null;

            // The procedure type is read from the database through DBCommon on each call, once per
            // procedure.
            ManagerProcedureType type = DBCommon.GetProcedureType(procId, null);
            // For example, an Observation or ObservationNew procedure maps to ArbitralDecree11, so
            // only pairs whose demand belongs to manProcId and whose message has that decree type
            // qualify.
            ArbitralDecreeType arbitralDecreeType = GetArbitralDecreeType(type);
            // The SQL has no ORDER BY, so when several pairs match, the database's row order
            // decides which one FirstOrDefault returns.
            return efrsbDemandInfos.Where(info => info.EfrsbDemand.ManagerProcedureId == manProcId && info.ElrolorMessages.EfrsbArbitralDecreeType == arbitralDecreeType).FirstOrDefault();
        }

        /// <summary>
        /// Получить ссылку на запись для обновления с учётом параметров
        /// </summary>
        /// <param name="efrsbDemandInfos">Список объявлений о собраниях.</param>
        /// <param name="manProcId">Идентификатор производства.</param>
        /// <param name="procId">Идентификатор процедуры.</param>
        /// <returns>Обновляемая запись.</returns>
        private static EfrsbExchange GetMessageRecordForFinishProcedure(List<EfrsbExchange> efrsbDemandInfos, Guid manProcId, Guid procId)
        {
            // A null or empty list yields null, which the caller reports as not found.
            if (efrsbDemandInfos?.Any() != true)
                return null;

            ManagerProcedureType type = DBCommon.GetProcedureType(procId, null);
            // ArbitralDecree8 is accepted for every procedure type.
            ArbitralDecreeType finishArbitralDecreeType = ArbitralDecreeType.ArbitralDecree8;
            // The second accepted type depends only on whether the procedure is DebtRestructuring.
            // DebtRestructuring accepts 8 or 21; every other type, including one with no mapping,
            // accepts 8 or 25.
            ArbitralDecreeType arbitralDecreeType = type == ManagerProcedureType.DebtRestructuring ? ArbitralDecreeType.ArbitralDecree21 : ArbitralDecreeType.ArbitralDecree25;
            // When several pairs match, the first in reader order is taken, as in the start
            // lookup.
            return efrsbDemandInfos.Where(info => info.EfrsbDemand.ManagerProcedureId == manProcId && (info.ElrolorMessages.EfrsbArbitralDecreeType == finishArbitralDecreeType || info.ElrolorMessages.EfrsbArbitralDecreeType == arbitralDecreeType)).FirstOrDefault();
        }

        /// <summary>
        /// Получить записи об объявлениях о собраниях для производства
        /// </summary>
        /// <param name="efrsbDemandInfos">Список объявлений о собраниях.</param>
        /// <param name="manProcId">Идентификатор производства.</param>
        /// <returns>Обновляемые записи.</returns>
        private static List<EfrsbExchange> GetMessageRecord(List<EfrsbExchange> efrsbDemandInfos, Guid manProcId)
        {
            // Returns a list instead of one record because the caller checks each demand for
            // several messages; an empty list, never null, is returned for empty input.
            List<EfrsbExchange> result = new List<EfrsbExchange>();
            if (efrsbDemandInfos?.Any() != true)
                return result;

            // Keeps every pair of this production whose demand type is one of the eight meeting
            // types. A demand joined to several messages appears once per message.
            return efrsbDemandInfos.Where(info => info.EfrsbDemand.ManagerProcedureId == manProcId && IsMeetingMessageType(info.EfrsbDemand.MessageType)).ToList();
        }

        /// <summary>
        /// Обновлять параметры процедуры
        /// </summary>
        /// <param name="efrsbDemandInfo">Данные о запросе и ответу из ЕФРСБ.</param>
        private static void UpdateEfrsbDemandRecord(EfrsbExchange efrsbDemandInfo)
        {
            try
            {
                // Loads the procedure through ManagerProcedureBO and takes its first
                // ManagerProcedure row. The row is changed only in memory here and written later
                // by UpdateRecord(ManagerProcedureRow, ...).
                ManagerProcedureRow managerProcedureRow = ManagerProcedureBO.GetByManProcId(efrsbDemandInfo.EfrsbDemand.ManagerProcedureId).ManagerProcedure.FirstOrDefault();

                // With no procedure row nothing is written, so the demand also stays unfilled, and
                // the next snapshot query selects the same pair again.
                if (managerProcedureRow == null)
                    return;

                // The number is copied as it stands, even when a NULL em_message_number was
                // skipped by the reader and the property kept its initial value.
                managerProcedureRow.fedresurs_number = efrsbDemandInfo.ElrolorMessages.EfrsbMessageNumber;

                // Without a publish date the row keeps its current fedresurs_date, which is then
                // written back unchanged.
                if (efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate.HasValue)
                    managerProcedureRow.fedresurs_date = efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate.Value;

                // Passes the changed row to the overload that writes the demand and the procedure
                // in one transaction.
                UpdateEfrsbDemandRecord(efrsbDemandInfo, managerProcedureRow);
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка во время обновления данных по собранию";
                Log.Error(message, ex);
                // Rethrown wrapped, so the Apply loop's catch ends the pass.
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Обновлять параметры процедуры
        /// </summary>
        /// <param name="efrsbDemandInfo">Данные о запросе и ответу из ЕФРСБ.</param>
        /// <param name="managerProcedureRow">Строка данных менеджера арбитражного управления.</param>
        private static void UpdateEfrsbDemandRecord(EfrsbExchange efrsbDemandInfo, ManagerProcedureRow managerProcedureRow)
        {
            // Declared outside the try so the catch can roll back; it stays null if
            // BeginTransaction itself throws.
            IDbTransaction transaction = null;
            try
            {
                // Opened on the shared connection; both commands below attach to it, so either
                // both rows change or neither does.
                transaction = DB.g_Connection.BeginTransaction();

                // Demand row first, procedure row second; a failure in either rolls back both.
                UpdateRecord(efrsbDemandInfo, transaction);

                UpdateRecord(managerProcedureRow, transaction);

                transaction.Commit();
            }
            catch (Exception ex)
            {
                // The null-conditional call skips rollback when the transaction was never opened.
                transaction?.Rollback();
                string message = "Произошла ошибка во время обновления данных по собранию";
                Log.Error(message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>Получить тип судебного акта о введении процедуры по типу процедуры</summary>
        /// <param name="managerProcedureType">Тип процедуры.</param>
        /// <returns>Тип судебного акта.</returns>
        private static ArbitralDecreeType GetArbitralDecreeType(ManagerProcedureType managerProcedureType)
        {
            // Maps each procedure type, plain and "New" variants alike, to the decree type that
            // starts it; the result is compared with em_arbitral_decree_type.
            switch (managerProcedureType)
            {
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    return ArbitralDecreeType.ArbitralDecree11;

                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    return ArbitralDecreeType.ArbitralDecree7;

                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    return ArbitralDecreeType.ArbitralDecree1;

                case ManagerProcedureType.DebtRestructuring:
                    return ArbitralDecreeType.ArbitralDecree18;

                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    return ArbitralDecreeType.ArbitralDecree19;

                default:
                    // Any other procedure type gets -1 cast to the enum, a value no case above
                    // returns, so the start lookup matches only a message whose stored decree type
                    // reads as -1.
                    return (ArbitralDecreeType)(-1);
            }
        }

        /// <summary>Учесть объявления ЕФРСБ в собрании</summary>
        /// <param name="dataTransferProcedureInfos">Список процедур, по которым необходима сверка состояний.</param>
        public static void ApplyMeetingMessages(List<DataTransferProcedureInfo> dataTransferProcedureInfos, Action totalDelegate, Action<string> SetStatusText, Action<string> SetErrorStatusText)
        {
            // Same pass structure as the start pass: one snapshot, one progress tick and status
            // line per procedure, and the first exception ends the pass.
            try
            {
                if (!dataTransferProcedureInfos.Any())
                    return;

                List<EfrsbExchange> efrsbDemandInfos = GetEfrsbNotUpdate();
                if (!efrsbDemandInfos.Any())
                    return;

                int row = 0;
                foreach (DataTransferProcedureInfo dataTransferProcedureInfo in dataTransferProcedureInfos)
                {
                    totalDelegate.Invoke();
                    row++;
                    SetStatusText($"{row}) Добавляем параметры опубликованного сообщения о собраниях для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"..");

                    // All meeting-type pairs of this production from the snapshot.
                    List<EfrsbExchange> efrsbDemandInfoObjects = GetMessageRecord(efrsbDemandInfos, dataTransferProcedureInfo.ManProcID);

                    if (efrsbDemandInfoObjects.Any())
                    {
                        // Groups the pairs by demand id to count how many published messages
                        // joined each demand. For example, a demand whose window holds two
                        // same-type messages M1 and M2 forms a group of two.
                        var groupByDemandInfos = efrsbDemandInfoObjects.GroupBy(info => info.EfrsbDemand.Id);
                        // Demand ids already reported as ambiguous, so each one is reported once
                        // and is not written.
                        List<Guid> duplicateIds = new List<Guid>();

                        foreach (EfrsbExchange efrsbDemandInfo in efrsbDemandInfoObjects)
                        {
                            // The second and later pairs of an already reported demand are skipped
                            // here.
                            if (duplicateIds.Contains(efrsbDemandInfo.EfrsbDemand.Id))
                                continue;

                            // The group always exists, because it is built from the same list; a
                            // missing group would be counted as one message.
                            var demandInfo = groupByDemandInfos.FirstOrDefault(info => info.Key == efrsbDemandInfo.EfrsbDemand.Id);

                            int duplicateItem = demandInfo == null ? 1 : demandInfo.Count();

                            // With more than one message for a demand, nothing is written and the
                            // demand keeps its empty number for the next run. In the M1/M2
                            // example, duplicateItem is 2, the id is recorded, the error is shown
                            // once with the window dates and type title, and M2's pair is skipped
                            // by the check above.
                            if (duplicateItem > 1)
                            {
                                duplicateIds.Add(efrsbDemandInfo.EfrsbDemand.Id);

                                SetErrorStatusText($"В процедуре \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"" +
                                    $" {dataTransferProcedureInfo.ProcType} в периоде с" +
                                    $" {efrsbDemandInfo.EfrsbDemand.DateNeedOccurrence.ToShortDateString()}" +
                                    $" по {efrsbDemandInfo.EfrsbDemand.DateEstimated.ToShortDateString()}" +
                                    $" было найдено {duplicateItem} {WordEnding.GetWordEnding(duplicateItem, "сообщение", "сообщения", "сообщений")}" +
                                    $" ЕФРСБ с типом: {GetMessageTypeTitle(efrsbDemandInfo.EfrsbDemand.MessageType)}");
                            }
                            else
                                UpdateMeetingRecord(efrsbDemandInfo);
                        }
                        // Reported after the inner loop even when every demand was ambiguous or a
                        // meeting was skipped.
                        SetStatusText($"..Завершили добавление параметров опубликованного сообщения о собраниях для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                        // Skips the not-found message below, which is shown only when the
                        // production has no meeting-type pair.
                        continue;
                    }

                    // Reached only when the snapshot holds no meeting-type pair for this
                    // production.
                    SetStatusText($"..Не удалось обнаружить сообщения о собраниях для {dataTransferProcedureInfo.ProcType} \"{dataTransferProcedureInfo.DebtorInfo.ShortName}\"");
                }
            }
            catch (Exception ex)
            {
                // The exception details go only to the log; the status shows this fixed text.
                string message = "Произошла ошибка во время учёта объявлений ЕФРСБ в собраниях";
                SetErrorStatusText(message);
                Log.Error(message, ex);
            }
        }

        /// <summary>Получить строку из объекта сообщения ЕФРСБ</summary>
        /// <param name="messageType">Тип опубликованного сообщения.</param>
        /// <returns>Строковое значение.</returns>
        public static string GetMessageTypeTitle(MessageType messageType)
        {
            // Returns the Russian title used in the ambiguity error. Each of the eight meeting
            // types has a title, and any other type gives an empty string.
            switch (messageType)
            {
                case MessageType.Meeting:
                    return "Сообщение о собрании кредиторов";
                case MessageType.MeetingResult:
                    return "Собрание о результатах проведения собрания кредиторов";

                case MessageType.Committee:
                    return "Уведомление о проведении комитета кредиторов";
                case MessageType.CommitteeResult:
                    return "Сообщение о результатах проведения комитета кредиторов";

                case MessageType.MeetingWorker:
                    return "Уведомление о проведении собрания работников";
                case MessageType.MeetingWorkerResult:
                    return "Сведения о решениях, принятых собранием работников";

                case MessageType.MeetingParticipantsBuilding:
                    return "Уведомление о проведении собрания участников строительства";
                case MessageType.MeetingPartBuildResult:
                    return "Сообщение о результатах проведения собрания участников строительства";

                default:
                    return String.Empty;
            }
        }

        /// <summary>Тип опубликованного сообщения о собрании</summary>
        /// <param name="messageType">Тип опубликованного сообщения.</param>
        /// <returns>Результат</returns>
        private static bool IsMeetingMessageType(MessageType messageType)
        {
            // The eight types treated as meeting messages, the same set GetMessageTypeTitle names.
            switch (messageType)
            {
                case MessageType.Meeting:
                case MessageType.MeetingResult:
                case MessageType.MeetingWorker:
                case MessageType.MeetingWorkerResult:
                case MessageType.Committee:
                case MessageType.CommitteeResult:
                case MessageType.MeetingParticipantsBuilding:
                case MessageType.MeetingPartBuildResult:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>Тип опубликованного сообщения о результатах собрания</summary>
        /// <param name="messageType">Тип опубликованного сообщения.</param>
        /// <returns>Результат</returns>
        private static bool IsMessageTypeForResult(MessageType messageType)
        {
            // The four result types from the meeting set; they fill a meeting's results fields
            // instead of its announcement fields.
            switch (messageType)
            {
                case MessageType.MeetingResult:
                case MessageType.CommitteeResult:
                case MessageType.MeetingWorkerResult:
                case MessageType.MeetingPartBuildResult:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Обновить в собрании параметры опубликованного сообщения
        /// </summary>
        /// <param name="efrsbDemandInfo">Данные о запросе и ответе из ЕФРСБ.</param>
        private static void UpdateMeetingRecord(EfrsbExchange efrsbDemandInfo)
        {
            // A demand without ItemId has no meeting to update, so it is skipped without writing
            // and its number stays empty.
            if (!efrsbDemandInfo.EfrsbDemand.ItemId.HasValue)
                return;

            try
            {
                // ItemId is used as the assembly_id of the Assembly row.
                string json = GetMeetingByIdFromDB(efrsbDemandInfo.EfrsbDemand.ItemId.Value);
                // A missing row or NULL json comes back as an empty string, and the demand is then
                // left unfilled.
                if (string.IsNullOrEmpty(json))
                    return;

                // The meeting is deserialized so that only the EFRSB fields below change before
                // the whole object is written back.
                Meeting meeting = JsonConvert.DeserializeObject<Meeting>(json);

                // The message's GetMessageType equals the demand's MessageType here, because
                // GetEfrsbNotUpdate keeps only pairs where the two agree.
                if (IsMessageTypeForResult(efrsbDemandInfo.ElrolorMessages.GetMessageType))
                {
                    meeting.ResultsNumberMessageEFRSB = efrsbDemandInfo.ElrolorMessages.EfrsbMessageNumber;
                    // A null publish date is copied as null and replaces any earlier value.
                    meeting.ResultsPublicationDateEFRSB = efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate;
                }
                else
                {
                    // The announcement types (Meeting, Committee, MeetingWorker and
                    // MeetingParticipantsBuilding) fill the main number and date.
                    meeting.NumberMessageEFRSB = efrsbDemandInfo.ElrolorMessages.EfrsbMessageNumber;
                    meeting.PublicationDateEFRSB = efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate;
                }

                // This string replaces the stored json as a whole.
                json = JsonConvert.SerializeObject(meeting);

                // The demand row and the meeting JSON are written in one transaction by the
                // overload below.
                UpdateMeetingRecord(efrsbDemandInfo, json);
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка во время обновления данных по собранию";
                Log.Error(message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Обновить в БД объявление и собрание
        /// </summary>
        /// <param name="efrsbDemandInfo">Данные о запросе и ответе из ЕФРСБ.</param>
        /// <param name="json">Экземпляр JSON с данными собрания.</param>
        private static void UpdateMeetingRecord(EfrsbExchange efrsbDemandInfo, string json)
        {
            // As in the procedure variant, the demand row and the Assembly row share one
            // transaction on the shared connection.
            IDbTransaction transaction = null;
            try
            {
                transaction = DB.g_Connection.BeginTransaction();

                UpdateRecord(efrsbDemandInfo, transaction);

                // ItemId has a value here because the caller returns earlier when it is empty.
                UpdateRecord(efrsbDemandInfo.EfrsbDemand.ItemId.Value, json, transaction);

                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction?.Rollback();
                string message = "Произошла ошибка во время обновления данных по собранию";
                Log.Error(message, ex);
                throw new Exception(message, ex);
            }
        }

        /// <summary>Получить записи с не заполненными полями номера рассылки</summary>
        /// <returns>Коллекция записей для обновления.</returns>
        /// <exception cref="BOException"></exception>
        private static List<EfrsbExchange> GetEfrsbNotUpdate()
        {
            try
            {
                List<EfrsbExchange> efrsbDemandInfos = new List<EfrsbExchange>();

                using (IDbCommand dbCommand = DB.g_Connection.CreateCommand())
                {
                    // Pairs every published message with every demand of the same debtor whose
                    // window strictly contains its publish date (date_need_occurrence <
                    // publish_date < date_estimated) and whose message_number is NULL or empty.
                    // For example, a window from day 1 to day 10 matches a message published on
                    // day 5 but not one published on day 1 or day 10.
                    dbCommand.CommandText = NotUpdatedDemandsQuery;

                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // Each row becomes one EfrsbExchange, so one demand can appear several
                            // times, once per matching message.
                            efrsbDemandInfos.Add(GetMapFieldsRecord(dataReader));
                        }
                    }

                    // Drops pairs whose message type differs from the demand's type, so every pass
                    // sees only same-type pairs; returning inside the using block still disposes
                    // the command.
                    return efrsbDemandInfos.Where(info => info.EfrsbDemand.MessageType == info.ElrolorMessages.GetMessageType).ToList();
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка при получении объявлений ЕФРСБ";
                Log.Error(message, ex);
                throw new BOException(message, ex);
            }
        }

        /// <summary>Получить заполненный ответ из ЕФРСБ</summary>
        /// <param name="dataReader">Чтение объекта ElrolorMessages.</param>
        /// <returns>Объект ответа из ЕФРСБ.</returns>
        private static EfrsbExchange GetMapFieldsRecord(IDataReader dataReader)
        {
            EfrsbExchange efrsbDemandInfo = new EfrsbExchange();
            // Columns are matched by alias, so their order in the SQL does not matter, and an
            // alias not listed below is ignored. Both EfrsbDemand and ElrolorMessages are used
            // without a null check, so a new EfrsbExchange must already hold them.
            for (int columnIndex = 0; columnIndex < dataReader.FieldCount; columnIndex++)
            {
                // A NULL column is skipped, and that property keeps the value the new object
                // started with.
                if (dataReader.IsDBNull(columnIndex))
                    continue;

                switch (dataReader.GetName(columnIndex))
                {
                    case "ed_id":
                        efrsbDemandInfo.EfrsbDemand.Id = dataReader.GetGuid(columnIndex);
                        break;

                    case "ed_manager_procedure_id":
                        efrsbDemandInfo.EfrsbDemand.ManagerProcedureId = dataReader.GetGuid(columnIndex);
                        break;

                    case "ed_item_id":
                        efrsbDemandInfo.EfrsbDemand.ItemId = dataReader.GetGuid(columnIndex);
                        break;

                    case "ed_message_type":
                        // Read as a 16-bit integer and cast, so the provider must return this
                        // column as a short; em_arbitral_decree_type is read the same way.
                        efrsbDemandInfo.EfrsbDemand.MessageType = (MessageType)dataReader.GetInt16(columnIndex);
                        break;

                    case "ed_date_need_occurrence":
                        efrsbDemandInfo.EfrsbDemand.DateNeedOccurrence = dataReader.GetDateTime(columnIndex);
                        break;

                    case "ed_date_estimated":
                        efrsbDemandInfo.EfrsbDemand.DateEstimated = dataReader.GetDateTime(columnIndex);
                        break;

                    case "em_message_type":
                        // Stored as a string; the typed value the filters compare is the object's
                        // GetMessageType.
                        efrsbDemandInfo.ElrolorMessages.MessageTypeString = dataReader.GetString(columnIndex);
                        break;

                    case "em_arbitral_decree_type":
                        efrsbDemandInfo.ElrolorMessages.EfrsbArbitralDecreeType = (ArbitralDecreeType)dataReader.GetInt16(columnIndex);
                        break;

                    case "em_message_number":
                        efrsbDemandInfo.ElrolorMessages.EfrsbMessageNumber = dataReader.GetString(columnIndex);
                        break;

                    case "em_publish_date":
                        efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate = dataReader.GetDateTime(columnIndex);
                        break;

                    case "em_message_guid":
                        efrsbDemandInfo.ElrolorMessages.EfrsbMessageGuid = dataReader.GetGuid(columnIndex);
                        break;
                }
            }
            return efrsbDemandInfo;
        }

        /// <summary>Получить JSON собрания из БД</summary>
        /// <param name="efrsbModelPrimaryKey">Идентификатор собрания.</param>
        /// <returns>Эземпляр JSON собрания из БД.</returns>
        /// <exception cref="BOException"></exception>
        private static string GetMeetingByIdFromDB(Guid efrsbModelPrimaryKey)
        {
            try
            {
                // Read on the shared connection, outside any transaction.
                using (IDbCommand dbCommand = DB.g_Connection.CreateCommand())
                {
                    dbCommand.CommandText = MeetingJsonQuery;
                    dbCommand.AddParameterWithValue("@assembly_id", efrsbModelPrimaryKey, DbType.Guid);

                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        // Returns the first non-NULL json; if one id has several rows, the rest
                        // are ignored.
                        while (dataReader.Read())
                        {
                            if (!dataReader.IsDBNull(0))
                                return dataReader.GetString(0);
                        }
                    }

                    // No row, or only NULL json, gives an empty string, which the caller treats as
                    // no meeting.
                    return String.Empty;
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка при получении собрания";
                Log.Error(message, ex);
                throw new BOException(message, ex);
            }
        }
        #region Обновление в БД параметров объявлений о собраниях и запросах в ЕФРСБ
        /// <summary>
        /// Обновить данных о запросе и ответой из ЕФРСБ в БД.
        /// </summary>
        /// <param name="efrsbDemandInfo">Данные о запросе и ответой из ЕФРСБ.</param>
        /// <param name="transaction">Транзакция БД.</param>
        /// <exception cref="BOException"></exception>
        private static void UpdateRecord(EfrsbExchange efrsbDemandInfo, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand dbCommand = DB.g_Connection.CreateCommand())
                {
                    dbCommand.CommandText = UpdateDemandQuery;

                    // Null for the end-message pass; otherwise the caller's open transaction,
                    // which the command must join to be committed or rolled back with the other
                    // write.
                    dbCommand.Transaction = transaction;

                    dbCommand.AddParameterWithValue("@message_number", efrsbDemandInfo.ElrolorMessages.EfrsbMessageNumber, DbType.String);

                    // A missing publish date is stored as database NULL instead of being skipped,
                    // so message_date is overwritten either way.
                    if (efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate != null)
                        dbCommand.AddParameterWithValue("@message_date", efrsbDemandInfo.ElrolorMessages.EfrsbMessageDate, DbType.DateTime);
                    else
                        dbCommand.AddParameterWithValue("@message_date", DBNull.Value, DbType.DateTime);

                    if (efrsbDemandInfo.ElrolorMessages.EfrsbMessageGuid != null)
                        dbCommand.AddParameterWithValue("@message_efrsb_identity", efrsbDemandInfo.ElrolorMessages.EfrsbMessageGuid, DbType.Guid);
                    else
                        dbCommand.AddParameterWithValue("@message_efrsb_identity", DBNull.Value, DbType.Guid);

                    // Only the row with this demand id changes; once message_number is non-empty,
                    // the demand drops out of the next snapshot query.
                    dbCommand.AddParameterWithValue("@id", efrsbDemandInfo.EfrsbDemand.Id, DbType.Guid);

                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка при обновлении объявлений ЕФРСБ";
                Log.Error(message, ex);
                throw new BOException(message, ex);
            }
        }

        /// <summary>
        /// Обновить данных о запросе и ответой из ЕФРСБ в БД.
        /// </summary>
        /// <param name="managerProcedureRow">Строка данных из менеджера арбитражного управления.</param>
        /// <param name="transaction">Транзакция БД.</param>
        /// <exception cref="BOException"></exception>
        private static void UpdateRecord(ManagerProcedureRow managerProcedureRow, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand dbCommand = DB.g_Connection.CreateCommand())
                {
                    dbCommand.CommandText = UpdateManagerProcedureQuery;

                    dbCommand.Transaction = transaction;

                    // Writes the values UpdateEfrsbDemandRecord set on the row, including an
                    // unchanged fedresurs_date when the message had no date.
                    dbCommand.AddParameterWithValue("@fedresurs_number", managerProcedureRow.fedresurs_number, DbType.String);

                    dbCommand.AddParameterWithValue("@fedresurs_date", managerProcedureRow.fedresurs_date, DbType.DateTime);

                    // The row's own manproc_id selects the ManagerProcedure row to update.
                    dbCommand.AddParameterWithValue("@manproc_id", managerProcedureRow.manproc_id, DbType.Guid);

                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка при данных собрания";
                Log.Error(message, ex);
                throw new BOException(message, ex);
            }
        }

        /// <summary>
        /// Обновить данных о запросе и ответой из ЕФРСБ в БД.
        /// </summary>
        /// <param name="efrsbModelPrimaryKey">Идентификатор собрания.</param>
        /// <param name="json">Эземпляр JSON с данными собрания.</param>
        /// <param name="transaction">Транзакция БД.</param>
        /// <exception cref="BOException"></exception>
        private static void UpdateRecord(Guid efrsbModelPrimaryKey, string json, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand dbCommand = DB.g_Connection.CreateCommand())
                {
                    dbCommand.CommandText = UpdateMeetingJsonQuery;

                    dbCommand.Transaction = transaction;

                    // The whole meeting JSON is replaced, not merged with the stored value.
                    dbCommand.AddParameterWithValue("@json", json, DbType.String);

                    dbCommand.AddParameterWithValue("@assembly_id", efrsbModelPrimaryKey, DbType.Guid);

                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = "Произошла ошибка при данных собрания";
                Log.Error(message, ex);
                throw new BOException(message, ex);
            }
        }
        #endregion
    }
}
