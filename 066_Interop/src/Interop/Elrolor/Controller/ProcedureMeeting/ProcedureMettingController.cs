/*
 * Builds Russian-language notice and result texts for creditor, creditor-committee, worker and
 * construction-participant meetings in a bankruptcy procedure, working from procedure, manager,
 * debtor and assembly data rows. Meeting details are stored as JSON on the assembly row:
 * GetMeeting and GetAbsent deserialize it, GetAgendaByType flattens its question groups into
 * numbered AgendaItem lists, and GetAgendaText and GetNumeratedAgendaText turn those lists into
 * agenda lines or decision lines. Most message methods open with GetLongFoundation, while the
 * creditor, worker and builder result methods build their own header from GetFoundation and
 * GetManagerFoundation plus debtor and manager details. Every public message method ends with the
 * next court hearing text when the EFRSB message settings ask for it. Agenda numbering writes
 * ListNumber back into the deserialized Meeting, and each message method gets its own Meeting from
 * GetMeeting.
 */
using Classifiers;
using Declension.Helpers;
using DomainExtensions;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;
using System.Linq;
using static OBVEVO.Data.DBCommon;

namespace Interop.Elrolor.Controller.ProcedureMeeting
{
    /// <summary>
    /// Holds only static helpers; the logger below is the only shared state, so methods can be
    /// called in any order and from any caller without setup.
    /// </summary>
    public class ProcedureMettingController
    {
        /// <summary>
        /// Shared by GetMeeting and GetAbsent, which log JSON parse failures here and then return
        /// null instead of throwing.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(ProcedureMettingController));

        #region Методы для работы с JSON собраний
        /// <param name="procedureId">ИД процедуры</param>
        public static string GetInitiatorsText(Guid procedureId, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow, string initiatorsJson)
        {
            // Any missing input yields an empty string rather than a partial sentence, so callers
            // can append the result unconditionally.
            if (string.IsNullOrEmpty(initiatorsJson) || procedureId == Guid.Empty || manager == null || debtorRow == null)
                return string.Empty;
            // The JSON is expected to be an array of MeetingInitiator objects; the array order is
            // kept in the output.
            var initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorsJson);

            // When every initiator is the arbitration manager (or the array is empty), no
            // initiator sentence is produced at all and the method returns an empty string.
            if (initiators.Any(p => p.InitiatorType != InitiatorType.ArbitrManager))
            {
                string result = "Инициатор собрания ";
                // The plural prefix is chosen from the total count, which includes any manager
                // entries that are also listed, so two entries always give "Инициаторы".
                if (initiators.Length > 1)
                    result = "Инициаторы собрания ";
                // Each initiator becomes one phrase and the phrases are joined with ", "; for a
                // creditor committee plus one natural person this gives "Инициаторы собрания
                // комитет кредиторов, <last> <first> <middle>".
                result += string.Join(", ",
                    initiators.Select(initiator =>
                    {
                        // Any InitiatorType not handled below reaches the default branch and
                        // throws, which aborts the whole text, not just this phrase.
                        switch (initiator.InitiatorType)
                        {
                            case InitiatorType.ArbitrManager:
                                string ar_type = "";
                                // Picks the manager's role noun from the procedure type loaded by
                                // id; procedure types not listed leave ar_type empty, and the
                                // empty part is then dropped by the filter on the join below.
                                switch (DBCommon.GetProcedureType(procedureId))
                                {
                                    case ManagerProcedureType.CompetitiveProceedingsNew:
                                    case ManagerProcedureType.AbsentDebtorNew:
                                    case ManagerProcedureType.CompetitiveProceedings:
                                    case ManagerProcedureType.AbsentDebtor:
                                        ar_type = "конкурсный управляющий";
                                        break;
                                    case ManagerProcedureType.ObservationNew:
                                    case ManagerProcedureType.Observation:
                                        ar_type = "временный управляющий";
                                        break;
                                    case ManagerProcedureType.ExternalManagementNew:
                                    case ManagerProcedureType.ExternalManagement:
                                        ar_type = "внешний управляющий";
                                        break;
                                    case ManagerProcedureType.DebtRestructuring:
                                    case ManagerProcedureType.PropertyRealization:
                                    case ManagerProcedureType.DeceasedDebtor:
                                        ar_type = "финансовый управляющий";
                                        break;
                                }

                                string company = string.Empty;
                                // For a physical-person debtor the declined full name in the
                                // genitive case is used, so the phrase reads as "manager of
                                // <debtor>".
                                if (DeptorBO.IsPhysical(debtorRow))
                                {
                                    var nameDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
                                    company = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
                                }
                                else
                                    company = !(!debtorRow.IsnameNull() && !string.IsNullOrEmpty(debtorRow.name)) ? debtorRow.fullname : debtorRow.name;

                                // Only non-empty parts are joined with single spaces, so a manager
                                // without a middle name or an unknown role still gives a text
                                // without doubled spaces.
                                return string.Join(" ",
                                    new[] { ar_type, company, manager.lastname, manager.firstname, manager.middlename }.Where(p => !string.IsNullOrEmpty(p)));
                            case InitiatorType.CreditorCommittee:
                                return "комитет кредиторов";
                            // Builds "<last> <first> <middle>" from whichever name parts are
                            // non-empty; if all are empty the phrase is an empty string, which
                            // still takes a slot in the comma-separated list.
                            case InitiatorType.NaturalFace:
                                var nameList = new List<string>();
                                if (!string.IsNullOrEmpty(initiator.LastName))
                                    nameList.Add(initiator.LastName);
                                if (!string.IsNullOrEmpty(initiator.FirstName))
                                    nameList.Add(initiator.FirstName);
                                if (!string.IsNullOrEmpty(initiator.MiddleName))
                                    nameList.Add(initiator.MiddleName);
                                return string.Join(" ", nameList);
                            // A legal entity is shown by its short name, falling back to the full
                            // name when the short name is null or empty.
                            case InitiatorType.LegalPerson:
                                return string.IsNullOrEmpty(initiator.ShortName)
                                    ? initiator.FullName
                                    : initiator.ShortName;
                            default:
                                throw new ArgumentException("Неизвестный тип инициатора собрания");
                        }
                    }).ToArray());

                // The sentence is closed here, so callers must not add their own trailing dot.
                result += ".";
                return result;
            }
            else
                return string.Empty;
        }

        /// <param name="procedureId">ИД процедуры</param>
        public static string GetInitiatorsText2(Guid procedureId, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow, string initiatorsJson)
        {
            // Same guards and empty-result rules as GetInitiatorsText; the two differ only in how
            // the manager's own phrase is built.
            if (string.IsNullOrEmpty(initiatorsJson) || procedureId == Guid.Empty || manager == null || debtorRow == null)
                return string.Empty;

            var initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorsJson);

            // Returns empty when all initiators are the arbitration manager, exactly as in
            // GetInitiatorsText.
            if (initiators.Any(p => p.InitiatorType != InitiatorType.ArbitrManager))
            {
                string result = "Инициатор собрания ";
                if (initiators.Length > 1)
                    result = "Инициаторы собрания ";
                result += string.Join(", ",
                    initiators.Select(initiator =>
                    {
                        switch (initiator.InitiatorType)
                        {
                            case InitiatorType.ArbitrManager:
                                // Loads the manager procedure rows for the procedure and takes the
                                // first one to build the manager title.
                                var managerProc = ManagerProcedureBO.GetByProcedureId(procedureId).ManagerProcedure[0];
                                // Uses the title from ManagerTitleController in the nominative
                                // case in place of the fixed role noun chosen by procedure type in
                                // GetInitiatorsText.
                                var title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, false, true);

                                string company = string.Empty;
                                // Debtor name handling is the same as in GetInitiatorsText:
                                // genitive declined name for a physical person, otherwise short
                                // name or fullname.
                                if (DeptorBO.IsPhysical(debtorRow))
                                {
                                    var nameDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
                                    company = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
                                }
                                else
                                    company = !(!debtorRow.IsnameNull() && !string.IsNullOrEmpty(debtorRow.name)) ? debtorRow.fullname : debtorRow.name;

                                // Joins title, debtor and manager name parts with spaces, skipping
                                // empty parts.
                                return string.Join(" ",
                                    new[] { title, company, manager.lastname, manager.firstname, manager.middlename }.Where(p => !string.IsNullOrEmpty(p)));
                            case InitiatorType.CreditorCommittee:
                                return "комитет кредиторов";
                            case InitiatorType.NaturalFace:
                                var nameList = new List<string>();
                                if (!string.IsNullOrEmpty(initiator.LastName))
                                    nameList.Add(initiator.LastName);
                                if (!string.IsNullOrEmpty(initiator.FirstName))
                                    nameList.Add(initiator.FirstName);
                                if (!string.IsNullOrEmpty(initiator.MiddleName))
                                    nameList.Add(initiator.MiddleName);
                                return string.Join(" ", nameList);
                            case InitiatorType.LegalPerson:
                                return string.IsNullOrEmpty(initiator.ShortName)
                                    ? initiator.FullName
                                    : initiator.ShortName;
                            default:
                                throw new ArgumentException("Неизвестный тип инициатора собрания");
                        }
                    }).ToArray());

