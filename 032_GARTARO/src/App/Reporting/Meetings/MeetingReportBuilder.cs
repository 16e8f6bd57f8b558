using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using GARTARO.Data.CS.CreditorMeeting;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.Declension;

namespace App.Reporting.Meetings
{
    /// <summary>
    /// Builds the meetings section of the report (Собрания): creditor, committee, employee and
    /// construction-participant meetings, each with its agenda and decisions.
    /// </summary>
    internal class MeetingReportBuilder
    {
        /// <summary>
        /// Default decision text for a question; it is replaced only when the question was actually
        /// put to a vote.
        /// </summary>
        private const string _NOVOTE = "По данному вопросу голосование не проводилось";

        public static Собрания BuildMeetings(ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, DateTime? dateReport = null)
        {
            AssemblyType assemblyType;
            try
            {
                // The type of the procedure's creditor meetings; when the lookup throws for any
                // reason it falls back to the main creditors' meeting.
                assemblyType = AssemblyBO.GetAssemblyType(manProcRow.assembly_id);
            }
            catch
            {
                assemblyType = AssemblyType.Creditors;//основное собрание
            }
            return new Собрания
            {
                Собрания_кредиторов = GetCreditorMeeting(manProcRow, debtorRow, assemblyType, dateReport).ToArray(),
                Собрания_комитета = GetCreditorMeeting(manProcRow, debtorRow, AssemblyType.Committee, dateReport).ToArray(),
                Собрания_работников = GetCreditorMeeting(manProcRow, debtorRow, AssemblyType.Workers, dateReport).ToArray(),
                Собрания_участников_строительства = GetCreditorMeeting(manProcRow, debtorRow, AssemblyType.Builders, dateReport).ToArray()
            };
        }

