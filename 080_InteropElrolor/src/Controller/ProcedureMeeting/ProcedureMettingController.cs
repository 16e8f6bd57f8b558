/*
 * Builds the Russian-language text of notices about creditor, committee, worker and
 * construction-participant meetings, and of reports on their results, from typed rows for the
 * procedure, the manager, the debtor and the assembly. Each public message method loads message
 * settings for the procedure and deserializes the meeting JSON stored on the assembly row through
 * GetMeeting; the absentee variants also read the absentee-result JSON through GetAbsent. Each
 * then appends to a StringBuilder a foundation paragraph, an announcement, the agenda or decisions
 * rendered from GetAgendaItems, and date, time, address and phone fragments. Rendering the agenda
 * renumbers additional questions and suggestions on the deserialized Question objects themselves.
 * Every member is static, and the only shared state is the logger.
 */
using GARTARO.NameDeclension.Core;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using log4net;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using static OBVEVO.Data.ManagerDS;
using static OBVEVO.Data.DeptorDS;
using static OBVEVO.Data.AssemblyDS;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Declension;
using static OBVEVO.Data.ContactDS;
using App.Declension.Extensions;
using App.Extensions;
using Hashing;

namespace Interop.Elrolor.Controller.ProcedureMeeting
{
    /// <summary>
    /// Holds only static helpers, so the message methods can be called in any order: each one
    /// deserializes its own Meeting from the assembly row instead of sharing one across calls.
    /// </summary>
    public class ProcedureMettingController
    {
        /// <summary>
        /// Logger used only by GetMeeting and GetAbsent, which log a deserialization exception and
        /// return null instead of letting it propagate.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(ProcedureMettingController));

        #region Инициаторы собрания

        /// <summary>
        /// Получить строку с инициаторами собрания
        /// </summary>
        public static string GetInitiatorsText(Guid procedureId, ManagerDS.ManagerRow manager,
                                               DeptorDS.DeptorRow debtorRow, string initiatorsJson)
        {
            // All four inputs are required. If the JSON is null or empty, the id is empty, or
            // either row is null, the method skips parsing and falls through to the empty-string
            // return.
            if (!string.IsNullOrEmpty(initiatorsJson) && procedureId != Guid.Empty && manager != null && debtorRow != null)
            {
                // The JSON must be an array of initiators. Nothing here catches a parse error, so
                // malformed JSON throws from Newtonsoft to the caller.
                MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorsJson);

                // Text is produced only when at least one initiator is not the manager. An empty
                // array, or one holding only Manager entries, returns an empty string, so a
                // meeting called by the manager alone gets no initiator sentence. When the manager
                // is listed with others, the manager still appears in the joined list.
                if (initiators.Any(x => x.InitiatorType != InitiatorType.Manager))
                {
                    // проверяем множественное число
                    string initiatorText = "Инициатор собрания ";
                    // Plural wording follows the total count, manager entries included. With two
                    // initiators the prefix is "Инициаторы собрания "; with one it stays singular.
                    if (initiators.Length > 1)
                    {
                        initiatorText = "Инициаторы собрания ";
                    }

                    // формируем текст инициаторов
                    initiatorText +=
                        string.Join(", ",
                                    initiators.Select(x =>
                                    {
                                        // Each initiator becomes one fragment. string.Join
                                        // enumerates the Select lazily, so the exception for an
                                        // unhandled type surfaces while joining, not before.
                                        switch (x.InitiatorType)
                                        {
                                            case InitiatorType.Manager:
                                                // The role phrase is chosen from a fixed table of
                                                // procedure types. A type outside the table leaves
                                                // it empty, and the Where filter below then drops
                                                // it, so no double space appears.
                                                string typeInitiator = string.Empty;
                                                // The procedure type is looked up by id inside the
                                                // lambda, so every Manager entry in the array
                                                // triggers its own lookup.
                                                switch (DBCommon.GetProcedureType(procedureId, null))
                                                {
                                                    case ManagerProcedureType.CompetitiveProceedingsNew:
                                                    case ManagerProcedureType.CompetitiveProceedings:
                                                    case ManagerProcedureType.AbsentDebtorNew:
                                                    case ManagerProcedureType.AbsentDebtor:
                                                        typeInitiator = "конкурсный управляющий";
                                                        break;
                                                    case ManagerProcedureType.ObservationNew:
                                                    case ManagerProcedureType.Observation:
                                                        typeInitiator = "временный управляющий";
                                                        break;
                                                    case ManagerProcedureType.ExternalManagementNew:
                                                    case ManagerProcedureType.ExternalManagement:
                                                        typeInitiator = "внешний управляющий";
                                                        break;
                                                    case ManagerProcedureType.DebtRestructuring:
                                                    case ManagerProcedureType.PropertyRealization:
                                                    case ManagerProcedureType.DeceasedDebtor:
                                                        typeInitiator = "финансовый управляющий";
                                                        break;
                                                }

                                                string debtorName = string.Empty;

                                                // A physical-person debtor gets the declined full
                                                // name in the prepositional case without
                                                // preposition. An organization gets its short name,
                                                // and falls back to the full name when that is null
                                                // or empty.
                                                if (DeptorBO.IsPhysical(debtorRow))
                                                {
                                                    debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow, null, null), Padezh.PrepositionalNoPreposition);
                                                }
                                                else
                                                {
                                                    debtorName = debtorRow.IsnameNull() || String.IsNullOrEmpty(debtorRow.name) ? debtorRow.fullname : debtorRow.name;
                                                }


                                                // Parts are space-joined after null or empty ones
                                                // are dropped. For example, role "конкурсный
                                                // управляющий", debtor "<debtor>", last and first
                                                // name set and middle name empty give "конкурсный
                                                // управляющий <debtor> <lastname> <firstname>".
                                                return string.Join(" ", new[] { typeInitiator, debtorName, manager.lastname, manager.firstname, manager.middlename }
                                                                                 .Where(y => !string.IsNullOrEmpty(y)));
                                            // The creditors' committee is rendered as a fixed
                                            // phrase with no further detail.
                                            case InitiatorType.CommCreditors:
                                                return "комитет кредиторов";

                                            case InitiatorType.CreditorPerson:
                                                // Only non-empty name parts are kept, in
                                                // last-first-middle order. A person with no names
                                                // yields an empty fragment, which shows as an empty
                                                // slot between commas in the joined list.
                                                var initiatorData = new List<string>();

                                                if (!string.IsNullOrEmpty(x.LastName))
                                                {
                                                    initiatorData.Add(x.LastName);
                                                }

                                                if (!string.IsNullOrEmpty(x.FirstName))
                                                {
                                                    initiatorData.Add(x.FirstName);
                                                }

                                                if (!string.IsNullOrEmpty(x.MiddleName))
                                                {
                                                    initiatorData.Add(x.MiddleName);
                                                }

                                                return string.Join(" ", initiatorData);

                                            case InitiatorType.CreditorCompany:
                                                // The short name is preferred. If it is empty and
                                                // the full name is null, the fragment adds nothing,
                                                // because string.Join writes null elements as empty
                                                // strings.
                                                if (!string.IsNullOrEmpty(x.ShortName))
                                                {
                                                    return x.ShortName;
                                                }

                                                return x.FullName;
                                        }

                                        // Reached only for an InitiatorType value that none of the
                                        // four cases handles, since every handled case returns.
                                        throw new ArgumentException("Неизвестный тип инициатора собрания");
                                    }));

                    // дописываем точку в конец
                    initiatorText += ".";