                result += ".";
                return result;
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Only additional and suggestion questions are renumbered; main questions keep whatever
        /// ListNumber they came with. Any other AgendaItemType value matches no case and leaves the
        /// array untouched.
        /// </summary>
        private static void NumberQuestions(Question[] questions, AgendaItemType type = AgendaItemType.Full)
        {
            switch (type)
            {
                case AgendaItemType.MainQuestions:
                case AgendaItemType.Full:
                    break;
                case AgendaItemType.AdditionalQuestions:
                case AgendaItemType.SuggestionQuestions:
                    // Overwrites ListNumber in place on the question objects, so the numbering
                    // stays on the Meeting instance; for three additional questions the numbers
                    // become "1", "2", "3" regardless of their previous values.
                    int i = 1;
                    foreach (var question in questions)
                    {
                        question.ListNumber = i.ToString();
                        i++;
                    }
                    break;
            }
        }

        /// <summary>
        /// Maps the bulletin type string stored in the question JSON onto the BulletinTypes enum.
        /// </summary>
        private static BulletinTypes ConvertMeetingBulletinType(string agendaType)
        {
            switch (agendaType)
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
                // Any unrecognized string, including null, falls back to Bulletin1.
                default:
                    return OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes.Bulletin1;
            }
        }

        /// <summary>
        /// Flattens the selected question groups of a meeting into AgendaItem objects in display
        /// order; for Full the order is main, additional, then suggestion questions.
        /// </summary>
        private static List<AgendaItem> GetAgendaByType(Meeting meeting, AgendaItemType type = AgendaItemType.Full)
        {
            // A null meeting yields null rather than an empty list.
            if (meeting == null) return null;
            var questions = meeting.Questions;
            var questionList = new List<Question>();
            switch (type)
            {
                // Additional and suggestion questions are numbered before being added, so each of
                // those groups restarts at "1" while main questions keep their own numbers.
                case AgendaItemType.Full:
                    questionList.AddRange(questions.MainQuestions);
                    NumberQuestions(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questionList.AddRange(questions.AdditionalQuestions);
                    NumberQuestions(questions.Suggestions, AgendaItemType.SuggestionQuestions);
                    questionList.AddRange(questions.Suggestions);
                    break;
                case AgendaItemType.MainQuestions:
                    questionList.AddRange(questions.MainQuestions);
                    break;
                case AgendaItemType.AdditionalQuestions:
                    NumberQuestions(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                    questionList.AddRange(questions.AdditionalQuestions);
                    break;
                case AgendaItemType.SuggestionQuestions:
                    NumberQuestions(questions.Suggestions, AgendaItemType.SuggestionQuestions);
                    questionList.AddRange(questions.Suggestions);
                    break;
            }

            var result = new List<AgendaItem>();
            // Running position counter over every question in questionList, including questions
            // not in the agenda, used only when a question has no ListNumber.
            int listNumber = 0;
            foreach (var question in questionList)
            {
                var item = new AgendaItem();

                listNumber++;
                // Copies question fields one to one onto the AgendaItem; the bulletin type string
                // is converted to the enum through ConvertMeetingBulletinType.
                item.названиеВопроса = question.Title;
                item.статусВопроса = question.Status;
                item.типРасчетаГолосов = question.VoteCalculationType;
                item.учетГолосовЗалогКредиторов = question.IsVoteCountingMortgageCreditor;
                item.типБюллетеня = ConvertMeetingBulletinType(question.BulletinType);
                item.формулировкаРешения = question.Decision;
                item.формулировкаОтвета = question.Answer;
                item.включенВповестку = question.IsInAgenda;
                item.вопросБезГолосования = question.IsWithoutVote;
                item.вопросБезГолосованияУстановлен = question.WithoutVoteSelected;
                item.принятоеРешение = question.AcceptedDecision;
                // The nullable link is stored only when it has a value; otherwise the AgendaItem
                // field keeps its default.
                if (question.LinkSuggestionToAdditional.HasValue)
                    item.привязкаЗаявкиКдопВопросу = question.LinkSuggestionToAdditional.ToString();
                // Example: main questions with ListNumber "", "", "5" get номерВсписке "1", "2",
                // "5", because the counter is used only for empty numbers.
                item.номерВсписке = string.IsNullOrEmpty(question.ListNumber) ? listNumber.ToString() : question.ListNumber;
                // The vote object and its user votes are assigned by reference; only the variants
                // are copied into new VoteResult objects.
                if (question.Vote != null)
                {
                    item.ГолосованиеПоВопросу = question.Vote;
                    item.ГолосаПользователей = question.Vote.UserVotes;
                    // Creates an empty variant list whenever a vote exists, so a vote with null
                    // VoteVariants still yields a non-null, empty list.
                    item.ВариантыГолосования = new List<VoteResult>();
                    if (question.Vote.VoteVariants != null)
                    {
                        foreach (var vote in question.Vote.VoteVariants)
                        {
                            var voteResult = new VoteResult
                            {
                                НазваниеВарианта = vote.VariantName,
                                ЗначениеОтвета = vote.AnswerValue,
                                КоличествоГолосов = vote.VoteCount,
                                ТребованияСумма = vote.ClaimSum
                            };
                            item.ВариантыГолосования.Add(voteResult);
                        }
                    }

                }
                result.Add(item);
            }
            return result;
        }

        /// <summary>
        /// Produces one line per main question that is in the agenda, in the form "&lt;number&gt;.
        /// &lt;title&gt;." with a note for questions that are not put to a vote.
        /// </summary>
        public static string GetAgendaText(Meeting meeting)
        {
            var agendaStr = new System.Text.StringBuilder();
            // Only main questions are read here; additional and suggestion questions never appear
            // in this agenda text.
            var agenda = GetAgendaByType(meeting, AgendaItemType.MainQuestions);
            int j = 0;
            for (int i = 0; i < agenda.Count(); i++)
            {
                // Questions excluded from the agenda are skipped, but their positions were still
                // counted by GetAgendaByType, so included questions 1 and 3 around an excluded
                // question 2 print as "1." and "3.".
                if (agenda[i].включенВповестку)
                {
                    string additionalText = ".";
                    // The "not put to vote" note is added only when the flag is set and the
                    // setting source string equals "свойстваВопроса"; otherwise the line just ends
                    // with a dot.
                    if ((agenda[i].вопросБезГолосования) && (agenda[i].вопросБезГолосованияУстановлен == "свойстваВопроса"))
                    {
                        additionalText = " (вопрос не ставится на голосование).";
                    }
                    
                    // Uses the item number from GetAgendaByType; j + 1, the count of included
                    // items so far plus one, is the fallback when that number is empty.
                    string listNumber = !String.IsNullOrEmpty(agenda[i].номерВсписке) && (agenda[i].номерВсписке != null) ? agenda[i].номерВсписке : (j + 1).ToString();
                    agendaStr.AppendLine(listNumber + ". " + agenda[i].названиеВопроса + additionalText);
                    j++;
                }
            }
            return agendaStr.ToString();
        }

        /// <summary>
        /// Deserializes the meeting JSON stored on the assembly row; returns null for a null or
        /// empty column.
        /// </summary>
        public static Meeting GetMeeting(AssemblyDS.AssemblyRow assemblyRow)
        {
            if (assemblyRow.IsjsonNull() || string.IsNullOrEmpty(assemblyRow.json))
                return null;

            // Parse failures are logged and turned into null, so callers receive null in both the
            // no-data and bad-data cases.
            try
            {
                return JsonConvert.DeserializeObject<Meeting>(assemblyRow.json);
            }
            catch (Exception e)
            {
                _log.Error("Произошла ошибки при получении информации о собрании из json", e);
                return null;
            }
        }

        /// <summary>
        /// Десериализация параметров об ознакомлении с результатами
        /// </summary>
        public static AbsenteeMeetingResult GetAbsent(AssemblyDS.AssemblyRow assemblyRow)
        {
            // Returns null unless the row is an absentee meeting with non-empty absent_params; the
            // absent flag is checked as well, so parameters left on a non-absentee row are
            // ignored.
            if (assemblyRow.Isabsent_paramsNull() || string.IsNullOrEmpty(assemblyRow.absent_params) || !assemblyRow.is_absentee)
                return null;

            try
            {
                // Failures are logged and yield null, matching GetMeeting.
                return JsonConvert.DeserializeObject<AbsenteeMeetingResult>(assemblyRow.absent_params);
            }
            catch (Exception e)
            {
                _log.Error("Произошла ошибки при получении информации об ознакомлении с результатами из json", e);
                return null;
            }
        }

        /// <summary>
        /// Appends the procedure-opening foundation to the caller's builder, roughly
        /// "&lt;foundation text&gt; от &lt;date&gt; г. (резолютивная часть объявлена &lt;date&gt;
        /// г.) по делу № &lt;case&gt;", with no trailing space after the case number.
        /// </summary>
        public static void GetFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, System.Text.StringBuilder foundation)
        {
            ManagerProcedureDS.ManagerProcedureRow procRow = managerProc;
            // The contact is loaded only to supply the name used in the foundation text; when no
            // contact row is found nothing at all is appended.
            ContactDS contactData = OBVEVO.Data.BO.ContactBO.GetById(procRow.contact_id);
            if (contactData.Contact.Count > 0)
            {
                ContactDS.ContactRow contactRow = contactData.Contact[0];
                // Uses the begin-foundation document type and court with the flag set to true;
                // GetManagerFoundation calls the same helper with the appointment fields and
                // false. A missing contact last name becomes the underscore placeholder.
                string text = ManagerProcedureExtension.GetFoundationTextForEFRSB(
                    (DBCommon.DocumentOnInproductionProcedure)managerProc.beginFoundation,
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(contactRow, "lastname", "____________"),
                    managerProc.begin_foundation_court, true);
                foundation.Append(text);
                // Dates are printed with ToShortDateString, so their format follows the current
                // culture.
                foundation.AppendFormat(" от {0} г. ", procRow.procedure_start.ToShortDateString());
                // The resolution date is written only when the column is not null.
                if (!procRow.Isproc_start_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", procRow.proc_start_resolute.ToShortDateString());
                }
                foundation.Append("по делу ");
                // Adds "№ " only when the case id does not already contain the sign; a case id of
                // "12/34" becomes "по делу № 12/34", while "№ 12/34" is left as is.
                if (procRow.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                foundation.Append(procRow.verdict_def_id);
            }
        }

        /// <summary>
        /// Обоснование утверждения управляющего
        /// </summary>
        public static void GetManagerFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, System.Text.StringBuilder foundation)
        {
            // Appends the manager-appointment foundation to the caller's builder, or nothing at
            // all; callers test the builder length afterwards to learn which happened.
            ManagerProcedureDS.ManagerProcedureRow procRow = managerProc;
            // When the appointment foundation matches the begin foundation it would repeat
            // GetFoundation's text, so the method returns with the builder unchanged.
            if (ManagerProcedureExtension.IsAppointFondationMatchWithBeginFoundation(managerProc))
                return;
            // As in GetFoundation, nothing is appended when no contact row is found.
            ContactDS contactData = OBVEVO.Data.BO.ContactBO.GetById(procRow.contact_id);
            if (contactData.Contact.Count > 0)
            {
                ContactDS.ContactRow contactRow = contactData.Contact[0];
                string text = ManagerProcedureExtension.GetFoundationTextForEFRSB(
                    (DBCommon.DocumentOnInproductionProcedure)managerProc.appointFoundation,
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(contactRow, "lastname", "____________"),
                    managerProc.appoint_foundation_court, false);
                foundation.Append(text);
                // Uses the manager assignment date and its optional resolution date instead of the
                // procedure start dates.
                foundation.AppendFormat(" от {0} г. ", procRow.assigned_manager_date.ToShortDateString());
                if (!procRow.Isassigned_manager_resoluteNull())
                {
                    foundation.AppendFormat("(резолютивная часть объявлена {0} г.) ", procRow.assigned_manager_resolute.ToShortDateString());
                }
                foundation.Append("по делу ");
                if (procRow.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }
                // Unlike GetFoundation, ends with a space, because callers append the "утвержден"
                // phrase directly after this text.
                foundation.Append(procRow.verdict_def_id).Append(" ");
            }

        }
        /// <summary>
        /// Builds decision lines after a meeting: main and additional questions in the agenda and
        /// all suggestion items, each as "&lt;number&gt;. &lt;accepted decision&gt;" or a no-vote
        /// note.
        /// </summary>
        public static string GetNumeratedAgendaText(Meeting meeting, bool isEFRSB = false)
        {
            var agendaStr = new System.Text.StringBuilder();
            var agenda = GetAgendaByType(meeting, AgendaItemType.MainQuestions);
            // This variable holds the suggestion-question items and the next one holds the
            // additional-question items; they are printed in that order.
            var additional = GetAgendaByType(meeting, AgendaItemType.SuggestionQuestions);
            IEnumerable<AgendaItem> suggestion = GetAgendaByType(meeting, AgendaItemType.AdditionalQuestions);
            // Counter of printed lines, used only as a fallback number when an item has no
            // номерВсписке.
            int i = 1;
            foreach (var item in agenda)
            {
                // The fallback number is chosen before the agenda filter, but i only advances for
                // printed items.
                string listNumber = !String.IsNullOrEmpty(item.номерВсписке) && (item.номерВсписке != null) ? item.номерВсписке : i.ToString();
                if (item.включенВповестку)
                {
                    // A question is reported as not voted on when its no-vote flag was set through
                    // "свойстваВопроса", or, in EFRSB mode, whenever the no-vote flag is set at
                    // all.
                    if ((item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса") || (isEFRSB && item.вопросБезГолосования))
                    {
                        agendaStr.AppendLine(string.Format("{0}. {1}", listNumber, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        // Main question decisions get a closing dot after the decision text; the
                        // other two groups print the decision as is.
                        agendaStr.AppendLine(string.Format("{0}. {1}.", listNumber, item.принятоеРешение));
                    }
                    i++;
                }
            }
            // Suggestion items are printed without checking the agenda or no-vote flags, each with
            // its accepted decision.
            foreach (var item in additional)
            {
                string listNumber = !String.IsNullOrEmpty(item.номерВсписке) && (item.номерВсписке != null) ? item.номерВсписке : i.ToString();
                // Suggestion numbers come from NumberQuestions and restart at "1", so after three
                // main questions the first suggestion still prints as "1.".
                agendaStr.AppendLine(string.Format("{0}. {1}", listNumber, item.принятоеРешение));
                i++;
            }
            // Additional questions use the same agenda filter and no-vote rule as the main
            // questions.
            foreach (var item in suggestion)
            {
                if (item.включенВповестку)
                {
                    string listNumber = !String.IsNullOrEmpty(item.номерВсписке) && (item.номерВсписке != null) ? item.номерВсписке : i.ToString();
                    if ((item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса") ||
                        (isEFRSB && item.вопросБезГолосования))
                    {
                        agendaStr.AppendLine(string.Format("{0}. {1}", listNumber, "По вопросу голосование не проводилось."));
                    }
                    else
                    {
                        agendaStr.AppendLine(string.Format("{0}. {1}", listNumber, item.принятоеРешение));
                    }
                    i++;
                }
            }
            return agendaStr.ToString();
        }

        /// <summary>
        /// Builds the in-person creditor meeting notice: foundation, who calls the meeting, date,
        /// time and address, initiators, agenda, registration window, document review terms and,
        /// optionally, the next court hearing.
        /// </summary>
        public static string GetMessageAgenda2(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            // The EFRSB message settings decide which optional parts are included, here only the
            // next court hearing paragraph.
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            System.Text.StringBuilder text = new System.Text.StringBuilder();

            var meeting = GetMeeting(assemblyRow);
            // Manager title in the nominative case, used as the subject of "Настоящим ...
            // уведомляет".
            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);
            var companyTitle = string.Empty;

            // The debtor is named in the genitive case: declined full name for a physical person,
            // otherwise the organization name declined by GetTextToPadezh.
            if (DeptorBO.IsPhysical(deptor))
            {
                var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
                companyTitle = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            }
            else
                companyTitle = OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный);

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));

            text.Append(Environment.NewLine + Environment.NewLine);
            text.AppendFormat("Настоящим {0} уведомляет о проведении собрания кредиторов {1}. ", procTitle, companyTitle);
            // Meeting address with postal codes removed; it is appended with nothing after it, so
            // its final character decides the separator before the initiator sentence.
            var astr = RegistryExtensions.StripPostalCodes(RegistryExtensions.GetMeetingAddress(meeting).AddressString);
            // If the address already ends with a dot, the initiator text is appended directly
            // (GetInitiatorsText2); otherwise ". " is inserted first and GetInitiatorsText is
            // used. When only the manager initiated the meeting, the initiator text is empty and
            // only the separator remains.
            string assemblyAddress = astr.EndsWith(".") ?
                GetInitiatorsText2(managerProc.procedure_id, manager, deptor, RegistryExtensions.GetInitiatorsInfo(assemblyRow)) : ". " + GetInitiatorsText(managerProc.procedure_id, manager, deptor, RegistryExtensions.GetInitiatorsInfo(assemblyRow));
            // Hours are printed unpadded and minutes padded to two digits, so 9:05 becomes "9
            // часов 05 минут".
            text.Append("Собрание кредиторов состоится " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов " + RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " + astr);
            // For a repeated meeting the sentence is inserted between the address and the
            // initiator text, starting with its own ". ".
            if (assemblyRow.is_repeated)
            {
                text.Append(". Собрание кредиторов созывается повторно"); 
            }
            text.Append(assemblyAddress);
            text.Append(Environment.NewLine + Environment.NewLine);
            text.Append("Повестка дня собрания кредиторов:" + Environment.NewLine);
            text.Append(Environment.NewLine);

            // Phone choice: the mobile phone if present, otherwise the landline if present,
            // otherwise the underscore placeholder.
            string phone = "________";
            if (!manager.IscelphoneNull()) phone = manager.celphone;
            if (manager.IscelphoneNull() & !manager.IsphoneNull()) phone = manager.phone;

            // Only main questions in the agenda are listed, via GetAgendaText, each line ending
            // with a newline.
            text.Append(GetAgendaText(meeting));

            text.Append(Environment.NewLine);
            // Registration begin and end are both taken from the assembly row through
            // RegistryExtensions and formatted like the meeting time.
            text.AppendFormat("Начало регистрации участников собрания кредиторов: {0} г. в {1} часов {2} минут по местному времени.", 
                RegistryExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString(), RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString(), RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'));
            text.AppendFormat(" Окончание регистрации участников собрания кредиторов: {0} г. в {1} часов {2} минут ",
                RegistryExtensions.GetAssemblyRegEnd(assemblyRow).ToShortDateString(), RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString(), RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'));
            text.Append("по местному времени. Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании кредиторов, а также надлежащим образом заверенные копии указанных документов. Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку).");
            text.Append(Environment.NewLine + Environment.NewLine);
            // Document review runs from the document start date until the meeting date, during the
            // daily hours taken from the document begin and end times; the address is the
            // meeting's acquaintance address without postal codes.
            text.AppendFormat("С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c {0} г. и до даты проведения собрания кредиторов включительно, по адресу: {1}, с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: {6}. ",
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString(),
                RegistryExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString),
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString(),
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'),
                RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString(),
                RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'),
                phone);

            // Two line breaks separate the optional next court hearing paragraph from the body.
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return text.ToString();
        }

        /// <summary>
        /// Builds the absentee-vote creditor meeting notice: foundation, fixed legal reference,
        /// agenda, ballot instructions with deadline, document review terms and where the results
        /// can be viewed.
        /// </summary>
        public static string GetMessageAgendaForAbsent2(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            // The absentee parameters supply the date, address and hours for viewing the results;
            // GetAbsent returns null when the row is not marked as absentee.
            var absent = GetAbsent(assemblyRow);
            // Manager title in the instrumental case, used in the phrase "согласовав время с
            // <title>".
            var Title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Творительный, false, false, true);
            string phone = "________";
            if (!manager.IscelphoneNull()) phone = manager.celphone;
            if (manager.IscelphoneNull() & !manager.IsphoneNull()) phone = manager.phone;

            System.Text.StringBuilder text = new System.Text.StringBuilder();

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));
            text.Append(Environment.NewLine);
            // Fixed opening sentence in the first person; the repeated-meeting sentence follows on
            // the same line when applicable.
            text.Append("В соответствии с абз. 3 п. 7 ст. 213.8 Федерального закона от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)» настоящим уведомляю Вас о проведении собрания кредиторов в форме заочного голосования. ");
            if (assemblyRow.is_repeated) text.Append("Собрание кредиторов созывается повторно.");
            text.Append(Environment.NewLine);
            text.Append(Environment.NewLine);
            text.Append("Повестка дня собрания кредиторов: ");
            text.Append(Environment.NewLine);
            // Agenda lines come from GetAgendaText, which ends each line with a newline, so the
            // ballot instructions start on a new line.
            text.Append(GetAgendaText(meeting));
            text.Append("Для участия в голосовании необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            // The ballot deadline is the assembly date and time, and the ballot address is the
            // meeting address, here kept with its postal codes.
            text.AppendFormat("{0} заполненные бюллетени для голосования с приложением копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих полномочия на участие в собрании кредиторов. Дата и время окончания приема бюллетеней: {1} г. в {2} часов {3} минут по местному времени.", 
                RegistryExtensions.GetMeetingAddress(meeting).AddressString, RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString(), RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString(), RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0'));
            text.Append(Environment.NewLine);
            // Document review lasts from the document begin date until the ballot deadline, using
            // the acquaintance address with postal codes kept.
            text.AppendFormat("С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с {0} г. и до даты приёма бюллетеней, по адресу {1}, с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав время с {6} по телефону: {7}",
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString(), 
                meeting.AcquaintanceAddress.AddressString,
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString(), 
                RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0'),
                RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString(),
                RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0'), 
                Title, phone);
            text.Append(Environment.NewLine);
            // Results viewing uses the absentee date, address and begin and end hours from
            // GetAbsent.
            text.AppendFormat("С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с {0} по адресу {1} с {2} часов {3} минут до {4} часов {5} минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав время с {6} по телефону {7}.",
                RegistryExtensions.GetAbsenteeDate(absent).ToShortDateString(), 
                RegistryExtensions.GetAbsenteeAddress(absent).AddressString,
                RegistryExtensions.GetAbsenteeBegin(absent).Hour.ToString(),
                RegistryExtensions.GetAbsenteeBegin(absent).Minute.ToString().PadLeft(2, '0'),
                RegistryExtensions.GetAbsenteeEnd(absent).Hour.ToString(),
                RegistryExtensions.GetAbsenteeEnd(absent).Minute.ToString().PadLeft(2, '0'),
                Title, phone)
            .AppendLine();
            // Fixed closing line pointing to the public registry site.
            text.Append("Ссылка на страницу сайта в сети \"Интернет\", на котором размещена информация о проводимом собрании кредиторов: https://bankrot.fedresurs.ru/.");

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return text.ToString();
        }

        /// <summary>
        /// Absentee-vote notice variant that names the debtor by its raw name column and writes the
        /// manager title as the subject instead of using a first-person sentence.
        /// </summary>
        public static string GetMessageAgendaForAbsentJuradical2(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow debtorRow, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(manProcRow);

            var meeting = GetMeeting(assemblyRow);
            var absent = GetAbsent(assemblyRow);

            System.Text.StringBuilder text = new System.Text.StringBuilder();

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, manProcRow, debtorRow, manager, true));
            text.Append(Environment.NewLine);
            text.AppendFormat("Настоящим {0} уведомляет о проведении собрания кредиторов ", ManagerTitleController.GetTitle(manProcRow, OBVEVO.Domain.Declension.Padezh.Именительный, false, false, true));
            // The debtor name is inserted without declension or a null check.
            text.Append(debtorRow.name);
            text.Append(" в форме заочного голосования.");
            if (assemblyRow.is_repeated)
            {
                text.Append(" Собрание кредиторов созывается повторно.");
            }
            text.Append(Environment.NewLine);
            text.Append(Environment.NewLine);
            text.Append("Повестка дня собрания кредиторов: ");
            text.Append(Environment.NewLine);

            string phone = "________";
            if (!manager.IscelphoneNull()) phone = manager.celphone;
            // Same mobile-then-landline-then-placeholder phone rule as in the other notices.
            if (manager.IscelphoneNull() & !manager.IsphoneNull()) phone = manager.phone;

            // Agenda lines are followed by an extra blank line before the ballot instructions.
            text.Append(GetAgendaText(meeting));
            text.Append(Environment.NewLine);
            text.Append("Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            text.Append(RegistryExtensions.GetMeetingAddress(meeting).AddressString);
            text.Append(" заполненные бюллетени для голосования с приложением надлежащим образом заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежаще оформленной доверенности (в случае подписания представителем) или иных документов, подтверждающих полномочия на участие в собрании кредиторов. ");
            // The ballot deadline is the assembly date and time, with minutes padded to two
            // digits.
            text.Append("Дата и время окончания приема бюллетеней: " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов "
                                                                     + RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени.");
            text.Append(Environment.NewLine);
            // Document review is offered from the document begin date until the ballot deadline,
            // during the daily hours from the document begin and end times.
            text.Append("С документами, представляемыми при подготовке к проведению собрания кредиторов, можно ознакомиться, начиная с "
                        + RegistryExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. и до даты окончания приема бюллетеней, по адресу "
                        + meeting.AcquaintanceAddress.AddressString + ", с " + RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов " +
RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут до " +
RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов " + RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: " + phone + "." + Environment.NewLine);
            // Results viewing uses the absentee date, address and hours, and the same phone as the
            // review paragraph.
            text.Append("С решениями принятыми на собрании кредиторов в форме заочного голосования можно будет ознакомиться с " + RegistryExtensions.GetAbsenteeDate(absent).ToShortDateString()
                        + " по адресу " + RegistryExtensions.GetAbsenteeAddress(absent).AddressString + " с " + RegistryExtensions.GetAbsenteeBegin(absent).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAbsenteeBegin(absent).Minute.ToString().PadLeft(2, '0') + " минут до " +
                        RegistryExtensions.GetAbsenteeEnd(absent).Hour.ToString() + " часов " + RegistryExtensions.GetAbsenteeEnd(absent).Minute.ToString().PadLeft(2, '0') + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону " + phone + ".").AppendLine();
            text.Append("Ссылка на страницу сайта в сети \"Интернет\", на котором размещена информация о проводимом собрании кредиторов: https://bankrot.fedresurs.ru/.");

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow));
            }

            return text.ToString();
        }

        /// <summary>
        /// Builds the creditor meeting result message: procedure and manager foundations, debtor
        /// and manager details, then either the decisions taken or a notice that the meeting failed
        /// for lack of quorum.
        /// </summary>
        public static string GetMessageCredClaimResult2(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            // The procedure foundation is written first, directly into the output; everything else
            // is collected in infSb and appended after it.
            GetFoundation(managerProc, text);

            #region Должник
            // Each missing debtor field becomes an underscore placeholder of fixed length so the
            // message keeps its shape.
            string deptorName = deptor.IsnameNull() ? "____________" : deptor.name;
            string deptorOgrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string deptorInn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string deptorAddress = "____________";

            // The formatted address is built when at least one of the four address parts is
            // non-null; only when all four are null does the placeholder stay.
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                deptorAddress = OBVEVO.Common.StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                    OBVEVO.Common.StringUtils.AddressForm.PostIndexRegionCityAdress);
            #endregion

            #region Арбитражный Управляющий
            string managerFIO = "____________";
            // The full name is built when any of the three name parts is non-null.
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                managerFIO = OBVEVO.Common.StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string managerInn = manager.IsinnNull() ? "____________" : manager.inn;
            // SNILS is formatted with GetSnilsWithMask; a null SNILS gives a longer placeholder.
            string managerSnils = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;

            // The SRO name is declined to the genitive to follow "член".
            string managerSro = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, OBVEVO.Domain.Declension.Padezh.Родительный);
            string managerSro_Ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerSro_Inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerSro_Address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            #endregion

            // Assembly date as a short date, or a placeholder when the column is null.
            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();
            string assemblyFoundation = string.Empty;
            System.Text.StringBuilder managerFoundation = new System.Text.StringBuilder();
            // Filled only when the appointment foundation differs from the begin foundation; its
            // length is used below to choose the instrumental title form.
            GetManagerFoundation(managerProc, managerFoundation);

            string deptorInformation;
            // Stays a single space for procedures whose foundation phrase starts with the debtor;
            // set to " в отношении " where the phrase reads "in respect of <debtor> a procedure is
            // introduced".
            string beforeDeptorPhrase = " ";
            
            // Declined forms of the debtor's name, used for individual debtors and for the later
            // "собранием кредиторов <debtor>" phrase.
            OBVEVO.Domain.Declension.DeclensionFIOInfo declensionInfo = DebtorDeclension.GetNameDeclension(deptor);
            string deptorNameNom = TextExtensions.FormatByCase(declensionInfo, OBVEVO.Domain.Declension.Padezh.Именительный);
            string deptorNameGen = TextExtensions.FormatByCase(declensionInfo, OBVEVO.Domain.Declension.Padezh.Родительный);
            var manProcType = DBCommon.GetProcedureType(managerProc.procedure_id);

            // Individual debtors in debt restructuring, property realization or deceased-debtor
            // procedures are described by birth data, SNILS and residence instead of OGRN.
            if (manProcType == ManagerProcedureType.DebtRestructuring || manProcType == ManagerProcedureType.PropertyRealization || manProcType == ManagerProcedureType.DeceasedDebtor)
            {
                // Realization and deceased-debtor texts use the nominative name; restructuring
                // uses the genitive because it follows "в отношении".
                if (manProcType == ManagerProcedureType.PropertyRealization || manProcType == ManagerProcedureType.DeceasedDebtor)
                    deptorName = deptorNameNom;

                if (manProcType.Equals(ManagerProcedureType.DebtRestructuring))
                    deptorName = deptorNameGen;

                // An empty declined name falls back to the placeholder.
                if (deptorName == string.Empty)
                    deptorName = "____________";

                // If all four registration address parts are empty strings, the region2 value is
                // shown as actual residence; otherwise the registration address is formatted. In
                // both cases a deregistered debtor gets the "снят с регистрации в связи со
                // смертью" phrase instead.
                string deptorAddressCourt = (deptor.post_index == string.Empty && deptor.region1 == string.Empty && deptor.city == string.Empty && deptor.a_address == string.Empty) ?
                    ", фактическое место жительства: " + (!deptor.deregistred ? deptor.region2 : "снят с регистрации в связи со смертью") :
                    ", адрес регистрации по месту жительства: "
                        + (!deptor.deregistred ? OBVEVO.Common.StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                            OBVEVO.Common.StringUtils.AddressForm.PostIndexRegionCityAdress) : "снят с регистрации в связи со смертью");

                //Еще есть прежние ФИО
                string prevFIOCourt = string.Empty;
                // Previous names are added, comma-prefixed, only when the list column is set and
                // the formulation is non-empty.
                if (!deptor.Isprevious_fio_listNull())
                {
                    prevFIOCourt = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(deptor, true);
                    if (!String.IsNullOrEmpty(prevFIOCourt))
                    {
                        prevFIOCourt = ", " + prevFIOCourt;
                    }
                }
                // A death date is included only for the deceased-debtor procedure, with a
                // placeholder when the column is empty.
                string deathDateStr = (manProcType == ManagerProcedureType.DeceasedDebtor) 
                    ? ", дата смерти: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "date_death", "____________")
                    : string.Empty;

                // Gives, for example, "<name> (дата рождения: <date> г., место рождения: <place>,
                // СНИЛС <snils>, ИНН <inn>, адрес регистрации по месту жительства: <address>) ",
                // ending with a space before the foundation phrase.
                deptorInformation = string.Format("{0} (дата рождения: {1} г., место рождения: {2}{3}, СНИЛС {4}, ИНН {5}{6}{7}) ",
                    deptorName,
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "date_birth", "____________"),
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "place_birth", "____________"),
                    deathDateStr,
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "snils", "________________"),
                    OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________"),
                    deptorAddressCourt,
                    prevFIOCourt
                );
            }
            else
            {
                // Organizations are described by OGRN, INN and formatted address, each with
                // placeholders when missing.
                deptorInformation = deptorName + " (ОГРН " + deptorOgrn + ", ИНН " + deptorInn + ", адрес: " + deptorAddress + ") ";
            }

            // Three title forms are needed: dative for "адрес для направления корреспонденции
            // <title>", nominative for the "Настоящим" sentence, and instrumental for "<title>
            // утвержден".
            var title1 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Дательный, false, false, true);
            var title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);
            // The third argument is true only when GetManagerFoundation wrote nothing.
            var title2 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Творительный, managerFoundation.Length == 0, false, true);

            // The manager's sex flag picks the masculine "утвержден" when true and the feminine
            // "утверждена" when false.
            managerFoundation.AppendFormat("{0} утвержден{1} ", title2, manager.sex ? string.Empty : "а");

            // Chooses the phrase stating what the court decided about the debtor; the old and new
            // variants of a procedure type share a phrase.
            switch (manProcType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    assemblyFoundation = "введена процедура внешнего управления. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    assemblyFoundation = "введена процедура наблюдения. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.DebtRestructuring:
                    assemblyFoundation = "введена процедура реструктуризации долгов. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.PropertyRealization:
                    // A debtor sex flag of false gives the feminine wording, any other value the
                    // masculine one.
                    assemblyFoundation = deptor.sex == false
                        ? "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. "
                        : "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ";
                    break;
                case ManagerProcedureType.DeceasedDebtor:
                    // The deceased-debtor phrase comes from GetDeceasedFoundation with a space
                    // added.
                    assemblyFoundation = ManagerProcedureBO.GetDeceasedFoundation(managerProc, deptor) + " ";
                    break;
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    assemblyFoundation = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                    break;
                // All remaining procedure types, including competitive proceedings, use the
                // general bankruptcy wording.
                default:
                    assemblyFoundation = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                    break;
            }

            // For these procedure short names the debtor is named in the genitive in the closing
            // sentence; deptorInformation was already built above, so it keeps its earlier form.
            if (managerProc.p_shortname == "РИ" || managerProc.p_shortname == "РД" || managerProc.p_shortname == "УД")
            {
                deptorName = deptorNameGen;
            }

            // Order matters: the preposition, debtor details, court decision, manager foundation
            // and "утвержден" phrase must run together to read as one sentence before the
            // manager's name.
            var infSb = new System.Text.StringBuilder();
            infSb.Append(beforeDeptorPhrase)
                .Append(deptorInformation)
                .Append(assemblyFoundation)
                .Append(managerFoundation.ToString());
            infSb.Append(managerFIO);
            infSb.AppendFormat(" (ИНН {0}",managerInn);
            infSb.AppendFormat(", СНИЛС {0}", managerSnils);
            // Each contact item is added, comma-separated, only when its setting is on.
            if (settings.ShowTelephoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));
            if (settings.ShowFaxAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));
            if (settings.ShowMobilePhoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));
            if (settings.ShowEMailAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));

            // The correspondence address closes the parenthesis opened at the manager's INN.
            infSb.AppendFormat(", адрес для направления корреспонденции {0}:", title1);
            infSb.AppendFormat(" {0})", managerAddress);
            infSb.AppendFormat(" - член {0}", managerSro);
            infSb.AppendFormat(" (ОГРН {0}", managerSro_Ogrn);
            infSb.AppendFormat(", ИНН {0}", managerSro_Inn);
            infSb.AppendFormat(", адрес: {0}).", managerSro_Address);
            infSb.AppendLine().AppendLine();
            // "собранием" (instrumental) pairs with "проведенным ... приняты", while "собрание"
            // (nominative) pairs with "назначенное ... признано несостоявшимся".
            infSb.AppendFormat("Настоящим {0} сообщает, что {1}{2}, ", title, assemblyRow.done ? "собранием кредиторов " : "собрание кредиторов ", deptorName );
            if (assemblyRow.done)
            {
                infSb.Append("проведенным " + assemblyDate + " г.");
                // Absentee meetings add "в форме заочного голосования" before the decisions.
                if (assemblyRow.is_absentee) infSb.Append(" в форме заочного голосования, приняты следующие решения: ");
                else infSb.Append(", приняты следующие решения: ");
                infSb.AppendLine();
                // EFRSB mode reports every no-vote question as not voted on, whatever set the
                // flag.
                infSb.Append(GetNumeratedAgendaText(meeting, true));
            }
            else
            {
                // When the meeting did not take place, only the planned date and the lack of
                // quorum are stated; no decisions are listed.
                infSb.Append("назначенное на " + assemblyDate + " г. ");
                if (assemblyRow.is_absentee) infSb.Append("в форме заочного голосования, ");
                else infSb.Append(", ");
                infSb.Append("признано несостоявшимся из-за отсутствия кворума.");
            }

            text.Append(infSb.ToString());

            // The decision list already ends with a newline, so one more gives a blank line; the
            // quorum sentence does not, so a second newline is added when the meeting was not
            // held.
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine();
                if (!assemblyRow.done) text.AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }

            return text.ToString();
        }

        /// <summary>
        /// Builds the creditor committee meeting notice: foundation, date, time and address,
        /// agenda, registration start, document review terms and the phone to agree a time.
        /// </summary>
        public static string GetMessageCommAssembly(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            System.Text.StringBuilder text = new System.Text.StringBuilder();
            var meeting = GetMeeting(assemblyRow);
            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);
            // Instrumental title for "согласовав время с <title>".
            var title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Творительный, false, true, true);
            var deptorName = string.Empty;

            // The debtor is named in the genitive: declined full name for a physical person,
            // otherwise the declined organization name.
            if (DeptorBO.IsPhysical(deptor))
            {
                var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
                deptorName = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            }
            else
                deptorName = OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный);

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));


            // Starts with a space and follows the foundation text on the same line.
            text.Append(" Настоящим " +
                        procTitle + " уведомляет о проведении заседания комитета кредиторов " + deptorName +
                        ". ");
            text.Append("Заседание комитета кредиторов состоится " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов "
                        + RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " + RegistryExtensions.StripPostalCodes(RegistryExtensions.GetMeetingAddress(meeting).AddressString) +
                        ", со следующей повесткой дня: " + Environment.NewLine);

            string phone = "________";
            // Same phone rule: mobile first, then landline, then placeholder.
            if (!manager.IscelphoneNull())
            {
                phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                phone = manager.phone;
            }

            // Only the registration start is given here, not an end time; document review runs
            // from the document begin date to the meeting date.
            text.Append(GetAgendaText(meeting)
                        + "Регистрация участников заседания комитета кредиторов будет производиться по месту проведения заседания комитета кредиторов "
                        + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString() + " г. с " + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + " часов "
                        + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') +
                        " минут по местному времени.  Для участия в заседании комитета кредиторов необходимо иметь при себе документ, удостоверяющий личность."
                        + Environment.NewLine +
                        " С документами, представляемыми к заседанию комитета кредиторов, можно ознакомиться, начиная c " +
                        RegistryExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. до даты проведения  заседания комитета кредиторов, по адресу: " +
                        RegistryExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString) + ", с " + RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут до " +
                        RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') +
                        " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав время с " +
                        title + "  по телефону: " + phone + ". ");
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the creditor committee result message: decisions taken, or that the session
        /// failed for lack of quorum.
        /// </summary>
        public static string GetMessageCommAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);

            // Defaults to the raw organization name or a placeholder.
            var companyTitle = deptor.IsnameNull() ? "____________" : deptor.name;

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));

            string result = "Настоящим " + procTitle + " сообщает, что ";
            result += assemblyRow.done ? "на заседании комитета кредиторов " : "заседание комитета кредиторов ";
            var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
            var nameGenitive = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            // For these procedure short names the genitive declined personal name replaces the
            // organization name.
            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД") || managerProc.p_shortname.Equals("УД"))
            {
                companyTitle = nameGenitive;
            }

            result = result + companyTitle + ", ";

            // Decisions come from GetNumeratedAgendaText without EFRSB mode, so only questions
            // whose no-vote flag was set through "свойстваВопроса" get the no-vote note.
            if (assemblyRow.done) result = result + "проведенном " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting);
            else result = result + "назначенное на " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г., признано несостоявшимся из-за отсутствия кворума.";

            text.Append(result);

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine();
                // As in the creditor result, an extra newline is needed only after the quorum
                // sentence.
                if (!assemblyRow.done) text.AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the absentee-vote notice for the meeting of employees and former employees:
        /// foundation, agenda, ballot address, required documents and ballot deadline.
        /// </summary>
        public static string GetMessageWorkerAgendaForAbsent(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);
            var manProcType = ManagerTitleController.GetProcedureType(managerProc);

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));

            // The opening sentence always uses the declined organization name, while nameText
            // below is used later in the ballot paragraph.
            text.Append(Environment.NewLine + "Настоящим " +
                        procTitle + " уведомляет о проведении собрания работников, бывших работников " +
                        OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный) +
                        " в форме заочного голосования. Повестка дня собрания: " + Environment.NewLine);

            string phone = "________";
            if (!manager.IscelphoneNull())
            {
                phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                phone = manager.phone;
            }

            // Debt restructuring and property realization use the declined personal name; other
            // procedure types decline the organization name.
            string nameText = string.Empty;
            if(manProcType.Equals(ManagerProcedureType.DebtRestructuring) || manProcType.Equals(ManagerProcedureType.PropertyRealization))
            {
                var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
                nameText = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            }
            else
                nameText = OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный);

            text.Append(GetAgendaText(meeting));

            text.Append(
                "Для участия в голосовании по вопросам повестки необходимо заполнить приложенные к настоящему уведомлению бюллетени для голосования по правилам, описанным в заполняемом бюллетене, и направить по адресу: ");
            // Here the deadline time is printed as "<hour>.<minute>", so 9:05 becomes "9.05".
            text.Append(RegistryExtensions.StripPostalCodes(RegistryExtensions.GetMeetingAddress(meeting).AddressString) + " заполненные бюллетени для голосования с приложением надлежащим образом заверенных копий следующих документов: паспорта или иного документа, удостоверяющего личность лица, подписавшего бюллетень, надлежащим образом оформленной доверенности (в случае подписания представителем), иных документов, подтверждающих полномочия на участие в собрании работников, бывших работников " +
                        nameText + " (при наличии). Дата и время окончания приёма бюллетеней: " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " +
                        RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + "." +
                        RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " по местному времени.");
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the in-person worker meeting notice: date, time and address, agenda, registration
        /// window and required documents.
        /// </summary>
        public static string GetMessageWorkerAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);

            string nameText = string.Empty;
            var manProcType = ManagerTitleController.GetProcedureType(managerProc);
            if (manProcType.Equals(ManagerProcedureType.DebtRestructuring) || manProcType.Equals(ManagerProcedureType.PropertyRealization))
            {
                var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
                nameText = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            }
            else
                nameText = OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный);

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));

            text.Append(" Настоящим " +
                        procTitle + " уведомляет о проведении собрания работников, бывших работников " +
                        nameText + ". ");
            // Times use the "<hour>.<minute>" form and the text states once that all times are
            // local.
            text.Append("Собрание состоится " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + "."
                        + RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " (здесь и далее по тексту – время местное) по адресу: " +
                        RegistryExtensions.StripPostalCodes(RegistryExtensions.GetMeetingAddress(meeting).AddressString) + ", со следующей повесткой дня: " + Environment.NewLine);

            // The registration window is given as start date and time through end time, without an
            // end date.
            text.Append(GetAgendaText(meeting)
                        +
                        "Регистрация участников собрания состоится " + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString() +
                        " г. с " + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + "." +
                        RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " до " +
                        RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString() + "." +
                        RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') +
                        ". Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную доверенность (в случае участия представителя), иные документы, подтверждающие полномочия на участие в собрании работников, бывших работников " +
                        nameText + " (при наличии), а также надлежащим образом заверенные копии указанных документов. Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку).");
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the worker meeting result message; the structure follows the creditor result,
        /// with participant counts and the total of second-queue claims added.
        /// </summary>
        public static string GetMessageWorkerAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            // The procedure foundation is written first, then infSb is appended after it.
            GetFoundation(managerProc, text);

            #region Должник
            string deptorName = deptor.IsnameNull() ? "____________" : deptor.name;
            string deptorOgrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string deptorInn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string deptorAddress = "____________";
            // The address is formatted when at least one of the four parts is non-null.
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                deptorAddress = OBVEVO.Common.StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                    OBVEVO.Common.StringUtils.AddressForm.PostIndexRegionCityAdress);
            #endregion

            #region Арбитражный Управляющий
            string managerFIO = "____________";
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                managerFIO = OBVEVO.Common.StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string managerInn = manager.IsinnNull() ? "____________" : manager.inn;
            string managerSnils = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;

            string managerSro = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, OBVEVO.Domain.Declension.Padezh.Родительный);
            string managerSro_Ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerSro_Inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerSro_Address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            #endregion

            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();
            string assemblyFoundation = string.Empty;
            System.Text.StringBuilder managerFoundation = new System.Text.StringBuilder();
            // Its length decides the instrumental title form, as in the creditor result.
            GetManagerFoundation(managerProc, managerFoundation);

            string deptorInformation;
            string beforeDeptorPhrase = " ";

            OBVEVO.Domain.Declension.DeclensionFIOInfo declensionInfo = DebtorDeclension.GetNameDeclension(deptor);
            string deptorNameNom = TextExtensions.FormatByCase(declensionInfo, OBVEVO.Domain.Declension.Padezh.Именительный);
            string deptorNameGen = TextExtensions.FormatByCase(declensionInfo, OBVEVO.Domain.Declension.Padezh.Родительный);
            var manProcType = DBCommon.GetProcedureType(managerProc.procedure_id);

            // Only restructuring and property realization use the personal description here; a
            // deceased debtor goes through the organization branch.
            if (manProcType.Equals(ManagerProcedureType.DebtRestructuring) || manProcType.Equals(ManagerProcedureType.PropertyRealization))
            {
                if (manProcType.Equals(ManagerProcedureType.PropertyRealization))
                {
                    deptorName = deptorNameNom;
                }
                if (manProcType.Equals(ManagerProcedureType.DebtRestructuring))
                {
                    deptorName = deptorNameGen;
                }
                if (deptorName == string.Empty)
                    deptorName = "____________";

                // Same empty-string test as the creditor result, without the deregistration
                // phrase.
                string deptorAddressCourt = (deptor.post_index == string.Empty && deptor.region1 == string.Empty && deptor.city == string.Empty && deptor.a_address == string.Empty) ?
                    ", фактическое место жительства: " + deptor.region2 :
                    ", адрес регистрации по месту жительства: " + OBVEVO.Common.StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                        OBVEVO.Common.StringUtils.AddressForm.PostIndexRegionCityAdress);

                //Еще есть прежние ФИО
                string prevFIOCourt = string.Empty;
                if (!deptor.Isprevious_fio_listNull())
                {
                    prevFIOCourt = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(deptor, true);
                    if (!String.IsNullOrEmpty(prevFIOCourt))
                    {
                        prevFIOCourt = ", " + prevFIOCourt;
                    }
                }

                // The personal description has no death date field.
                deptorInformation = deptorName + " (дата рождения: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "date_birth", "____________")
                    + " г., место рождения: " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "place_birth", "____________")
                    + ", СНИЛС " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "snils", "________________")
                    + ", ИНН " + OBVEVO.Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________")
                    + deptorAddressCourt + prevFIOCourt + ") ";
            }
            else
            {
                deptorInformation = deptorName + " (ОГРН " + deptorOgrn + ", ИНН " + deptorInn + ", адрес: " + deptorAddress + ") ";
            }

            var title1 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Дательный, false, false, true);
            var title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, true, true);
            var title2 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Творительный, managerFoundation.Length == 0, false, true);
            // "утвержден" for a manager whose sex flag is true, "утверждена" otherwise.
            managerFoundation.AppendFormat("{0} утвержден{1} ", title2, manager.sex ? string.Empty : "а");

            switch (manProcType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    assemblyFoundation = "введена процедура внешнего управления. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    assemblyFoundation = "введена процедура наблюдения. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.DebtRestructuring:
                    assemblyFoundation = "введена процедура реструктуризации долгов. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.PropertyRealization:
                    assemblyFoundation = deptor.sex == false
                        ? "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. "
                        : "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ";
                    break;
                case ManagerProcedureType.DeceasedDebtor:
                    assemblyFoundation = ManagerProcedureBO.GetDeceasedFoundation(managerProc, deptor) + " ";
                    break;
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.AbsentDebtor:
                    assemblyFoundation = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                    break;
                default:
                    assemblyFoundation = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                    break;
            }

            System.Text.StringBuilder infSb = new System.Text.StringBuilder();
            // Joins preposition, debtor details, court decision, manager foundation and manager
            // name into one sentence, leaving the parenthesis open for the optional contacts.
            infSb.Append(beforeDeptorPhrase + deptorInformation + assemblyFoundation + managerFoundation.ToString()
                + managerFIO + " (ИНН " + managerInn + ", СНИЛС " + managerSnils);
            if (settings.ShowTelephoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));
            if (settings.ShowFaxAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));
            if (settings.ShowMobilePhoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));
            if (settings.ShowEMailAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));
            // Closes the manager and SRO details and starts the "Настоящим ... сообщает, что"
            // sentence on a new line.
            infSb.Append(", адрес для направления корреспонденции " + title1 + ": " + managerAddress +
                ") - член " + managerSro + " (ОГРН " + managerSro_Ogrn + ", ИНН " + managerSro_Inn + ", адрес: " + managerSro_Address + "). "
                + Environment.NewLine + "Настоящим " + title + " сообщает, что ");
            infSb.Append(assemblyRow.done ? "собранием работников, бывших работников  " : "собрание работников, бывших работников ");

            // For these three procedure types the closing phrase uses the genitive declined
            // personal name.
            if (manProcType.Equals(ManagerProcedureType.PropertyRealization) || manProcType.Equals(ManagerProcedureType.DebtRestructuring) || manProcType.Equals(ManagerProcedureType.DeceasedDebtor))
            {
                deptorName = deptorNameGen;
            }

            infSb.Append(deptorName + ", ");
            if (assemblyRow.done)
            {
                // The participant line says "принявших участие в заочном голосовании" for absentee
                // meetings and "присутствовавших на собрании" otherwise; the count comes from
                // CountCreditors on the meeting.
                if (assemblyRow.is_absentee)
                {
                    infSb.Append("проведенным " + assemblyDate + " г. в форме заочного голосования, приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
                    infSb.Append("Общее количество работников, бывших работников, принявших участие в заочном голосовании: " + RegistryExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                }
                else
                {
                    infSb.Append("проведенным " + assemblyDate + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
                    infSb.Append("Общее количество работников, бывших работников, присутствовавших на собрании: " + RegistryExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                }
                // Second-queue claim total for the manager procedure as of the current moment, so
                // the same input can give different sums at different times.
                infSb.Append("Сумма требований кредиторов второй очереди: " + CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.");
            }
            else
            {
                if (assemblyRow.is_absentee)
                {
                    infSb.Append("назначенное на " + assemblyDate + " г. в форме заочного голосования, признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine);
                    infSb.Append("Общее количество работников, бывших работников, принявших участие в заочном голосовании: " + RegistryExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                }
                else
                {
                    infSb.Append("назначенное на " + assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума." + Environment.NewLine);
                    infSb.Append("Общее количество работников, бывших работников, присутствовавших на собрании: " + RegistryExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                }
                // The total number of workers on the convocation date is reported only when the
                // meeting failed.
                infSb.Append("Общее количество работников, бывших работников на дату созыва собрания: " + RegistryExtensions.GetWorkersCount(meeting).ToString() + Environment.NewLine);
                infSb.Append("Сумма требований кредиторов второй очереди: " + CreditorClaimBO.GetTotalClaimSumInQueue(managerProc.manproc_id, 2, DateTime.Now).ToString() + " руб.");
            }

            text.Append(infSb.ToString());

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the construction participants meeting result; the debtor is always described as
        /// an organization by OGRN, INN and address.
        /// </summary>
        public static string GetMessageBuilderAssemblyResult(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            // The procedure foundation is written first, then infSb is appended after it.
            GetFoundation(managerProc, text);

            #region Должник
            string deptorName = deptor.IsnameNull() ? "____________" : deptor.name;
            string deptorOgrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            string deptorInn = deptor.IsinnNull() ? "____________" : deptor.inn;
            string deptorAddress = "____________";
            if (!(deptor.Isa_addressNull() & deptor.Ispost_indexNull() & deptor.Isregion1Null() & deptor.IscityNull()))
                deptorAddress = OBVEVO.Common.StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address,
                    OBVEVO.Common.StringUtils.AddressForm.PostIndexRegionCityAdress);
            #endregion

            #region Арбитражный Управляющий
            string managerFIO = "____________";
            if (!(manager.IsfirstnameNull() & manager.IsmiddlenameNull() & manager.IslastnameNull()))
                managerFIO = OBVEVO.Common.StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            string managerInn = manager.IsinnNull() ? "____________" : manager.inn;
            string managerSnils = manager.IssnilsNull() ? "________________" : ManagerProcedureBO.GetSnilsWithMask(manager.snils);
            string managerAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;

            string managerSro = manager.IsmemberofNull() ? "____________" : ManagerBO.GetSroNameToPadezh(manager.memberof, OBVEVO.Domain.Declension.Padezh.Родительный);
            string managerSro_Ogrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            string managerSro_Inn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            string managerSro_Address = manager.Issro_addressNull() ? "____________" : manager.sro_address;
            #endregion

            string assemblyDate = assemblyRow.Isassembly_dateNull() ? "____________" : assemblyRow.assembly_date.ToShortDateString();
            string assemblyFoundation = string.Empty;
            System.Text.StringBuilder managerFoundation = new System.Text.StringBuilder();
            // Its length decides the instrumental title form used in the "утвержден" phrase.
            GetManagerFoundation(managerProc, managerFoundation);

            string deptorInformation;
            string beforeDeptorPhrase = " ";
            var manProcType = DBCommon.GetProcedureType(managerProc.procedure_id);

            // No personal-debtor branch exists here, so declined names are not used.
            deptorInformation = deptorName + " (ОГРН " + deptorOgrn + ", ИНН " + deptorInn + ", адрес: " + deptorAddress + ") ";

            var title1 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Дательный, false, false, true);
            var title = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, false, true);
            var title2 = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Творительный, managerFoundation.Length == 0, false, true);
            managerFoundation.AppendFormat("{0} утвержден{1} ", title2, manager.sex ? string.Empty : "а");
            // Only external management and the new absent-debtor type have their own phrases;
            // every other type, including the other absent-debtor value, gets the general
            // bankruptcy wording.
            switch (manProcType)
            {
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    assemblyFoundation = "введена процедура внешнего управления. ";
                    beforeDeptorPhrase = " в отношении ";
                    break;
                case ManagerProcedureType.AbsentDebtorNew:
                    assemblyFoundation = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                    break;
                default:
                    assemblyFoundation = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                    break;
            }

            System.Text.StringBuilder infSb = new System.Text.StringBuilder();
            infSb.Append(beforeDeptorPhrase + deptorInformation + assemblyFoundation + managerFoundation.ToString()
                + managerFIO + " (ИНН " + managerInn + ", СНИЛС " + managerSnils);
            if (settings.ShowTelephoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetTelephoneOrEmptyText(manager));
            if (settings.ShowFaxAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetFaxOrEmptyText(manager));
            if (settings.ShowMobilePhoneAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(manager));
            if (settings.ShowEMailAU) TextExtensions.AppendCommaSeparated(infSb, EfrsbMessageTextHelper.GetEMailOrEmptyText(manager, managerProc));
            // A blank line separates the details from the "Настоящим" sentence; the noun form
            // again depends on whether the meeting took place.
            infSb.Append(", адрес для направления корреспонденции " + title1 + ": " + managerAddress +
                ") - член " + managerSro + " (ОГРН " + managerSro_Ogrn + ", ИНН " + managerSro_Inn + ", адрес: " + managerSro_Address + "). "
                + Environment.NewLine + Environment.NewLine + "Настоящим " + title + " сообщает, что " +
                (assemblyRow.done ? "собранием участников строительства " : "собрание участников строительства "));

            infSb.Append(deptorName + ", ");
            if (assemblyRow.done)
            {
                // Decisions use GetNumeratedAgendaText without EFRSB mode.
                infSb.Append("проведенным " + assemblyDate + " г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText(meeting));
            }
            else
            {
                infSb.Append("назначенное на " + assemblyDate + " г., признано несостоявшимся из-за отсутствия кворума.");
            }

            text.Append(infSb.ToString());

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine();
                // An extra newline follows only the quorum sentence, which has no trailing line
                // break.
                if (!assemblyRow.done) text.AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }

        /// <summary>
        /// Builds the construction participants meeting notice: date, time and address, agenda,
        /// registration window, documents to bring and document review terms.
        /// </summary>
        public static string GetMessageBuilderAssemblyAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor, AssemblyDS.AssemblyRow assemblyRow)
        {
            var settings = MessageSettingsFactory.GetEfrsbMessageSettings(managerProc);

            var meeting = GetMeeting(assemblyRow);
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            var manProcType = ManagerTitleController.GetProcedureType(managerProc);

            string nameText = string.Empty;
            // Debt restructuring and property realization use the declined personal name; other
            // types decline the organization name.
            if (manProcType.Equals(ManagerProcedureType.DebtRestructuring) || manProcType.Equals(ManagerProcedureType.PropertyRealization))
            {
                var nameDeclension = DebtorDeclension.GetNameDeclension(deptor);
                nameText = TextExtensions.FormatByCase(nameDeclension, OBVEVO.Domain.Declension.Padezh.Родительный);
            }
            else
                nameText = OBVEVO.Common.StringUtils.GetTextToPadezh(deptor.name, OBVEVO.Domain.Declension.Padezh.Родительный);

            var procTitle = ManagerTitleController.GetTitle(managerProc, OBVEVO.Domain.Declension.Padezh.Именительный, false, false, true);

            text.Append(MessageTextGenerationController.GetLongFoundation(settings, managerProc, deptor, manager, true));

            // Two line breaks separate the foundation from the notice sentence.
            text.Append(Environment.NewLine + Environment.NewLine +
                        "Настоящим " + procTitle + " уведомляет о проведении собрания участников строительства " + nameText +
                        ". ");
            text.Append("Собрание участников строительства состоится " + RegistryExtensions.GetAssemblyDate(assemblyRow).ToShortDateString() + " г. в " + RegistryExtensions.GetAssemblyDate(assemblyRow).Hour.ToString() + " часов "
                        + RegistryExtensions.GetAssemblyDate(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени по адресу: " +
                        RegistryExtensions.StripPostalCodes(RegistryExtensions.GetMeetingAddress(meeting).AddressString) + ", со следующей повесткой дня: " + Environment.NewLine);

            string phone = "________";
            if (!manager.IscelphoneNull())
            {
                phone = manager.celphone;
            }

            if (manager.IscelphoneNull() & !manager.IsphoneNull())
            {
                phone = manager.phone;
            }

            // The agenda is followed by a blank line, registration start and end with dates,
            // documents to bring, and document review from the document begin date through the
            // meeting date.
            text.Append(GetAgendaText(meeting) + Environment.NewLine +
                        "Начало регистрации участников собрания: " + RegistryExtensions.GetAssemblyRegBegin(assemblyRow).ToShortDateString() + " г. в " +
                        RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyRegBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут по местному времени. Окончание регистрации участников собрания: " +
                        RegistryExtensions.GetAssemblyRegEnd(assemblyRow).ToShortDateString() + " г. в " +
                        RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyRegEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') +
                        " минут по местному времени. Для участия в собрании участников строительства необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежащим образом оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании участников строительства, а также надлежащим образом заверенные копии указанных документов. Просьба иметь при себе пишущее средство (гелевую, шариковую или капиллярную ручку)." +
                        Environment.NewLine + Environment.NewLine + "С документами, представляемыми к собранию участников строительства, можно ознакомиться, начиная c " +
                        RegistryExtensions.GetAssemblyDocBegin(assemblyRow).ToShortDateString() + " г. и до даты проведения собрания участников строительтсва включительно, по адресу: " +
                        RegistryExtensions.StripPostalCodes(meeting.AcquaintanceAddress.AddressString) + ", с " + RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyDocBegin(assemblyRow).Minute.ToString().PadLeft(2, '0') + " минут до " +
                        RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Hour.ToString() + " часов " +
                        RegistryExtensions.GetAssemblyDocEnd(assemblyRow).Minute.ToString().PadLeft(2, '0') +
                        " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: " + phone + ". ");

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(managerProc));
            }
            return text.ToString();
        }
        #endregion
    }
}