        /// <summary>
        /// Returns the held or failed meetings of one type by date, leaving out those after the report date.
        /// </summary>
        private static List<Собрание> GetCreditorMeeting(ManagerProcedureDS.ManagerProcedureRow manProcRow, DeptorDS.DeptorRow debtorRow, AssemblyType assemblyType, DateTime? dateReport = null)
        {
            var creditorMeetingList = AssemblyBO.GetByManProcIDByType(manProcRow.manproc_id, assemblyType).Assembly.AsEnumerable()
                .Where(row => row.done || row.incomplete).OrderBy(row => row.assembly_date);
            var meetingsList = new List<Собрание>();
            string debtorType = debtorRow.name;
            Guid manProcType = Guid.Empty;
            if (!manProcRow.Isprocedure_idNull())
            {
                manProcType = manProcRow.procedure_id;
            }

            DBCommon.ManagerProcedureType procedureType = DBCommon.GetProcedureType(manProcType, (IDbTransaction)null);

            string managerType = string.Empty;
            string nameOfDebtor = string.Empty;
            //получаем данные о должнике: имя 
            if (procedureType == DBCommon.ManagerProcedureType.PropertyRealization || procedureType == DBCommon.ManagerProcedureType.DebtRestructuring
                || procedureType == DBCommon.ManagerProcedureType.DeceasedDebtor)
            {
                //получаем падеж каждого слова с ФИО 
                var declensionFIOInfo = DebtorDeclension.GetNameDeclension(debtorRow, null, null);
                nameOfDebtor = DeclensionUtils.GetFullName(declensionFIOInfo, Padezh.Genitive);
            }
            else
                nameOfDebtor = debtorType;

            // Cached across all meetings and initiators, so the manager is read at most once
            // while a name is found.
            string managerNameRP = string.Empty;

            foreach (var record in creditorMeetingList)
            {
                var cmData = new AssemblyAdapter(record.assembly_id);

                if (dateReport.HasValue)
                {
                    if (cmData.AssemblyDate.Date > dateReport.Value.Date)
                    {
                        continue;
                    }
                }

                string efrsb1 = string.Empty;
                if (cmData.датаПубликацииЕФРСБ != null)
                {
                    var dateEfrsb1 = DateTime.Parse(cmData.датаПубликацииЕФРСБ);
                    efrsb1 = dateEfrsb1.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string efrsb2 = string.Empty;
                if (cmData.датаПубликацииРезультатовЕФРСБ != null)
                {
                    var dateEfrsb2 = DateTime.Parse(cmData.датаПубликацииРезультатовЕФРСБ);
                    efrsb2 = dateEfrsb2.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string numAndDateProtocol = string.Empty;
                var date = cmData.AssemblyDate;
                var dateProtocol = DateTime.Parse(date.ToShortDateString());
                numAndDateProtocol = dateProtocol.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);

                string FListIcreditor = string.Empty;

                if (!string.IsNullOrEmpty(cmData.InitiatorsJson))
                {
                    var listIniciator = JsonConvert.DeserializeObject<MeetingInitiator[]>(cmData.InitiatorsJson);
                    // An empty initiator array yields no "convened by" text at all.
                    if (listIniciator != null)
                        if (listIniciator.Length > 0)
                            FListIcreditor = "Собрание созвано по инициативе " + string.Join(", ", listIniciator.Select(t =>
                            {
                                switch (t.InitiatorType)
                                {
                                    //управляющий
                                    case InitiatorType.Manager:
                                        if (string.IsNullOrEmpty(managerNameRP))
                                        {
                                            var manager = ManagerBO.GetById(manProcRow.manager_id).Manager.FirstOrDefault();

                                            if (manager != null)
                                            {
                                                var managerFio = ManagerDeclension.GetNameDeclension(manager);
                                                managerNameRP = DeclensionUtils.GetFullName(managerFio, Padezh.Genitive);
                                            }
                                        }

                                        // managerType is worked out once per call and then reused
                                        // for later manager initiators; a procedure type not
                                        // listed below leaves it empty.
                                        if (string.IsNullOrEmpty(managerType))
                                        {
                                            switch (procedureType)
                                            {
                                                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                                                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                                                case DBCommon.ManagerProcedureType.AbsentDebtor:
                                                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                                                    managerType = "конкурсного управляющего";
                                                    break;

                                                case DBCommon.ManagerProcedureType.DebtRestructuring:
                                                case DBCommon.ManagerProcedureType.PropertyRealization:
                                                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                                                    managerType = "финансового управляющего";
                                                    break;

                                                case DBCommon.ManagerProcedureType.Observation:
                                                case DBCommon.ManagerProcedureType.ObservationNew:
                                                    managerType = "временного управляющего";
                                                    break;

                                                case DBCommon.ManagerProcedureType.ExternalManagement:
                                                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                                                    managerType = "внешнего управляющего";
                                                    break;
                                            }
                                        }
                                        // "<manager type> <debtor genitive> <manager genitive>";
                                        // empty parts still add separating spaces.
                                        return string.Join(" ", new[] { managerType, nameOfDebtor, managerNameRP });

                                    case InitiatorType.CommCreditors:
                                        return "комитета кредиторов";

                                    case InitiatorType.CreditorPerson:
                                        return ExclusionWordsName.GetFIOToPadezh(t.LastName, t.FirstName, t.MiddleName, Padezh.Genitive, !t.Sex.GetValueOrDefault());

                                    case InitiatorType.CreditorCompany:
                                        if (!string.IsNullOrEmpty(t.ShortName))
                                            return t.ShortName;
                                        else
                                            return t.FullName;
                                }
                                // An initiator type not handled above yields null, which
                                // string.Join writes as an empty item between commas.
                                return null;
                            }));
                }

                // Only debt restructuring and observation, for main or joint meetings, report
                // participants, votes, claim amounts and the protocol; all other meetings use the
                // shorter record below.
                if (procedureType == DBCommon.ManagerProcedureType.DebtRestructuring || procedureType == DBCommon.ManagerProcedureType.ObservationNew)
                {
                    //если тип собрания "Основное" или "Совместно комитетом и кредиторами" 
                    if (assemblyType == AssemblyType.Creditors || assemblyType == AssemblyType.BuilderCreditors)
                    {
                        var fullMeetingResult = new Собрание()
                        {
                            Заочная = cmData.IsAbsentee,
                            ИмяДолжника = nameOfDebtor,
                            Дата = cmData.AssemblyDate.Date.ToShortDateString(),
                            ЕФРСБ_Публикация = efrsb1,
                            ЕФРСБ_Решение = efrsb2,
                            ЕФРСБ_НомерСообщения = cmData.номерСообщенияЕФРСБ,
                            ЕФРСБ_НомерСообщенияРезультат = cmData.номерСообщенияОРезультатахЕФРСБ,
                            Дата_номер_протокола = numAndDateProtocol,
                            Количество_участников = cmData.GetAssemblyParticipantListCount(manProcRow.manproc_id, manProcRow.manager_id, manProcRow.procedure_id, manProcRow.deptor_id),
                            Количество_участников_голос = cmData.КоличествоЗарегистрированныхУчастниковСПравомГолоса.ToString(),
                            Сумма_требований = cmData.GetClaimSumAssemblyParticipant(manProcRow.manproc_id).ToString(),
                            Не_состоялось = record.incomplete,
                            Первое_собрание = record.is_first_assembly,
                            Основные_вопросы = GetGeneralQuestions(cmData).ToArray(),
                            Дополнительные_вопросы = GetAdditionalQuestions(cmData).ToArray(),
                            Cозвано_по_инициативе = FListIcreditor,
                            Повторное_собрание = cmData.IsRepeatedMeeting,
                        };

                        meetingsList.Add(fullMeetingResult);
                        // Skips the short record so the same meeting is not added twice.
                        continue;
                    }
                }

                var meetingResult = new Собрание()
                {
                    Заочная = cmData.IsAbsentee,
                    ИмяДолжника = nameOfDebtor,
                    Дата = cmData.AssemblyDate.Date.ToShortDateString(),
                    ЕФРСБ_Публикация = efrsb1,
                    ЕФРСБ_Решение = efrsb2,
                    ЕФРСБ_НомерСообщения = cmData.номерСообщенияЕФРСБ,
                    ЕФРСБ_НомерСообщенияРезультат = cmData.номерСообщенияОРезультатахЕФРСБ,
                    Не_состоялось = record.incomplete,
                    Основные_вопросы = GetGeneralQuestions(cmData).ToArray(),
                    Дополнительные_вопросы = GetAdditionalQuestions(cmData).ToArray(),
                    Cозвано_по_инициативе = FListIcreditor,
                    Повторное_собрание = cmData.IsRepeatedMeeting,
                };
                //новые поля в шаблонах 
                if (assemblyType == AssemblyType.Workers)
                {
                    // Newspaper and notice fields are filled only for workers' meetings; a missing
                    // value becomes an empty string rather than null.
                    meetingResult.Номер_газеты = cmData.номерГазеты == null ? string.Empty : cmData.номерГазеты;
                    meetingResult.Номер_объявления = cmData.номерОбъявления == null ? string.Empty : cmData.номерОбъявления;
                    meetingResult.Дата_публикации_объявления = cmData.датаПубликацииОбъявления == null ? string.Empty : Convert.ToDateTime(cmData.датаПубликацииОбъявления).ToShortDateString();
                }

                meetingsList.Add(meetingResult);
            }
            return meetingsList;
        }

        private static List<Вопрос_собрания> GetGeneralQuestions(AssemblyAdapter cmData)
        {
            var result = new List<Вопрос_собрания>();
            if (cmData.ОсновныеВопросы.Count > 0)
            {
                foreach (AgendaItem agendaItem in cmData.ОсновныеВопросы)
                {
                    var question = new Вопрос_собрания
                    {
                        Формулировка = agendaItem.номерВсписке + ". " + agendaItem.названиеВопроса,
                        Решение = _NOVOTE,
                    };
                    // The decision is used only when voting is not disabled and that flag was set
                    // from "свойстваВопроса"; in every other case the no-vote text stays.
                    if (!agendaItem.вопросБезГолосования && agendaItem.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        question.Решение = agendaItem.принятоеРешение;
                    result.Add(question);
                }
            }
            return result;
        }

        private static List<Вопрос_собрания> GetAdditionalQuestions(AssemblyAdapter cmData)
        {
            var result = new List<Вопрос_собрания>();
            if (cmData.ДополнительныеВопросы.Count > 0)
            {
                // Only extra questions included in the agenda are listed; unlike main questions,
                // the decision depends only on the no-vote flag.
                foreach (AgendaItem agendaItem in cmData.ДополнительныеВопросы.Where(вопрос => вопрос.включенВповестку))
                {
                    var question = new Вопрос_собрания
                    {
                        Формулировка = agendaItem.номерВсписке + ". " + agendaItem.названиеВопроса,
                        Решение = _NOVOTE,
                    };

                    if (!agendaItem.вопросБезГолосования)
                        question.Решение = agendaItem.принятоеРешение;

                    result.Add(question);
                }
            }
            return result;
        }
    }
}
