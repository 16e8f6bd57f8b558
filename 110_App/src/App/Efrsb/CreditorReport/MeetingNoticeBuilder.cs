using App.Data4;
using App.Resources;
using AmaCore;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// All members are static, so every call works only on its arguments; each letter builder
    /// reloads settings and re-parses the meeting JSON on its own rather than sharing a parsed
    /// Meeting between calls.
    /// </summary>
    public class MeetingNoticeBuilder
    {
        /// <summary>
        /// Written to only by DeserializeMeeting and DeserializeAbsenteeResult, which log a parse
        /// failure here and return null instead of letting the exception reach the letter builders.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(MeetingNoticeBuilder));

        /// <summary>
        /// Returns the initiator clause for a notice, or an empty string when any argument is
        /// missing or every initiator is of type Manager, so a meeting called by the manager alone
        /// yields no clause. Malformed JSON is not caught here; the Newtonsoft exception reaches
        /// the caller.
        /// </summary>
        public static string FormatInitiators(Guid procedureId, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, string initiatorJSON)
        {
            {
                // All four inputs must be present; an empty procedure id counts as missing, just
                // like a null row or empty JSON.
                if (!string.IsNullOrEmpty(initiatorJSON) && procedureId != Guid.Empty && manager != null && debtor != null)
                {
                    MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorJSON);
                    // The clause is built only if at least one initiator is not the manager; once
                    // it is built, a Manager entry in the same array is still formatted and listed
                    // with the others.
                    if (initiators.Any(item => item.InitiatorType != InitiatorType.Manager))
                    {
                        string result = StringTable.LocalText10974();
                        // The opening text depends only on the count: one initiator keeps
                        // LocalText10974, two or more switch to LocalText10975. For example,
                        // [CreditorPerson, Manager] has length 2 and takes the plural opening.
                        if (initiators.Length > 1)
                        {
                            result = StringTable.LocalText10975();
                        }
                        // Each initiator becomes one name through FormatManagerInitiator, in array
                        // order, joined by LocalText487 and closed by LocalText122.
                        result += string.Join(StringTable.LocalText487(), initiators.Select(item => FormatManagerInitiator(item, procedureId, debtor, manager)));
                        result += StringTable.LocalText122();
                        return result;
                    }
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Получить наименования инициаторов собрания
        /// </summary>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <param name="manager">Параметры Управляющего</param>
        /// <param name="debtor">Параметры должника</param>
        /// <param name="initiatorJSON">Инициаторы собрания</param>
        /// <returns>Наименования инициаторов собрания</returns>
        public static string FormatInitiatorsFromDataSet(Guid procedureId, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, string initiatorJSON)
        {
            {
                if (!string.IsNullOrEmpty(initiatorJSON) && procedureId != Guid.Empty && manager != null && debtor != null)
                {
                    MeetingInitiator[] initiators = JsonConvert.DeserializeObject<MeetingInitiator[]>(initiatorJSON);
                    if (initiators.Any(item => item.InitiatorType != InitiatorType.Manager))
                    {
                        string result = StringTable.LocalText10974();
                        if (initiators.Length > 1)
                        {
                            result = StringTable.LocalText10975();
                        }
                        // The one difference from FormatInitiators: names come from
                        // FormatDataSetInitiator, which loads the procedure to describe the
                        // manager.
                        result += string.Join(StringTable.LocalText487(), initiators.Select(item => FormatDataSetInitiator(item, procedureId, debtor, manager)));
                        result += StringTable.LocalText122();
                        return result;
                    }
                }
                return String.Empty;
            }
        }

        /// <summary>
        /// Turns one initiator into display text by type; any type outside the four handled cases
        /// throws ArgumentException, which aborts the whole FormatInitiators call.
        /// </summary>
        private static string FormatManagerInitiator(MeetingInitiator initiator, Guid procedureId, DebtorTable.DebtorRow debtor, ManagerDataSet.ManagerRow manager)
        {
            switch (initiator.InitiatorType)
            {
                case InitiatorType.Manager:
                    {
                        string managerTitle = string.Empty;
                        // The title follows the asset type found for the procedure; a type matched
                        // by none of these cases leaves managerTitle empty, and the Where filter
                        // below then drops it.
                        switch (RecordHelper.FindAssetType(procedureId, null))
                        {
                            case RecordHelper.OwnershipType2.Secondary:
                            case RecordHelper.OwnershipType2.Enterprise:
                            case RecordHelper.OwnershipType2.Primary:
                            case RecordHelper.OwnershipType2.EnterpriseAlt:
                                managerTitle = StringTable.LocalText7658();
                                break;
                            case RecordHelper.OwnershipType2.Organization:
                            case RecordHelper.OwnershipType2.OrganizationAlt:
                                managerTitle = StringTable.LocalText7656();
                                break;
                            case RecordHelper.OwnershipType2.Cooperative:
                            case RecordHelper.OwnershipType2.CooperativeAlt:
                                managerTitle = StringTable.LocalText7657();
                                break;
                            case RecordHelper.OwnershipType2.Citizen:
                            case RecordHelper.OwnershipType2.Entrepreneur:
                            case RecordHelper.OwnershipType2.Farmer:
                                managerTitle = StringTable.LocalText7659();
                                break;
                        }

                        string debtorName = string.Empty;
                        // Individual debtors are named by their declined full name in the genitive
                        // case; other debtors use ShortName, falling back to FullName when
                        // ShortName is null or empty.
                        if (DebtorRepository.IsIndividualDebtor(debtor))
                        {
                            debtorName = TextExtensions.GetDeclinedName(FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
                        }
                        else
                        {
                            debtorName = debtor.IsShortNameNull() || string.IsNullOrEmpty(debtor.ShortName) ? debtor.FullName : debtor.ShortName;
                        }

                        // Parts are joined with LocalText7 after empty ones are removed, so
                        // missing values leave no doubled separators; for example, an empty title
                        // with a debtor name and only Column03 filled gives "name" + LocalText7 +
                        // Column03.
                        return string.Join(StringTable.LocalText7(), new string[] { managerTitle, debtorName, manager.Column03, manager.Column02, manager.Column04 }.Where(part => !string.IsNullOrEmpty(part)));
                    }

                // The creditors' committee gets one fixed text, with no name fields read from the
                // initiator.
                case InitiatorType.CommCreditors:
                    return StringTable.LocalText23266();

                case InitiatorType.CreditorPerson:
                    return FormatPersonInitiator(initiator);

                case InitiatorType.CreditorCompany:
                    // A company initiator is shown by its short name when one is set, otherwise by
                    // its full name.
                    return !string.IsNullOrEmpty(initiator.ShortName) ? initiator.ShortName : initiator.FullName;

                default:
                    // Unknown initiator types are rejected rather than skipped, so one bad entry
                    // makes the whole initiator list fail.
                    throw new ArgumentException(StringTable.LocalText23267());
            }
        }

        /// <summary>
        /// Mirrors FormatManagerInitiator except for the Manager case, where the title is
        /// nominative document text for the procedure instead of a per-asset-type label.
        /// </summary>
        private static string FormatDataSetInitiator(MeetingInitiator initiator, Guid procedureId, DebtorTable.DebtorRow debtor, ManagerDataSet.ManagerRow manager)
        {
            switch (initiator.InitiatorType)
            {
                case InitiatorType.Manager:
                    {
                        // Loads the procedure by id and uses the first entry of its
                        // ManagerProcedures; this runs once per Manager-type initiator, so a list
                        // with several such entries loads the procedure several times.
                        string managerTitle = FoundationTextBuilder.GetDocumentText(ProcedureService.LoadByParent(procedureId).ManagerProcedures[0], Padezh.Nominative, false, false, true);
                        string debtorName = string.Empty;
                        if (DebtorRepository.IsIndividualDebtor(debtor))
                        {
                            debtorName = TextExtensions.GetDeclinedName(FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
                        }
                        else
                        {
                            debtorName = debtor.IsShortNameNull() || string.IsNullOrEmpty(debtor.ShortName) ? debtor.FullName : debtor.ShortName;
                        }

                        return string.Join(StringTable.LocalText7(), new string[] { managerTitle, debtorName, manager.Column03, manager.Column02, manager.Column04 }.Where(part => !string.IsNullOrEmpty(part)));
                    }

                case InitiatorType.CommCreditors:
                    return StringTable.LocalText23266();

                case InitiatorType.CreditorPerson:
                    return FormatPersonInitiator(initiator);

                case InitiatorType.CreditorCompany:
                    return !string.IsNullOrEmpty(initiator.ShortName) ? initiator.ShortName : initiator.FullName;

                default:
                    throw new ArgumentException(StringTable.LocalText23267());
            }
        }

        /// <summary>
        /// Builds a person's name in the order LastName, FirstName, MiddleName, skipping null or
        /// empty parts and joining the rest with LocalText7; if all three are empty, the result is
        /// an empty string.
        /// </summary>
        private static string FormatPersonInitiator(MeetingInitiator initiator)
        {
            List<string> names = new List<string>();
            if (!string.IsNullOrEmpty(initiator.LastName))
            {
                names.Add(initiator.LastName);
            }

            if (!string.IsNullOrEmpty(initiator.FirstName))
            {
                names.Add(initiator.FirstName);
            }

            if (!string.IsNullOrEmpty(initiator.MiddleName))
            {
                names.Add(initiator.MiddleName);
            }

            return string.Join(StringTable.LocalText7(), names);
        }

        /// <summary>
        /// Пронумеровать дополнительные вопросы и заявки повестки собрания
        /// </summary>
        /// <param name="questions">Вопросы повестки (номера в списке изменяются)</param>
        /// <param name="madeFromText">Тип вопросов</param>
        private static void MakeListNumbersForAdditionalQuestions(Question[] questions, AgendaItemType madeFromText = AgendaItemType.Unknown)
        {
            {
                // Only additional questions and suggestions are renumbered; the default Unknown
                // and every other type leave ListNumber untouched, so main questions keep whatever
                // number they were stored with.
                if (madeFromText != AgendaItemType.AdditionalQuestions && madeFromText != AgendaItemType.RequestQuestion)
                {
                    return;
                }
                int counter = 1;
                foreach (var question in questions)
                {
                    question.ListNumber = counter.ToString();
                    counter++;
                }
            }
        }

        /// <summary>
        /// Определение типа бюллетеня
        /// </summary>
        /// <param name="bulletinType">Тип бюллетеня</param>
        /// <returns>Тип бюллетеня в формате enum</returns>
        private static BulletinTypes GetBulletinType(string bulletinType)
        {
            {
                if (bulletinType == StringTable.LocalText10976())
                    return BulletinTypes.Bulletin1;
                if (bulletinType == StringTable.LocalText10977())
                    return BulletinTypes.Bulletin2;
                if (bulletinType == StringTable.LocalText10978())
                    return BulletinTypes.Bulletin3;
                if (bulletinType == StringTable.LocalText10979())
                    return BulletinTypes.Bulletin4;
                if (bulletinType == StringTable.LocalText10980())
                    return BulletinTypes.Bulletin5;
                if (bulletinType == StringTable.LocalText10981())
                    return BulletinTypes.BulletinBuilder;
                if (bulletinType == StringTable.LocalText10982())
                    return BulletinTypes.Bulletin8;
                if (bulletinType == StringTable.LocalText10983())
                    return BulletinTypes.Bulletin9;
                if (bulletinType == StringTable.LocalText10984())
                    return BulletinTypes.BulletinUser;
                // A null, empty or unknown label falls back to Bulletin1 instead of failing, so a
                // mistyped label quietly produces the first bulletin type.
                return BulletinTypes.Bulletin1;
            }
        }

        /// <summary>
        /// Формирование списка вопросов собрания
        /// </summary>
        /// <param name="meeting">Собрание</param>
        /// <param name="itemType">Тип вопроса собрания (основной/дополнительный/заявка)</param>
        /// <returns>Список вопросов собрания</returns>
        private static List<AgendaItem> ConvertMeetingQuestionsToAgendaItem(Meeting meeting, AgendaItemType itemType = AgendaItemType.Unknown)
        {
            {
                if (meeting != null)
                {
                    SortedQuestions questions = meeting.Questions;
                    List<Question> selectedQuestions = new List<Question>();
                    switch (itemType)
                    {
                        // Unknown gathers every question: main first, then additional, then
                        // suggestions. The latter two groups are renumbered from 1 before being
                        // added, so their numbers restart instead of continuing after the main
                        // questions.
                        case AgendaItemType.Unknown:
                            {
                                selectedQuestions.AddRange(questions.MainQuestions);
                                MakeListNumbersForAdditionalQuestions(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                                selectedQuestions.AddRange(questions.AdditionalQuestions);
                                MakeListNumbersForAdditionalQuestions(questions.Suggestions, AgendaItemType.RequestQuestion);
                                selectedQuestions.AddRange(questions.Suggestions);
                                break;
                            }

                        // Main questions are taken as they are, with no renumbering, so their
                        // stored ListNumber values are used when set.
                        case AgendaItemType.MainQuestion:
                            {
                                selectedQuestions.AddRange(questions.MainQuestions);
                                break;
                            }

                        case AgendaItemType.AdditionalQuestions:
                            {
                                MakeListNumbersForAdditionalQuestions(questions.AdditionalQuestions, AgendaItemType.AdditionalQuestions);
                                selectedQuestions.AddRange(questions.AdditionalQuestions);
                                break;
                            }

                        case AgendaItemType.RequestQuestion:
                            {
                                MakeListNumbersForAdditionalQuestions(questions.Suggestions, AgendaItemType.RequestQuestion);
                                selectedQuestions.AddRange(questions.Suggestions);
                                break;
                            }
                    }

                    List<AgendaItem> agendaItemData = new List<AgendaItem>();
                    // Counts every selected question, whether or not it is in the agenda; the
                    // count is used only as a fallback number for questions whose ListNumber is
                    // empty.
                    int counter = 0;
                    foreach (var question in selectedQuestions)
                    {
                        var agendaItem = new AgendaItem();
                        counter++;
                        agendaItem.названиеВопроса = question.Title;
                        agendaItem.статусВопроса = question.Status;
                        agendaItem.типРасчетаГолосов = question.VoteCalculationType;
                        agendaItem.учетГолосовЗалогКредиторов = question.IsVoteCountingMortgageCreditor;
                        // The stored label is turned into the enum here, so a label that matches
                        // no table entry becomes Bulletin1.
                        agendaItem.типБюллетеня = GetBulletinType(question.BulletinType);
                        agendaItem.формулировкаРешения = question.Decision;
                        agendaItem.формулировкаОтвета = question.Answer;
                        agendaItem.включенВповестку = question.IsInAgenda;
                        agendaItem.вопросБезГолосования = question.IsWithoutVote;
                        agendaItem.вопросБезГолосованияУстановлен = question.WithoutVoteSelected;
                        agendaItem.принятоеРешение = question.AcceptedDecision;
                        // The link from a suggestion to an additional question is copied only when
                        // one is set, so unlinked items keep the AgendaItem default for that
                        // field.
                        if (question.LinkSuggestionToAdditional.HasValue)
                        {
                            agendaItem.привязкаЗаявкиКдопВопросу = question.LinkSuggestionToAdditional.ToString();
                        }

                        // Example: three main questions stored without list numbers get "1", "2"
                        // and "3" by position; a question stored as "5" keeps "5" while the
                        // counter still advances.
                        agendaItem.номерВсписке = string.IsNullOrEmpty(question.ListNumber) ? counter.ToString() : question.ListNumber;
                        // Vote data is copied only when a vote exists; otherwise the three vote
                        // fields keep their AgendaItem defaults and no variant list is created.
                        if (question.Vote != null)
                        {
                            agendaItem.ГолосованиеПоВопросу = question.Vote;
                            agendaItem.ГолосаПользователей = question.Vote.UserVotes;
                            agendaItem.ВариантыГолосования = new List<VoteResult>();
                            // Each vote variant becomes a VoteResult with its name, answer value,
                            // vote count and claim sum; a vote with a null variant list keeps an
                            // empty list.
                            if (question.Vote.VoteVariants != null)
                            {
                                foreach (var variant in question.Vote.VoteVariants)
                                {
                                    var voteResult = new VoteResult { НазваниеВарианта = variant.VariantName, ЗначениеОтвета = variant.AnswerValue, КоличествоГолосов = variant.VoteCount, ТребованияСумма = variant.ClaimSum, };
                                    agendaItem.ВариантыГолосования.Add(voteResult);
                                }
                            }
                        }

                        agendaItemData.Add(agendaItem);
                    }

                    return agendaItemData;
                }
            }

            // Reached only when the meeting is null.
            return null;
        }

        /// <summary>
        /// Возвращает список вопросов к заголовку
        /// </summary>
        public static string BuildAgendaSummary(Meeting meeting)
        {
            {
                StringBuilder builder = new StringBuilder();
                var mainquestions = ConvertMeetingQuestionsToAgendaItem(meeting, AgendaItemType.MainQuestion);
                int counter = 0;
                // Main questions with empty ListNumber already received positional numbers in
                // ConvertMeetingQuestionsToAgendaItem, counting excluded questions too. With A in,
                // B out and C in, and no stored numbers, the lines read "1" and "3", not "1" and
                // "2".
                for (int i = 0; i < mainquestions.Count(); i++)
                {
                    if (mainquestions[i].включенВповестку)
                    {
                        string isJustifyHeader = StringTable.LocalText122();
                        // A question marked as having no vote, whose selection flag string equals
                        // LocalText10985, gets LocalText10986 instead of the default LocalText122
                        // ending.
                        if (mainquestions[i].вопросБезГолосования && mainquestions[i].вопросБезГолосованияУстановлен == StringTable.LocalText10985())
                        {
                            isJustifyHeader = StringTable.LocalText10986();
                        }

                        // Falls back to the count of questions written so far plus one only when
                        // the item's number is null or equals LocalText81; counter advances only
                        // for included questions.
                        string listNumber = (mainquestions[i].номерВсписке != StringTable.LocalText81() && mainquestions[i].номерВсписке != null) ? mainquestions[i].номерВсписке : (counter + 1).ToString();
                        builder.AppendLine(listNumber + StringTable.LocalText5660() + mainquestions[i].названиеВопроса + isJustifyHeader);
                        counter++;
                    }
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Получает собрание из записи собрания кредиторов
        /// </summary>
        public static Meeting DeserializeMeeting(CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                if (meetingRow.IsMeetingJsonNull() || string.IsNullOrEmpty(meetingRow.MeetingJson))
                {
                    return null;
                }

                try
                {
                    return JsonConvert.DeserializeObject<Meeting>(meetingRow.MeetingJson);
                }
                catch (Exception exception)
                {
                    _log.Error(StringTable.LocalText10987(), exception);
                    return null;
                }
            }
        }

        /// <summary>
        /// Получает результат заочного голосования из записи собрания кредиторов
        /// </summary>
        /// <param name="meetingRow">Запись собрания кредиторов</param>
        /// <returns>Результат заочного голосования</returns>
        public static AbsenteeMeetingResult DeserializeAbsenteeResult(CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                // A row not marked as absentee gives null even if its result JSON is filled in.
                if (meetingRow.IsAbsenteeResultJsonNull() || string.IsNullOrEmpty(meetingRow.AbsenteeResultJson) || !meetingRow.IsAbsentee)
                {
                    return null;
                }

                try
                {
                    return JsonConvert.DeserializeObject<AbsenteeMeetingResult>(meetingRow.AbsenteeResultJson);
                }
                catch (Exception exception)
                {
                    _log.Error(StringTable.LocalText10988(), exception);
                    return null;
                }
            }
        }

        /// <summary>
        /// Appends the court and case header to sb. If no contact is found under IdentifierValue2,
        /// nothing is appended, and callers then start the letter with the debtor description.
        /// </summary>
        public static void AppendMeetingHeader(ManagerProcedureDataSet.ManagerProcedureRow request, StringBuilder sb)
        {
            {
                ManagerProcedureDataSet.ManagerProcedureRow current = request;
                // The court name is built from the first contact row only; any further rows are
                // ignored.
                BankContactCollection contacts = AddressRepository.LoadByKey(current.IdentifierValue2, null, null);
                if (contacts.Contacts.Count > 0)
                {
                    BankContactCollection.ContactRow contact = contacts.Contacts[0];
                    // Formats the court name from ShortValue1 cast to RecordHelper.VoteResult2,
                    // the contact's row value (defaulting to LocalText6847), and
                    // CreditorPostIndex, with the final flag set to true.
                    string arbitrAddress1 = FoundationInfoFactory.FormatCourtName((RecordHelper.VoteResult2)request.ShortValue1, ProcedureService.GetRowValueText(contact, StringTable.LocalText704(), StringTable.LocalText6847()), request.CreditorPostIndex, true);
                    sb.Append(arbitrAddress1);
                    sb.AppendFormat(StringTable.LocalText10989(), current.DateValue1.ToShortDateString());
                    // The second date is written only when Column36 holds a value; otherwise the
                    // header carries a single date.
                    if (!current.IsColumn36Null())
                    {
                        sb.AppendFormat(StringTable.LocalText10792(), current.DateValue13.ToShortDateString());
                    }

                    sb.Append(StringTable.LocalText6818());
                    // LocalText5497 is inserted only when ArticleText does not already contain
                    // LocalText6819, so the fragment is not repeated when the article text
                    // includes it.
                    if (current.ArticleText.IndexOf(StringTable.LocalText6819()) == -1)
                    {
                        sb.Append(StringTable.LocalText5497());
                    }

                    sb.Append(current.ArticleText);
                }
            }
        }

        /// <summary>
        /// Writes the same kind of header as AppendMeetingHeader but from the second set of fields:
        /// ShortValue2, ApplicantPostIndex, DateValue3, and Column37 with DateValue14. It ends with
        /// LocalText7. Callers check whether this left sb empty to choose how the court name is
        /// declined.
        /// </summary>
        public static void AppendMeetingHeaderChecked(ManagerProcedureDataSet.ManagerProcedureRow request, StringBuilder sb)
        {
            {
                ManagerProcedureDataSet.ManagerProcedureRow current = request;
                // When the request matches by main index, nothing is appended; the caller's
                // caseText then stays empty, which flips the first flag passed for the ablative
                // court name.
                if (FoundationInfoFactory.MatchesKindByMainIndex(request))
                {
                    return;
                }

                BankContactCollection contacts = AddressRepository.LoadByKey(current.IdentifierValue2, null, null);
                if (contacts.Contacts.Count > 0)
                {
                    BankContactCollection.ContactRow contact = contacts.Contacts[0];
                    // Unlike AppendMeetingHeader, the last argument is false and the applicant's
                    // postal index is used instead of the creditor's.
                    string arbitrAddress1 = FoundationInfoFactory.FormatCourtName((RecordHelper.VoteResult2)request.ShortValue2, ProcedureService.GetRowValueText(contact, StringTable.LocalText704(), StringTable.LocalText6847()), request.ApplicantPostIndex, false);
                    sb.Append(arbitrAddress1);
                    sb.AppendFormat(StringTable.LocalText10989(), current.DateValue3.ToShortDateString());
                    if (!current.IsColumn37Null())
                    {
                        sb.AppendFormat(StringTable.LocalText10792(), current.DateValue14.ToShortDateString());
                    }

                    sb.Append(StringTable.LocalText6818());
                    if (current.ArticleText.IndexOf(StringTable.LocalText6819()) == -1)
                    {
                        sb.Append(StringTable.LocalText5497());
                    }

                    // The trailing LocalText7 separates this header from the text the caller
                    // appends to the same builder next.
                    sb.Append(current.ArticleText).Append(StringTable.LocalText7());
                }
            }
        }

        /// <summary>
        /// Формирование простого текста решений по вопросам собрания
        /// </summary>
        public static string BuildAgendaResults(Meeting meeting, bool isJustifyQuestion = false)
        {
            {
                StringBuilder sb = new StringBuilder();
                // The three lists come from three separate conversions; each renumbers its group
                // from 1, so additional questions and suggestions usually carry their own numbers
                // instead of continuing the main numbering.
                var mainquestions = ConvertMeetingQuestionsToAgendaItem(meeting, AgendaItemType.MainQuestion);
                var suggestions = ConvertMeetingQuestionsToAgendaItem(meeting, AgendaItemType.RequestQuestion);
                var additinalQuestions = ConvertMeetingQuestionsToAgendaItem(meeting, AgendaItemType.AdditionalQuestions);
                // One counter is shared across all three loops and starts at 1. It is used only
                // where an item's number is null or equals LocalText81. Example: two included main
                // questions advance it to 3, so an unnumbered suggestion would show "3".
                int counter = 1;
                foreach (var q in mainquestions)
                {
                    string listNumber = (q.номерВсписке != StringTable.LocalText81() && q.номерВсписке != null) ? q.номерВсписке : counter.ToString();
                    if (q.включенВповестку)
                    {
                        // Since && binds tighter than ||, the fixed LocalText10991 text replaces
                        // the decision when the question has no vote and either its selection flag
                        // equals LocalText10985 or isJustifyQuestion is true.
                        if (q.вопросБезГолосования && q.вопросБезГолосованияУстановлен == StringTable.LocalText10985() || isJustifyQuestion && q.вопросБезГолосования)
                        {
                            sb.AppendLine(string.Format(StringTable.LocalText10990(), listNumber, StringTable.LocalText10991()));
                        }
                        else
                        {
                            // Main questions with a vote use the LocalText10992 layout; every
                            // other result line in this method uses LocalText10990.
                            sb.AppendLine(string.Format(StringTable.LocalText10992(), listNumber, q.принятоеРешение));
                        }

                        counter++;
                    }
                }

                // Suggestions are written whether or not they are in the agenda, and they always
                // show their accepted decision, even when they are marked as having no vote.
                foreach (var q in suggestions)
                {
                    string listNumber = (q.номерВсписке != StringTable.LocalText81() && q.номерВсписке != null) ? q.номерВсписке : counter.ToString();
                    sb.AppendLine(string.Format(StringTable.LocalText10990(), listNumber, q.принятоеРешение));
                    counter++;
                }

                // Additional questions, like main ones, are written and counted only when they are
                // in the agenda.
                foreach (var q in additinalQuestions)
                {
                    if (q.включенВповестку)
                    {
                        string listNumber = (q.номерВсписке != StringTable.LocalText81() && q.номерВсписке != null) ? q.номерВсписке : counter.ToString();
                        if (q.вопросБезГолосования && q.вопросБезГолосованияУстановлен == StringTable.LocalText10985() || isJustifyQuestion && q.вопросБезГолосования)
                        {
                            sb.AppendLine(string.Format(StringTable.LocalText10990(), listNumber, StringTable.LocalText10991()));
                        }
                        else
                        {
                            sb.AppendLine(string.Format(StringTable.LocalText10990(), listNumber, q.принятоеРешение));
                        }

                        counter++;
                    }
                }

                return sb.ToString();
            }
        }

        /// <summary>
        /// Picks the contact text that closes several letters: Column11 when set, otherwise
        /// Column10 when set, otherwise LocalText6054. If both columns hold values, Column11 wins.
        /// </summary>
        private static string GetStartingPartOfEmailText(ManagerDataSet.ManagerRow manager)
        {
            string startingPartOfEmailText = StringTable.LocalText6054();
            if (!manager.IsColumn11Null())
            {
                startingPartOfEmailText = manager.Column11;
            }

            if (manager.IsColumn11Null() & !manager.IsColumn10Null())
            {
                startingPartOfEmailText = manager.Column10;
            }

            return startingPartOfEmailText;
        }

        /// <summary>
        /// Gives the debtor name in the genitive case: the declined full name when useFio is true,
        /// otherwise ShortName passed through phrase declension.
        /// </summary>
        private static string GetDebtorNameGenitive(DebtorTable.DebtorRow debtor, bool useFio)
        {
            if (useFio)
            {
                return TextExtensions.GetDeclinedName(FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
            }

            return TextUtils.DeclinePhrase(debtor.ShortName, Padezh.Genitive);
        }

        /// <summary>
        /// Builds the invitation to a meeting: the message block, a court-and-debtor line, the
        /// opening date and time with the meeting address, the initiator clause, the agenda
        /// summary, then the closing, creation and review details and the optional decree text.
        /// </summary>
        public static string BuildInvitationLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                StringBuilder builder = new StringBuilder();
                Meeting meeting = DeserializeMeeting(meetingRow);
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                // Whether the debtor is an individual decides between the declined full name and
                // the declined short name.
                string debtorname = GetDebtorNameGenitive(debtor, DebtorRepository.IsIndividualDebtor(debtor));
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(Environment.NewLine + Environment.NewLine);
                builder.AppendFormat(StringTable.LocalText10993(), courtname, debtorname);
                // The address is cleaned with RemoveMatches before it is written, and its ending
                // also decides which initiator variant is used below.
                string acquaintanceAddressString = MeetingExtensions.RemoveMatches(MeetingExtensions.GetMeetingAddress(meeting).AddressString);
                // If the address already ends with LocalText122, the dataset-based initiator list
                // is written without a lead; otherwise LocalText5660 is added before the
                // FormatInitiators result, even when that result is empty.
                string initiators = acquaintanceAddressString.EndsWith(StringTable.LocalText122())
                    ? FormatInitiatorsFromDataSet(request.ProcedureId, manager, debtor, MeetingExtensions.GetNameOrNull(meetingRow))
                    : StringTable.LocalText5660() + FormatInitiators(request.ProcedureId, manager, debtor, MeetingExtensions.GetNameOrNull(meetingRow));
                // The hour is written without padding and the minute is padded to two digits, so
                // 9:05 appears as "9" LocalText10995 "05".
                builder.Append(StringTable.LocalText10994() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour + StringTable.LocalText10995() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText10996() + acquaintanceAddressString);
                // Repeated meetings get the extra LocalText10997 note right after the address and
                // before the initiators.
                if (meetingRow.IsRepeated)
                {
                    builder.Append(StringTable.LocalText10997());
                }

                builder.Append(initiators + Environment.NewLine + Environment.NewLine + StringTable.LocalText10998() + Environment.NewLine);
                builder.Append(Environment.NewLine);
                // Computed here but first used in the review paragraph further down.
                string startingPartOfEmailText = GetStartingPartOfEmailText(manager);
                builder.Append(BuildAgendaSummary(meeting));
                builder.Append(Environment.NewLine);
                // Closing time of the meeting: date, hour and two-digit minute fill placeholders 0
                // to 2 of LocalText10999; the creation time on the next line uses the same layout
                // with LocalText11000.
                builder.AppendFormat(StringTable.LocalText10999(), MeetingExtensions.GetClosedDate(meetingRow).ToShortDateString(), MeetingExtensions.GetClosedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetClosedDate(meetingRow).Minute.ToString().PadLeft(2, '0'));
                builder.AppendFormat(StringTable.LocalText11000(), MeetingExtensions.GetCreatedDate(meetingRow).ToShortDateString(), MeetingExtensions.GetCreatedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetCreatedDate(meetingRow).Minute.ToString().PadLeft(2, '0'));
                builder.Append(StringTable.LocalText11001());
                builder.Append(Environment.NewLine + Environment.NewLine);
                // Placeholders 0 to 6 of LocalText11002 receive, in order: the update date, the
                // cleaned acquaintance address, the update hour and minute, the deletion hour and
                // minute, and the contact text. A template change must keep that order.
                builder.AppendFormat(StringTable.LocalText11002(), MeetingExtensions.GetUpdatedDate(meetingRow).ToShortDateString(), MeetingExtensions.RemoveMatches(meeting.AcquaintanceAddress.AddressString), MeetingExtensions.GetUpdatedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetUpdatedDate(meetingRow).Minute.ToString().PadLeft(2, '0'), MeetingExtensions.GetDeletedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetDeletedDate(meetingRow).Minute.ToString().PadLeft(2, '0'), startingPartOfEmailText);
                // The decree text is added after two line breaks only when the settings enable the
                // next court hearing date.
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the meeting notice that includes absentee voting details. The absentee result is
        /// null for rows not marked as absentee, and it is passed to MeetingExtensions as is.
        /// </summary>
        public static string BuildMeetingNoticeLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                AbsenteeMeetingResult absenteeMeetingResult = DeserializeAbsenteeResult(meetingRow);
                // The court name is declined in the ablative case here, unlike the nominative used
                // by most other letters.
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Ablative, false, false, true);
                string startingPartOfEmailText = GetStartingPartOfEmailText(manager);
                StringBuilder builder = new StringBuilder();
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(Environment.NewLine);
                builder.Append(StringTable.LocalText11003());
                if (meetingRow.IsRepeated)
                {
                    builder.Append(StringTable.LocalText11004());
                }

                builder.Append(Environment.NewLine);
                builder.Append(Environment.NewLine);
                builder.Append(StringTable.LocalText11005());
                builder.Append(Environment.NewLine);
                builder.Append(BuildAgendaSummary(meeting));
                builder.Append(StringTable.LocalText11006());
                // Unlike the invitation, the meeting address is written without RemoveMatches
                // cleaning.
                builder.AppendFormat(StringTable.LocalText11007(), MeetingExtensions.GetMeetingAddress(meeting).AddressString, MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString(), MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0'));
                builder.Append(Environment.NewLine);
                // Placeholders 0 to 7 of LocalText11008: update date, acquaintance address, update
                // hour and minute, deletion hour and minute, ablative court name, and contact
                // text.
                builder.AppendFormat(StringTable.LocalText11008(), MeetingExtensions.GetUpdatedDate(meetingRow).ToShortDateString(), meeting.AcquaintanceAddress.AddressString, MeetingExtensions.GetUpdatedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetUpdatedDate(meetingRow).Minute.ToString().PadLeft(2, '0'), MeetingExtensions.GetDeletedDate(meetingRow).Hour.ToString(), MeetingExtensions.GetDeletedDate(meetingRow).Minute.ToString().PadLeft(2, '0'), courtname, startingPartOfEmailText);
                builder.Append(Environment.NewLine);
                // The absentee block takes the result date, result address, start and end times,
                // court name and contact text through LocalText11009, followed by a line break.
                builder.AppendFormat(StringTable.LocalText11009(), MeetingExtensions.GetDate(absenteeMeetingResult).ToShortDateString(), MeetingExtensions.GetResultAddress(absenteeMeetingResult).AddressString, MeetingExtensions.GetBegin(absenteeMeetingResult).Hour.ToString(), MeetingExtensions.GetBegin(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0'), MeetingExtensions.GetEnd(absenteeMeetingResult).Hour.ToString(), MeetingExtensions.GetEnd(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0'), courtname, startingPartOfEmailText).AppendLine();
                builder.Append(StringTable.LocalText11010());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the results letter by plain concatenation; like the notice, it reads the absentee
        /// result and passes it to MeetingExtensions whether or not it is null.
        /// </summary>
        public static string BuildResultsLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                AbsenteeMeetingResult absenteeMeetingResult = DeserializeAbsenteeResult(meetingRow);
                StringBuilder builder = new StringBuilder();
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(Environment.NewLine);
                builder.AppendFormat(StringTable.LocalText11011(), FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, false, true));
                // The debtor's short name is written as stored, with no declension and no
                // placeholder for a missing value.
                builder.Append(debtor.ShortName);
                builder.Append(StringTable.LocalText11012());
                if (meetingRow.IsRepeated)
                {
                    builder.Append(StringTable.LocalText11013());
                }

                builder.Append(Environment.NewLine);
                builder.Append(Environment.NewLine);
                builder.Append(StringTable.LocalText11005());
                builder.Append(Environment.NewLine);
                string startingPartOfEmailText = GetStartingPartOfEmailText(manager);
                builder.Append(BuildAgendaSummary(meeting));
                builder.Append(Environment.NewLine);
                builder.Append(StringTable.LocalText11014());
                builder.Append(MeetingExtensions.GetMeetingAddress(meeting).AddressString);
                builder.Append(StringTable.LocalText11015());
                builder.Append(StringTable.LocalText11016() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11017());
                builder.Append(Environment.NewLine);
                // One long concatenation for the review paragraph and the absentee paragraph; the
                // minute parts are padded to two digits and the contact text is written twice,
                // once in each paragraph.
                builder.Append(StringTable.LocalText11018() + MeetingExtensions.GetUpdatedDate(meetingRow).ToShortDateString() + StringTable.LocalText11019() + meeting.AcquaintanceAddress.AddressString + StringTable.LocalText11020() + MeetingExtensions.GetUpdatedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetUpdatedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11021() + MeetingExtensions.GetDeletedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetDeletedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11022() + startingPartOfEmailText + StringTable.LocalText122() + Environment.NewLine + StringTable.LocalText11023() + MeetingExtensions.GetDate(absenteeMeetingResult).ToShortDateString() + StringTable.LocalText11024() + MeetingExtensions.GetResultAddress(absenteeMeetingResult).AddressString + StringTable.LocalText11025() + MeetingExtensions.GetBegin(absenteeMeetingResult).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetBegin(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11021() + MeetingExtensions.GetEnd(absenteeMeetingResult).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetEnd(absenteeMeetingResult).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11026() + startingPartOfEmailText + StringTable.LocalText122()).AppendLine();
                builder.Append(StringTable.LocalText11010());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds a detailed notice. It starts with the court header, then a debtor description
        /// that depends on the asset type, the manager and organization details, and optional
        /// contact fields. It then says whether the meeting was held, and for held meetings lists
        /// the results with justification handling on.
        /// </summary>
        public static string BuildNoticeWithAgenda(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                // The main header goes straight into builder; the checked header is written into
                // caseText and inserted into the letter body later.
                AppendMeetingHeader(request, builder);
                // Each missing debtor or manager field is replaced by a placeholder: LocalText6873
                // for the Inn and Snils values, LocalText6847 for the rest.
                string debtorName = debtor.IsShortNameNull() ? StringTable.LocalText6847() : debtor.ShortName;
                string debtorInn = debtor.IsInnNull() ? StringTable.LocalText6873() : debtor.Inn;
                string debtorOgrn = debtor.IsOgrnNull() ? StringTable.LocalText6847() : debtor.Ogrn;
                string debtorAddress = StringTable.LocalText6847();
                // The address is joined from its four parts unless all four are null. The &
                // operator evaluates every check, and a single non-null part is enough to join.
                if (!(debtor.IsAddressPart4Null() & debtor.IsAddressPart1Null() & debtor.IsAddressPart2Null() & debtor.IsAddressPart3Null()))
                {
                    debtorAddress = TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard);
                }

                string managerName = StringTable.LocalText6847();
                // The manager name is built from Column02, Column04 and Column03 unless all three
                // are null.
                if (!(manager.IsColumn02Null() & manager.IsColumn04Null() & manager.IsColumn03Null()))
                {
                    managerName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                }

                string managerInn = manager.IsColumn30Null() ? StringTable.LocalText6847() : manager.Column30;
                string managerSnils = manager.IsColumn31Null() ? StringTable.LocalText6873() : ProcedureService.FormatSplitName(manager.Column31);
                string managerRegistryNumber = manager.IsColumn25Null() ? StringTable.LocalText6847() : manager.Column25;
                string organizationName = manager.IsColumn16Null() ? StringTable.LocalText6847() : DebtorRepository2.DeclineName(manager.Column16, Padezh.Genitive);
                string organizationInn = manager.IsColumn20Null() ? StringTable.LocalText6873() : manager.Column20;
                string organizationOgrn = manager.IsColumn19Null() ? StringTable.LocalText6847() : manager.Column19;
                string organizationAddress = manager.IsColumn18Null() ? StringTable.LocalText6847() : manager.Column18;
                string meetingDate = !meetingRow.IsMeetingDateNull() ? meetingRow.MeetingDate.ToShortDateString() : StringTable.LocalText6847();
                string kindText = string.Empty;
                StringBuilder caseText = new StringBuilder();
                // This must run before courtAblative is computed, because whether caseText is
                // still empty decides the first flag passed for the ablative court name.
                AppendMeetingHeaderChecked(request, caseText);
                string prefix = StringTable.LocalText7();
                DeclensionFIOInfo fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                string debtorNameNominative = TextExtensions.GetDeclinedName(fioInfo, Padezh.Nominative);
                string debtorNameGenitive = TextExtensions.GetDeclinedName(fioInfo, Padezh.Genitive);
                // The asset type found for the procedure picks both the description style below
                // and the kind text in the switch further down.
                RecordHelper.OwnershipType2 debtorType = RecordHelper.FindAssetType(request.ProcedureId, null);
                string debtorDescription;
                // Citizens, entrepreneurs and farmers get the long individual description; every
                // other type uses the short concatenation with Inn, Ogrn and address.
                if (debtorType == RecordHelper.OwnershipType2.Citizen || debtorType == RecordHelper.OwnershipType2.Entrepreneur || debtorType == RecordHelper.OwnershipType2.Farmer)
                {
                    // Entrepreneurs and farmers are named in the nominative case and citizens in
                    // the genitive; an empty declined name falls back to the placeholder.
                    if (debtorType == RecordHelper.OwnershipType2.Entrepreneur || debtorType == RecordHelper.OwnershipType2.Farmer)
                    {
                        debtorName = debtorNameNominative;
                    }

                    if (debtorType == RecordHelper.OwnershipType2.Citizen)
                    {
                        debtorName = debtorNameGenitive;
                    }

                    if (debtorName == string.Empty)
                    {
                        debtorName = StringTable.LocalText6847();
                    }

                    string addressText;
                    // The AddressText branch is used only when all four parts equal string.Empty.
                    // A null part does not equal string.Empty, so it sends the code to the
                    // JoinParts branch. A hidden address is replaced by LocalText6904 in either
                    // branch.
                    if (debtor.AddressPart1 == string.Empty && debtor.AddressPart2 == string.Empty && debtor.AddressPart3 == string.Empty && debtor.AddressPart4 == string.Empty)
                    {
                        addressText = StringTable.LocalText6876() + (!debtor.IsAddressHidden ? debtor.AddressText : StringTable.LocalText6904());
                    }
                    else
                    {
                        addressText = StringTable.LocalText6877() + (!debtor.IsAddressHidden ? TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard) : StringTable.LocalText6904());
                    }

                    // Former names are added only when the column is set and the formatted text is
                    // non-empty, led by LocalText487.
                    string formerNames = string.Empty;
                    if (!debtor.IsFormerNamesNull())
                    {
                        formerNames = DebtorNameFormatter.FormatWithCount(debtor, true);
                        if (!string.IsNullOrEmpty(formerNames))
                        {
                            formerNames = StringTable.LocalText487() + formerNames;
                        }
                    }

                    // Only farmers get the extra farm text with its row value; for every other
                    // type the slot is empty.
                    string farmText = debtorType == RecordHelper.OwnershipType2.Farmer ? StringTable.LocalText11027() + ProcedureService.GetRowValueText(debtor, StringTable.LocalText6329(), StringTable.LocalText6847()) : string.Empty;
                    // Placeholders 0 to 7 of LocalText11028: name, two row values, farm text, a
                    // row value defaulting to LocalText6873, another row value, address text, and
                    // former names.
                    debtorDescription = string.Format(StringTable.LocalText11028(), debtorName, ProcedureService.GetRowValueText(debtor, StringTable.LocalText6670(), StringTable.LocalText6847()), ProcedureService.GetRowValueText(debtor, StringTable.LocalText6318(), StringTable.LocalText6847()), farmText, ProcedureService.GetRowValueText(debtor, StringTable.LocalText6310(), StringTable.LocalText6873()), ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.LocalText6847()), addressText, formerNames);
                }
                else
                {
                    debtorDescription = debtorName + StringTable.LocalText6872() + debtorInn + StringTable.LocalText5770() + debtorOgrn + StringTable.LocalText6874() + debtorAddress + StringTable.LocalText6517();
                }

                string courtDative = FoundationTextBuilder.GetDocumentText(request, Padezh.Dative, false, false, true);
                string courtNominative = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                // When the checked header wrote nothing, the court name is declined with the first
                // flag set to true.
                string courtAblative = FoundationTextBuilder.GetDocumentText(request, Padezh.Ablative, caseText.Length == 0, false, true);
                // The second argument is empty when the manager's Column05 flag is true, and
                // LocalText538 otherwise.
                caseText.AppendFormat(StringTable.LocalText11029(), courtAblative, manager.Column05 ? string.Empty : StringTable.LocalText538());
                // Cooperatives, organizations and citizens also change the prefix from LocalText7
                // to LocalText6858; the other types keep LocalText7.
                switch (debtorType)
                {
                    case RecordHelper.OwnershipType2.Cooperative:
                    case RecordHelper.OwnershipType2.CooperativeAlt:
                        kindText = StringTable.LocalText8585();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Organization:
                    case RecordHelper.OwnershipType2.OrganizationAlt:
                        kindText = StringTable.LocalText8586();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Citizen:
                        kindText = StringTable.LocalText8587();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Entrepreneur:
                        // The entrepreneur text follows the debtor row's IsEntrepreneur flag
                        // rather than the asset type alone.
                        kindText = !debtor.IsEntrepreneur ? StringTable.LocalText11031() : StringTable.LocalText11030();
                        break;
                    case RecordHelper.OwnershipType2.Farmer:
                        // Farmers get a status description built from the request and debtor,
                        // followed by LocalText7.
                        kindText = ProcedureService.DescribeElrolorStatus(request, debtor) + StringTable.LocalText7();
                        break;
                    case RecordHelper.OwnershipType2.Enterprise:
                    case RecordHelper.OwnershipType2.EnterpriseAlt:
                        kindText = StringTable.LocalText8589();
                        break;
                    default:
                        kindText = StringTable.LocalText8590();
                        break;
                }

                // When KindCode matches one of the three table values, the name is switched to the
                // genitive full name. debtorDescription is already built, so only the sentence
                // written at LocalText11037 uses the switched name.
                if (request.KindCode == StringTable.LocalText596() || request.KindCode == StringTable.LocalText594() || request.KindCode == StringTable.CachedString832())
                {
                    debtorName = debtorNameGenitive;
                }

                StringBuilder letter = new StringBuilder();
                // The body runs: prefix, debtor description, kind text, case header with court
                // clause, then the manager name.
                letter.Append(prefix).Append(debtorDescription).Append(kindText).Append(caseText.ToString()).Append(managerName);
                letter.AppendFormat(StringTable.LocalText11032(), managerInn);
                letter.AppendFormat(StringTable.LocalText6885(), managerSnils);
                // Each contact field is added only when its setting is on; AppendSeparated places
                // it after the text already in the letter.
                if (efrsbSettings.ShowTelephoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatFirstField(manager));
                }

                if (efrsbSettings.ShowFaxAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatSecondField(manager));
                }

                if (efrsbSettings.ShowMobilePhoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatThirdField(manager));
                }

                if (efrsbSettings.ShowEMailAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.ResolveSubject(manager, request));
                }

                letter.AppendFormat(StringTable.LocalText11033(), courtDative);
                letter.AppendFormat(StringTable.LocalText11034(), managerRegistryNumber);
                letter.AppendFormat(StringTable.LocalText11035(), organizationName);
                letter.AppendFormat(StringTable.LocalText10794(), organizationInn);
                letter.AppendFormat(StringTable.LocalText6886(), organizationOgrn);
                letter.AppendFormat(StringTable.LocalText11036(), organizationAddress);
                letter.AppendLine().AppendLine();
                // The held or not-held wording is picked by IsHeld, and the same flag decides
                // which block follows.
                letter.AppendFormat(StringTable.LocalText11037(), courtNominative, meetingRow.IsHeld ? StringTable.LocalText11039() : StringTable.LocalText11038(), debtorName);
                if (meetingRow.IsHeld)
                {
                    letter.Append(StringTable.LocalText11040() + meetingDate + StringTable.LocalText1993());
                    // For held meetings, the date is followed by the absentee or in-person
                    // wording, a line break, and the results with isJustifyQuestion set to true,
                    // so any question without a vote shows the fixed LocalText10991 text.
                    if (meetingRow.IsAbsentee)
                    {
                        letter.Append(StringTable.LocalText11041());
                    }
                    else
                    {
                        letter.Append(StringTable.LocalText11042());
                    }

                    letter.AppendLine();
                    letter.Append(BuildAgendaResults(meeting, true));
                }
                else
                {
                    // For meetings not held, no results are listed; only the date and the
                    // form-specific wording appear.
                    letter.Append(StringTable.LocalText11043() + meetingDate + StringTable.LocalText6815());
                    if (meetingRow.IsAbsentee)
                    {
                        letter.Append(StringTable.LocalText11044());
                    }
                    else
                    {
                        letter.Append(StringTable.LocalText487());
                    }

                    letter.Append(StringTable.LocalText11045());
                }

                builder.Append(letter.ToString());
                // The held branch already ends in a line break, from AppendLine or the last result
                // line, so one more is added there; the not-held branch gets two before the decree
                // text.
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine();
                    if (!meetingRow.IsHeld)
                    {
                        builder.AppendLine();
                    }

                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the minutes letter: message block, court and debtor line, opening time and
        /// cleaned address, agenda summary, closing time, and the review paragraph with the
        /// ablative court name and contact text.
        /// </summary>
        public static string BuildMinutesLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                string courtnameAblative = FoundationTextBuilder.GetDocumentText(request, Padezh.Ablative, false, true, true);
                // The genitive debtor name is the declined full name for individual debtors and
                // the declined short name otherwise.
                string debtorname = GetDebtorNameGenitive(debtor, DebtorRepository.IsIndividualDebtor(debtor));
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(StringTable.LocalText11046() + courtname + StringTable.LocalText11047() + debtorname + StringTable.LocalText5660());
                builder.Append(StringTable.LocalText11048() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText10996() + MeetingExtensions.RemoveMatches(MeetingExtensions.GetMeetingAddress(meeting).AddressString) + StringTable.LocalText11049() + Environment.NewLine);
                string startingPartOfEmailText = GetStartingPartOfEmailText(manager);
                // The agenda summary comes first, followed in the same string by the closing and
                // review details; minutes are padded to two digits, hours are not.
                builder.Append(BuildAgendaSummary(meeting) + StringTable.LocalText11050() + MeetingExtensions.GetClosedDate(meetingRow).ToShortDateString() + StringTable.LocalText11051() + MeetingExtensions.GetClosedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetClosedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11052() + Environment.NewLine + StringTable.LocalText11053() + MeetingExtensions.GetUpdatedDate(meetingRow).ToShortDateString() + StringTable.LocalText11054() + MeetingExtensions.RemoveMatches(meeting.AcquaintanceAddress.AddressString) + StringTable.LocalText11020() + MeetingExtensions.GetUpdatedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetUpdatedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11021() + MeetingExtensions.GetDeletedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetDeletedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11055() + courtnameAblative + StringTable.LocalText11056() + startingPartOfEmailText + StringTable.LocalText5660());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds a short notice: the message block, one sentence naming the court and debtor, and
        /// for held meetings the opening date with the results list, without justification
        /// handling.
        /// </summary>
        public static string BuildShortLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                // Starts from the raw short name, or a placeholder when it is null; the declined
                // full name replaces it only for the three matching KindCode values.
                string debtorname = debtor.IsShortNameNull() ? StringTable.LocalText6847() : debtor.ShortName;
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                string text = StringTable.LocalText10822() + courtname + StringTable.LocalText10823();
                text += meetingRow.IsHeld ? StringTable.LocalText11058() : StringTable.LocalText11057();
                string debtorFio = TextExtensions.GetDeclinedName(FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), Padezh.Genitive);
                if (request.KindCode.Equals(StringTable.LocalText596()) || request.KindCode.Equals(StringTable.LocalText594()) || request.KindCode.Equals(StringTable.CachedString832()))
                {
                    debtorname = debtorFio;
                }

                text = text + debtorname + StringTable.LocalText487();
                if (meetingRow.IsHeld)
                {
                    // Results are built with isJustifyQuestion false, so a question without a vote
                    // shows the fixed text only when its selection flag matches LocalText10985.
                    text = text + StringTable.LocalText11059() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText11060() + Environment.NewLine + BuildAgendaResults(meeting, false);
                }
                else
                {
                    text = text + StringTable.LocalText11043() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText11061();
                }

                builder.Append(text);
                // Same spacing rule as BuildNoticeWithAgenda: one line break after the held
                // branch, whose results end with their own line break, and two after the not-held
                // branch.
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine();
                    if (!meetingRow.IsHeld)
                    {
                        builder.AppendLine();
                    }

                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the cancellation notice. The debtor type here comes from the request's document
        /// kind rather than from FindAssetType, as it does in the detailed letters.
        /// </summary>
        public static string BuildCancellationLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                RecordHelper.OwnershipType2 debtorType = FoundationTextBuilder.GetKindForDocument(request);
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                // This line always declines the short name, whatever the debtor type; the
                // type-based genitive name computed next is used later in the address sentence.
                builder.Append(Environment.NewLine + StringTable.LocalText10822() + courtname + StringTable.LocalText11062() + TextUtils.DeclinePhrase(debtor.ShortName, Padezh.Genitive) + StringTable.LocalText11063() + Environment.NewLine);
                // The declined full name is used only for citizens and entrepreneurs; every other
                // kind gets the declined short name.
                string debtorname = GetDebtorNameGenitive(debtor, debtorType.Equals(RecordHelper.OwnershipType2.Citizen) || debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur));
                builder.Append(BuildAgendaSummary(meeting));
                builder.Append(StringTable.LocalText11014());
                // Here the hour and minute are separated by LocalText122, not the LocalText10995
                // used by the invitation and minutes letters.
                builder.Append(MeetingExtensions.RemoveMatches(MeetingExtensions.GetMeetingAddress(meeting).AddressString) + StringTable.LocalText11064() + debtorname + StringTable.LocalText11065() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString() + StringTable.LocalText122() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11066());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the postponement notice with the same debtor naming as the cancellation letter:
        /// the full name for citizens and entrepreneurs, the short name otherwise, both in the
        /// genitive.
        /// </summary>
        public static string BuildPostponementLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                RecordHelper.OwnershipType2 debtorType = FoundationTextBuilder.GetKindForDocument(request);
                string debtorname = GetDebtorNameGenitive(debtor, debtorType.Equals(RecordHelper.OwnershipType2.Citizen) || debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur));
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(StringTable.LocalText11046() + courtname + StringTable.LocalText11062() + debtorname + StringTable.LocalText5660());
                builder.Append(StringTable.LocalText11067() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString() + StringTable.LocalText122() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11068() + MeetingExtensions.RemoveMatches(MeetingExtensions.GetMeetingAddress(meeting).AddressString) + StringTable.LocalText11049() + Environment.NewLine);
                // The agenda summary is followed by the closing date and time and the creation
                // time; the debtor name is written again before the closing text.
                builder.Append(BuildAgendaSummary(meeting) + StringTable.LocalText11069() + MeetingExtensions.GetClosedDate(meetingRow).ToShortDateString() + StringTable.LocalText11051() + MeetingExtensions.GetClosedDate(meetingRow).Hour.ToString() + StringTable.LocalText122() + MeetingExtensions.GetClosedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText7061() + MeetingExtensions.GetCreatedDate(meetingRow).Hour.ToString() + StringTable.LocalText122() + MeetingExtensions.GetCreatedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11070() + debtorname + StringTable.LocalText11071());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the voting notice. It shares its layout with BuildNoticeWithAgenda, but only
        /// citizens and entrepreneurs get the individual description, the address is never hidden,
        /// and the letter adds creditor counts and a total amount.
        /// </summary>
        public static string BuildVotingLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                AppendMeetingHeader(request, builder);
                string debtorName = debtor.IsShortNameNull() ? StringTable.LocalText6847() : debtor.ShortName;
                string debtorInn = debtor.IsInnNull() ? StringTable.LocalText6873() : debtor.Inn;
                string debtorOgrn = debtor.IsOgrnNull() ? StringTable.LocalText6847() : debtor.Ogrn;
                string debtorAddress = StringTable.LocalText6847();
                if (!(debtor.IsAddressPart4Null() & debtor.IsAddressPart1Null() & debtor.IsAddressPart2Null() & debtor.IsAddressPart3Null()))
                {
                    debtorAddress = TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard);
                }

                string managerName = StringTable.LocalText6847();
                if (!(manager.IsColumn02Null() & manager.IsColumn04Null() & manager.IsColumn03Null()))
                {
                    managerName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                }

                string managerInn = manager.IsColumn30Null() ? StringTable.LocalText6847() : manager.Column30;
                string managerSnils = manager.IsColumn31Null() ? StringTable.LocalText6873() : ProcedureService.FormatSplitName(manager.Column31);
                string managerRegistryNumber = manager.IsColumn25Null() ? StringTable.LocalText6847() : manager.Column25;
                string organizationName = manager.IsColumn16Null() ? StringTable.LocalText6847() : DebtorRepository2.DeclineName(manager.Column16, Padezh.Genitive);
                string organizationInn = manager.IsColumn20Null() ? StringTable.LocalText6873() : manager.Column20;
                string organizationOgrn = manager.IsColumn19Null() ? StringTable.LocalText6847() : manager.Column19;
                string organizationAddress = manager.IsColumn18Null() ? StringTable.LocalText6847() : manager.Column18;
                string meetingDate = !meetingRow.IsMeetingDateNull() ? meetingRow.MeetingDate.ToShortDateString() : StringTable.LocalText6847();
                string kindText = string.Empty;
                StringBuilder caseText = new StringBuilder();
                AppendMeetingHeaderChecked(request, caseText);
                string prefix = StringTable.LocalText7();
                DeclensionFIOInfo fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                string debtorNameNominative = TextExtensions.GetDeclinedName(fioInfo, Padezh.Nominative);
                string debtorNameGenitive = TextExtensions.GetDeclinedName(fioInfo, Padezh.Genitive);
                RecordHelper.OwnershipType2 debtorType = RecordHelper.FindAssetType(request.ProcedureId, null);
                string debtorDescription;
                // Farmers are not in this branch, so they get the organization-style description
                // with Inn, Ogrn and joined address.
                if (debtorType.Equals(RecordHelper.OwnershipType2.Citizen) || debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur))
                {
                    if (debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur))
                    {
                        debtorName = debtorNameNominative;
                    }

                    if (debtorType.Equals(RecordHelper.OwnershipType2.Citizen))
                    {
                        debtorName = debtorNameGenitive;
                    }

                    if (debtorName == string.Empty)
                    {
                        debtorName = StringTable.LocalText6847();
                    }

                    string addressText;
                    // Same choice as in BuildNoticeWithAgenda, except that IsAddressHidden is not
                    // checked, so the address is always written.
                    if (debtor.AddressPart1 == string.Empty && debtor.AddressPart2 == string.Empty && debtor.AddressPart3 == string.Empty && debtor.AddressPart4 == string.Empty)
                    {
                        addressText = StringTable.LocalText6876() + debtor.AddressText;
                    }
                    else
                    {
                        addressText = StringTable.LocalText6877() + TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard);
                    }

                    string formerNames = string.Empty;
                    if (!debtor.IsFormerNamesNull())
                    {
                        formerNames = DebtorNameFormatter.FormatWithCount(debtor, true);
                        if (!string.IsNullOrEmpty(formerNames))
                        {
                            formerNames = StringTable.LocalText487() + formerNames;
                        }
                    }

                    // Built by concatenation instead of a format template; former names, when
                    // present, come right after the address text.
                    debtorDescription = debtorName + StringTable.LocalText11072() + ProcedureService.GetRowValueText(debtor, StringTable.LocalText6670(), StringTable.LocalText6847()) + StringTable.LocalText11073() + ProcedureService.GetRowValueText(debtor, StringTable.LocalText6318(), StringTable.LocalText6847()) + StringTable.LocalText6894() + ProcedureService.GetRowValueText(debtor, StringTable.LocalText6310(), StringTable.LocalText6873()) + StringTable.LocalText5770() + ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.LocalText6847()) + addressText + formerNames + StringTable.LocalText6517();
                }
                else
                {
                    debtorDescription = debtorName + StringTable.LocalText6872() + debtorInn + StringTable.LocalText5770() + debtorOgrn + StringTable.LocalText6874() + debtorAddress + StringTable.LocalText6517();
                }

                string courtDative = FoundationTextBuilder.GetDocumentText(request, Padezh.Dative, false, false, true);
                string courtNominative = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, true, true);
                string courtAblative = FoundationTextBuilder.GetDocumentText(request, Padezh.Ablative, caseText.Length == 0, false, true);
                caseText.AppendFormat(StringTable.LocalText11029(), courtAblative, manager.Column05 ? string.Empty : StringTable.LocalText538());
                switch (debtorType)
                {
                    case RecordHelper.OwnershipType2.Cooperative:
                    case RecordHelper.OwnershipType2.CooperativeAlt:
                        kindText = StringTable.LocalText8585();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Organization:
                    case RecordHelper.OwnershipType2.OrganizationAlt:
                        kindText = StringTable.LocalText8586();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Citizen:
                        kindText = StringTable.LocalText8587();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Entrepreneur:
                        kindText = !debtor.IsEntrepreneur ? StringTable.LocalText11031() : StringTable.LocalText11030();
                        break;
                    case RecordHelper.OwnershipType2.Farmer:
                        kindText = ProcedureService.DescribeElrolorStatus(request, debtor) + StringTable.LocalText7();
                        break;
                    case RecordHelper.OwnershipType2.Enterprise:
                    case RecordHelper.OwnershipType2.EnterpriseAlt:
                        kindText = StringTable.LocalText8589();
                        break;
                    default:
                        kindText = StringTable.LocalText8590();
                        break;
                }

                StringBuilder letter = new StringBuilder();
                letter.Append(prefix + debtorDescription + kindText + caseText.ToString() + managerName + StringTable.LocalText6893() + managerInn + StringTable.LocalText6894() + managerSnils);
                if (efrsbSettings.ShowTelephoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatFirstField(manager));
                }

                if (efrsbSettings.ShowFaxAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatSecondField(manager));
                }

                if (efrsbSettings.ShowMobilePhoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatThirdField(manager));
                }

                if (efrsbSettings.ShowEMailAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.ResolveSubject(manager, request));
                }

                letter.Append(StringTable.LocalText6879() + courtDative + StringTable.LocalText6880() + managerRegistryNumber + StringTable.LocalText11074() + organizationName + StringTable.LocalText6872() + organizationInn + StringTable.LocalText5770() + organizationOgrn + StringTable.LocalText6874() + organizationAddress + StringTable.LocalText11075() + Environment.NewLine + StringTable.LocalText10822() + courtNominative + StringTable.LocalText10823());
                letter.Append(meetingRow.IsHeld ? StringTable.LocalText11077() : StringTable.LocalText11076());
                // For entrepreneurs, citizens and farmers, the genitive full name is used in the
                // meeting sentence whatever the KindCode; the description above keeps its earlier
                // form.
                if (debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur) || debtorType.Equals(RecordHelper.OwnershipType2.Citizen) || debtorType.Equals(RecordHelper.OwnershipType2.Farmer))
                {
                    debtorName = debtorNameGenitive;
                }

                letter.Append(debtorName + StringTable.LocalText487());
                // The total is looked up for DateTime.Now, so the same meeting row can give
                // different amounts depending on when the letter is built.
                string totalAmount = AmountQueries.GetTotalAmountForDay(request.IdentifierValue4, 2, DateTime.Now).ToString();
                if (meetingRow.IsHeld)
                {
                    // Held meetings list the results without justification handling, then a
                    // creditor count whose label depends on the absentee flag.
                    if (meetingRow.IsAbsentee)
                    {
                        letter.Append(StringTable.LocalText11040() + meetingDate + StringTable.LocalText11078() + Environment.NewLine + BuildAgendaResults(meeting, false));
                        letter.Append(StringTable.LocalText11079() + MeetingExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                    }
                    else
                    {
                        letter.Append(StringTable.LocalText11040() + meetingDate + StringTable.LocalText11060() + Environment.NewLine + BuildAgendaResults(meeting, false));
                        letter.Append(StringTable.LocalText11080() + MeetingExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                    }

                    letter.Append(StringTable.LocalText11081() + totalAmount + StringTable.LocalText6047());
                }
                else
                {
                    // Meetings not held have no results; they get the same creditor count, plus
                    // the workers count from the meeting.
                    if (meetingRow.IsAbsentee)
                    {
                        letter.Append(StringTable.LocalText11043() + meetingDate + StringTable.LocalText11082() + Environment.NewLine);
                        letter.Append(StringTable.LocalText11079() + MeetingExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                    }
                    else
                    {
                        letter.Append(StringTable.LocalText11043() + meetingDate + StringTable.LocalText11061() + Environment.NewLine);
                        letter.Append(StringTable.LocalText11080() + MeetingExtensions.CountCreditors(meeting).ToString() + Environment.NewLine);
                    }

                    letter.Append(StringTable.LocalText11083() + MeetingExtensions.GetWorkersCount(meeting).ToString() + Environment.NewLine);
                    letter.Append(StringTable.LocalText11081() + totalAmount + StringTable.LocalText6047());
                }

                builder.Append(letter.ToString());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the schedule notice: message block, court and debtor line, opening time and
        /// cleaned address, agenda summary, then closing, creation and review details with the
        /// contact text.
        /// </summary>
        public static string BuildScheduleLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                RecordHelper.OwnershipType2 debtorType = FoundationTextBuilder.GetKindForDocument(request);
                // Citizens and entrepreneurs, by document kind, are named by the declined full
                // name; other kinds by the declined short name.
                string debtorname = GetDebtorNameGenitive(debtor, debtorType.Equals(RecordHelper.OwnershipType2.Citizen) || debtorType.Equals(RecordHelper.OwnershipType2.Entrepreneur));
                // The nominative court name is requested with the third flag false, unlike the
                // invitation and minutes letters, which pass true.
                string courtname = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, false, true);
                builder.Append(ProcedureMessageBuilder.BuildMessage(efrsbSettings, request, debtor, manager, true));
                builder.Append(Environment.NewLine + Environment.NewLine + StringTable.LocalText10822() + courtname + StringTable.LocalText11084() + debtorname + StringTable.LocalText5660());
                builder.Append(StringTable.LocalText11085() + MeetingExtensions.GetOpenedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetOpenedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetOpenedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText10996() + MeetingExtensions.RemoveMatches(MeetingExtensions.GetMeetingAddress(meeting).AddressString) + StringTable.LocalText11049() + Environment.NewLine);
                string startingPartOfEmailText = GetStartingPartOfEmailText(manager);
                // The review paragraph uses the cleaned acquaintance address and ends with the
                // contact text followed by LocalText5660.
                builder.Append(BuildAgendaSummary(meeting) + Environment.NewLine + StringTable.LocalText11086() + MeetingExtensions.GetClosedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetClosedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetClosedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11087() + MeetingExtensions.GetCreatedDate(meetingRow).ToShortDateString() + StringTable.LocalText6918() + MeetingExtensions.GetCreatedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetCreatedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11088() + Environment.NewLine + Environment.NewLine + StringTable.LocalText11089() + MeetingExtensions.GetUpdatedDate(meetingRow).ToShortDateString() + StringTable.LocalText11090() + MeetingExtensions.RemoveMatches(meeting.AcquaintanceAddress.AddressString) + StringTable.LocalText11020() + MeetingExtensions.GetUpdatedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetUpdatedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11021() + MeetingExtensions.GetDeletedDate(meetingRow).Hour.ToString() + StringTable.LocalText10995() + MeetingExtensions.GetDeletedDate(meetingRow).Minute.ToString().PadLeft(2, '0') + StringTable.LocalText11022() + startingPartOfEmailText + StringTable.LocalText5660());
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine().AppendLine();
                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Builds the reminder. It uses the same header, manager and organization layout as the
        /// voting notice, but the debtor is always described in the organization style and no
        /// counts or totals are added.
        /// </summary>
        public static string BuildReminderLetter(ManagerProcedureDataSet.ManagerProcedureRow request, ManagerDataSet.ManagerRow manager, DebtorTable.DebtorRow debtor, CreditorMeetingTable.CreditorMeetingRow meetingRow)
        {
            {
                EfrsbMessageSettingsInfo efrsbSettings = EfrsbSettingsLoader.LoadFromMessage(request);
                Meeting meeting = DeserializeMeeting(meetingRow);
                StringBuilder builder = new StringBuilder();
                AppendMeetingHeader(request, builder);
                string debtorName = debtor.IsShortNameNull() ? StringTable.LocalText6847() : debtor.ShortName;
                string debtorInn = debtor.IsInnNull() ? StringTable.LocalText6873() : debtor.Inn;
                string debtorOgrn = debtor.IsOgrnNull() ? StringTable.LocalText6847() : debtor.Ogrn;
                string debtorAddress = StringTable.LocalText6847();
                if (!(debtor.IsAddressPart4Null() & debtor.IsAddressPart1Null() & debtor.IsAddressPart2Null() & debtor.IsAddressPart3Null()))
                {
                    debtorAddress = TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard);
                }

                string managerName = StringTable.LocalText6847();
                if (!(manager.IsColumn02Null() & manager.IsColumn04Null() & manager.IsColumn03Null()))
                {
                    managerName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                }

                string managerInn = manager.IsColumn30Null() ? StringTable.LocalText6847() : manager.Column30;
                string managerSnils = manager.IsColumn31Null() ? StringTable.LocalText6873() : ProcedureService.FormatSplitName(manager.Column31);
                string managerRegistryNumber = manager.IsColumn25Null() ? StringTable.LocalText6847() : manager.Column25;
                string organizationName = manager.IsColumn16Null() ? StringTable.LocalText6847() : DebtorRepository2.DeclineName(manager.Column16, Padezh.Genitive);
                string organizationInn = manager.IsColumn20Null() ? StringTable.LocalText6873() : manager.Column20;
                string organizationOgrn = manager.IsColumn19Null() ? StringTable.LocalText6847() : manager.Column19;
                string organizationAddress = manager.IsColumn18Null() ? StringTable.LocalText6847() : manager.Column18;
                string meetingDate = !meetingRow.IsMeetingDateNull() ? meetingRow.MeetingDate.ToShortDateString() : StringTable.LocalText6847();
                string kindText = string.Empty;
                StringBuilder caseText = new StringBuilder();
                AppendMeetingHeaderChecked(request, caseText);
                string prefix = StringTable.LocalText7();
                RecordHelper.OwnershipType2 debtorType = RecordHelper.FindAssetType(request.ProcedureId, null);
                // Unlike the other detailed letters, there is no individual branch: the
                // description always uses name, Inn, Ogrn and the joined address, whatever the
                // asset type.
                string debtorDescription = debtorName + StringTable.LocalText6872() + debtorInn + StringTable.LocalText5770() + debtorOgrn + StringTable.LocalText6874() + debtorAddress + StringTable.LocalText6517();
                string courtDative = FoundationTextBuilder.GetDocumentText(request, Padezh.Dative, false, false, true);
                // The nominative court name uses false as its third flag, where the voting and
                // detailed notices use true.
                string courtNominative = FoundationTextBuilder.GetDocumentText(request, Padezh.Nominative, false, false, true);
                string courtAblative = FoundationTextBuilder.GetDocumentText(request, Padezh.Ablative, caseText.Length == 0, false, true);
                caseText.AppendFormat(StringTable.LocalText11029(), courtAblative, manager.Column05 ? string.Empty : StringTable.LocalText538());
                // Only cooperatives change the prefix here. Enterprise gets LocalText8589, while
                // EnterpriseAlt and every other type fall to the default LocalText8590.
                switch (debtorType)
                {
                    case RecordHelper.OwnershipType2.Cooperative:
                    case RecordHelper.OwnershipType2.CooperativeAlt:
                        kindText = StringTable.LocalText8585();
                        prefix = StringTable.LocalText6858();
                        break;
                    case RecordHelper.OwnershipType2.Enterprise:
                        kindText = StringTable.LocalText8589();
                        break;
                    default:
                        kindText = StringTable.LocalText8590();
                        break;
                }

                StringBuilder letter = new StringBuilder();
                letter.Append(prefix + debtorDescription + kindText + caseText.ToString() + managerName + StringTable.LocalText6893() + managerInn + StringTable.LocalText6894() + managerSnils);
                if (efrsbSettings.ShowTelephoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatFirstField(manager));
                }

                if (efrsbSettings.ShowFaxAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatSecondField(manager));
                }

                if (efrsbSettings.ShowMobilePhoneAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.FormatThirdField(manager));
                }

                if (efrsbSettings.ShowEMailAU)
                {
                    TextExtensions.AppendSeparated(letter, MessageTextFormatter.ResolveSubject(manager, request));
                }

                letter.Append(StringTable.LocalText6879() + courtDative + StringTable.LocalText6880() + managerRegistryNumber + StringTable.LocalText11074() + organizationName + StringTable.LocalText6872() + organizationInn + StringTable.LocalText5770() + organizationOgrn + StringTable.LocalText6874() + organizationAddress + StringTable.LocalText11075() + Environment.NewLine + Environment.NewLine + StringTable.LocalText10822() + courtNominative + StringTable.LocalText10823());
                letter.Append(meetingRow.IsHeld ? StringTable.LocalText11092() : StringTable.LocalText11091());
                // The stored short name, or its placeholder, is written unchanged; the reminder
                // never switches to a declined full name.
                letter.Append(debtorName + StringTable.LocalText487());
                if (meetingRow.IsHeld)
                {
                    // Held meetings get the date, a line break and the results without
                    // justification handling; meetings not held get only the date sentence.
                    letter.Append(StringTable.LocalText11040() + meetingDate + StringTable.LocalText11060() + Environment.NewLine + BuildAgendaResults(meeting, false));
                }
                else
                {
                    letter.Append(StringTable.LocalText11043() + meetingDate + StringTable.LocalText11061());
                }

                builder.Append(letter.ToString());
                // Same spacing rule as the other held-or-not letters: one extra line break after
                // held results, which end with their own break, and two otherwise.
                if (efrsbSettings.ShowDateNextCourtHearing)
                {
                    builder.AppendLine();
                    if (!meetingRow.IsHeld)
                    {
                        builder.AppendLine();
                    }

                    builder.Append(MessageTextFormatter.BuildDecreeText(request, null));
                }

                return builder.ToString();
            }
        }
    }
}
