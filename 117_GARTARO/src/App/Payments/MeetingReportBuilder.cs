/*
 * Builds the meeting section of a manager report as four arrays of meeting records: creditor,
 * committee, worker and builder meetings. The records come either from procedure and debtor rows
 * (CreateReport) or from a preloaded ManagerReportPreviewDataBuffer (CreateReportFromBuffer). Both
 * paths call a matching GetMeetingReports overload for each meeting type. That overload keeps done
 * or incomplete assemblies in date order, drops those dated after the report date, formats
 * publication and protocol dates, turns the initiator JSON into a sentence and attaches the main
 * and additional agenda questions. For creditor meetings in some procedure types the record also
 * carries participant counts and a claim sum, which the buffer path takes from
 * CountVotingParticipants and GetTotalClaimSum over the earliest qualifying creditor assembly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.Data.CS.CreditorMeeting;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.Declension;
using GARTARO.DBHelpers;
using GARTARO.NameDeclension.Core;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Models;

namespace App.Payments
{
    /// <summary>
    /// Has no instance state: every member is static or a constant, so the public methods can be
    /// called in any order and share nothing between calls.
    /// </summary>
    class MeetingReportBuilder
    {
        /// <summary>
        /// Decision text used for every agenda item whose decision is not shown, in both the main
        /// and the additional question builders below.
        /// </summary>
        private const string RateNotVote = "По данному вопросу голосование не проводилось";
        /// <summary>
        /// Together with AssemblyParticipantsPart, this value is passed to buffer.GetRegistryIds
        /// and matched against CreditorRegistry.queue and .part in CalculateClaimSum. Claims in
        /// registry rows with any other queue or part value are never added to the sum.
        /// </summary>
        private const byte AssemblyParticipantQueue = 3;
        private const byte AssemblyParticipantsPart = 4;

        /// <summary>
        /// Makes four independent GetMeetingReports calls, one per array. Each call repeats the
        /// procedure-type lookup and the debtor name declension, and none of them shares state with
        /// the others. Only the creditors slot takes its type from the assembly lookup; the other
        /// three use fixed types.
        /// </summary>
        public static Собрания CreateReport(
            ManagerProcedureDS.ManagerProcedureRow procedure,
            DeptorDS.DeptorRow debtor,
            DateTime? reportDate = null)
        {
            // If the type lookup for the procedure's assembly throws, creditor meetings fall back
            // to AssemblyType.Creditors, so the report still builds.
            AssemblyType creditorType;
            try
            {
                creditorType = AssemblyBO.GetAssemblyType(procedure.assembly_id);
            }
            catch
            {
                creditorType = AssemblyType.Creditors;
            }

            // The creditorType chosen above decides whether the first array gets the extended
            // record. GetMeetingReports builds that record only when the type it receives is
            // Creditors or BuilderCreditors and the procedure type also qualifies.
            return new Собрания
            {
                Собрания_кредиторов = GetMeetingReports(procedure, debtor, creditorType, reportDate).ToArray(),
                Собрания_комитета = GetMeetingReports(procedure, debtor, AssemblyType.Committee, reportDate).ToArray(),
                Собрания_работников = GetMeetingReports(procedure, debtor, AssemblyType.Workers, reportDate).ToArray(),
                Собрания_участников_строительства = GetMeetingReports(procedure, debtor, AssemblyType.Builders, reportDate).ToArray()
            };
        }

        /// <summary>
        /// Builds the same four arrays as CreateReport, but every row, the manager and the
        /// procedure type are taken from the buffer instead of separate lookups by id.
        /// </summary>
        public static Собрания CreateReportFromBuffer(ManagerReportPreviewDataBuffer buffer, DateTime? reportDate = null)
        {

            AssemblyType creditorType = AssemblyType.Creditors;
            // The creditor type stays Creditors unless the procedure row has an assembly_id and
            // the buffer holds an assembly with that id. This path has no try/catch, so an
            // exception from GetAssemblyType reaches the caller.
            if (buffer.ManagerProcedureRow.Isassembly_idNull() == false)
            {
                AssemblyDS.AssemblyRow assembly = buffer.GetAssembly(buffer.ManagerProcedureRow.assembly_id);
                if (assembly != null)
                {
                    creditorType = AssemblyBO.GetAssemblyType(assembly.assembly_id);
                }

            }

            return new Собрания
            {
                Собрания_кредиторов = GetMeetingReports(buffer, creditorType, reportDate).ToArray(),
                Собрания_комитета = GetMeetingReports(
                    buffer,
                    AssemblyType.Committee, reportDate).ToArray(),
                Собрания_работников = GetMeetingReports(buffer, AssemblyType.Workers, reportDate).ToArray(),
                Собрания_участников_строительства = GetMeetingReports(buffer, AssemblyType.Builders, reportDate).ToArray()
            };
        }

        /// <summary>
        /// Produces one record per qualifying assembly of the given type. Assemblies are read by
        /// procedure id, while the procedure type, manager and agenda are looked up per call.
        /// managerName and managerRole are filled lazily inside the initiator lambda and reused for
        /// the rest of the loop.
        /// </summary>
        private static List<Собрание> GetMeetingReports(
            ManagerProcedureDS.ManagerProcedureRow procedure,
            DeptorDS.DeptorRow debtor,
            AssemblyType assemblyType,
            DateTime? reportDate = null)
        {
            string managerName;

            // Rows with neither done nor incomplete set are left out. The rest are sorted by
            // assembly_date, so the records come out oldest first.
            IEnumerable<AssemblyDS.AssemblyRow> assemblies = AssemblyBO
                .GetByManProcIDByType(procedure.manproc_id, assemblyType)
                .Assembly
                .AsEnumerable()
                .Where(row => row.done || row.incomplete)
                .OrderBy(row => row.assembly_date);

            List<Собрание> result = new List<Собрание>();

            string debtorName = debtor.name;

            // When procedure_id is null, Guid.Empty is passed to GetProcedureType, and the
            // procedure type that comes back then decides the debtor name form and the manager
            // role.
            Guid procedureId = Guid.Empty;
            if (procedure.Isprocedure_idNull() == false)
            {
                procedureId = procedure.procedure_id;
            }

            // The null transaction is passed explicitly; this call joins no surrounding
            // transaction.
            DBCommon.ManagerProcedureType
                procedureType = DBCommon.GetProcedureType(procedureId, (IDbTransaction)null);

            string managerRole = string.Empty;
                       
            string declinedDebtorName = string.Empty;
            // For these three procedure types the debtor's name is declined into the dative case
            // through its declension info. For every other type the raw name column is used
            // unchanged.
            if (procedureType is
                    DBCommon.ManagerProcedureType.PropertyRealization ||
                procedureType == DBCommon.ManagerProcedureType.DebtRestructuring
                || procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
            {
                DeclensionFIOInfo declension = DebtorDeclension.GetNameDeclension(debtor, null, null);
                declinedDebtorName = DeclensionUtils.GetFullName(declension, Padezh.Dative);
            }
            else
            {
                declinedDebtorName = debtorName;
            }                          

            // This value is shared by all loop iterations and by all initiators of all meetings.
            // The manager is therefore looked up only until one lookup succeeds, and every later
            // Manager initiator reuses that name.
            managerName = string.Empty;
            
            foreach (AssemblyDS.AssemblyRow row in assemblies)
            {
                // A fresh adapter is made from the assembly id for each row. GetQuestionMeetings
                // and GetAdditionalQuestionMeetings each make their own adapter from the same id
                // again.
                AssemblyAdapter adapter = new AssemblyAdapter(row.assembly_id);
                // Only the date parts are compared. With reportDate 10.03 23:00, an assembly on
                // 10.03 at 18:00 is kept and one on 11.03 at 00:00 is skipped. A null reportDate
                // keeps every assembly.
                if (reportDate.HasValue && (adapter.AssemblyDate.Date > reportDate.Value.Date))
                {
                    continue;
                }

                string publicationDate = string.Empty;
                // The stored text is parsed with the current culture and rewritten as dd.MM.yyyy,
                // so a parsed 5 March 2021 becomes "05.03.2021". Null gives an empty string. Text
                // that does not parse throws and aborts the whole report.
                if (adapter.датаПубликацииЕФРСБ != null)
                {
                    DateTime parsedPublicationDate =
                        DateTime
                            .Parse(adapter.датаПубликацииЕФРСБ);
                    publicationDate = parsedPublicationDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string resultPublicationDate = string.Empty;
                // Same conversion as the publication date, applied to the date the results were
                // published; null again gives an empty string.
                if (adapter.датаПубликацииРезультатовЕФРСБ != null)
                {
                    DateTime parsedResultDate =
                        DateTime.Parse(adapter
                            .датаПубликацииРезультатовЕФРСБ);
                    resultPublicationDate = parsedResultDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string protocolDate = string.Empty;
                // The assembly date goes through a round trip: current-culture short date text,
                // parsed back under the same culture, then formatted as dd.MM.yyyy. The time part
                // is dropped along the way.
                string shortDate = adapter.AssemblyDate.ToShortDateString();
                DateTime parsedDate = DateTime.Parse(shortDate);
                protocolDate = parsedDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);

                string initiatorText = string.Empty;
                // Both a null and an empty initiator JSON string leave initiatorText empty. So
                // does a JSON array with no elements, because of the Length check below.
                if (!string.IsNullOrEmpty(adapter.InitiatorsJson))
                {
                    MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(adapter.InitiatorsJson);
                    if (initiators != null && initiators.Length > 0)
                    {
                        // Initiators keep their JSON order and are joined with ", " after the
                        // fixed prefix. string.Join writes a null entry as an empty string, so
                        // each initiator of an unhandled type shows up as an empty slot between
                        // commas.
                        initiatorText = "Собрание созвано по инициативе " + string.Join(", ", initiators.Select(
                            initiator =>
                            {
                                switch (initiator.InitiatorType)
                                {
                                    case InitiatorType.CommCreditors:
                                        return
                                            "комитета кредиторов";
                                    case InitiatorType.CreditorPerson:
                                        // The creditor's name is declined into the dative case. A
                                        // null Sex is read as false, so the last argument is then
                                        // true.
                                        return
                                            GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName
                                                .GetFIOToPadezh(initiator.LastName
                                                    , initiator.FirstName
                                                    , initiator.MiddleName
                                                    , Padezh.Dative
                                                    , !(initiator.Sex ?? false));
                                    case InitiatorType.CreditorCompany:
                                        // A company creditor is shown by its short name when that
                                        // is non-empty; otherwise the full name is used, even if
                                        // the full name is empty too.
                                        return
                                            !string.IsNullOrEmpty(initiator.ShortName)
                                                ? initiator.ShortName
                                                : initiator.FullName;
                                    case InitiatorType.Manager:
                                        // The manager row is read by procedure.manager_id only
                                        // while managerName is still empty. If no row is found,
                                        // the name stays empty and the lookup is tried again for
                                        // the next Manager initiator.
                                        if (string.IsNullOrEmpty(managerName))
                                        {
                                            ManagerDS.ManagerRow manager = ManagerBO.GetById(procedure.manager_id).Manager
                                                .FirstOrDefault();
                                            if (manager != null)
                                            {
                                                DeclensionFIOInfo managerDeclension = ManagerDeclension.GetNameDeclension(manager);
                                                managerName =
                                                    DeclensionUtils
                                                        .GetFullName(managerDeclension, Padezh.Dative);
                                            }
                                        }

                                        // The role is filled once per call, from procedureType. A
                                        // procedure type missing from this switch leaves the role
                                        // empty, and the switch then runs again for each later
                                        // Manager initiator.
                                        if (string.IsNullOrEmpty(managerRole))
                                        {
                                            switch (procedureType)
                                            {
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .CompetitiveProceedings:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .CompetitiveProceedingsNew:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .AbsentDebtor:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .AbsentDebtorNew:
                                                    managerRole =
                                                        "конкурсного управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .Observation:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ObservationNew:
                                                    managerRole =
                                                        "временного управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ExternalManagement:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ExternalManagementNew:
                                                    managerRole =
                                                        "внешнего управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .DebtRestructuring:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .PropertyRealization:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .DeceasedDebtor:
                                                    managerRole =
                                                        "финансового управляющего";

                                                    break;
                                            }
                                        }

                                        // Produces role, dative debtor name and dative manager
                                        // name separated by single spaces. An empty part still
                                        // takes its slot, so an unknown role makes the text start
                                        // with a space.
                                        string text = string.Join(" ",
                                            new[] { managerRole, declinedDebtorName, managerName });
                                        return text;
                                }

                                // Any initiator type not handled in the switch reaches this line
                                // and yields null.
                                return null;
                            }));
                    }
                }

                // Committee, worker and builder meetings are always marked for the table. A
                // creditor meeting is marked only when its row has show_in_manager_report set.
                bool showInTable = assemblyType != AssemblyType.Creditors;
                if (assemblyType == AssemblyType.Creditors && row.show_in_manager_report)
                {
                    showInTable = true;
                }

                // DebtRestructuring and ObservationNew procedures get the extended record, but
                // only for Creditors or BuilderCreditors meetings. Every other combination falls
                // through to the plain record below.
                if (procedureType
                        == DBCommon.ManagerProcedureType.DebtRestructuring || procedureType == DBCommon.ManagerProcedureType.ObservationNew)
                {
                    if (assemblyType == AssemblyType.Creditors || assemblyType == AssemblyType.BuilderCreditors)
                    {
                        // Adds the protocol date, the first-meeting flag, the participant count,
                        // the count of registered participants with voting rights and the claim
                        // sum. Each of these is read from this assembly's adapter using the
                        // procedure ids.
                        Собрание participantMeeting = new Собрание
                        {
                            Заочная = adapter.IsAbsentee,
                            Дата = adapter.AssemblyDate.Date.ToShortDateString(),
                            ИмяДолжника = declinedDebtorName,
                            ЕФРСБ_Публикация = publicationDate,
                            ЕФРСБ_Решение = resultPublicationDate,
                            ЕФРСБ_НомерСообщения = adapter.номерСообщенияЕФРСБ,
                            ЕФРСБ_НомерСообщенияРезультат = adapter
                                .номерСообщенияОРезультатахЕФРСБ,
                            Дата_номер_протокола = protocolDate,
                            Количество_участников =
                                adapter.GetAssemblyParticipantListCount(
                                    procedure.manproc_id,
                                    procedure.manager_id, procedure.procedure_id, procedure.deptor_id),
                            Количество_участников_голос =
                                adapter
                                    .КоличествоЗарегистрированныхУчастниковСПравомГолоса
                                    .ToString(),
                            Сумма_требований = adapter
                                .GetClaimSumAssemblyParticipant(procedure.manproc_id)
                                .ToString(),
                            Не_состоялось = row.incomplete,
                            Первое_собрание = row.is_first_assembly,
                            Основные_вопросы = GetQuestionMeetings(row).ToArray(),
                            Дополнительные_вопросы = GetAdditionalQuestionMeetings(row).ToArray(),
                            Cозвано_по_инициативе = initiatorText,
                            Повторное_собрание = adapter.IsRepeatedMeeting,
                            Отображается_в_таблице_4_2 = showInTable
                        };
                        result.Add(participantMeeting);
                        // Skips the plain record, so each assembly adds exactly one entry to the
                        // result.
                        continue;
                    }
                }

                // The plain record leaves the protocol date, the counts, the claim sum and the
                // first-meeting flag unset.
                Собрание meeting = new Собрание
                {
                    Заочная = adapter.IsAbsentee,
                    Дата = adapter.AssemblyDate.Date.ToShortDateString(),
                    ИмяДолжника = declinedDebtorName,
                    ЕФРСБ_Публикация = publicationDate,
                    ЕФРСБ_Решение = resultPublicationDate,
                    ЕФРСБ_НомерСообщения = adapter.номерСообщенияЕФРСБ,
                    ЕФРСБ_НомерСообщенияРезультат =
                        adapter.номерСообщенияОРезультатахЕФРСБ,
                    Не_состоялось = row.incomplete,
                    Основные_вопросы = GetQuestionMeetings(row).ToArray(),
                    Дополнительные_вопросы = GetAdditionalQuestionMeetings(row).ToArray(),
                    Cозвано_по_инициативе = initiatorText,
                    Повторное_собрание = adapter.IsRepeatedMeeting,
                    Отображается_в_таблице_4_2 = showInTable
                };
                // Newspaper number, notice number and notice date are filled only for worker
                // meetings, with null replaced by an empty string.
                if (assemblyType == AssemblyType.Workers)
                {
                    meeting.Номер_газеты = adapter.номерГазеты == null
                        ? string.Empty
                        : adapter.номерГазеты;
                    meeting.Номер_объявления = adapter.номерОбъявления == null
                        ? string.Empty
                        : adapter.номерОбъявления;
                    // Convert.ToDateTime parses with the current culture, and the result is
                    // written as a current-culture short date rather than the fixed dd.MM.yyyy
                    // used for the other dates.
                    meeting.Дата_публикации_объявления = adapter.датаПубликацииОбъявления != null
                        ? Convert.ToDateTime(adapter.датаПубликацииОбъявления).ToShortDateString()
                        : string.Empty;
                }
                result.Add(meeting);

            }

            return result;
        }

 
        /// <summary>
        /// Works like the id-based overload, but takes its assemblies, debtor, manager and
        /// procedure type from the buffer. The extended record applies only to DebtRestructuring
        /// creditor meetings, and its counts and sum come from whole-buffer helpers.
        /// </summary>
        private static List<Собрание> GetMeetingReports(
            ManagerReportPreviewDataBuffer buffer,
            AssemblyType assemblyType,
            DateTime? reportDate = null)
        {
            IOrderedEnumerable<AssemblyDS.AssemblyRow> assemblies =
                buffer.GetAssembliesByType(assemblyType).AsEnumerable().Where(row => row.done || row.incomplete)
                    .OrderBy(row => row.assembly_date);
            List<Собрание> result = new List<Собрание>();

            string debtorName = buffer.DebtorRow.name;

            string managerRole = string.Empty;

            string declinedDebtorName = string.Empty;
            // The connection lives only for the debtor's name declension and is closed before the
            // loop starts.
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                // The buffer's IsPhysical flag, not the procedure type, decides whether the debtor
                // name is declined into the dative case.
                declinedDebtorName = buffer.IsPhysical
                    ? DeclensionUtils.GetFullName(
                        DebtorDeclension.GetNameDeclension(buffer.DebtorRow, null, connection), Padezh.Dative)
                    : debtorName;
            }

            string managerName = string.Empty;
            
            foreach (AssemblyDS.AssemblyRow row in assemblies)
            {
                // The adapter is built from the row already in the buffer, and the FromRow agenda
                // helpers below do the same.
                AssemblyAdapter adapter = new AssemblyAdapter(row);
                if (reportDate.HasValue && (adapter.AssemblyDate.Date > reportDate.Value.Date))
                {
                    continue;
                }

                string publicationDate = string.Empty;
                if (adapter.датаПубликацииЕФРСБ != null)
                {
                    DateTime parsedPublicationDate =
                        DateTime.Parse(adapter.датаПубликацииЕФРСБ);
                    publicationDate = parsedPublicationDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string resultPublicationDate = string.Empty;
                if (adapter.датаПубликацииРезультатовЕФРСБ != null)
                {
                    DateTime parsedResultDate =
                        DateTime.Parse(adapter
                            .датаПубликацииРезультатовЕФРСБ);
                    resultPublicationDate = parsedResultDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string protocolDate = string.Empty;
                string shortDate = adapter.AssemblyDate.ToShortDateString();
                DateTime parsedDate = DateTime.Parse(shortDate);
                protocolDate = parsedDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);

                string initiatorText = string.Empty;
                if (!string.IsNullOrEmpty(adapter.InitiatorsJson))
                {
                    MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(adapter.InitiatorsJson);
                    if (initiators != null && initiators.Length > 0)
                    {
                        initiatorText = "Собрание созвано по инициативе " + string.Join(", ", initiators.Select(
                            initiator =>
                            {
                                switch (initiator.InitiatorType)
                                {
                                    case InitiatorType.CommCreditors:
                                        return
                                            "комитета кредиторов";
                                    case InitiatorType.CreditorPerson:
                                        return
                                            GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName
                                                .GetFIOToPadezh(initiator.LastName
                                                    , initiator.FirstName
                                                    , initiator.MiddleName
                                                    , Padezh.Dative
                                                    , !(initiator.Sex ?? false));
                                    case InitiatorType.CreditorCompany:
                                        return
                                            !string.IsNullOrEmpty(initiator.ShortName)
                                                ? initiator.ShortName
                                                : initiator.FullName;
                                    case InitiatorType.Manager:
                                        if (string.IsNullOrEmpty(managerName))
                                        {
                                            // A connection is opened only for the name declension.
                                            // A missing ManagerRow sets managerName to null, which
                                            // IsNullOrEmpty treats as unset, so the step is tried
                                            // again for the next Manager initiator.
                                            using (IDbConnection managerConnection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                                            {
                                                ManagerDS.ManagerRow manager = buffer.ManagerRow;
                                                managerName = manager == null
                                                    ? null
                                                    : DeclensionUtils.GetFullName(
                                                        ManagerDeclension.GetNameDeclension(manager, managerConnection),
                                                        Padezh.Dative);
                                            }
                                        }

                                        if (string.IsNullOrEmpty(managerRole))
                                        {
                                            // The role comes from the buffer's procedure type,
                                            // using the same mapping as the id-based overload.
                                            switch (buffer.ManagerProcedureType)
                                            {
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .CompetitiveProceedings:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .CompetitiveProceedingsNew:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .AbsentDebtor:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .AbsentDebtorNew:
                                                    managerRole =
                                                        "конкурсного управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .Observation:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ObservationNew:
                                                    managerRole =
                                                        "временного управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ExternalManagement:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .ExternalManagementNew:
                                                    managerRole =
                                                        "внешнего управляющего";

                                                    break;
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .DebtRestructuring:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .PropertyRealization:
                                                case
                                                    DBCommon.ManagerProcedureType
                                                        .DeceasedDebtor:
                                                    managerRole =
                                                        "финансового управляющего";

                                                    break;
                                            }
                                        }

                                        string text = string.Join(" ",
                                            new[] { managerRole, declinedDebtorName, managerName });
                                        return text;
                                }

                                return null;
                            }));
                    }
                }

                bool showInTable = assemblyType != AssemblyType.Creditors;
                if (assemblyType == AssemblyType.Creditors && row.show_in_manager_report)
                {
                    showInTable = true;
                }

                // This test is narrower than in the id-based overload: ObservationNew procedures
                // and BuilderCreditors meetings get the plain record here.
                if (buffer.ManagerProcedureType ==
                        DBCommon.ManagerProcedureType.DebtRestructuring
                    && assemblyType == AssemblyType.Creditors)
                {
                    // The participant count and the claim sum come from CountVotingParticipants
                    // and GetTotalClaimSum. Both work on the earliest qualifying creditor assembly
                    // in the buffer and ignore this row, so every extended record in the list
                    // carries the same two values.
                    Собрание participantMeeting = new Собрание
                    {
                        Заочная = adapter.IsAbsentee,
                        Дата = adapter.AssemblyDate.Date.ToShortDateString(),
                        ИмяДолжника = declinedDebtorName,
                        ЕФРСБ_Публикация = publicationDate,
                        ЕФРСБ_Решение = resultPublicationDate,
                        ЕФРСБ_НомерСообщения = adapter.номерСообщенияЕФРСБ,
                        ЕФРСБ_НомерСообщенияРезультат = adapter
                            .номерСообщенияОРезультатахЕФРСБ,
                        Дата_номер_протокола = protocolDate,
                        Количество_участников =
                            CountVotingParticipants(buffer)
                                .ToString(),
                        Количество_участников_голос =
                            adapter
                                .КоличествоЗарегистрированныхУчастниковСПравомГолоса
                                .ToString(),
                        Сумма_требований =
                            GetTotalClaimSum(buffer).ToString(),
                        Не_состоялось = row.incomplete,
                        Первое_собрание = row.is_first_assembly,
                        Основные_вопросы = GetQuestionMeetingsFromRow(row).ToArray(),
                        Дополнительные_вопросы = GetAdditionalQuestionMeetingsFromRow(row).ToArray(),
                        Cозвано_по_инициативе = initiatorText,
                        Повторное_собрание = adapter.IsRepeatedMeeting,
                        Отображается_в_таблице_4_2 = showInTable
                    };
                    result.Add(participantMeeting);
                }
                else
                {
                    Собрание meeting = new Собрание
                    {
                        Заочная = adapter.IsAbsentee,
                        Дата = adapter.AssemblyDate.Date.ToShortDateString(),
                        ИмяДолжника = declinedDebtorName,
                        ЕФРСБ_Публикация = publicationDate,
                        ЕФРСБ_Решение = resultPublicationDate,
                        ЕФРСБ_НомерСообщения = adapter.номерСообщенияЕФРСБ,
                        ЕФРСБ_НомерСообщенияРезультат =
                            adapter.номерСообщенияОРезультатахЕФРСБ,
                        Не_состоялось = row.incomplete,
                        Основные_вопросы = GetQuestionMeetingsFromRow(row).ToArray(),
                        Дополнительные_вопросы = GetAdditionalQuestionMeetingsFromRow(row).ToArray(),
                        Cозвано_по_инициативе = initiatorText,
                        Повторное_собрание = adapter.IsRepeatedMeeting,
                        Отображается_в_таблице_4_2 = showInTable
                    };
                    // Same worker-only fields as in the id-based overload, with the same
                    // null-to-empty handling.
                    if (assemblyType == AssemblyType.Workers)
                    {
                        meeting.Номер_газеты = adapter.номерГазеты == null
                            ? string.Empty
                            : adapter.номерГазеты;
                        meeting.Номер_объявления = adapter.номерОбъявления == null
                            ? string.Empty
                            : adapter.номерОбъявления;
                        meeting.Дата_публикации_объявления = adapter.датаПубликацииОбъявления != null
                            ? Convert.ToDateTime(adapter.датаПубликацииОбъявления).ToShortDateString()
                            : string.Empty;
                    }
                    result.Add(meeting);
                }
            }

            return result;
        }

        /// <summary>
        /// Counts the registered participants of the earliest creditor assembly (builder-creditor
        /// for builder debtors) that is done, or is incomplete and marked as the first assembly.
        /// Returns 0 when no such assembly exists or when the earliest one lies in the future.
        /// </summary>
        public static int CountVotingParticipants(ManagerReportPreviewDataBuffer buffer)
        {
            int count = 0;
            AssemblyType assemblyType =
                DeptorBO.IsBuilder(buffer.DebtorRow) ? AssemblyType.BuilderCreditors : AssemblyType.Creditors;


            // Since && binds tighter than ||, this keeps rows that are done, plus incomplete rows
            // flagged is_first_assembly. Incomplete rows that are not first are dropped.
            IEnumerable<AssemblyDS.AssemblyRow> assemblies =
                buffer.AssemblyDS.Assembly.Where(
                    row => row.type == (int)assemblyType
                                && (row.done || row.incomplete && row.is_first_assembly));
            if (assemblies.Count() == 0)
            {
                return count;
            }

            // Only rows with exactly the earliest date and time remain, so a later meeting on the
            // same day is not a candidate.
            DateTime firstDate = assemblies.Min(row => row.assembly_date);
            assemblies = assemblies.Where(row => row.assembly_date == firstDate);
            AssemblyDS.AssemblyRow found = null;
            foreach (AssemblyDS.AssemblyRow row in assemblies)
            {
                // assembly_date.Date is midnight of that day, so a meeting scheduled later today
                // already passes. The first tied row that passes is taken.
                if (row.assembly_date.Date <= DateTime.Now)
                {
                    found = row;
                    break;
                }
            }

            if (found == null)
            {
                return count;
            }

            AssemblyAdapter adapter = new AssemblyAdapter(found);
            // Committee and worker adapters give 0. Otherwise only participants with Registred set
            // are counted.
            if (adapter.Type != AssemblyType.Committee
                && adapter.Type != AssemblyType.Workers)
            {
                count = adapter
                    .AssemblyParticipantList
                    .Count(participant => participant.Registred);
            }

            return count;
        }

        /// <summary>
        /// Picks an assembly the same way as CountVotingParticipants and passes it to
        /// CalculateClaimSum. Returns zero when there is no candidate or when the earliest one lies
        /// in the future.
        /// </summary>
        public static decimal GetTotalClaimSum(ManagerReportPreviewDataBuffer buffer)
        {
            AssemblyType assemblyType =
                DeptorBO.IsBuilder(buffer.DebtorRow) ? AssemblyType.BuilderCreditors : AssemblyType.Creditors;


            IEnumerable<AssemblyDS.AssemblyRow> assemblies =
                buffer.AssemblyDS.Assembly.Where(
                    row => row.type == (int)assemblyType
                                && (row.done || row.incomplete && row.is_first_assembly));
            if (assemblies.Count() == 0)
            {
                return decimal.Zero;
            }

            DateTime firstDate = assemblies.Min(row => row.assembly_date);
            assemblies = assemblies.Where(row => row.assembly_date == firstDate);
            AssemblyDS.AssemblyRow found = null;
            // There is no break, so when several rows share the earliest date the last one that
            // passes is used. CountVotingParticipants takes the first in the same case.
            foreach (AssemblyDS.AssemblyRow row in assemblies)
            {
                if (row.assembly_date.Date <= DateTime.Now)
                {
                    found = row;
                }
            }

            if (found == null)
            {
                return decimal.Zero;
            }

            return CalculateClaimSum(found, buffer);
        }

        /// <summary>
        /// Adds up the claim amounts of registered voting creditors and claim groups from the
        /// meeting JSON. For each registered creditor and group it also adds the claim_sum of the
        /// registry claims matched through its contact id. Any exception while handling one
        /// creditor or group is rethrown with a step-specific message, which ends the calculation.
        /// </summary>
        public static decimal CalculateClaimSum(
            AssemblyDS.AssemblyRow assembly,
            ManagerReportPreviewDataBuffer buffer)
        {
            decimal registeredSum = default;
            // The meeting date read from the JSON is the cut-off compared with each claim's
            // exclude_date below.
            Meeting meeting = JsonConvert.DeserializeObject<Meeting>(assembly.json);
            SortedMembers members = meeting.Members;
            DateTime meetingDate = meeting.MeetingDate;
            // Claims are filtered once to the registries returned for the fixed queue and part.
            // The loops below then match them against each contact's registry rows.
            Guid[] registryIds =
                buffer.GetRegistryIds(AssemblyParticipantQueue, AssemblyParticipantsPart)
                    .ToArray();
            CreditorRegistryDS.CreditorClaimRow[] claims = buffer.CreditorRegistryDS.CreditorClaim.Where(
                    claim => registryIds.Contains(claim.registry_id))
                .ToArray();
            CreditorMember[] creditors = members.Creditors;
            for (int index = 0;
                index < creditors.Length;
                index++)
            {
                CreditorMember creditor = creditors[index];
                try
                {
                    // Creditors that cannot vote, or that have a null ClaimSum, add nothing.
                    // Unregistered creditors also add nothing, because each addition below checks
                    // IsRegistred.
                    if (creditor.CanVote && creditor.ClaimSum != null)
                    {
                        if (creditor.ClaimSum.NotDeposit.HasValue)
                        {
                            decimal notDeposit = creditor.ClaimSum.NotDeposit.Value;
                            if (creditor.IsRegistred)
                            {
                                registeredSum += notDeposit;
                            }
                        }

                        if (creditor.ClaimSum.Deposit.HasValue)
                        {
                            decimal deposit = creditor.ClaimSum.Deposit.Value;
                            if (creditor.IsRegistred)
                            {
                                registeredSum += deposit;
                            }
                        }

                        // Registry claims are added on top of the JSON amounts, and only for a
                        // registered creditor whose JSON total is nonzero, who has no JointClaimId
                        // and who has an Id. For example, NotDeposit 100 and Deposit 50 plus one
                        // matching claim of 30 adds 180.
                        if (creditor.IsRegistred && (creditor.ClaimSum.NotDeposit ?? 0) + (creditor.ClaimSum.Deposit ?? 0) != decimal.Zero
                                          && creditor.JointClaimId == null)
                        {
                            if (creditor.Id != null)
                            {
                                CreditorRegistryDS.CreditorRegistryRow[] registryRows =
                                    buffer.CreditorRegistryDS.CreditorRegistry.Where(
                                        registry => registry.queue
                                                     == AssemblyParticipantQueue
                                                     && registry.part
                                                     == AssemblyParticipantsPart
                                                     && registry.contact_id ==
                                                     creditor.Id.Value).ToArray();
                                for (int registryIndex = 0;
                                    registryIndex < registryRows.Count();
                                    registryIndex++)
                                {
                                    for (int claimIndex = 0;
                                        claimIndex < claims.Count();
                                        claimIndex++)
                                    {
                                        // A claim counts if it is included and not excluded, or if
                                        // it is excluded with an exclude_date after the meeting
                                        // date. An exclusion on or before the meeting date removes
                                        // it. So does include being false when the claim is not
                                        // excluded.
                                        if (((claims[claimIndex].include
                                              && !claims[claimIndex]._exclude)
                                             ||
                                             (claims[claimIndex]._exclude
                                              && claims[claimIndex].exclude_date >
                                              meetingDate))
                                            && claims[claimIndex].registry_id
                                                .Equals(registryRows[registryIndex]
                                                    .registry_id))
                                        {
                                            registeredSum += claims[claimIndex]
                                                .claim_sum;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    // The inner exception is kept. The message names the creditor step, which
                    // tells creditor failures apart from group failures.
                    throw new
                        Exception(
                            "Ошибка при подсчёте суммы требований зарегистрированных участников по кредиторам",
                            exception);
                }
            }

            // Claim groups are handled like creditors, except that there is no null check on
            // ClaimSum, no nonzero test and no JointClaimId test before the registry lookup.
            foreach (ClaimGroup group in meeting.ClaimGroup)
            {
                try
                {
                    if (group.CanVote)
                    {
                        if (group.ClaimSum.NotDeposit.HasValue)
                        {
                            decimal notDeposit = group.ClaimSum.NotDeposit.Value;
                            if (group.IsRegistred)
                            {
                                registeredSum += notDeposit;
                            }
                        }

                        if (group.ClaimSum.Deposit.HasValue)
                        {
                            decimal deposit = group.ClaimSum.Deposit.Value;
                            if (group.IsRegistred)
                            {
                                registeredSum += deposit;
                            }
                        }

                        if (group.IsRegistred
                            && group.CoCreditorIds != null
                            && group.CoCreditorIds.Any())
                        {
                            // Only the first co-creditor id is used to find registry rows; any
                            // other ids in the group are not looked at.
                            Guid coCreditorId = group.CoCreditorIds.First();
                            CreditorRegistryDS.CreditorRegistryRow[] registryRows =
                                buffer.CreditorRegistryDS.CreditorRegistry.Where(
                                    registry => registry.queue
                                                 == AssemblyParticipantQueue
                                                 && registry.part
                                                 == AssemblyParticipantsPart
                                                 && registry.contact_id ==
                                                 coCreditorId).ToArray();
                            for (int registryIndex = 0;
                                registryIndex < registryRows.Count();
                                registryIndex++)
                            {
                                for (int claimIndex = 0;
                                    claimIndex < claims.Count();
                                    claimIndex++)
                                {
                                    // For groups the include flag is not checked: every claim that
                                    // is not excluded counts, and so does every claim excluded
                                    // after the meeting date.
                                    if ((!claims[claimIndex]._exclude ||
                                         (claims[claimIndex]._exclude
                                          && claims[claimIndex].exclude_date > meetingDate)) &&
                                        claims[claimIndex].registry_id
                                            .Equals(registryRows[registryIndex]
                                                .registry_id))
                                    {
                                        registeredSum += claims[claimIndex].claim_sum;
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    throw new
                        Exception(
                            "Ошибка при подсчёте суммы требований зарегистрированных участников по группам требований",
                            exception);
                }
            }

            return registeredSum;
        }

        /// <summary>
        /// Builds the main agenda list from an adapter made from the assembly id, one entry per
        /// item in list order. An empty list gives an empty array.
        /// </summary>
        private static List<Вопрос_собрания> GetQuestionMeetings(AssemblyDS.AssemblyRow assembly)
        {
            List<Вопрос_собрания> questions = new List<Вопрос_собрания>();

            AssemblyAdapter adapter = new AssemblyAdapter(assembly.assembly_id);
            if (adapter.ОсновныеВопросы.Count > 0)
            {
                foreach (AgendaItem item in adapter.ОсновныеВопросы)
                {
                    // The text reads "number. title", so item 2 titled "X" gives "2. X". The
                    // decision is shown only when the item is not marked as a no-vote item and its
                    // marker field equals "свойстваВопроса". In every other case RateNotVote is
                    // used.
                    Вопрос_собрания question = new Вопрос_собрания
                    {
                        Формулировка =
                            item.номерВсписке + ". " + item.названиеВопроса,
                        Решение = !item.вопросБезГолосования &&
                                  item.вопросБезГолосованияУстановлен == "свойстваВопроса"
                            ? item.принятоеРешение
                            : RateNotVote
                    };
                    questions.Add(question);
                }
            }

            return questions;
        }
        
        /// <summary>
        /// Produces the same result as GetQuestionMeetings, but builds the adapter from the row
        /// itself instead of its id. The buffer path uses this one.
        /// </summary>
        private static List<Вопрос_собрания> GetQuestionMeetingsFromRow(
            AssemblyDS.AssemblyRow assembly)
        {
            List<Вопрос_собрания> questions = new List<Вопрос_собрания>();

            AssemblyAdapter adapter = new AssemblyAdapter(assembly);
            if (adapter.ОсновныеВопросы.Count > 0)
            {
                foreach (AgendaItem item in adapter.ОсновныеВопросы)
                {
                    Вопрос_собрания question = new Вопрос_собрания
                    {
                        Формулировка =
                            item.номерВсписке + ". " + item.названиеВопроса,
                        Решение = !item.вопросБезГолосования &&
                                  item.вопросБезГолосованияУстановлен == "свойстваВопроса"
                            ? item.принятоеРешение
                            : RateNotVote
                    };
                    questions.Add(question);
                }
            }

            return questions;
        }

        
        /// <summary>
        /// Only additional items with включенВповестку set are listed. Their decision depends on
        /// the no-vote flag alone, with no marker-field check like the one on main items.
        /// </summary>
        private static List<Вопрос_собрания> GetAdditionalQuestionMeetings(
            AssemblyDS.AssemblyRow assembly)
        {
            List<Вопрос_собрания> questions = new List<Вопрос_собрания>();

            AssemblyAdapter adapter = new AssemblyAdapter(assembly.assembly_id);
            if (adapter.ДополнительныеВопросы.Count > 0)
            {
                foreach (AgendaItem item in adapter.ДополнительныеВопросы.Where(
                    agendaItem => agendaItem.включенВповестку))
                {
                    Вопрос_собрания question = new Вопрос_собрания
                    {
                        Формулировка =
                            item.номерВсписке + ". " + item.названиеВопроса,
                        Решение = !item.вопросБезГолосования
                            ? item.принятоеРешение
                            : RateNotVote
                    };
                    questions.Add(question);
                }
            }

            return questions;
        }
        
        /// <summary>
        /// Row-based twin of GetAdditionalQuestionMeetings, using the same filter and decision
        /// rule, for the buffer path.
        /// </summary>
        private static List<Вопрос_собрания> GetAdditionalQuestionMeetingsFromRow(
            AssemblyDS.AssemblyRow assembly)
        {
            List<Вопрос_собрания> questions = new List<Вопрос_собрания>();

            AssemblyAdapter adapter = new AssemblyAdapter(assembly);
            if (adapter.ДополнительныеВопросы.Count > 0)
            {
                foreach (AgendaItem item in adapter.ДополнительныеВопросы.Where(
                    agendaItem => agendaItem.включенВповестку))
                {
                    Вопрос_собрания question = new Вопрос_собрания
                    {
                        Формулировка =
                            item.номерВсписке + ". " + item.названиеВопроса,
                        Решение = !item.вопросБезГолосования
                            ? item.принятоеРешение
                            : RateNotVote
                    };
                    questions.Add(question);
                }
            }

            return questions;
        }
    }
}