                    // выводим инициаторов в сообщении
                    return initiatorText;
                }
            }

            // Empty result when inputs are missing or every initiator is the manager. Callers
            // concatenate it directly without checking.
            return string.Empty;
        }


        /// <summary>
        /// Получить строку с инициаторами собрания
        /// </summary>
        public static string GetInitiatorsText2(Guid procedureId, ManagerDS.ManagerRow manager,
                                               DeptorDS.DeptorRow debtorRow, string initiatorsJson)
        {
            // Same guard, plural rule and per-type rendering as GetInitiatorsText. Only the way
            // the manager's title is obtained differs.
            if (!string.IsNullOrEmpty(initiatorsJson) && procedureId != Guid.Empty && manager != null && debtorRow != null)
            {
                MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorsJson);

                // As in the first variant, a manager-only or empty initiator list yields an empty
                // string.
                if (initiators.Any(x => x.InitiatorType != InitiatorType.Manager))
                {
                    // проверяем множественное число
                    string initiatorText = "Инициатор собрания ";
                    if (initiators.Length > 1)
                    {
                        initiatorText = "Инициаторы собрания ";
                    }

                    // формируем текст инициаторов
                    initiatorText +=
                        string.Join(", ",
                                    initiators.Select(x =>
                                    {
                                        switch (x.InitiatorType)
                                        {
                                            case InitiatorType.Manager:
                                                // The title comes from ManagerTitleController for
                                                // the first ManagerProcedure row loaded by procedure
                                                // id, in the nominative case. This replaces the
                                                // fixed role table of GetInitiatorsText, and it
                                                // expects at least one row for the id because index
                                                // 0 is read.
                                                var title =
                                                    ManagerTitleController.GetTitle(
                                                        ManagerProcedureBO.GetByProcedureId(procedureId).ManagerProcedure
                                                                          [0], Padezh.Nominative, false, false, true);

                                                string debtorName = string.Empty;

                                                // The debtor name rule is identical to
                                                // GetInitiatorsText: declined personal name for a
                                                // physical person, short or full name for an
                                                // organization.
                                                if (DeptorBO.IsPhysical(debtorRow))
                                                {
                                                    debtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(debtorRow, null, null), Padezh.PrepositionalNoPreposition);
                                                }
                                                else
                                                {
                                                    debtorName = debtorRow.IsnameNull() || String.IsNullOrEmpty(debtorRow.name) ? debtorRow.fullname : debtorRow.name;
                                                }

                                                // Joined the same way as the other variant, with the
                                                // title in place of the role phrase. An empty title
                                                // is dropped by the filter.
                                                return string.Join(" ", new[] { title, debtorName, manager.lastname, manager.firstname, manager.middlename }
                                                                                 .Where(y => !string.IsNullOrEmpty(y)));
                                            case InitiatorType.CommCreditors:
                                                return "комитет кредиторов";

                                            case InitiatorType.CreditorPerson:
                                                var initiatorData = new List<string>();

                                                if (!string.IsNullOrEmpty(x.LastName))
                                                {
                                                    initiatorData.Add(x.LastName);
                                                }

                                                if (!string.IsNullOrEmpty(x.FirstName))
                                                {
                                                    initiatorData.Add(x.FirstName);
                                                }

                                                if (!string.IsNullOrEmpty(x.MiddleName))
                                                {
                                                    initiatorData.Add(x.MiddleName);
                                                }

                                                return string.Join(" ", initiatorData);

                                            case InitiatorType.CreditorCompany:
                                                if (!string.IsNullOrEmpty(x.ShortName))
                                                {
                                                    return x.ShortName;
                                                }

                                                return x.FullName;
                                        }

                                        // Any type outside the four handled cases throws while the
                                        // outer string.Join enumerates the fragments.
                                        throw new ArgumentException("Неизвестный тип инициатора собрания");
                                    }));

                    // дописываем точку в конец
                    initiatorText += ".";

                    // выводим инициаторов в сообщении
                    return initiatorText;
                }
            }

            // Empty when inputs are missing or only the manager initiated the meeting.
            return string.Empty;
        }

        #endregion








        /// <summary>
        /// Overwrites ListNumber on every passed question with its 1-based position as text, but
        /// only for the two renumbered groups. For example, three additional questions get "1", "2"
        /// and "3" whatever they held before. The change lands on the Question objects of the
        /// deserialized Meeting, so anything reading them later sees the new numbers.
        /// </summary>
        private static void NumerateQuestions(Question[] shortQuestions,
                                              AgendaItemType itemType = AgendaItemType.Unknown)
        {
            // The default (Unknown: all questions) is not in this set, so a call without an explicit type
            // changes nothing.
            AgendaItemType[] tmpTypes = {AgendaItemType.AdditionalQuestions, AgendaItemType.RequestQuestion};

            if (tmpTypes.Contains(itemType))
            {
                int n = 1;
                foreach (Question shortQuestion in shortQuestions)
                {
                    // ListNumber is a string, so the counter is stored as its decimal text.
                    shortQuestion.ListNumber = n.ToString();
                    n++;
                }
            }
        }

        /// <summary>
        /// Maps the bulletin type string stored on a question to the enum by exact, case-sensitive
        /// comparison.
        /// </summary>
        private static BulletinTypes GetBulletinTypeByString(string bulletinType)
        {
            switch (bulletinType)
            {
                case "бюллетень1Простой":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;

                case "бюллетень2СВариантамиРешений":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin2;

                case "бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin3;

                case "бюллетеньОбИзбранииЧленовКомитетаКредиторов":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin4;

                case "бюллетеньОСписанииДебиторскойЗадолженности":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin5;

                case "бюллетень1ПростойЗастройщик":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinBuilder;

                case "бюллетеньПоДопВопросам":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin8;

                case "бюллетеньПоВключениюДопВопроса":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin9;

                case "пользовательскийБюллетень":
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.BulletinUser;

                // Null, unknown or differently cased strings take the same result as the first
                // literal. Downstream code therefore cannot tell an unrecognized value from the
                // simple bulletin.
                default:
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;
            }
        }

        /// <summary>
        /// Flattens the meeting's questions of one group, or of all groups for Unknown, into
        /// AgendaItem view models in main, additional, suggestion order. Renumbering runs before
        /// each group is added, so the new ListNumber values are what reach номерВсписке. A null
        /// meeting returns null instead of a list.
        /// </summary>
        private static List<AgendaItem> GetAgendaItems(Meeting meeting, AgendaItemType itemType = AgendaItemType.Unknown)
        {
            if (meeting == null)
                return null;

            // Questions arrive already split into groups. This method keeps the order within each
            // group and never re-sorts.
            SortedQuestions sorted = meeting.Questions;

            var questions = new List<Question>();

            // A group type not listed in the switch adds nothing, which gives an empty list rather
            // than an error.
            switch (itemType)
            {
                // For Unknown, additional questions and suggestions are each renumbered from 1.
                // The combined list can therefore repeat numbers across groups, for example main
                // "1", "2" followed by additional "1", "2".
                case AgendaItemType.Unknown:
                    questions.AddRange(sorted.MainQuestions);
                    NumerateQuestions(sorted.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questions.AddRange(sorted.AdditionalQuestions);
                    NumerateQuestions(sorted.Suggestions, AgendaItemType.RequestQuestion);
                    questions.AddRange(sorted.Suggestions);
                    break;

                case AgendaItemType.MainQuestion:
                    questions.AddRange(sorted.MainQuestions);
                    break;

                case AgendaItemType.AdditionalQuestions:
                    NumerateQuestions(sorted.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questions.AddRange(sorted.AdditionalQuestions);
                    break;

                case AgendaItemType.RequestQuestion:
                    NumerateQuestions(sorted.Suggestions, AgendaItemType.RequestQuestion);
                    questions.AddRange(sorted.Suggestions);
                    break;
            }

            var agendaItems = new List<AgendaItem>();
            // j is the 1-based position across the whole combined list. It counts every question,
            // including those not in the agenda.
            int j = 0;
            foreach (Question shortQuestion in questions)
            {
                var shortQuestionModel = new AgendaItem();
                j++;
                shortQuestionModel.названиеВопроса = shortQuestion.Title ;
                shortQuestionModel.статусВопроса = shortQuestion.Status;
                shortQuestionModel.типРасчетаГолосов = shortQuestion.VoteCalculationType;
                shortQuestionModel.учетГолосовЗалогКредиторов = shortQuestion.IsVoteCountingMortgageCreditor;
                // The bulletin type travels as a string on Question and is converted to the enum
                // here.
                shortQuestionModel.типБюллетеня = GetBulletinTypeByString(shortQuestion.BulletinType);
                shortQuestionModel.формулировкаРешения = shortQuestion.Decision;
                shortQuestionModel.формулировкаОтвета = shortQuestion.Answer;
                shortQuestionModel.включенВповестку = shortQuestion.IsInAgenda;
                shortQuestionModel.вопросБезГолосования = shortQuestion.IsWithoutVote;
                shortQuestionModel.вопросБезГолосованияУстановлен = shortQuestion.WithoutVoteSelected;
                shortQuestionModel.принятоеРешение = shortQuestion.AcceptedDecision;
                // привязать заявку к вопросу
                if (shortQuestion.LinkSuggestionToAdditional != null)
                {
                    // The suggestion link is stored as text. When the question has no link, the
                    // field is left unassigned.
                    shortQuestionModel.привязкаЗаявкиКдопВопросу = shortQuestion.LinkSuggestionToAdditional.ToString();
                }

                // Номер в списке
                shortQuestionModel.номерВсписке = String.IsNullOrEmpty(shortQuestion.ListNumber) ? j.ToString() : shortQuestion.ListNumber;

                //Результаты голосования
                if (shortQuestion.Vote != null)
                {
                    // Vote fields are filled only when the question has a vote. Otherwise they
                    // stay unassigned.
                    shortQuestionModel.ГолосованиеПоВопросу = shortQuestion.Vote;
                    shortQuestionModel.ГолосаПользователей = shortQuestion.Vote.UserVotes;

                    // The variant list is created even when VoteVariants is null. A question with
                    // a vote therefore always carries a non-null, possibly empty, list.
                    shortQuestionModel.ВариантыГолосования = new List<VoteResult>();

                    if (shortQuestion.Vote.VoteVariants != null)
                    {
                        foreach (VoteVariant variant in shortQuestion.Vote.VoteVariants)
                        {
                            // Each variant is projected field by field into a VoteResult: variant
                            // name, answer value, vote count and claim sum.
                            var questionModel = new VoteResult
                                                     {
                                                         НазваниеВарианта = variant.VariantName,
                                                         ЗначениеОтвета = variant.AnswerValue,
                                                         КоличествоГолосов = variant.VoteCount,
                                                         ТребованияСумма = variant.ClaimSum
                                                     };
                            shortQuestionModel.ВариантыГолосования.Add(questionModel);
                        }
                    }
                }

                // Items are added in the order of the combined question list, so callers see main
                // questions before additional ones before suggestions.
                agendaItems.Add(shortQuestionModel);
            }
            return agendaItems;
        }

        #region Повестка собрания

        /// <summary>
        /// Renders the agenda block used by every notice. It writes one line per main question that
        /// is in the agenda, as "&lt;number&gt;. &lt;title&gt;." or with the no-vote remark. The
        /// meeting must be non-null, because the item list is read without a null check.
        /// </summary>
        public static string GetAgendaText(Meeting meeting)
        {
            var sb = new StringBuilder();
            // Only main questions are listed. Additional questions and suggestions never appear in
            // a notice's agenda.
            List<AgendaItem> agendaItems = GetAgendaItems(meeting, AgendaItemType.MainQuestion);

            // number counts only the lines actually written, and serves just as the fallback
            // below.
            int number = 0;
            for (int i = 0; i < agendaItems.Count(); i++)
            {
                // Questions excluded from the agenda are skipped and do not advance number.
                if (agendaItems[i].включенВповестку)
                {
                    string notWithVote = ".";
                    // The no-vote remark needs two things: the flag must be set, and its source
                    // field must hold the literal "свойстваВопроса". The flag alone still ends the
                    // line with a plain period.
                    if (agendaItems[i].вопросБезГолосования && agendaItems[i].вопросБезГолосованияУстановлен == "свойстваВопроса")
                    {
                        notWithVote = " (вопрос не ставится на голосование).";
                    }
                    // GetAgendaItems has already put the position among all main questions into an
                    // empty ListNumber, counting excluded questions too. A number skipped by an
                    // excluded question therefore stays skipped: included A, excluded B and
                    // included C print as 1 and 3.
                    string listNumber = agendaItems[i].номерВсписке == "" || agendaItems[i].номерВсписке == null
                                            ? (number + 1).ToString()
                                            : agendaItems[i].номерВсписке;
                    // AppendLine ends every line, so callers can append the following text
                    // directly.
                    sb.AppendLine(listNumber + ". " + agendaItems[i].названиеВопроса + notWithVote);
                    number++;
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Deserializes the assembly's JSON column into a Meeting. The message methods read
        /// addresses and questions from the result directly, so they depend on this column holding
        /// a meeting.
        /// </summary>
        public static Meeting GetMeeting(AssemblyRow assemblyRow)
        {
            // данные пустые - выходим сразу
            if (assemblyRow.IsjsonNull() || String.IsNullOrEmpty(assemblyRow.json))
            {
                return null;
            }

            // результат
            try
            {
                // Any exception from deserialization is caught below, logged, and turned into
                // null.
                return JsonConvert.DeserializeObject<Meeting>(assemblyRow.json);
            }
            catch (Exception ex)
            {
                // ошибка при получении информации о собрании
                log.Error("Произошла ошибки при получении информации о собрании из json", ex);
                return null;
            }
        }

        /// <summary>
        /// Deserializes the absentee-result JSON. A non-absentee assembly returns null even when
        /// absent_params holds data, and an unparsable string is logged and also gives null.
        /// </summary>
        public static AbsenteeMeetingResult GetAbsent(AssemblyRow assemblyRow)
        {
            // данные пустые - выходим сразу
            if (assemblyRow.Isabsent_paramsNull() || String.IsNullOrEmpty(assemblyRow.absent_params) || !assemblyRow.is_absentee)
            {
                return null;
            }

            // результат
            try
            {
                return JsonConvert.DeserializeObject<AbsenteeMeetingResult>(assemblyRow.absent_params);
            }
            catch (Exception ex)
            {
                // ошибка при получении информации о собрании
                log.Error("Произошла ошибки при получении информации об ознакомлении с результатами из json", ex);
                return null;
            }
        }

        #endregion




        #region Подготовка сообщений

        /// <summary>
        /// Appends to the caller's builder the court decision that opened the procedure. It writes
        /// the foundation text built from the begin foundation type, the court contact and
        /// begin_foundation_court, then the procedure start date, the optional resolution date and
        /// the case number. When the court contact is not found, nothing is appended at all.
        /// </summary>
        public static void GetFoundation(ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            ManagerProcedureRow row = managerProc;

            // заполняем информацию о суде, чей судья вынес решение
            ContactDS court = ContactBO.GetById(row.contact_id, null, null);
            // The contact lookup may return an empty table. In that case the whole sentence is
            // omitted and the builder is left as it was.
            if (court.Contact.Count > 0)
            {
                // The lastname column of the first contact row is what gets passed into the
                // foundation text.
                ContactDS.ContactRow cRow = court.Contact[0];

                // формируем основания назначения
                string foundationText = ManagerProcedureExtension.GetFoundationTextForEFRSB((OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure) managerProc.beginFoundation,
                                                                                 cRow["lastname"].ToString(),
                                                                                 managerProc.begin_foundation_court, true);

                // The foundation text comes first, then the start date in the current culture's
                // short date pattern followed by " г. ".
                foundation.Append(foundationText);
                foundation.AppendFormat(" от {0} г. ", row.procedure_start.ToShortDateString());

                // The resolution-part date is optional. Without it the parenthetical is omitted
                // and "по делу" follows the date directly.
                if (!row.Isproc_start_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.proc_start_resolute.ToShortDateString());
                }

                foundation.Append("по делу ");
                // The number sign is added only when the case number lacks one: "12/34" becomes "№
                // 12/34", while "№ 12/34" is written unchanged. No trailing space follows, so the
                // next appended text must bring its own separator.
                if (row.verdict_def_id.IndexOf("№") == -1)
                    foundation.Append("№ ");
                foundation.Append(row.verdict_def_id);
            }
        }

        /// <summary>
        /// Appends the court decision that appointed the manager. It has the same shape as
        /// GetFoundation, but uses the appoint foundation fields and the assigned_manager dates,
        /// and passes false where GetFoundation passes true. A trailing space follows the case
        /// number.
        /// </summary>
        public static void GetManagerFoundation(ManagerProcedureRow managerProc, StringBuilder foundation)
        {
            ManagerProcedureRow row = managerProc;
            // The early return leaves the builder empty. Callers test managerFoundation.Length ==
            // 0 right after this call to choose the form of the ablative manager title, so any
            // text appended before this check would change that choice.
            if (ManagerProcedureExtension.IsAppointFondationMatchWithBeginFoundation(managerProc))
            {
                return;
            }

            // заполняем информацию о суде, чей судья вынес решение
            ContactDS court = ContactBO.GetById(row.contact_id, null, null);
            // As in GetFoundation, a missing court contact leaves the builder empty. The caller's
            // length test then treats the appointment as absent.
            if (court.Contact.Count > 0)
            {
                ContactDS.ContactRow cRow = court.Contact[0];

                // формируем основания назначения
                string foundationText = ManagerProcedureExtension.GetFoundationTextForEFRSB((OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure) managerProc.appointFoundation,
                                                                                 cRow["lastname"].ToString(),
                                                                                 managerProc.appoint_foundation_court, false);

                foundation.Append(foundationText);
                foundation.AppendFormat(" от {0} г. ", row.assigned_manager_date.ToShortDateString());

                    if (!row.Isassigned_manager_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", row.assigned_manager_resolute.ToShortDateString());
                }

                foundation.Append("по делу ");
                if (row.verdict_def_id.IndexOf("№") == -1)
                    foundation.Append("№ ");
                // The trailing space lets callers append the manager title directly after the case
                // number.
                foundation.Append(row.verdict_def_id).Append(" ");
            }
        }

        /// <summary>
        /// Lists decisions as numbered lines: main questions in the agenda, then every suggestion,
        /// then additional questions in the agenda. isEFRSB widens the no-vote rule: when it is
        /// true, any question flagged as without vote prints the no-vote sentence, whatever the
        /// source of the flag.
        /// </summary>
        public static string GetNumeratedAgendaText(Meeting meeting, bool isEFRSB = false)
        {
            var sb = new StringBuilder();
            // Three separate calls are made. The second and third renumber their own group from 1,
            // so suggestions and additional questions each restart at 1 after the main questions.
            List<AgendaItem> questions = GetAgendaItems(meeting, AgendaItemType.MainQuestion);
            List<AgendaItem> predlozeniya = GetAgendaItems(meeting, AgendaItemType.RequestQuestion);
            List<AgendaItem> additionals = GetAgendaItems(meeting, AgendaItemType.AdditionalQuestions);

            // number is a running fallback shared by all three groups. It advances only for lines
            // actually written, but it is used only when номерВсписке is empty.
            int number = 1;
            foreach (AgendaItem question in questions)
            {
                string listNumber = question.номерВсписке == "" || question.номерВсписке == null ? number.ToString() : question.номерВсписке;
                if (question.включенВповестку)
                {
                    // Without isEFRSB, only a flag whose source field equals "свойстваВопроса"
                    // suppresses the decision text.
                    if ((question.вопросБезГолосования && question.вопросБезГолосованияУстановлен == "свойстваВопроса") ||
                        (isEFRSB && question.вопросБезГолосования))
                    {
                        sb.AppendLine(string.Format("{0}. {1}", listNumber, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        // Only main-question decisions get a period appended. Suggestions and
                        // additional questions print their decision text unchanged.
                        sb.AppendLine(string.Format("{0}. {1}.", listNumber, question.принятоеРешение));
                    }
                    number++;
                }
            }

            // Suggestions are printed whether or not they are in the agenda, unlike the other two
            // groups.
            foreach (AgendaItem predl in predlozeniya)
            {
                string listNumber = predl.номерВсписке == "" || predl.номерВсписке == null ? number.ToString() : predl.номерВсписке;
                sb.AppendLine(string.Format("{0}. {1}", listNumber, predl.принятоеРешение));
                number++;
            }

            // Additional questions follow the same inclusion and no-vote rules as main questions.
            foreach (AgendaItem additional in additionals)
            {
                if (additional.включенВповестку)
                {
                    string listNumber = additional.номерВсписке == "" || additional.номерВсписке == null ? number.ToString() : additional.номерВсписке;
                    if ((additional.вопросБезГолосования && additional.вопросБезГолосованияУстановлен == "свойстваВопроса") ||
                        (isEFRSB && additional.вопросБезГолосования))
                    {
                        sb.AppendLine(string.Format("{0}. {1}", listNumber, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        sb.AppendLine(string.Format("{0}. {1}", listNumber, additional.принятоеРешение));
                    }
                    number++;
                }
            }
            return sb.ToString();
        }

        #endregion

        #region Получить сообщения

        #region Проведение собрания кредиторов (дополнительный вопрос)

        /// <summary>
        /// Сообщение "Проведение собрания кредиторов"
        /// </summary>
        /// <returns>Текст сообщения</returns>
        public static string GetMessageAgenda2(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            // Builds the notice of an in-person creditors' meeting. It writes the long foundation,
            // an announcement naming the manager and the debtor, the date, time and address
            // followed by the initiators, the agenda, the registration window, the document access
            // terms with a phone, and optionally the next court hearing. The settings loaded here
            // are also passed to GetLongFoundation.
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            StringBuilder message = new StringBuilder();

            // The meeting must deserialize: its address, agenda and acquaintance address are read
            // below without a null check.
            Meeting meeting = GetMeeting(assemblyRow);

            // Наименование должности руководителя управлющей организации в соответствующем падеже и его инициалы или фамилия, имя, отчество
            String title = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);

            String shortDebtorName = String.Empty;
            // A physical debtor gets a declined full name. An organization gets its name declined
            // through DeclensionUtils. Both use the prepositional case without preposition.
            if (DeptorBO.IsPhysical(deptor))
            {
                shortDebtorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);
            }
            else
            {
                shortDebtorName = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition);
            }

            // The long foundation text comes first, followed by a blank line before the
            // announcement.
            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            message.Append(Environment.NewLine + Environment.NewLine);
			//'Наименование должности руководителя управлющей организации в соответствующем падеже и его инициалы
			message.AppendFormat("Настоящим {0} уведомляет о проведении собрания кредиторов {1}. ", title, shortDebtorName);
            // Postal codes are stripped from the meeting address before it is shown.
            string address = MeetingExtensions.StripPostalCodes(MeetingExtensions.GetMeetingAddress(meeting).AddressString);
            // The address ending decides which initiator builder runs. An address ending in "."
            // takes GetInitiatorsText2 with nothing in front. Any other address takes
            // GetInitiatorsText prefixed with ". ", which closes the address sentence even when
            // the initiator text is empty.
            string initiators = address.EndsWith(".") ? ProcedureMettingController.GetInitiatorsText2(managerProc.procedure_id, manager, deptor, MeetingExtensions.GetInitiatorsInfo(assemblyRow)) : ". " + ProcedureMettingController.GetInitiatorsText(managerProc.procedure_id, manager, deptor, MeetingExtensions.GetInitiatorsInfo(assemblyRow));

            // The assembly date is read three times for date, hour and minute. The hour is
            // unpadded and the minute padded to two digits, so 9:05 gives "9 часов 05 минут".
            message.Append("Собрание кредиторов состоится " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов " +
                           MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " + address);

            // The repeat remark sits between the address and the initiators, and it has no
            // trailing period of its own.
            if (assemblyRow.is_repeated)
            {
                message.Append(". Собрание кредиторов созывается повторно");
            }

            // The initiators close the address paragraph, then a blank line precedes the agenda
            // heading.
            message.Append(initiators + Environment.NewLine + Environment.NewLine + "Повестка дня собрания кредиторов:" + Environment.NewLine);

            message.Append(Environment.NewLine);

            // Контактный номер телефона управляющего безопасно брать из менеджера
            string strTelephone = "________";
            // Phone preference is the mobile phone when set, otherwise the landline, otherwise the
            // underscore blank.
            if (!manager.IscelphoneNull())
            {
                strTelephone = manager.celphone;
            }

            // This test repeats the null check on the mobile phone, so a set mobile number is
            // never replaced by the landline.
            if (manager.IscelphoneNull() && !manager.IsphoneNull())
            {
                strTelephone = manager.phone;
            }

            // The agenda lines end with a newline, and one more line break separates them from the
            // registration sentence.
            message.Append(GetAgendaText(meeting));
            message.Append(Environment.NewLine);
            message.AppendFormat("Начало регистрации участников собрания кредиторов: {0} г. в {1} часов {2} минут по местному времени.", MeetingExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString(), MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString(), MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'));
            // The end-of-registration sentence is completed by the next append, which starts with
            // "по местному времени".
            message.AppendFormat(" Окончание регистрации участников собрания кредиторов: {0} г. в {1} часов {2} минут ", MeetingExtensions.GetAssemblyRegEnd(assemblyRow).ToShortDateString(), MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString(), MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'));
            message.Append("по местному времени. Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании кредиторов, а также надлежащим образом заверенные копии указанных документов. Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку).");
            message.Append(Environment.NewLine + Environment.NewLine);

            // Document access is built from the doc-begin date, the acquaintance address stripped
            // of postal codes, the daily hours taken from the time parts of doc begin and doc end,
            // and the phone chosen above.
            message.AppendFormat("С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c {0} г. и до даты проведения собрания кредиторов включительно, по адресу: {1}, с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: {6}. ", 
            MeetingExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString(),
            MeetingExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString),
            MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString(),
            MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'),
            MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString(),
            MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'),
            strTelephone
            );

            //Дата и время следующего судебного заседания
            if (messageSettings.ShowDateNextCourtHearing)
            {
                // Two line breaks separate the optional next court hearing text from the body.
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }

        /// <summary>
        /// Builds a first-person notice of a creditors' meeting held by absentee voting. It writes
        /// the long foundation, the announcement, the agenda, where to send filled bulletins and
        /// the deadline, document access, and where the decisions can be read later. The title is
        /// taken in the dative case, as the person to agree the time with.
        /// </summary>
        public static string GetMessageAgendaForAbsent2(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);
            // The absentee result is null for an assembly not marked absentee. It is passed
            // straight into the MeetingExtensions getters below.
            AbsenteeMeetingResult absenteeMeetingResult = GetAbsent(assemblyRow);

            StringBuilder shortMessage = new StringBuilder();

            // Наименование должности руководителя управлющей организации в соответствующем падеже
            //и его инициалы или фамилия, имя, отчество в дательном падеже
            String title = ManagerTitleController.GetTitle(managerProc, Padezh.Dative, false, false, true);

            // Контактный номер телефона управляющего безопасно брать из менеджера
            string strTelephone = "________";
            // Same phone preference as the other notices: mobile, then landline, then the blank.
            if (!manager.IscelphoneNull())
            {
                strTelephone = manager.celphone;
            }

            if (manager.IscelphoneNull() && !manager.IsphoneNull())
            {
                strTelephone = manager.phone;
            }

            // Only one line break follows the foundation here, unlike the blank line in the
            // in-person notice.
            shortMessage.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));
            shortMessage.Append(Environment.NewLine);

            shortMessage.Append("В соответствии с абз. 3 п. 7 ст. 213.8 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)» настоящим уведомляю Вас о проведении собрания кредиторов в форме заочного голосования. ");
            // The repeat remark is appended straight after the announcement sentence, with no
            // separator beyond the trailing space already there.
            if (assemblyRow.is_repeated)
            {
                shortMessage.Append("Собрание кредиторов созывается повторно.");
            }

            shortMessage.Append(Environment.NewLine);
            shortMessage.Append(Environment.NewLine);
            shortMessage.Append("Повестка дня собрания кредиторов: ");
            shortMessage.Append(Environment.NewLine);
            // The agenda lines end with a newline, so the bulletin instructions start on a new
            // line.
            shortMessage.Append(GetAgendaText(meeting));

            // The address is filled by the next append from the meeting address, here not stripped
            // of postal codes. The assembly date serves as the bulletin deadline.
            shortMessage.Append("Для участия в голосовании необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");

            // адрес для направления бюллетеней для голосования
            shortMessage.AppendFormat("{0} заполненные бюллетени для голосования с приложением копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих полномочия на участие в собрании кредиторов. Дата и время окончания приема бюллетеней: {1} г. в {2} часов {3} минут по местному времени.",
                                      MeetingExtensions.GetMeetingAddress(meeting).AddressString, MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString(),
                                      MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString(),
                                      MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0'));

            shortMessage.Append(Environment.NewLine);

            // Document access uses the acquaintance address unstripped and names the dative title
            // as the person to arrange the time with, followed by the phone.
            shortMessage.AppendFormat("С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с {0} г. и до даты приёма бюллетеней, по адресу {1}, с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав время с {6} по телефону: {7}",
                                      MeetingExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString(), meeting.AcquaintanceAddress.AddressString,
                                      MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString(),
                                      MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'),
                                      MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString(),
                                      MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'), title, strTelephone);

            shortMessage.Append(Environment.NewLine);

            // The decision-viewing details come entirely from the absentee result: its date,
            // address and begin and end times. The line ends with AppendLine before the closing
            // sentence.
            shortMessage.AppendFormat("С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с {0} по адресу {1} с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав время с {6} по телефону {7}.",
                                      MeetingExtensions.GetDate(absenteeMeetingResult).ToShortDateString(),
                                      MeetingExtensions.GetAddress(absenteeMeetingResult).AddressString, 
                                      MeetingExtensions.GetBegin(absenteeMeetingResult).Hour.ToString(),
                                      MeetingExtensions.GetBegin(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0'),
                                      MeetingExtensions.GetEnd(absenteeMeetingResult).Hour.ToString(),
                                      MeetingExtensions.GetEnd(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0'), 
                                      title, strTelephone).AppendLine();

            // A fixed closing sentence pointing to the site where information on the meeting is
            // published.
            shortMessage.Append("Ссылка на страницу сайта в сети \"Интернет\", на котором размещена информация о проводимом собрании кредиторов: https://bankrot.fedresurs.ru/.");

            //Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина
            if (messageSettings.ShowDateNextCourtHearing)
            {
                shortMessage.AppendLine().AppendLine();
                shortMessage.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return shortMessage.ToString();
        }

        /// <summary>
        /// Organization variant of the absentee notice. The manager title is nominative, the debtor
        /// name is inserted undeclined from debtorRow.name, and the document access sentence ends
        /// with the phone alone, without the title. Otherwise it is built from the meeting, the
        /// absentee result and the assembly dates as in GetMessageAgendaForAbsent2.
        /// </summary>
        public static string GetMessageAgendaForAbsentJuradical2(ManagerProcedureRow manProcRow, ManagerRow manager, DeptorRow debtorRow, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(manProcRow);

            Meeting meeting = GetMeeting(assemblyRow);
            AbsenteeMeetingResult absenteeMeetingResult = GetAbsent(assemblyRow);

            // Контактный номер телефона управляющего безопасно брать из менеджера
            string strTelephone = "________";
            if (!manager.IscelphoneNull())
            {
                strTelephone = manager.celphone;
            }

            if (manager.IscelphoneNull() && !manager.IsphoneNull())
            {
                strTelephone = manager.phone;
            }

            StringBuilder message = new StringBuilder();
            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, manProcRow, debtorRow, manager, true));
            message.Append(Environment.NewLine);
            message.AppendFormat("Настоящим {0} уведомляет о проведении собрания кредиторов ", ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, false, true));
            // The debtor name is written exactly as stored, with no declension and no null
            // substitute.
            message.Append(debtorRow.name);
            message.Append(" в форме заочного голосования.");
            if (assemblyRow.is_repeated)
            {
                message.Append(" Собрание кредиторов созывается повторно.");
            }

            message.Append(Environment.NewLine);
            message.Append(Environment.NewLine);
            message.Append("Повестка дня собрания кредиторов: ");
            message.Append(Environment.NewLine);

            // An extra line break follows the agenda here, leaving a blank line before the
            // bulletin instructions.
            message.Append(GetAgendaText(meeting));
            message.Append(Environment.NewLine);
            message.Append("Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            message.Append(MeetingExtensions.GetMeetingAddress(meeting).AddressString);
            message.Append(" заполненные бюллетени для голосования с приложением надлежащим образом заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих полномочия на участие в собрании кредиторов. ");
            // The assembly date doubles as the bulletin deadline, printed as date, unpadded hour
            // and two-digit minute.
            message.Append("Дата и время окончания приема бюллетеней: " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов " + MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени.");
            message.Append(Environment.NewLine);
            message.Append("С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с " + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. и до даты окончания приема бюллетеней, по адресу " + meeting.AcquaintanceAddress.AddressString + ", с " + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов " + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут до " + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов " + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: " + strTelephone + ".");
            // The decision-viewing date, address and hours come from the absentee result, and the
            // sentence ends with AppendLine.
            message.Append(Environment.NewLine + "С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с " + MeetingExtensions.GetDate(absenteeMeetingResult).ToShortDateString() + " по адресу " + MeetingExtensions.GetAddress(absenteeMeetingResult).AddressString + " с " + MeetingExtensions.GetBegin(absenteeMeetingResult).Hour.ToString() + " часов " + MeetingExtensions.GetBegin(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0') + " минут до " + MeetingExtensions.GetEnd(absenteeMeetingResult).Hour.ToString() + " часов " + MeetingExtensions.GetEnd(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону " + strTelephone + ".").AppendLine();
            message.Append("Ссылка на страницу сайта в сети \"Интернет\", на котором размещена информация о проводимом собрании кредиторов: https://bankrot.fedresurs.ru/.");

            //Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow));
            }

            return message.ToString();
        }


        /// <summary>
        /// Сообщение "Результатах собрания кредиторов"
        /// </summary>
        /// <returns>Текст сообщения</returns>
        public static string GetMessageCredClaimResult2(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            // Builds the report on a creditors' meeting result. The first paragraph is the court
            // decision from GetFoundation, followed in result by the debtor's particulars, the
            // procedure caption, the manager's appointment and particulars with optional contacts,
            // and the organization in manager.memberof with its sro_ fields. The second paragraph
            // says either which decisions were taken or that the meeting failed for lack of
            // quorum.
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            // The message starts with the opening court decision, and result is appended right
            // after it at the end.
            GetFoundation(managerProc, message);

            // Every missing field is replaced by an underscore blank so the sentence keeps its
            // shape. The blanks are of two lengths, the longer one for OGRN and SNILS.
            string debtorName = deptor.IsnameNull() ? "____________" : deptor.name;
            string debtorOGRN = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string debtorINN = deptor.IsinnNull() ? "____________" : deptor.inn;
            string debtorAddress = "____________";
            // The address blank is used only when all four address parts are null. Any one part
            // present builds a short-form address from all four.
            if (!(deptor.Isa_addressNull() && deptor.Ispost_indexNull() && deptor.Isregion1Null() && deptor.IscityNull()))
            {
                debtorAddress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            }

            string managerFIO = "____________";
            // The manager name blank appears only when all three name parts are null.
            if (!(manager.IsfirstnameNull() && manager.IsmiddlenameNull() && manager.IslastnameNull()))
            {
                managerFIO = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            }

            string managerINN = manager.IsinnNull() ? "____________" : manager.inn;
            string managerSNILS = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            // The name of the organization the manager belongs to is declined to the prepositional
            // case.
            string managerCompanyName = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, Padezh.PrepositionalNoPreposition);
            string managerCompanyOGRN = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerCompanyINN = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerCompanyAddress = manager.Issro_addressNull() ? "____________" : manager.sro_address;

            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();

            // Built before the titles below, because its length decides the flag passed for
            // managerFIO2.
            StringBuilder managerFoundation = new StringBuilder();
            GetManagerFoundation(managerProc, managerFoundation);

            string debtorProp;
            string prep = " ";
            DeptorDS.DeptorRow debtorRow = deptor;

            // debtorFIORod holds the nominative form and debtorFIODat the
            // prepositional-without-preposition form. Both are computed for every debtor,
            // organizations included.
            DeclensionFIOInfo debtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow, null, null);
            String debtorFIORod = DeclensionExtensions.FormatFioInfoInCase(debtorDeclension, Padezh.Nominative);
            String debtorFIODat = DeclensionExtensions.FormatFioInfoInCase(debtorDeclension, Padezh.PrepositionalNoPreposition);

            ManagerProcedureType procedureType = DBCommon.GetProcedureType(managerProc.procedure_id, null);

            var caption = new StringBuilder();
            // The three citizen procedure types get personal particulars. Every other type gets
            // the ОГРН, ИНН and address form in the else branch.
            if (procedureType == ManagerProcedureType.DebtRestructuring || procedureType == ManagerProcedureType.PropertyRealization || procedureType == ManagerProcedureType.DeceasedDebtor)
            {
                // Property realization and deceased debtor use the nominative name, while debt
                // restructuring uses the prepositional one.
                if (procedureType == ManagerProcedureType.PropertyRealization || procedureType == ManagerProcedureType.DeceasedDebtor)
                {
                    debtorName = debtorFIORod;
                }

                if (procedureType.Equals(ManagerProcedureType.DebtRestructuring))
                {
                    debtorName = debtorFIODat;
                }

                // An empty declined name falls back to the blank.
                if (debtorName == String.Empty)
                {
                    debtorName = "____________";
                }

                String debtorAddr2 = String.Empty;

                // When all four registration parts are empty strings, the free-text actual
                // residence in region2 is shown instead. A deregistered debtor shows the
                // removed-due-to-death phrase in either branch.
                if (debtorRow.post_index == string.Empty && debtorRow.region1 == string.Empty && (debtorRow.city == string.Empty) && (debtorRow.a_address == string.Empty))
                {
                    debtorAddr2 = ", фактическое место жительства: " + (!debtorRow.deregistred ? debtorRow.region2 : "снят с регистрации в связи со смертью");
                }
                else
                {
                    debtorAddr2 = ", адрес регистрации по месту жительства: " + (!debtorRow.deregistred ? StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address, StringUtils.AddressForm.Short) : "снят с регистрации в связи со смертью");
                }
                string deptorPreviousFio = String.Empty;
                // Previous names, when present and non-empty, are added with a leading comma
                // separator.
                if (!debtorRow.Isprevious_fio_listNull())
                {
                    deptorPreviousFio = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, true);
                    if (!string.IsNullOrEmpty(deptorPreviousFio))
                    {
                        deptorPreviousFio = ", " + deptorPreviousFio;
                    }
                }
                // A death date appears only for the deceased-debtor type. It is placed right after
                // the birthplace.
                string dateDeath = procedureType == ManagerProcedureType.DeceasedDebtor ? ", дата смерти: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "date_death", "____________") : string.Empty;

                // Format positions are name, birth date, birthplace, death date, SNILS, INN,
                // address and previous names. A missing column is written as a blank through
                // CheckDBNull.
                debtorProp = string.Format("{0} (дата рождения: {1} г., место рождения: {2}{3}, СНИЛС {4}, ИНН {5}{6}{7}) ", debtorName, OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "date_birth", "____________"), OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "place_birth", "____________"), dateDeath, OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "snils", "________________"), OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "inn", "____________"), debtorAddr2, deptorPreviousFio);
            }
            else
            {
                // Organization particulars use the null-substituted values prepared at the top of
                // the method.
                debtorProp = debtorName + " (ОГРН " + debtorOGRN + ", ИНН " + debtorINN + ", адрес: " + debtorAddress + ") ";
            }

            // Three titles are taken: genitive for the correspondence address, nominative for the
            // second paragraph, and ablative for the appointment clause.
            String manProcText = ManagerTitleController.GetTitle(managerProc, Padezh.Genitive, false, false, true);
            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);
            // The third flag is true only when GetManagerFoundation appended nothing.
            String managerFIO2 = ManagerTitleController.GetTitle(managerProc, Padezh.Ablative, managerFoundation.Length == 0, false, true);

            // The ending agrees with the manager's sex: true gives "утвержден", false gives
            // "утверждена".
            managerFoundation.AppendFormat("{0} утвержден{1} ", managerFIO2,(manager.sex ? string.Empty : "а"));
                              
            // prep stays a single space except for external management, observation and
            // restructuring, where the paragraph opens with "в отношении". The caption text
            // follows the procedure type.
            switch (procedureType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    caption = new StringBuilder("введена процедура внешнего управления. ");
                    prep = " в отношении ";
                    break;

                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    caption = new StringBuilder("введена процедура наблюдения. ");
                    prep = " в отношении ";
                    break;

                case ManagerProcedureType.DebtRestructuring:
                    caption = new StringBuilder("введена процедура реструктуризации долгов. ");
                    prep = " в отношении ";

                    break;

                case ManagerProcedureType.PropertyRealization:
                    // For property realization, the debtor's sex picks the masculine or feminine
                    // ending of the caption.
                    caption = deptor.sex
                            ? new StringBuilder("признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ")
                            : new StringBuilder("признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. ");
                    break;

                case ManagerProcedureType.DeceasedDebtor:
                    // The deceased-debtor caption comes from GetDeceasedFoundation followed by a
                    // space.
                    caption = new StringBuilder(ManagerProcedureBO.GetDeceasedFoundation(managerProc, deptor) + " ");
                    break;

                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    caption = new StringBuilder("признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ");
                    break;

                default:
                    // Any other type, including competitive proceedings, gets the generic
                    // bankruptcy caption.
                    caption = new StringBuilder("признано несостоятельным (банкротом), открыто конкурсное производство. ");
                    break;
            }

            // This runs after debtorProp is built, so the listed short procedure name codes switch
            // debtorName to the prepositional form for the second paragraph only.
            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД") || managerProc.p_shortname.Equals("УД"))
            {
                debtorName = debtorFIODat;
            }

            var result = new StringBuilder();

            // Order of the first paragraph: prep, debtor particulars, caption, appointment clause
            // ending in the ablative title, then the manager's full name.
            result.Append(prep)
                  .Append(debtorProp)
                  .Append(caption)
                  .Append(managerFoundation.ToString())
                  .Append(managerFIO);
            result.AppendFormat(" (ИНН {0}", managerINN);
            // The parenthesis opened with the ИНН stays open while each enabled contact is added
            // through AppendSeparated. It is closed after the correspondence address.
            result.AppendFormat(", СНИЛС {0}", managerSNILS);

            //Телефон
            if (messageSettings.ShowTelephoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));

            //Факс
            if (messageSettings.ShowFaxAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));

            //Моб телефон
            if (messageSettings.ShowMobilePhoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));

            //E-mail
            if (messageSettings.ShowEMailAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));

            // Closes the manager's particulars and then names the organization the manager is a
            // member of, with its own ОГРН, ИНН and address.
            result.AppendFormat(", адрес для направления корреспонденции {0}:", manProcText);
            result.AppendFormat(" {0})", managerAddress);
            result.AppendFormat(" - член {0}", managerCompanyName);
            result.AppendFormat(" (ОГРН {0}", managerCompanyOGRN);
            result.AppendFormat(", ИНН {0}", managerCompanyINN);
            result.AppendFormat(", адрес: {0}).", managerCompanyAddress);

            result.AppendLine().AppendLine();
            // done picks the grammar: the instrumental "собранием" with "проведенным ... приняты"
            // when the meeting was held, or the nominative with "признано несостоявшимся" when it
            // was not.
            result.AppendFormat("Настоящим {0} сообщает, что {1}{2}, ", managerName,
                                assemblyRow.done ? "собранием кредиторов " : "собрание кредиторов ", debtorName);

            if (assemblyRow.done)
            {
                result.Append("проведенным " + assemblyDate + " г.");
                if (assemblyRow.is_absentee)
                {
                    result.Append(" в форме заочного голосования, приняты следующие решения: ");
                }
                else
                {
                    result.Append(", приняты следующие решения: ");
                }
                result.AppendLine();
                // isEFRSB is true here, so any question flagged as without vote prints the no-vote
                // sentence instead of its decision.
                result.Append(GetNumeratedAgendaText(meeting, true));
            }
            else
            {
                result.Append("назначенное на " + assemblyDate + " г. ");
                if (assemblyRow.is_absentee)
                {
                    result.Append("в форме заочного голосования, ");
                }
                else
                {
                    result.Append(", ");
                }

                // The quorum sentence ends without a newline, which the next-hearing block below
                // accounts for.
                result.Append("признано несостоявшимся из-за отсутствия кворума.");
            }

            // result follows the GetFoundation text directly. GetFoundation ends with the case
            // number, and result starts with prep, which begins with a space.
            message.Append(result.ToString());

            //Дата и время следующего судебного заседания
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine();
                // The decisions text already ends with a newline, so one more gives a blank line.
                // The quorum sentence has none, so two are needed to get the same spacing.
                if (!assemblyRow.done)
                    message.AppendLine();

                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Заседание комитета кредиторов
        /// <summary>
        /// Builds the notice of a creditors' committee meeting. It writes the long foundation, the
        /// announcement, the date, time and stripped address, the agenda, the registration start,
        /// the identity document requirement, and the document access window. The manager title in
        /// the dative case is named as the person to agree the time with, together with the phone.
        /// </summary>
        public static string GetMessageCommAssembly(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();
            // Наименование должности руководителя управлющей организации в соответствующем падеже и его инициалы или фамилия, имя, отчество
            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);
            // Наименование должности руководителя управлющей организации в соответствующем падеже и его инициалы или фамилия, имя, отчество
            String managerHimUs = ManagerTitleController.GetTitle(managerProc, Padezh.Dative, false, true, true);

            String deptorName = String.Empty;
            // The debtor name is declined the same way as in the creditors' meeting notice:
            // personal declension for a physical person, DeclensionUtils for an organization.
            if (DeptorBO.IsPhysical(deptor))
            {
                deptorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);
            }
            else
            {
                deptorName = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition);
            }

            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            // Opens with a space and no line break, so the announcement continues the foundation
            // paragraph.
            message.Append(" Настоящим " + managerName
                           + " уведомляет о проведении заседания комитета кредиторов "
                           + deptorName + ". ");

            message.Append("Заседание комитета кредиторов состоится "
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в "
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов "
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0')
                           + " минут по местному времени по адресу: "
                           + MeetingExtensions.StripPostalCodes(MeetingExtensions.GetMeetingAddress(meeting).AddressString)
                           + ", со следующей повесткой дня: " + Environment.NewLine
                           );


            // Same phone preference as the other notices: mobile, then landline, then the blank.
            string strTelephone = "________";
            if (!manager.IscelphoneNull())
            {
                strTelephone = manager.celphone;
            }

            if (manager.IscelphoneNull() && !manager.IsphoneNull())
            {
                strTelephone = manager.phone;
            }

            // Only the registration start date and time are given; the registration end is not
            // used here.
            message.Append(GetAgendaText(meeting)
                + "Регистрация участников заседания комитета кредиторов будет производиться по месту проведения заседания комитета кредиторов "
                + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString() + " г. с "
                + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + " часов " + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени. "
                + " Для участия в заседании комитета кредиторов необходимо иметь при себе документ, удостоверяющий личность." + Environment.NewLine
                + " С документами, представляемыми к заседанию комитета кредиторов, можно ознакомиться, начиная c "
                + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. до даты проведения "
                + " заседания комитета кредиторов, по адресу: "
                + MeetingExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString)
                + ", с "
                + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов "
                + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0')
                + " минут до "
                + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов "
                + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0')
                + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней),"
                + " предварительно согласовав время с "
                + managerHimUs + "  по телефону: "
                + strTelephone + ". ");

            //< Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина;
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Заседании комитета кредиторов. Результатах собрания кредиторов
        /// <summary>
        /// Builds the committee meeting result: GetLongFoundation, then one sentence with either
        /// the decisions or the quorum failure. Decisions come from GetNumeratedAgendaText with
        /// isEFRSB false, so only a no-vote flag whose source is "свойстваВопроса" suppresses a
        /// decision's text.
        /// </summary>
        public static string GetMessageCommAssemblyResult(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);

            // The stored name, or the blank when it is null, is used unless the short procedure
            // name codes below switch to the declined personal name.
            String shortDeptorName = deptor.IsnameNull() ? "____________" : deptor.name;

            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            var shortMessage = "Настоящим " + managerName + " сообщает, что ";

            shortMessage += assemblyRow.done ? "на заседании комитета кредиторов " : "заседание комитета кредиторов ";

            // The personal declension is computed for every debtor but used only for the listed
            // codes.
            String debtorDeclension = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);

            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД") ||  managerProc.p_shortname.Equals("УД"))
            {
                shortDeptorName = debtorDeclension;
            }

            shortMessage = shortMessage + shortDeptorName + ", ";

            if (assemblyRow.done)
            {
                // The date comes from GetAssemblyDate, not from the assembly_date column that the
                // other result methods read.
                shortMessage = shortMessage + "проведенном " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting);
            }
            else
            {
                shortMessage = shortMessage + "назначенное на " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г., признано несостоявшимся из-за отсутствия кворума.";
            }

            message.Append(shortMessage);

            //Дата и время следующего судебного заседания
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine();
                // Same spacing rule as the creditors' result: one extra line break after the
                // decisions list, two after the quorum sentence.
                if (!assemblyRow.done)
                    message.AppendLine();

                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Собрание работников, бывших работников в форме заочного голосования
        /// <summary>
        /// Builds the notice of an absentee meeting of workers and former workers. It writes the
        /// long foundation, the announcement, the agenda, where to send bulletins and the deadline.
        /// Times are printed as hour, a period and the padded minute, so 14:05 gives "14.05".
        /// </summary>
        public static string GetMessageWorkerAgendaForAbsent(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);

            // The procedure type here comes from ManagerTitleController, not from the DBCommon
            // lookup used by the result methods.
            ManagerProcedureType procType = ManagerTitleController.GetProcedureType(managerProc);

            String shortDeptorName = String.Empty;

            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            // The announcement always declines deptor.name through DeclensionUtils. The name
            // chosen below is used only in the documents clause.
            message.Append(Environment.NewLine + "Настоящим " + managerName + " уведомляет о проведении собрания работников, бывших работников " + DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition) + " в форме заочного голосования. Повестка дня собрания: " + Environment.NewLine);

            // Restructuring and property realization use the personal declension; every other type
            // declines the stored name.
            if (procType.Equals(ManagerProcedureType.DebtRestructuring) || procType.Equals(ManagerProcedureType.PropertyRealization))
            {
                shortDeptorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);
            }
            else
            {
                shortDeptorName = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition);
            }

            // The bulletin address is stripped of postal codes, and the assembly date serves as
            // the deadline.
            message.Append(GetAgendaText(meeting)
                + "Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: "
                + MeetingExtensions.StripPostalCodes(MeetingExtensions.GetMeetingAddress(meeting).AddressString)
                + " заполненные бюллетени для голосования с приложением надлежащим образом заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежащим образом оформленной доверенности (в случае подписания представителем), иных документов, подтверждающих полномочия на участие в собрании работников, бывших работников " + shortDeptorName + " (при наличии)."
				+ " Дата и время окончания приёма бюллетеней: " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString()
                + " г. в "
                + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + "."
                + MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " по местному времени.");

            //< Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина;
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Собрание работников, бывших работников
        /// <summary>
        /// Builds the notice of an in-person meeting of workers and former workers. It writes the
        /// long foundation, the announcement, the date, time and address, the agenda, the
        /// registration window and the document requirements. All times use the hour-period-minute
        /// form.
        /// </summary>
        public static string GetMessageWorkerAgenda(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);

            String shortDeptorName = String.Empty;

            ManagerProcedureType procType = ManagerTitleController.GetProcedureType(managerProc);

            // The debtor name choice is the same as in the absentee worker notice, and it is used
            // both in the announcement and in the documents clause.
            if (procType.Equals(ManagerProcedureType.DebtRestructuring) || procType.Equals(ManagerProcedureType.PropertyRealization))
            {
                shortDeptorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);
            }
            else
            {
                shortDeptorName = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition);
            }

            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            // The announcement starts with a space and continues the foundation paragraph without
            // a line break.
            message.Append(" Настоящим " + managerName
                           + " уведомляет о проведении собрания работников, бывших работников " + shortDeptorName
                           + ". ");

            // A single remark in the text declares all times local, so no later time repeats it.
            message.Append("Собрание состоится "
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в "
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString()
                           + "."
                           + MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0')
                           + " (здесь и далее по тексту – время местное) по адресу: "
                           + MeetingExtensions.StripPostalCodes(MeetingExtensions.GetMeetingAddress(meeting).AddressString)
                           + ", со следующей повесткой дня: " + Environment.NewLine);

            // The registration start shows the date and time, while the end shows only the time,
            // so both are assumed to fall on the same day.
            message.Append(GetAgendaText(meeting) + "Регистрация участников собрания состоится "
                + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString() + " г. с "
                + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + "."
                + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0')
                + " до " + MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString()
                + "."
                + MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') + "."
                + " Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную доверенность (в случае участия представителя), иные документы, подтверждающие полномочия на участие в собрании работников, бывших работников " + shortDeptorName +" (при наличии), а также надлежащим образом заверенные копии указанных документов. Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку).");

            //< Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина;
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Собрание работников, бывших работников (результат)
        /// <summary>
        /// Builds the report on a worker meeting result. Its structure follows the creditors'
        /// result: the court decision, the debtor and manager particulars, then the decisions or
        /// the quorum failure. It adds participant counts and the second-queue claim total.
        /// </summary>
        public static string GetMessageWorkerAssemblyResult(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);
            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            GetFoundation(managerProc, message);

            String debtorName = deptor.IsnameNull() ? "____________" : deptor.name;
            String debtorOGRN = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            String debtorINN = deptor.IsinnNull() ? "____________" : deptor.inn;
            String debtorAddress = "____________";
            if (!(deptor.Isa_addressNull() && deptor.Ispost_indexNull() && deptor.Isregion1Null() && deptor.IscityNull()))
            {
                debtorAddress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            }

            string managerFIO = "____________";
            if (!(manager.IsfirstnameNull() && manager.IsmiddlenameNull() && manager.IslastnameNull()))
            {
                managerFIO = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            }

            string managerINN = manager.IsinnNull() ? "____________" : manager.inn;
            string managerSNILS = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string managerCompanyName = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, Padezh.PrepositionalNoPreposition);
            string managerCompanyOGRN = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerCompanyINN = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerCompanyAddress = manager.Issro_addressNull() ? "____________" : manager.sro_address;

            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();
            string foundationINN = String.Empty;

            StringBuilder managerFoundation = new StringBuilder();
            GetManagerFoundation(managerProc, managerFoundation);

            string debtorProp;
            string prep = " ";
            DeptorDS.DeptorRow debtorRow = deptor;

            DeclensionFIOInfo debtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow, null, null);
            String debtorFIORod = DeclensionExtensions.FormatFioInfoInCase(debtorDeclension, Padezh.Nominative);
            String debtorFIODat = DeclensionExtensions.FormatFioInfoInCase(debtorDeclension, Padezh.PrepositionalNoPreposition);

            ManagerProcedureType procedureType = DBCommon.GetProcedureType(managerProc.procedure_id, null);

            // Only restructuring and property realization get personal particulars here. The
            // deceased-debtor type takes the organization form, and no deregistration phrase is
            // used.
            if (procedureType.Equals(ManagerProcedureType.DebtRestructuring) || procedureType.Equals(ManagerProcedureType.PropertyRealization))
            {
                if (procedureType.Equals(ManagerProcedureType.PropertyRealization))
                {
                    // The same name forms as the creditors' result: nominative for property
                    // realization, prepositional for restructuring.
                    debtorName = debtorFIORod; 
                }

                if (procedureType.Equals(ManagerProcedureType.DebtRestructuring))
                {
                    debtorName = debtorFIODat; 
                }
                
                if (debtorName == String.Empty)
                {
                    debtorName = "____________";
                }

                String debtorAddr2 = String.Empty;

                // When all four registration parts are empty strings, region2 is shown as the
                // actual residence.
                if (debtorRow.post_index == string.Empty && debtorRow.region1 == string.Empty && (debtorRow.city == string.Empty) && (debtorRow.a_address == string.Empty))
                {
                    debtorAddr2 = ", фактическое место жительства: " + debtorRow.region2;
                }
                else
                {
                    debtorAddr2 = ", адрес регистрации по месту жительства: " + StringUtils.Address(debtorRow.post_index, debtorRow.region1, debtorRow.city, debtorRow.a_address, StringUtils.AddressForm.Short);
                }

                string deptorPreviousFio = String.Empty;
                if (!debtorRow.Isprevious_fio_listNull())
                {
                    deptorPreviousFio = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, true);
                    if (!string.IsNullOrEmpty(deptorPreviousFio))
                    {
                        deptorPreviousFio = ", " + deptorPreviousFio;
                    }
                }

                // Personal particulars are concatenated in the order birth date, birthplace,
                // SNILS, INN, address and previous names, without a death date.
                debtorProp = debtorName + " (дата рождения: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "date_birth", "____________") + " г., место рождения: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "place_birth", "____________") + ", СНИЛС " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "snils", "________________") + ", ИНН " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(debtorRow, "inn", "____________") + debtorAddr2 + deptorPreviousFio + ") ";
            }
            else
            {
                debtorProp = debtorName + " (ОГРН " + debtorOGRN + ", ИНН " + debtorINN + ", адрес: " + debtorAddress + ") ";
            }

            String managerAddress2 = ManagerTitleController.GetTitle(managerProc, Padezh.Genitive, false, false, true);
            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, true, true);
            // As in the creditors' result, the ablative title's flag is true only when no
            // appointment text was appended.
            String managerFIO2 = ManagerTitleController.GetTitle(managerProc, Padezh.Ablative, managerFoundation.Length == 0, false, true);
            
            managerFoundation.AppendFormat("{0} утвержден{1} ", managerFIO2, (manager.sex ? string.Empty : "а"));

            // This switch and its captions match the creditors' result, but the caption is kept in
            // a string named foundationINN.
            switch (procedureType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    foundationINN = "введена процедура внешнего управления. ";
                    prep = " в отношении ";
                    break;

                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    foundationINN = "введена процедура наблюдения. ";
                    prep = " в отношении ";
                    break;

                case ManagerProcedureType.DebtRestructuring:
                    foundationINN = "введена процедура реструктуризации долгов. ";
                    prep = " в отношении ";

                    break;

                case ManagerProcedureType.PropertyRealization:
                    foundationINN = deptor.sex
                            ? "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. "
                            : "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. ";
                    break;

                case ManagerProcedureType.DeceasedDebtor:
                    foundationINN = ManagerProcedureBO.GetDeceasedFoundation(managerProc, deptor) + " ";
                    break;

                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    foundationINN = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                    break;

                default:
                    foundationINN = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                    break;
            }

            StringBuilder result = new StringBuilder();

            // The first paragraph is concatenated in one call: prep, particulars, caption,
            // appointment clause, manager name, then the open ИНН and SNILS parenthesis.
            result.Append(prep + debtorProp + foundationINN + managerFoundation.ToString() + managerFIO + " (ИНН " + managerINN + ", СНИЛС " + managerSNILS);

            //Телефон
            if (messageSettings.ShowTelephoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));

            //Факс
            if (messageSettings.ShowFaxAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));

            //Моб телефон
            if (messageSettings.ShowMobilePhoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));

            //E-mail
            if (messageSettings.ShowEMailAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));

            // Closes the particulars with the correspondence address and organization data. A
            // single line break then starts the second paragraph, not a blank line.
            result.Append(", адрес для направления корреспонденции " + managerAddress2 + ": " + managerAddress + ") - член " + managerCompanyName + " (ОГРН " + managerCompanyOGRN + ", ИНН " + managerCompanyINN + ", адрес: " + managerCompanyAddress + "). " + Environment.NewLine + "Настоящим " + managerName + " сообщает, что ");

            result.Append(assemblyRow.done ? "собранием работников, бывших работников  " : "собрание работников, бывших работников ");

            // The name switch for the second paragraph depends here on procedure type, deceased
            // debtor included, rather than on short procedure name codes.
            if (procedureType.Equals(ManagerProcedureType.DebtRestructuring) || procedureType.Equals(ManagerProcedureType.PropertyRealization) || procedureType.Equals(ManagerProcedureType.DeceasedDebtor))
            {
                debtorName = debtorFIODat;
            }

            result.Append(debtorName + ", ");
            if (assemblyRow.done)
            {
                if (assemblyRow.is_absentee)
                {
                    result.Append("проведенным " + assemblyDate + " г. в форме заочного голосования, приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
                    // The participant count comes from CountRegisteredCreditors on the meeting. It
                    // is written after the decisions list, which already ends with a newline.
                    result.Append("Общее количество работников, бывших работников, принявших участие в заочном голосовании: " + MeetingExtensions.CountRegisteredCreditors(meeting).ToString() + Environment.NewLine);
                }
                else
                {
                    result.Append("проведенным " + assemblyDate + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
                    result.Append("Общее количество работников, бывших работников, присутствовавших на собрании: " + MeetingExtensions.CountRegisteredCreditors(meeting).ToString() + Environment.NewLine);
                }

                // The second-queue claim total is calculated as of the current moment and
                // converted with the default ToString, so its number format follows the current
                // culture.
                result.Append("Сумма требований кредиторов второй очереди: " + CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.");
            }
            else
            {
                if (assemblyRow.is_absentee)
                {
                    result.Append("назначенное на " + assemblyDate + " г. в форме заочного голосования, признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine);
                    result.Append("Общее количество работников, бывших работников, принявших участие в заочном голосовании: " + MeetingExtensions.CountRegisteredCreditors(meeting).ToString() + Environment.NewLine);
                }
                else
                {
                    result.Append("назначенное на " + assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine);
                    result.Append("Общее количество работников, бывших работников, присутствовавших на собрании: " + MeetingExtensions.CountRegisteredCreditors(meeting).ToString() + Environment.NewLine);
                }

                // The worker headcount at the time of convocation appears only in the
                // quorum-failure branch.
                result.Append("Общее количество работников, бывших работников на дату созыва собрания: " + MeetingExtensions.GetWorkersCount(meeting).ToString() + Environment.NewLine);
                result.Append("Сумма требований кредиторов второй очереди: " + CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.");
            }
            message.Append(result.ToString());

            //Дата и время следующего судебного заседания
            if (messageSettings.ShowDateNextCourtHearing)
            {
                // Every branch ends with the claim-sum sentence and no newline, so two line breaks
                // are always added here.
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Собрание участников строительства
        /// <summary>
        /// Builds the notice of a meeting of construction participants. It writes the long
        /// foundation, the announcement, the date, time and stripped address, the agenda, the
        /// registration window, document requirements and document access with a phone, and
        /// optionally the next hearing.
        /// </summary>
        public static String GetMessageBuilderAssemblyAgenda(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            ManagerProcedureType procType = ManagerTitleController.GetProcedureType(managerProc);

            String shortDeptorName = String.Empty;
            // Restructuring and property realization use the personal declension; other types
            // decline the stored name.
            if (procType.Equals(ManagerProcedureType.DebtRestructuring) || procType.Equals(ManagerProcedureType.PropertyRealization))
            {
                shortDeptorName = DeclensionExtensions.FormatFioInfoInCase(DebtorDeclension.GetNameDeclension(deptor, null, null), Padezh.PrepositionalNoPreposition);
            }
            else
            {
                shortDeptorName = DeclensionUtils.GetTextToPadezh(deptor.name, Padezh.PrepositionalNoPreposition);
            }

            // The title is taken in the nominative case with the same flags as the absentee
            // notices, not those of the in-person creditors' notice.
            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, false, true);

            message.Append(MessageTextGenerationController.GetLongFoundation(messageSettings, managerProc, deptor, manager, true));

            message.Append(Environment.NewLine + Environment.NewLine + "Настоящим " + managerName
                           + " уведомляет о проведении собрания участников строительства " + shortDeptorName + ". ");

            message.Append("Собрание участников строительства состоится " + MeetingExtensions.GetAssemblyDate(assemblyRow).ToShortDateString()
                           + " г. в " + MeetingExtensions.GetAssemblyDate(assemblyRow).Hour.ToString()
                           + " часов " + MeetingExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0')
                           + " минут по местному времени по адресу: "
                           + MeetingExtensions.StripPostalCodes(MeetingExtensions.GetMeetingAddress(meeting).AddressString)
                           + ", со следующей повесткой дня: " + Environment.NewLine);

            // Контактный номер телефона управляющего безопасно брать из менеджера
            string strTelephone = "________";
            // Same phone preference as the other notices: mobile, then landline, then the blank.
            if (!manager.IscelphoneNull())
            {
                strTelephone = manager.celphone;
            }

            if (manager.IscelphoneNull() && !manager.IsphoneNull())
            {
                strTelephone = manager.phone;
            }

            // The agenda is followed by an extra line break, and then registration, documents and
            // access run as one appended block.
            message.Append(GetAgendaText(meeting) + Environment.NewLine
                           + "Начало регистрации участников собрания: " + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString()
                           + " г. в " + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + " часов "
                           + MeetingExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени. "
                           + "Окончание регистрации участников собрания: " + MeetingExtensions.GetAssemblyRegEnd(assemblyRow).ToShortDateString()
                           + " г. в " + MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString() + " часов "
                           + MeetingExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут "
                           + "по местному времени. Для участия в собрании участников строительства необходимо иметь "
                           + "при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную "
                           + "доверенность либо иной документ, подтверждающий полномочия на участие в собрании участников "
                           + "строительства, а также надлежащим образом заверенные копии указанных документов. Просьба иметь "
                           + "при себе пишущее средство (гелевую, шариковую или капиллярную ручку)." + Environment.NewLine + Environment.NewLine
                           + "С документами, представляемыми к собранию участников строительства, можно ознакомиться, начиная c "
                           + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. и до даты проведения собрания участников строительтсва включительно, по"
                           + " адресу: " + MeetingExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString)
                           + ", с " + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов "
                           + MeetingExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0')
                           + " минут до " + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов "
                           + MeetingExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0')
                           + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно "
                           + "согласовав дату и время ознакомления по телефону: " + strTelephone + ". ");

            //< Дата и время следующего судебного заседания Если ОусловиеОтображенияСледСудЗаседания = Истина;
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine().AppendLine();
                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #region Собрание участников строительства (результат)
        /// <summary>
        /// Builds the report on a construction participants' meeting result. It always uses
        /// organization particulars for the debtor and the stored name in both paragraphs.
        /// Decisions come from GetNumeratedAgendaText with isEFRSB false.
        /// </summary>
        public static String GetMessageBuilderAssemblyResult(ManagerProcedureRow managerProc, ManagerRow manager, DeptorRow deptor, AssemblyRow assemblyRow)
        {
            var messageSettings = Classifiers.MessageSettingsFactory.LoadFromProcedure(managerProc);

            Meeting meeting = GetMeeting(assemblyRow);

            StringBuilder message = new StringBuilder();

            GetFoundation(managerProc, message);

            string debtorName = deptor.IsnameNull() ? "____________" : deptor.name;
            string debtorOGRN = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string debtorINN = deptor.IsinnNull() ? "____________" : deptor.inn;
            string debtorAddress = "____________";
            if (!(deptor.Isa_addressNull() && deptor.Ispost_indexNull() && deptor.Isregion1Null() && deptor.IscityNull()))
            {
                debtorAddress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.Short);
            }

            string managerFIO = "____________";
            if (!(manager.IsfirstnameNull() && manager.IsmiddlenameNull() && manager.IslastnameNull()))
            {
                managerFIO = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            }

            string managerINN = manager.IsinnNull() ? "____________" : manager.inn;
            string managerSNILS = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string managerCompanyName = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, Padezh.PrepositionalNoPreposition);
            string managerCompanyOGRN = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerCompanyINN = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerCompanyAddress = manager.Issro_addressNull() ? "____________" : manager.sro_address;

            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();
            string foundationINN = String.Empty;

            StringBuilder managerFoundation = new StringBuilder();
            GetManagerFoundation(managerProc, managerFoundation);

            string debtorProp;
            // prep stays a single space except for external management.
            string prep = " ";

            ManagerProcedureType procedureType = DBCommon.GetProcedureType(managerProc.procedure_id, null);

            // Unlike the other result methods, there is no personal-particulars branch: every
            // procedure type gets the ОГРН, ИНН and address form.
            debtorProp = debtorName + " (ОГРН " + debtorOGRN + ", ИНН " + debtorINN + ", адрес: " + debtorAddress + ") ";

            String managerName = ManagerTitleController.GetTitle(managerProc, Padezh.Nominative, false, false, true);
            String managerAddress2 = ManagerTitleController.GetTitle(managerProc, Padezh.Genitive, false, false, true);
            String managerFIO2 = ManagerTitleController.GetTitle(managerProc, Padezh.Ablative, managerFoundation.Length == 0, false, true);
            
            managerFoundation.AppendFormat("{0} утвержден{1} ", managerFIO2, (manager.sex ? string.Empty : "а"));

            // Only external management and AbsentDebtorNew have their own captions here. Every
            // other type, AbsentDebtor included, takes the generic caption.
            switch (procedureType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    foundationINN = "введена процедура внешнего управления. ";
                    prep = " в отношении ";
                    break;

                case ManagerProcedureType.AbsentDebtorNew:
                    foundationINN = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                    break;

                default:
                    foundationINN = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                    break;
            }

            StringBuilder result = new StringBuilder();
            result.Append(prep + debtorProp + foundationINN + managerFoundation.ToString() + managerFIO + " (ИНН " + managerINN + ", СНИЛС " + managerSNILS);

            //Телефон
            if (messageSettings.ShowTelephoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));

            //Факс
            if (messageSettings.ShowFaxAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));

            //Моб телефон
            if (messageSettings.ShowMobilePhoneAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));

            //E-mail
            if (messageSettings.ShowEMailAU)
                DeclensionExtensions.AppendSeparated(result, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));


            // A blank line separates the particulars from the second paragraph here, as in the
            // creditors' result.
            result.Append(", адрес для направления корреспонденции " + managerAddress2 + ": " + managerAddress + ") - член " + managerCompanyName + " (ОГРН " + managerCompanyOGRN + ", ИНН " + managerCompanyINN + ", адрес: " + managerCompanyAddress + "). " + Environment.NewLine + Environment.NewLine + "Настоящим " + managerName + " сообщает, что ");

            result.Append(assemblyRow.done ? "собранием участников строительства " : "собрание участников строительства ");

            // debtorName is the stored name or the blank, with no declension applied.
            result.Append(debtorName + ", ");
            if (assemblyRow.done)
            {
                result.Append("проведенным " + assemblyDate + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
            }
            else
            {
                result.Append("назначенное на " + assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума.");
            }
            message.Append(result.ToString());

            //Дата и время следующего судебного заседания
            if (messageSettings.ShowDateNextCourtHearing)
            {
                message.AppendLine();
                // The decisions list ends with a newline, so one extra line break suffices; after
                // the quorum sentence two are needed.
                if (!assemblyRow.done)
                    message.AppendLine();

                message.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return message.ToString();
        }
        #endregion

        #endregion
    }
}
