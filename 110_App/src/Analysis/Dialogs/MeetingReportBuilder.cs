/*
 * Builds the text pieces of creditor-meeting reports: participant counts and claim totals for the
 * meeting edition in force today, agenda listings, per-question vote results, participant lists
 * written as tag-wrapped markup, and one XmlDocument of agenda items. Most public methods open the
 * meeting through an ItemStatusHelper, built from an assembly id, an edition id or a meeting row.
 * They then append fixed StringTable fragments and meeting data to a StringBuilder or string that
 * they return. The result renderers share private helpers: CreateNodeResult, CreateNodeTable,
 * CreateNodeZero and CreateNodeOnline write one question's votes by bulletin type,
 * CreateCompanyNode adds the invalid-ballot summary, and AppendTag with EscapeXml wraps single
 * values. Participant nodes are numbered through counters passed by ref, and each node writer
 * raises the caller's counter by one. The class holds no fields, so each call loads what it needs
 * afresh.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using AmaCore;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using PersonalPropertyReports;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.Declension;
using Slepov.Russian.Morpher;

namespace Analysis.Dialogs
{
    /// <summary>
    /// Класс работы с бюллетенями голосования
    /// </summary>
    public class MeetingReportBuilder : global::App.Shared.IReportBuilder
    {
        /// <summary>
        /// Возвращает количество голосующих участников
        /// </summary>
        /// <param name="profileId">Идентификатор профиля</param>
        /// <param name="arbitrManagerId">Идентификатор АУ</param>
        /// <param name="meetingId">Идентификатор собрания</param>
        /// <param name="assemblyId">Идентификатор собрания</param>
        /// <returns>Количество голосующих участников</returns>
        public global::System.String Build(global::System.Guid profileId, global::System.Guid arbitrManagerId, global::System.Guid meetingId, global::System.Guid assemblyId)
        {
            // Получаем текущий профиль
            global::CreditorRegistry.ManagerProcedureDataSet профиль = ProcedureService.LoadBooking(arbitrManagerId, meetingId, assemblyId);

            // Получаем последнюю редакцию для собрания с этим идентификатором
            global::DataSync.t редакцияСобранияКредиторов = DebtorRepository.IsDefaultDebtor(DebtorRepository.LoadDebtorDefault(профиль.A[0].B).A[0]) ? BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage1) : BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage0);

            // Получаем идентификатор текущей редакции собрания
            System.Guid идентификаторТекущейРедакции = System.Guid.Empty;
            // Picks the edition in force. Every row whose B date falls on or before today
            // overwrites the id, so the last such row in the table's order wins, not necessarily
            // the one with the latest date. A row dated today at any hour qualifies, because
            // B.Date is midnight of that day and so never exceeds DateTime.Now. If no row
            // qualifies, the id stays Guid.Empty and the method returns "0" without opening any
            // meeting.
            foreach (global::DataSync.t.CreditorMeetingRow значениеСведения in редакцияСобранияКредиторов.A)
            {
                System.DateTime датаРедакции = значениеСведения.B;
                if (датаРедакции.Date <= System.DateTime.Now)
                {
                    идентификаторТекущейРедакции = значениеСведения.A;
                }
            }
            // Zero is the result whenever no edition applies or the meeting's o() value is Stage2
            // or Stage3.
            System.Int32 количество = 0;

            if (!идентификаторТекущейРедакции.Equals(System.Guid.Empty))
            {
                // Получаем собрание
                ItemStatusHelper собрание = new ItemStatusHelper(идентификаторТекущейРедакции);
                // The drafts array is read before the type check but is consulted only when the
                // check below passes.
                BulletinRepository.BulletinDraft[] бюллетени = собрание.aE();
                // Meetings whose o() is Stage2 or Stage3 are not counted here, and the result
                // stays 0 for them.
                if (собрание.o() != ProcedureStage.Stage2 && собрание.o() != ProcedureStage.Stage3)
                {
                    // Only the first draft's IsLocked value decides. Select followed by
                    // FirstOrDefault yields false for an empty array, so a meeting with no drafts
                    // takes the participant-list path below, as a null array does.
                    if (бюллетени != null && бюллетени.Select(b => b.IsLocked()).FirstOrDefault())
                    {
                        // With a locked first draft the count comes from the rows of w().A whose F
                        // flag is set, not from the participant list.
                        количество = собрание.w().A.Count(r => r.F);
                    }
                    else
                    {
                        // Otherwise a participant counts when CanVote is set and ClaimSum is
                        // strictly positive. Example: three voters with sums 100, 0 and 50 give 2,
                        // and a non-voter with sum 500 adds nothing.
                        количество = собрание.x().Count(p => p.CanVote && p.ClaimSum > 0);
                    }
                }
            }

            // The count is returned as plain digits, for example "2"; callers receive text, not a
            // number.
            return количество.ToString();
        }

        /// <summary>
        /// Возвращает вопросы/порядок ведения собрания кредиторов
        /// </summary>
        /// <param name="arbitrManagerID">Идентификатор АУ</param>
        /// <param name="meetingID">Тип собрания</param>
        /// <returns>Вопросы/порядок ведения собрания кредиторов</returns>
        public global::System.String Format(global::System.Guid arbitrManagerID, ProcedureStage meetingID)
        {
            // Loads the procedure profile by the manager id. An empty A table ends the call with
            // an empty string before any row is indexed.
            global::CreditorRegistry.ManagerProcedureDataSet profile = ProcedureService.LoadByIdentifier(arbitrManagerID);
            if (!profile.A.Any())
            {
                return global::System.String.Empty;
            }
            global::System.Text.StringBuilder result = new global::System.Text.StringBuilder();
            // Meeting rows of the given type for the profile's IdentifierValue4 are read with
            // FetchByTypeWithLog and visited in ascending B order, so editions appear oldest first
            // in the output.
            foreach (global::DataSync.t.CreditorMeetingRow сведение in BulletinRepository.FetchByTypeWithLog(profile.A[0].IdentifierValue4, meetingID).A.AsEnumerable().OrderBy(s => s.B))
            {
                // The question number restarts at 0 for every row and is built from both agenda
                // lists below.
                int номерВопроса = 0;
                ItemStatusHelper assembly = new ItemStatusHelper(сведение.A);
                // When t() equals 3 the row is printed even without its b flag, and decisions are
                // then replaced by one summary line that carries the question count.
                var hideResultsAndCount = assembly.t() == 3;
                // Rows with neither b set nor t() equal to 3 add nothing to the result.
                if (сведение.b || hideResultsAndCount)
                {
                    if (assembly.u() != null && assembly.u().Count > 0)
                    {
                        // Each list that has entries adds its size plus one. Example: 3 items in
                        // u() and 2 included items in V() give 3 + 1 + 2 + 1 = 7. Only V() items
                        // with включенВповестку are counted; an empty or null list adds nothing.
                        номерВопроса += assembly.u().Count + 1;
                    }
                    if (assembly.V() != null)
                    {
                        if (assembly.V().Count(item => item.включенВповестку) > 0)
                        {
                            номерВопроса += assembly.V().Count(item => item.включенВповестку) + 1;
                        }
                    }
                    // Header fragment: Ekt, the computed number, blz and the short date of K() in
                    // the current culture.
                    result.Append(StringTable.Ekt()).Append(номерВопроса).Append(StringTable.blz()).Append(assembly.K().ToShortDateString());
                    // When P() is true the EkU fragment is inserted before BoV closes the header.
                    if (assembly.P())
                    {
                        result.Append(StringTable.EkU());
                    }
                    result.Append(StringTable.BoV());
                    // The two date lines are written here only when u() is non-null. When u() is
                    // null they are written in the additional-questions block below, so they still
                    // appear once per row.
                    if (assembly.u() != null)
                    {
                        result.Append(StringTable.Eku());
                        result.Append(StringTable.Ekt());
                        result.Append(номерВопроса);
                        result.Append(StringTable.blz());
                        // h() and H() are passed through Convert.ToDateTime and only their date
                        // part is printed, with j() and g() as the first format argument. A null
                        // value replaces the whole formatted line with the CW fragment.
                        if (assembly.h() != null)
                        {
                            result.AppendFormat(StringTable.EkV(), assembly.j(), Convert.ToDateTime(assembly.h()).Date.ToShortDateString());
                        }
                        else
                        {
                            result.Append(StringTable.CW());
                        }
                        // The third line appears only for Stage3 meetings, when
                        // RecordHelper.IsJointOwnershipInDb is false for the profile's a value,
                        // and when J() is non-null; it takes akqs(), i() and J()'s date.
                        if ((meetingID == ProcedureStage.Stage3) && !RecordHelper.IsJointOwnershipInDb(profile.A[0].a) && assembly.J() != null)
                        {
                            result.AppendFormat(StringTable.Ekv(), assembly.akqs(), assembly.i(), Convert.ToDateTime(assembly.J()).Date.ToShortDateString());
                        }
                        result.Append(StringTable.BoV());
                        result.Append(StringTable.Ekt());
                        result.Append(номерВопроса);
                        result.Append(StringTable.blz());
                        if (assembly.H() != null)
                        {
                            result.AppendFormat(StringTable.EkV(), assembly.g(), Convert.ToDateTime(assembly.H()).Date.ToShortDateString());
                        }
                        else
                        {
                            result.Append(StringTable.CW());
                        }
                        result.Append(StringTable.BoV());
                        // first makes the hidden-results summary appear once, after the first item
                        // only.
                        bool first = true;
                        int номер = 0;
                        // Items are numbered by a running position counted from 1 within this row.
                        foreach (AgendaItem агендаВопрос in assembly.u())
                        {
                            номер++;
                            result.Append(StringTable.BoU());
                            result.Append(StringTable.BPC());
                            // An explicit list number wins. When номерВсписке equals ao() or is
                            // null the running position is used, so three unnumbered items print
                            // 1, 2 and 3.
                            result.Append(агендаВопрос.номерВсписке != StringTable.ao() && агендаВопрос.номерВсписке != null ? агендаВопрос.номерВсписке : номер.ToString());
                            result.Append(StringTable.aCW());
                            result.Append(агендаВопрос.названиеВопроса);
                            result.Append(StringTable.BoV());
                            // Normally each item is followed by its decision, or by the bhz
                            // fragment for an item with вопросБезГолосования set.
                            if (!hideResultsAndCount)
                            {
                                result.Append(StringTable.BPC());
                                if (агендаВопрос.вопросБезГолосования)
                                {
                                    result.Append(StringTable.bhz());
                                }
                                else
                                {
                                    result.Append(агендаВопрос.принятоеРешение);
                                }
                                result.Append(StringTable.BoV());
                            }
                            else
                                if (first)
                            {
                                // With results hidden, the first item is followed by EkW, the u()
                                // count, blz and a stage-dependent closing: Ekw for Stage2, EkX
                                // for any other stage. Later items get only their title block.
                                result.Append(StringTable.EkW());
                                result.Append(assembly.u().Count);
                                result.Append(StringTable.blz());
                                if (meetingID == ProcedureStage.Stage2)
                                {
                                    result.Append(StringTable.Ekw());
                                }
                                else
                                {
                                    result.Append(StringTable.EkX());
                                }
                                result.Append(StringTable.BoV());
                                first = false;
                            }
                            // Every item ends with BoY, whichever branch ran.
                            result.Append(StringTable.BoY());
                        }
                    }
                    if (assembly.V() != null)
                    {
                        // Only included V() items are printed. If none is included, neither the
                        // Ekx heading nor any item is written.
                        if (assembly.V().Count(item => item.включенВповестку) > 0)
                        {
                            result.Append(StringTable.Ekx());
                            // This is the other place the two date lines can be written; it runs
                            // only when u() is null, matching the check above.
                            if (assembly.u() == null)
                            {
                                result.Append(StringTable.Ekt());
                                result.Append(номерВопроса);
                                result.Append(StringTable.blz());
                                if (assembly.h() != null)
                                {
                                    result.AppendFormat(StringTable.EkV(), assembly.j(), Convert.ToDateTime(assembly.h()).Date.ToShortDateString());
                                }
                                else
                                {
                                    result.Append(StringTable.CW());
                                }
                                result.Append(StringTable.BoV());
                                result.Append(StringTable.Ekt());
                                result.Append(номерВопроса);
                                result.Append(StringTable.blz());
                                if (assembly.H() != null)
                                {
                                    result.AppendFormat(StringTable.EkV(), assembly.g(), Convert.ToDateTime(assembly.H()).Date.ToShortDateString());
                                }
                                else
                                {
                                    result.Append(StringTable.CW());
                                }
                                result.Append(StringTable.BoV());
                            }
                            // Additional questions are numbered 1, 2, and so on by position among
                            // included items; their own list numbers are not used here.
                            int n = 1;
                            foreach (var дополнительныйВопрос in assembly.V().Where(item => item.включенВповестку))
                            {
                                result.Append(StringTable.BoU());
                                result.Append(StringTable.BPC());
                                result.Append(n);
                                result.Append(StringTable.aCW());
                                result.Append(дополнительныйВопрос.названиеВопроса);
                                result.Append(StringTable.BoV());
                                // Hidden results suppress the decision lines of additional items
                                // too, but no summary line is written for them.
                                if (!hideResultsAndCount)
                                {
                                    result.Append(StringTable.BPC());
                                    if (дополнительныйВопрос.вопросБезГолосования)
                                    {
                                        result.Append(StringTable.bhz());
                                    }
                                    else
                                    {
                                        result.Append(дополнительныйВопрос.принятоеРешение);
                                    }
                                    result.Append(StringTable.BoV());
                                }
                                result.Append(StringTable.BoY());
                                n++;
                            }
                        }
                    }
                }
            }
            // Rows are concatenated in date order; an empty string means no row met the b or t()
            // condition.
            return result.ToString();
        }

        /// <summary>
        /// Получить общее колчество участников собрания
        /// </summary>
        /// <param name="profileId">Идентификатор профиля</param>
        /// <param name="arbitrManagerId">Идентификатор АУ</param>
        /// <param name="meetingId">Идентификатор собрания</param>
        /// <param name="assemblyId">Идентификатор собрания</param>
        /// <param name="editTextsTransactionInCreation">true, если транзакция начата для создания проекта.</param>
        /// <returns>Общее количество зарегистрированных участников</returns>
        public global::System.String Build(global::System.Guid profileId, global::System.Guid arbitrManagerId, global::System.Guid meetingId,
                                           global::System.Guid assemblyId, global::System.Boolean editTextsTransactionInCreation = false)
        {
            // Получаем текущий профиль
            global::CreditorRegistry.ManagerProcedureDataSet профиль = ProcedureService.LoadBooking(arbitrManagerId, meetingId, assemblyId);

            // Получаем последнюю редакцию для собрания с этим идентификатором
            global::DataSync.t редакцияСобранияКредиторов;

            // Same edition selection as the four-argument Build. A call with four arguments binds
            // to that overload, since C# prefers a candidate that needs no default arguments, so
            // this one runs only when the flag is passed explicitly.
            if (DebtorRepository.IsDefaultDebtor(DebtorRepository.LoadDebtorDefault(профиль.A[0].B).A[0]))
            {
                // With the flag set the listing is read through FetchWithConnection with a null
                // third argument instead of FetchByOwnerAndType. The stage choice is the same
                // either way: Stage1 for the default debtor, Stage0 otherwise.
                if (editTextsTransactionInCreation)
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchWithConnection(профиль.A[0].IdentifierValue4, ProcedureStage.Stage1, null);
                }
                else
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage1);
                }
            }
            else
            {
                if (editTextsTransactionInCreation)
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchWithConnection(профиль.A[0].IdentifierValue4, ProcedureStage.Stage0, null);
                }
                else
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage0);
                }
            }

            // Получаем идентификатор текущей редакции собрания
            System.Guid идентификаторТекущейРедакции = System.Guid.Empty;
            // The last row in table order whose B date is not after today wins, exactly as in the
            // other overload.
            foreach (global::DataSync.t.CreditorMeetingRow значениеСведения in редакцияСобранияКредиторов.A)
            {
                System.DateTime датаРедакции = значениеСведения.B;
                if (датаРедакции.Date <= System.DateTime.Now)
                {
                    идентификаторТекущейРедакции = значениеСведения.A;
                }
            }

            // Stays 0 when no edition is in force.
            System.Int32 общееКоличество = 0;

            if (!идентификаторТекущейРедакции.Equals(System.Guid.Empty))
            {
                // Получаем собрание
                ItemStatusHelper собрание = new ItemStatusHelper(идентификаторТекущейРедакции);
                // Stage2 and Stage3 meetings report 0.
                if (собрание.o() != ProcedureStage.Stage2 && собрание.o() != ProcedureStage.Stage3)
                {
                    // Counts participants with Registred set, regardless of CanVote or claim sums.
                    // Example: five registered among eight participants gives "5".
                    общееКоличество = собрание.x().Count(p => p.Registred);
                }
            }

            return общееКоличество.ToString();
        }

        /// <summary>
        /// Получает общую сумму по требованиям для текущей редакции собрания
        /// </summary>
        /// <param name="profileId">Идентификатор мероприятия</param>
        /// <param name="ВсеЗарегистрированные">Если Истина, сумма считается по идентификатору мероприятия</param>
        /// <param name="editTextsTransactionInCreation">true, если транзакция создана для создания проекта.</param>
        /// <returns>Общая сумма по требованиям</returns>
        public global::System.Decimal CalculateTotal(global::System.Guid profileId, global::System.Boolean ВсеЗарегистрированные = false, global::System.Boolean editTextsTransactionInCreation = false)
        {
            // Unlike Build, the profile here is loaded by a single id with LoadByIdentifier, and
            // A[0] is read without first checking that the table has a row.
            global::CreditorRegistry.ManagerProcedureDataSet профиль = ProcedureService.LoadByIdentifier(profileId);

            // Получаем последнюю редакцию для собрания с этим идентификатором
            global::DataSync.t редакцияСобранияКредиторов;
            // Stage selection mirrors Build: the default debtor reads Stage1 meetings, any other
            // debtor Stage0, and the transaction flag switches to FetchWithConnection.
            if (DebtorRepository.IsDefaultDebtor(DebtorRepository.LoadDebtorDefault(профиль.A[0].B).A[0]))
            {
                if (editTextsTransactionInCreation)
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchWithConnection(профиль.A[0].IdentifierValue4, ProcedureStage.Stage1, null);
                }
                else
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage1);
                }
            }
            else
            {
                if (editTextsTransactionInCreation)
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchWithConnection(профиль.A[0].IdentifierValue4, ProcedureStage.Stage0, null);
                }
                else
                {
                    редакцияСобранияКредиторов = BulletinRepository.FetchByOwnerAndType(профиль.A[0].IdentifierValue4, ProcedureStage.Stage0);
                }
            }


            // Получаем идентификатор текущей редакции собрания
            System.Guid идентификаторТекущейРедакции = System.Guid.Empty;
            // The last row in table order whose B date is not after today supplies the edition id.
            foreach (global::DataSync.t.CreditorMeetingRow значениеСведения in редакцияСобранияКредиторов.A)
            {
                System.DateTime датаРедакции = значениеСведения.B;
                if (датаРедакции.Date <= System.DateTime.Now)
                {
                    идентификаторТекущейРедакции = значениеСведения.A;
                }
            }

            // 0m is returned when no edition is in force today.
            System.Decimal общаяСуммаПоТребованиям = 0m;
            if (!идентификаторТекущейРедакции.Equals(System.Guid.Empty))
            {
                // Получаем собрание
                ItemStatusHelper собрание = new ItemStatusHelper(идентификаторТекущейРедакции);
                собрание.x();

                // With ВсеЗарегистрированные the total comes from a(profileId); otherwise it comes
                // from aa() with no argument.
                if (ВсеЗарегистрированные)
                {
                    общаяСуммаПоТребованиям = собрание.a(profileId);
                }
                else
                {
                    общаяСуммаПоТребованиям = собрание.aa();
                }
            }

            return общаяСуммаПоТребованиям;
        }

        /// <summary>
        /// Writes the voting list for one meeting as tag-wrapped text: a date header, an optional
        /// address, one node per participant claim, the claim groups, the non-voters and a block of
        /// totals. The show flag is passed on as the node writers' service argument, so true leaves
        /// out each participant's address tag.
        /// </summary>
        public global::System.String Describe(global::System.Guid assemblyId, global::System.Boolean show)
        {
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            // The ungrouped loop and AppendGroupClaims read this same list. Group processing
            // overwrites Document and RepresentativeName on group members, so those objects change
            // for the rest of the call.
            System.Collections.Generic.List<AssemblyParticipant> участники = собрание.x();
            // ae() switches between two accountings. When true, a participant's pledge and
            // unsecured sums are reported together against aa(). When false, unsecured sums are
            // reported against ab() and pledges get separate secured nodes.
            System.Boolean сНезащищенными = собрание.ae();
            global::System.Text.StringBuilder result = new global::System.Text.StringBuilder();

            System.Xml.XmlDocument doc = new global::System.Xml.XmlDocument();
            // The header line is written with AppendLine, so it ends with a line break, unlike the
            // tags written after it.
            result.AppendLine(StringTable.EkY() + собрание.K().ToShortDateString() + StringTable.Eky());
            // The address tag is omitted when Q().AddressString is null or empty; otherwise it is
            // escaped before being wrapped.
            if (!string.IsNullOrEmpty(собрание.Q().AddressString))
            {
                AppendTag(result, doc, StringTable.WD(), EscapeXml(собрание.Q().AddressString));
            }
            // The date tag uses the CachedString946 pattern, unlike the short date in the header
            // line.
            AppendTag(result, doc, StringTable.bly(), собрание.K().ToString(StringTable.CachedString946()));
            // Running numbers for unsecured and secured nodes both start at 1 and are advanced
            // through ref by each node writer.
            int количествоПринявшихУчастие = 1;
            int количествоЗарегистрированных = 1;
            // Totals collected across ungrouped participants and then groups: claimSum is money,
            // claimSumPercent the sum of vote percents, and claimNumber the sum of each claim's
            // share of the base total.
            decimal claimSum = 0;
            decimal claimSumPercent = 0;
            decimal claimNumber = 0;
            // Only voting participants without a claim group are handled here. Grouped ones are
            // written by AppendGroupClaims, and non-voters are written at the end.
            foreach (var participant in участники.Where(p => p.CanVote).ToList())
            {
                if (participant.ClaimGroupIdArray == null)
                {
                    if (сНезащищенными)
                    {
                        // Participants whose ClaimSum and ClaimPawnSum are both zero produce no
                        // node and add nothing to the totals.
                        if (participant.ClaimSum != 0 || participant.ClaimPawnSum != 0)
                        {
                            // The present-vote percent falls back to VotePercent for a pledge-only
                            // participant whose ClaimSum is 0, and is PresentVoteUnsecuredPercent
                            // otherwise.
                            var votePercent = participant.ClaimSum == 0 ? participant.VotePercent : participant.PresentVoteUnsecuredPercent;
                            // The share passed as claimNumber is the combined sum over aa(). aa()
                            // must be non-zero here, as decimal division by zero throws. Example:
                            // ClaimSum 300 and ClaimPawnSum 200 with aa() 2000 give 500 / 2000 =
                            // 0.25.
                            CreateNodeInsecureCreditors(ref result, ref количествоПринявшихУчастие, doc, participant, participant.ClaimSum + participant.ClaimPawnSum, participant.ClaimPawnSum, participant.ClaimSum, participant.VotePercent,
                                (participant.ClaimSum + participant.ClaimPawnSum) / собрание.aa(), votePercent, participant.RepresentativeName, participant.Document, show, количество: 1);
                            // The same combined sum, share and VotePercent are added to the
                            // running totals, so the footer matches the nodes.
                            claimSum += participant.ClaimSum + participant.ClaimPawnSum;
                            claimNumber += (participant.ClaimSum + participant.ClaimPawnSum) / собрание.aa();
                            claimSumPercent += participant.VotePercent;
                        }
                    }
                    else
                    {
                        if (participant.ClaimSum != 0 || participant.ClaimPawnSum != 0)
                        {
                            // A pledge-only participant gets just a secured node and adds nothing
                            // to the totals in this mode.
                            if (participant.ClaimSum == 0 && participant.ClaimPawnSum > 0)
                            {
                                CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, show, количество: 1);
                            }
                            else
                            {
                                // Unsecured part: ClaimSum is passed as both the total and the
                                // unsecured sum, and its share is taken against ab(). Example:
                                // ClaimSum 100 with ab() 1000 gives 0.1. ab() must be non-zero.
                                CreateNodeInsecureCreditors(ref result, ref количествоПринявшихУчастие, doc, participant, participant.ClaimSum, participant.ClaimPawnSum, participant.ClaimSum, participant.VoteUnsecuredPercent,
                                    participant.ClaimSum / собрание.ab(), participant.PresentVoteUnsecuredPercent, participant.RepresentativeName, participant.Document, show, количество: 1);
                                claimSum += participant.ClaimSum;
                                claimNumber += participant.ClaimSum / собрание.ab();
                                claimSumPercent += participant.VoteUnsecuredPercent;
                                // A participant with both kinds of claim gets a second, secured
                                // node after the unsecured one, numbered by the other counter.
                                if (participant.ClaimSum > 0 && participant.ClaimPawnSum > 0)
                                {
                                    CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, show, количество: 1);
                                }
                            }
                        }
                    }

                }
            }

            var claimGroups = собрание.z();

            // Groups are written after all ungrouped voters. The totals go in by ref, so group
            // sums land in the footer, while the two counters go in by value.
            AppendGroupClaims(ref result, doc, собрание, claimGroups, участники, количествоПринявшихУчастие, количествоЗарегистрированных, сНезащищенными, ref claimSum, ref claimSumPercent, ref claimNumber);
            // Non-voters close the list as secured nodes with claimGroupSum 0. participantCanVote
            // keeps its default of false, so each node shows the participant's own ClaimPawnSum.
            foreach (var participant in участники.Where(p => !p.CanVote).ToList())
            {
                CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, show, количество: 1, claimGroupSum: 0);
            }
            // Footer totals: aA() fills both base fields when ae() is true; otherwise aA() fills
            // the first and aB() the second. The collected sum, percent and share follow.
            AppendTag(result, doc, StringTable.EkZ(), CommonHelpers.DecimalToText(собрание.aA()));
            AppendTag(result, doc, StringTable.Ekz(), сНезащищенными ? CommonHelpers.DecimalToText(собрание.aA()) : CommonHelpers.DecimalToText(собрание.aB()));
            AppendTag(result, doc, StringTable.ELA(), CommonHelpers.DecimalToText(claimSum));
            // Percent and share are formatted with the invariant culture using the ELB pattern,
            // and every BJ substring is then replaced by Pf.
            AppendTag(result, doc, StringTable.ELa(), string.Format(CultureInfo.InvariantCulture, StringTable.ELB(), claimSumPercent).Replace(StringTable.BJ(), StringTable.Pf()));
            AppendTag(result, doc, StringTable.ELb(), string.Format(CultureInfo.InvariantCulture, StringTable.ELB(), claimNumber).Replace(StringTable.BJ(), StringTable.Pf()));
            return result.ToString();
        }

        /// <summary>
        /// Writes the nodes for every claim group, using the group's own sums and percents rather
        /// than those of its members. Members are the participants of the passed list holding the
        /// group id, plus any from Y() holding it whose ID is not already present. Totals change
        /// through ref. The two counters arrive by value, so the numbers given here start from the
        /// caller's values and do not change them.
        /// </summary>
        public void AppendGroupClaims(ref StringBuilder result, XmlDocument doc, ItemStatusHelper собрание, List<AssemblyGroupClaim> claimGroups, List<AssemblyParticipant> участники, int количествоПринявшихУчастие, int количествоЗарегистрированных, bool сНезащищенными, ref decimal claimSum, ref decimal claimSumPercent, ref decimal claimNumber)
        {
            foreach (var assemblyClaimGroup in claimGroups)
            {
                // Membership is a Contains test on ClaimGroupIdArray; participants with a null
                // array are never members.
                var claimGroupsParticipants = участники.Where(p => p.ClaimGroupIdArray != null
                                                                   && p.ClaimGroupIdArray.Contains(assemblyClaimGroup.ID))
                                                                   .ToList();
                var groupParticipants = claimGroupsParticipants.Select(p => p.ID).ToList();


                // Adds members present only in Y(), skipping IDs already taken from the passed
                // list so that no participant appears twice in a group.
                var otherParticipants = собрание.Y().Where(p => p.ClaimGroupIdArray != null
                                                            && p.ClaimGroupIdArray.Contains(assemblyClaimGroup.ID)
                                                            && !groupParticipants.Contains(p.ID))
                                                            .ToList();
                claimGroupsParticipants.AddRange(otherParticipants);

                // A non-voting group skips every sum check and goes straight to secured nodes for
                // each member.
                if (assemblyClaimGroup.CanVote)
                {
                    //результаты по группе требований
                    if (сНезащищенными)
                    {
                        // Groups with both sums at zero are skipped in this mode and add nothing
                        // to the totals.
                        if (assemblyClaimGroup.ClaimSum > 0 || assemblyClaimGroup.ClaimPawnSum > 0)
                        {
                            // Same fallback as for single participants: VotePercent when the group
                            // has no unsecured sum, PresentVoteUnsecuredPercent otherwise.
                            var datаSumVote = assemblyClaimGroup.ClaimSum == 0 ? assemblyClaimGroup.VotePercent : assemblyClaimGroup.PresentVoteUnsecuredPercent;
                            int n = 0;
                            // The first non-empty Document and the first non-empty
                            // RepresentativeName among members are copied onto every member.
                            // AssemblyParticipant is a class, since its properties are assigned
                            // through the foreach variable, so these writes change the objects
                            // shared with the caller's lists.
                            var Document = claimGroupsParticipants.Where(p => !string.IsNullOrEmpty(p.Document)).Select(p => p.Document).FirstOrDefault();
                            var RepresenatativeName = claimGroupsParticipants.Where(p => !string.IsNullOrEmpty(p.RepresentativeName)).Select(p => p.RepresentativeName).FirstOrDefault();
                            foreach (var participant in claimGroupsParticipants)
                            {
                                participant.Document = Document;
                                participant.RepresentativeName = RepresenatativeName;
                                // Every member's node carries the group's totals and the group's
                                // RepresentativeName and Document. количество is the member count
                                // on the first node and 1 on the rest, so three members give 3, 1,
                                // 1. Address tags are always written, since service is false.
                                CreateNodeInsecureCreditors(ref result, ref количествоПринявшихУчастие, doc, participant, assemblyClaimGroup.ClaimSum + assemblyClaimGroup.ClaimPawnSum, assemblyClaimGroup.ClaimPawnSum, assemblyClaimGroup.ClaimSum, assemblyClaimGroup.VotePercent,
       (assemblyClaimGroup.ClaimSum + assemblyClaimGroup.ClaimPawnSum) / собрание.aa(), datаSumVote, assemblyClaimGroup.RepresentativeName, assemblyClaimGroup.Document,
       service: false, participantCanVote: true, количество: n == 0 ? claimGroupsParticipants.Count : 1);
                                n++;
                            }

                            // Group totals are added once, after the member loop, however many
                            // members the group has. A group with no members still adds them.
                            claimSum += assemblyClaimGroup.ClaimSum + assemblyClaimGroup.ClaimPawnSum;
                            claimNumber += (assemblyClaimGroup.ClaimSum + assemblyClaimGroup.ClaimPawnSum) / собрание.aa();
                            claimSumPercent += assemblyClaimGroup.VotePercent;
                        }
                    }
                    else
                    {
                        //результаты по группе требований
                        if (assemblyClaimGroup.ClaimSum == 0 && assemblyClaimGroup.ClaimPawnSum > 0)
                        {
                            // Pledge-only group: each member gets a secured node whose sum is the
                            // group's ClaimPawnSum, because participantCanVote is true. No totals
                            // are added.
                            int n = 0;
                            foreach (var participant in claimGroupsParticipants)
                            {
                                CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, service: false, participantCanVote: true,
                                    количество: n == 0 ? claimGroupsParticipants.Count : 1, claimGroupSum: assemblyClaimGroup.ClaimPawnSum);
                                n++;

                            }
                        }
                        else
                        {
                            // Unsecured group nodes use the group's ClaimSum over ab() as share;
                            // for example 400 over 2000 gives 0.2.
                            if (assemblyClaimGroup.ClaimSum > 0 || assemblyClaimGroup.ClaimPawnSum > 0)
                            {
                                int n = 0;
                                foreach (var participant in claimGroupsParticipants)
                                {

                                    CreateNodeInsecureCreditors(ref result, ref количествоПринявшихУчастие, doc, participant, assemblyClaimGroup.ClaimSum, assemblyClaimGroup.ClaimPawnSum, assemblyClaimGroup.ClaimSum, assemblyClaimGroup.VoteUnsecuredPercent,
              assemblyClaimGroup.ClaimSum / собрание.ab(), assemblyClaimGroup.PresentVoteUnsecuredPercent, assemblyClaimGroup.RepresentativeName, assemblyClaimGroup.Document,
              service: false, participantCanVote: true, количество: n == 0 ? claimGroupsParticipants.Count : 1);
                                    n++;
                                }

                                // Only the unsecured ClaimSum, its share and VoteUnsecuredPercent
                                // go into the totals in this mode.
                                claimSum += assemblyClaimGroup.ClaimSum;
                                claimNumber += assemblyClaimGroup.ClaimSum / собрание.ab();
                                claimSumPercent += assemblyClaimGroup.VoteUnsecuredPercent;
                                // A group with both kinds of claim then gets a second pass of
                                // secured nodes, one per member. n is reset to 0 so the first of
                                // them again carries the member count.
                                if (assemblyClaimGroup.ClaimSum > 0 && assemblyClaimGroup.ClaimPawnSum > 0)
                                {
                                    n = 0;
                                    foreach (var participant in claimGroupsParticipants)
                                    {

                                        CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, service: false, participantCanVote: true,
                                                     количество: n == 0 ? claimGroupsParticipants.Count : 1, claimGroupSum: assemblyClaimGroup.ClaimPawnSum);
                                        n++;


                                    }
                                }
                            }


                        }

                    }
                }
                else
                {
                    // Non-voting group members are still written with participantCanVote true, so
                    // the sum shown is the group's ClaimPawnSum, not the member's.
                    int n = 0;
                    foreach (var participant in claimGroupsParticipants)
                    {
                        CreateNodeSecuredCreditors(ref result, ref количествоЗарегистрированных, doc, participant, service: false, participantCanVote: true, количество: n == 0 ? claimGroupsParticipants.Count : 1, claimGroupSum: assemblyClaimGroup.ClaimPawnSum);
                        n++;
                    }
                }
            }
        }

        /// <summary>
        /// Выводит голосующего участника
        /// </summary>
        /// <param name="result">Xml</param>
        /// <param name="count">количество в Xml</param>
        /// <param name="doc"></param>
        /// <param name="participant">Участник собрания</param>
        /// <param name="service">Не выводить адрес участника</param>
        private void CreateNodeInsecureCreditors(ref global::System.Text.StringBuilder result, ref global::System.Int32 count, global::System.Xml.XmlDocument doc, AssemblyParticipant participant, decimal claimSum, decimal claimPawnSum, decimal claimUnsecuredSum, decimal votePercent, decimal claimNumber, decimal presentVotePercent, string representativeName, string document, global::System.Boolean service = false, bool participantCanVote = false, int количество = 1)
        {
            // Node layout: the opening ELC line, then the voting flag and количество as bool and
            // int text, the representative and document escaped, and status and ID unescaped.
            result.AppendLine(StringTable.ELC());
            AppendTag(result, doc, StringTable.ELc(), participantCanVote.ToString());
            AppendTag(result, doc, StringTable.ELD(), количество.ToString());
            AppendTag(result, doc, StringTable.Ks(), EscapeXml(representativeName));
            AppendTag(result, doc, StringTable.bki(), EscapeXml(document));

            AppendTag(result, doc, StringTable.CachedString773(), participant.Status);
            AppendTag(result, doc, StringTable.LocalText698(), participant.ID.ToString());

            // service set to true leaves out the address tag; Describe passes its show flag here.
            if (!service)
            {
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(GetParticipantAddress(participant)));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            AppendTag(result, doc, StringTable.ELE(), participant.RegistrationTime);
            // In this node ELe receives the running number and ELF the fixed LocalText511 text.
            // The secured node writer places them the other way round.
            AppendTag(result, doc, StringTable.ELe(), count.ToString());
            AppendTag(result, doc, StringTable.ELF(), StringTable.LocalText511());

            // Money values go through CommonHelpers.DecimalToText. Each of the four percent-like
            // values gets its own format from GetPercentFormat, sized to that value, followed by
            // the BJ to Pf replacement.
            AppendTag(result, doc, StringTable.LocalText699(), CommonHelpers.DecimalToText(claimSum));
            AppendTag(result, doc, StringTable.ELf(), CommonHelpers.DecimalToText(claimPawnSum));
            AppendTag(result, doc, StringTable.ELG(), CommonHelpers.DecimalToText(claimUnsecuredSum));
            AppendTag(result, doc, StringTable.ELg(), string.Format(CultureInfo.InvariantCulture, GetPercentFormat(votePercent), votePercent).Replace(StringTable.BJ(), StringTable.Pf()));
            AppendTag(result, doc, StringTable.ELH(), string.Format(CultureInfo.InvariantCulture, GetPercentFormat(claimNumber), claimNumber).Replace(StringTable.BJ(), StringTable.Pf()));
            AppendTag(result, doc, StringTable.ELh(), string.Format(CultureInfo.InvariantCulture, GetPercentFormat(presentVotePercent), presentVotePercent).Replace(StringTable.BJ(), StringTable.Pf()));
            // The last percent always comes from the participant's own VoteUnsecuredPercent, even
            // when the other values passed in are a group's.
            AppendTag(result, doc, StringTable.ELI(), string.Format(CultureInfo.InvariantCulture, GetPercentFormat(participant.VoteUnsecuredPercent), participant.VoteUnsecuredPercent).Replace(StringTable.BJ(), StringTable.Pf()));
            // This node has an extra ELi line before its closing ELJ line, which the secured node
            // writer does not write.
            result.AppendLine(StringTable.ELi());
            result.AppendLine(StringTable.ELJ());
            // Raises the caller's counter through ref, so the next node of this kind gets the next
            // number.
            count++;
        }

        /// <summary>
        /// Выводит участника с залоговыми требованиями
        /// </summary>
        /// <param name="result">Xml</param>
        /// <param name="count">количество в Xml</param>
        /// <param name="doc"></param>
        /// <param name="participant">Участник собрания</param>
        /// <param name="service">Не выводить адрес участника</param>
        private void CreateNodeSecuredCreditors(ref global::System.Text.StringBuilder result, ref global::System.Int32 count, global::System.Xml.XmlDocument doc, AssemblyParticipant participant, global::System.Boolean service = false, bool participantCanVote = false, int количество = 1, decimal claimGroupSum = 0)
        {
            // Shorter node for pledge claims and non-voters, with no percent values apart from a
            // fixed ELg placeholder.
            result.AppendLine(StringTable.ELC());
            AppendTag(result, doc, StringTable.ELc(), participantCanVote.ToString());
            AppendTag(result, doc, StringTable.ELD(), количество.ToString());
            AppendTag(result, doc, StringTable.ELE(), participant.RegistrationTime);
            AppendTag(result, doc, StringTable.Ks(), EscapeXml(participant.RepresentativeName));
            AppendTag(result, doc, StringTable.bki(), EscapeXml(participant.Document));
            AppendTag(result, doc, StringTable.CachedString773(), participant.Status);
            AppendTag(result, doc, StringTable.LocalText698(), participant.ID.ToString());
            if (!service)
            {
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(GetParticipantAddress(participant)));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            // Here ELe is the fixed LocalText511 text and ELF the running number.
            AppendTag(result, doc, StringTable.ELe(), StringTable.LocalText511());
            AppendTag(result, doc, StringTable.ELF(), count.ToString());
            // participantCanVote decides where the sum comes from: true takes claimGroupSum, false
            // takes the participant's own ClaimPawnSum. A zero sum is shown as the btn fragment
            // instead of a number.
            var withPawn = participantCanVote ? claimGroupSum : participant.ClaimPawnSum;
            AppendTag(result, doc, StringTable.LocalText699(), withPawn == 0 ? StringTable.btn() : CommonHelpers.DecimalToText(withPawn));
            AppendTag(result, doc, StringTable.ELg(), StringTable.btn());
            result.AppendLine(StringTable.ELJ());
            // Raises the secured-node counter shared with the caller.
            count++;
        }

        /// <summary>
        /// Получить повестку общего собрания по Id собрания
        /// </summary>
        /// <param name="arbitrManagerID">Идентификатор АУ</param>
        /// <param name="assemblyId">Id собрания</param>
        /// <returns>Получить повестку общего собрания</returns>
        public global::System.String Compose(global::System.Guid arbitrManagerID, global::System.Guid assemblyId)
        {
            // An empty assembly id returns an empty string before the meeting is opened.
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            global::System.Text.StringBuilder result = new global::System.Text.StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            // u() items are listed without checking включенВповестку. Each gets its number, its
            // title, the bqB fragment and either bhz for an item not voted on or its recorded
            // decision.
            if (собрание.u() != null)
            {
                result.Append(StringTable.ELj());
                int n = 0;
                foreach (var вопрос in собрание.u())
                {
                    n++;
                    result.Append(StringTable.BoU());
                    result.Append(StringTable.BPC());
                    // List number first, then the running position, as in the other agenda
                    // listings.
                    result.Append(вопрос.номерВсписке != StringTable.ao() && вопрос.номерВсписке != null ? вопрос.номерВсписке : n.ToString());
                    result.Append(StringTable.aCW());
                    result.Append(вопрос.названиеВопроса);
                    result.Append(StringTable.BoV());
                    result.Append(StringTable.bqB());
                    result.Append(StringTable.BPC());
                    if (вопрос.вопросБезГолосования)
                    {
                        result.Append(StringTable.bhz());
                    }
                    else
                    {
                        result.Append(вопрос.принятоеРешение);
                    }
                    result.Append(StringTable.BoV());
                    result.Append(StringTable.BoY());
                }
            }
            if (собрание.V() != null)
            {
                // Additional questions appear only when at least one is included; they come under
                // the ELK heading and are numbered 1, 2, and so on among included ones.
                if (собрание.V().Count(item => item.включенВповестку) > 0)
                {
                    result.Append(StringTable.ELK());
                    int n = 1;
                    foreach (var вопрос in собрание.V().Where(item => item.включенВповестку))
                    {
                        result.Append(StringTable.BoU());
                        result.Append(StringTable.BPC());
                        result.Append(n);
                        result.Append(StringTable.aCW());
                        result.Append(вопрос.названиеВопроса);
                        result.Append(StringTable.BoV());
                        result.Append(StringTable.bqB());
                        result.Append(StringTable.BPC());
                        if (вопрос.вопросБезГолосования)
                        {
                            result.Append(StringTable.bhz());
                        }
                        else
                        {
                            result.Append(вопрос.принятоеРешение);
                        }
                        result.Append(StringTable.BoV());
                        result.Append(StringTable.BoY());
                        n++;
                    }
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Получает повестку собрания по идентификатору мероприятия и собрания
        /// </summary>
        /// <param name="arbitrManagerID">Идентификатор мероприятия</param>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="personId">Идентификатор лица</param>
        /// <param name="procedureTypeId">Идентификатор типа процедуры</param>
        /// <param name="assemblyId">Идентификатор собрания</param>
        /// <returns>Повестка собрания</returns>
        public global::System.String Compose(global::System.Guid arbitrManagerID, global::System.Guid debtorId, global::System.Guid personId, global::System.Guid procedureTypeId, global::System.Guid assemblyId)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            // The meeting type is read from the assembly with BulletinRepository.GetBulletinType
            // and drives the vote labels and result layouts below.
            ProcedureStage meetingId = BulletinRepository.GetBulletinType(assemblyId);
            global::System.Text.StringBuilder result = new global::System.Text.StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            // debtorName comes from the procedure profile and debtorField from the debtor id. The
            // debtor row supplies Y for declension, and foundationText is the profile's document
            // text in the nominative case.
            string debtorName = GetDebtorName(arbitrManagerID);
            string debtorField = DebtorRepository.GetDebtorField(debtorId, null, null);
            global::DataSync.DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorDefault(debtorId).A[0];
            string foundationText = FoundationTextBuilder.GetDocumentText(ProcedureService.LoadByIdentifier(arbitrManagerID).A[0], Padezh.Nominative, true, true, true);
            // u() is iterated without a null check here, so the meeting must have that list. Only
            // included items produce output.
            foreach (AgendaItem agendaItem in собрание.u())
            {
                if (agendaItem.включенВповестку)
                {
                    // Items not voted on get a paragraph chosen by title prefix. The first
                    // matching branch wins, and an unmatched title keeps ao().
                    if (agendaItem.вопросБезГолосования)
                    {
                        string текст = StringTable.ao();
                        // Titles starting with ELk or ELL, ELm and ELn each get foundationText,
                        // their own fragment and debtorField.
                        if (agendaItem.названиеВопроса.StartsWith(StringTable.ELk()) || agendaItem.названиеВопроса.StartsWith(StringTable.ELL()))
                        {
                            текст = foundationText + StringTable.ELl() + debtorField + StringTable.ELM();
                        }
                        else if (agendaItem.названиеВопроса.StartsWith(StringTable.ELm()))
                        {
                            текст = foundationText + StringTable.ELN() + debtorField + StringTable.ELM();
                        }
                        else if (agendaItem.названиеВопроса.StartsWith(StringTable.ELn()))
                        {
                            текст = foundationText + StringTable.ELO() + debtorField + StringTable.ELM();
                        }
                        else if (agendaItem.названиеВопроса.StartsWith(StringTable.ELo()) && procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E)))
                        {
                            // The ELo branches depend on procedureTypeId: OwnershipType2.E uses
                            // ELP and OwnershipType2.e uses ELp. Both decline the debtor field to
                            // the genitive with TitleDeclensionFormatter, passing !debtor.Y.
                            текст = foundationText + StringTable.ELP() + TitleDeclensionFormatter.A(debtorField, Padezh.Genitive, !debtor.Y) + StringTable.ELM();
                        }
                        else if (agendaItem.названиеВопроса.StartsWith(StringTable.ELo()) && procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e)))
                        {
                            текст = foundationText + StringTable.ELp() + TitleDeclensionFormatter.A(debtorField, Padezh.Genitive, !debtor.Y) + StringTable.ELM();
                        }
                        else if (agendaItem.названиеВопроса.StartsWith(StringTable.ELo()) && meetingId == ProcedureStage.Stage0 && собрание.P() == false && procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F)))
                        {
                            // The last branch also requires a Stage0 meeting with P() false and
                            // OwnershipType2.F, and has no foundation text in front.
                            текст = StringTable.ELQ() + TitleDeclensionFormatter.A(debtorField, Padezh.Genitive, !debtor.Y) + StringTable.ELM();
                        }

                        // Items not voted on print their own номерВсписке with no fallback and do
                        // not advance n.
                        result.Append(StringTable.BPm()).Append(StringTable.ELq()).Append(agendaItem.номерВсписке).Append(StringTable.ELR()).Append(WithDebtorSuffix(StringTable.ELr(), personId)).Append(debtorName).Append(StringTable.ELS()).Append(StringTable.BPm()).Append(текст).Append(StringTable.ELs());
                    }
                    else//Все остальные вопросы
                    {
                        // n counts only voted items, so the fallback number skips the others.
                        // Example: an item not voted on followed by two voted items without list
                        // numbers gives fallback numbers 1 and 2.
                        n++;
                        // The heading label depends on the meeting type, the vote method and
                        // whether pledge creditors' votes count; see schitatPercent.
                        string datаSumVote = schitatPercent(meetingId, agendaItem.типРасчетаГолосов, agendaItem.учетГолосовЗалогКредиторов);

                        // The block uses формулировкаРешения when it is set and falls back to the
                        // item title otherwise.
                        result.Append(StringTable.BPm()).Append(StringTable.ELq()).Append(agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString()).Append(StringTable.ELR()).Append(WithDebtorSuffix(StringTable.ELr(), personId)).Append(debtorName).Append(StringTable.ELS())
                            .Append(StringTable.BPm()).Append(StringTable.ELT()).Append(string.IsNullOrEmpty(agendaItem.формулировкаРешения) ? agendaItem.названиеВопроса : agendaItem.формулировкаРешения).Append(StringTable.ELt())
                            .Append(StringTable.BPN()).Append(StringTable.BPm() + debtorName + WithDebtorSuffix(StringTable.ELU(), personId) + StringTable.ELu()).Append(StringTable.BPm() + datаSumVote + StringTable.BPN())
                            .Append(StringTable.BPm()).Append(StringTable.ELV());
                        // Bulletin1 to Bulletin4 each get their own result layout. Any other
                        // bulletin type writes no result block but still gets the invalid-ballot
                        // note and the decision.
                        switch (agendaItem.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                CreateNodeResult(agendaItem, meetingId, ref result);
                                break;
                            case BulletinTypes.Bulletin2:
                                CreateNodeTable(agendaItem, meetingId, ref result);
                                break;
                            case BulletinTypes.Bulletin3:
                                CreateNodeZero(agendaItem, ref result);
                                break;
                            case BulletinTypes.Bulletin4:
                                CreateNodeOnline(agendaItem, ref result);
                                break;
                        }
                        // CreateCompanyNode appends the invalid-ballot summary before the decision
                        // text.
                        CreateCompanyNode(result, agendaItem, собрание, agendaItem.типБюллетеня);
                        result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                    }

                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Renders included agenda items as result blocks without the debtor lead-in paragraph used
        /// by Compose. Items not voted on get a short block whose body is the ao() fragment.
        /// </summary>
        public global::System.String Render(global::System.Guid arbitrManagerID, global::System.Guid personId, global::System.Guid assemblyId)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            ProcedureStage meetingId = BulletinRepository.GetBulletinType(assemblyId);
            global::System.Text.StringBuilder result = new StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            // The debtor name is used only in the blocks of items not voted on.
            string debtorName = GetDebtorName(arbitrManagerID);
            foreach (AgendaItem agendaItem in собрание.u())
            {
                if (agendaItem.включенВповестку)
                {
                    if (agendaItem.вопросБезГолосования)
                    {
                        string text = StringTable.ao();
                        result.Append(StringTable.BPm()).Append(StringTable.ELq()).Append(agendaItem.номерВсписке).Append(StringTable.ELR()).Append(WithDebtorSuffix(StringTable.ELr(), personId)).Append(debtorName).Append(StringTable.ELS()).Append(StringTable.BPm()).Append(text).Append(StringTable.ELs());
                    }
                    else//Все остальные вопросы
                    {
                        // As in Compose, n counts only included voted items and feeds the fallback
                        // number.
                        n++;
                        result.Append(StringTable.ELw()).Append(StringTable.ELX()).Append(agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString()).Append(StringTable.ELx())
                            .Append(StringTable.BPm()).Append(StringTable.ELY()).Append(string.IsNullOrEmpty(agendaItem.формулировкаРешения) ? agendaItem.названиеВопроса : agendaItem.формулировкаРешения).Append(StringTable.ELt())
                            .Append(StringTable.BPN())
                            .Append(StringTable.BPm()).Append(StringTable.ELV());
                        switch (agendaItem.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                CreateNodeResult(agendaItem, meetingId, ref result);
                                break;
                            case BulletinTypes.Bulletin2:
                                CreateNodeTable(agendaItem, meetingId, ref result);
                                break;
                            case BulletinTypes.Bulletin3:
                                CreateNodeZero(agendaItem, ref result);
                                break;
                            case BulletinTypes.Bulletin4:
                                CreateNodeOnline(agendaItem, ref result);
                                break;
                        }
                        CreateCompanyNode(result, agendaItem, собрание, agendaItem.типБюллетеня);
                        // ELy follows the item at which n reaches u().Count. Since n counts only
                        // included voted items, that happens only when every u() item is one.
                        if (n == собрание.u().Count)
                        {
                            result.Append(StringTable.ELy());
                        }
                        result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                    }
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Renders every included item with the participant-count layouts: Bulletin1 and Bulletin2
        /// use the overloads fed by P(), R() and r(), and other types get no result block.
        /// </summary>
        public global::System.String Render(global::System.Guid arbitrManagerID, global::System.Guid assemblyId)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            ProcedureStage meetingId = BulletinRepository.GetBulletinType(assemblyId);
            global::System.Text.StringBuilder result = new global::System.Text.StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            GetDebtorName(arbitrManagerID);
            foreach (AgendaItem agendaItem in собрание.u())
            {
                if (agendaItem.включенВповестку)
                {
                    // Here n counts every included item, whether voted on or not.
                    n++;

                    // This layout uses ELZ after the number, where the three-argument Render uses
                    // ELx.
                    result.Append(StringTable.ELw()).Append(StringTable.ELX()).Append(agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString()).Append(StringTable.ELZ())
                    .Append(StringTable.BPm()).Append(StringTable.ELY()).Append(string.IsNullOrEmpty(agendaItem.формулировкаРешения) ? agendaItem.названиеВопроса : agendaItem.формулировкаРешения).Append(StringTable.ELt())
                    .Append(StringTable.BPN())
                    .Append(StringTable.BPm()).Append(StringTable.ELV());
                    switch (agendaItem.типБюллетеня)
                    {
                        case BulletinTypes.Bulletin1:
                            // R() goes in as the voted count and r() as the registered count; P()
                            // picks which of them is the denominator.
                            CreateNodeResult(agendaItem, meetingId, собрание.P(), собрание.R(), собрание.r(), ref result);
                            break;
                        case BulletinTypes.Bulletin2:
                            CreateNodeTable(agendaItem, meetingId, собрание.P(), собрание.R(), собрание.r(), ref result);
                            break;
                    }
                    CreateCompanyNode(result, agendaItem, собрание, agendaItem.типБюллетеня);
                    // ELz closes the block at which n reaches u().Count, which happens only when
                    // every u() item is included.
                    if (n == собрание.u().Count)
                    {
                        result.Append(StringTable.ELz());
                    }
                    result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Returns true when any W() item's title equals EYH exactly, using ordinal, case-sensitive
        /// string equality. The helper is built from the meeting row rather than an id.
        /// </summary>
        public global::System.Boolean HasSpecialAgendaItem(global::DataSync.t.CreditorMeetingRow sd)
        {
            ItemStatusHelper assembly = new ItemStatusHelper(sd);
            if (assembly.W().Any(r => r.названиеВопроса == StringTable.EYH()))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// &amp;&amp; binds tighter than ||, so the test reads: the title equals EYh, or the title
        /// equals EYI and the decision equals EYi.
        /// </summary>
        public global::System.Boolean HasSpecialDecisionItem(global::DataSync.t.CreditorMeetingRow sd)
        {
            ItemStatusHelper assembly = new ItemStatusHelper(sd);
            if (assembly.W().Any(r => r.названиеВопроса == StringTable.EYh() || r.названиеВопроса == StringTable.EYI() && r.принятоеРешение == StringTable.EYi()))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes the three-answer result of a Bulletin1 question by meeting type. Each answer is
        /// matched on ЗначениеОтвета against CaM, Eld and Elf, and an answer with any other value
        /// writes nothing.
        /// </summary>
        private void CreateNodeResult(AgendaItem agendaItem, ProcedureStage meetingId, ref global::System.Text.StringBuilder result)
        {
            if (agendaItem.ВариантыГолосования != null)
            {
                // The percent label depends only on the meeting type and the vote method.
                string datаSumVote = рассчитатьПроцентГолосов(meetingId, agendaItem.типРасчетаГолосов);
                foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                {
                    if (answerItem.ЗначениеОтвета == StringTable.CaM())
                    {
                        // Stage2 shows the raw count text in the format, followed by a suffix
                        // chosen by exact text match: aGo gets Ela, Bpa, ra or rA get ElB, any
                        // other text Elb.
                        if (meetingId == ProcedureStage.Stage2)
                        {
                            result.Append(string.Format(StringTable.ElA(), answerItem.КоличествоГолосов));
                            if (answerItem.КоличествоГолосов == StringTable.aGo())
                            {
                                result.Append(StringTable.Ela());
                            }
                            else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                            {
                                result.Append(StringTable.ElB());
                            }
                            else
                            {
                                result.Append(StringTable.Elb());
                            }
                        }
                        else
                        {
                            // Outside Stage2 the CaM answer is wrapped in ElC and BoY, the Elf
                            // answer is followed by BoZ, and the Eld answer has neither.
                            result.Append(StringTable.ElC());
                            decimal количествоГолосов;
                            // TryParse with NumberStyles.Any and the invariant culture leaves 0
                            // when the count text does not parse, so such an answer takes the
                            // format without the percent label.
                            decimal.TryParse(answerItem.КоличествоГолосов.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out количествоГолосов);
                            if (количествоГолосов > 0)
                            {
                                // ТребованияСумма goes through decimal.Parse, which throws
                                // FormatException on text that is not an invariant-culture number.
                                // The count text has each BJ replaced by Pf.
                                result.Append(string.Format(StringTable.Elc(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()), datаSumVote));
                            }
                            else
                            {
                                result.Append(string.Format(StringTable.ElD(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf())));
                            }
                            result.Append(StringTable.BoY());
                        }


                    }
                    if (answerItem.ЗначениеОтвета == StringTable.Eld())
                    {
                        if (meetingId == ProcedureStage.Stage2)
                        {
                            result.Append(string.Format(StringTable.ElE(), answerItem.КоличествоГолосов));
                            if (answerItem.КоличествоГолосов == StringTable.aGo())
                            {
                                result.Append(StringTable.Ela());
                            }
                            else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                            {
                                result.Append(StringTable.ElB());
                            }
                            else
                            {
                                result.Append(StringTable.Elb());
                            }
                        }
                        else
                        {
                            decimal количествоГолосов;
                            decimal.TryParse(answerItem.КоличествоГолосов.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out количествоГолосов);
                            if (количествоГолосов > 0)
                            {
                                result.Append(string.Format(StringTable.Ele(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()), datаSumVote));
                            }
                            else
                            {
                                result.Append(string.Format(StringTable.ElF(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf())));
                            }
                        }

                    }
                    if (answerItem.ЗначениеОтвета == StringTable.Elf())
                    {
                        if (meetingId == ProcedureStage.Stage2)
                        {
                            result.Append(string.Format(StringTable.ElG(), answerItem.КоличествоГолосов));
                            if (answerItem.КоличествоГолосов == StringTable.aGo())
                            {
                                result.Append(StringTable.Ela());
                            }
                            else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                            {
                                result.Append(StringTable.ElB());
                            }
                            else
                            {
                                result.Append(StringTable.Elb());
                            }
                        }
                        else
                        {
                            decimal количествоГолосов;
                            decimal.TryParse(answerItem.КоличествоГолосов.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out количествоГолосов);
                            if (количествоГолосов > 0)
                            {
                                result.Append(string.Format(StringTable.Elg(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()), datаSumVote));
                            }
                            else
                            {
                                result.Append(string.Format(StringTable.ElH(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf())));
                            }
                            result.Append(StringTable.BoZ());
                        }


                    }


                }
            }
            else
            {
                // With no recorded answers, three placeholder fragments are written, with a
                // different set for Stage2.
                if (meetingId == ProcedureStage.Stage2)
                {
                    result.Append(StringTable.Elh());
                    result.Append(StringTable.ElI());
                    result.Append(StringTable.Eli());
                }
                else
                {
                    result.Append(StringTable.ElJ());
                    result.Append(StringTable.Elj());
                    result.Append(StringTable.ElK());
                }

            }
        }

        /// <summary>
        /// Writes a Bulletin2 table, header first and BoZ last, with one numbered row per answer.
        /// Stage2 shows the count with the same aGo or Bpa, ra, rA suffix split. Other stages show
        /// the claim sum, the count and, for a positive count, the percent label.
        /// </summary>
        private void CreateNodeTable(AgendaItem agendaItem, ProcedureStage meetingId, ref global::System.Text.StringBuilder result)
        {
            result.Append(StringTable.Elk());
            result.Append(StringTable.bQu()).Append(StringTable.ElL()).Append(StringTable.Bcm()).Append(StringTable.BoV()).Append(StringTable.BPC()).Append(StringTable.Ell()).Append(StringTable.BoV()).Append(StringTable.ElM()).Append(StringTable.Elm())
                .Append(StringTable.BoV()).Append(StringTable.BoY());

            if (agendaItem.ВариантыГолосования != null)
            {
                string datаSumVote = рассчитатьПроцентГолосов(meetingId, agendaItem.типРасчетаГолосов);
                // Rows are numbered from 1 in the order of ВариантыГолосования.
                int n = 1;
                foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                {
                    result.Append(StringTable.BoU());
                    if (meetingId == ProcedureStage.Stage2)
                    {
                        result.Append(string.Format(StringTable.ElN(), n.ToString(), answerItem.ЗначениеОтвета, answerItem.КоличествоГолосов));
                        if (answerItem.КоличествоГолосов == StringTable.aGo())
                        {
                            result.Append(StringTable.Eln());
                        }
                        else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                        {
                            result.Append(StringTable.ElO());
                        }
                        else
                        {
                            result.Append(StringTable.Elo());
                        }
                    }
                    else
                    {
                        decimal количествоГолосов;
                        // A count that fails to parse is treated as 0 and takes the row format
                        // without the percent label.
                        decimal.TryParse(answerItem.КоличествоГолосов.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out количествоГолосов);
                        if (количествоГолосов > 0)
                        {
                            result.Append(string.Format(StringTable.ElP(), n.ToString(), answerItem.ЗначениеОтвета, FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()), datаSumVote));
                        }
                        else
                        {
                            result.Append(string.Format(StringTable.Elp(), n.ToString(), answerItem.ЗначениеОтвета, FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf())));
                        }
                    }
                    result.Append(StringTable.BoY());
                    n++;
                }
            }
            else
            {
                // Without answers, five ElQ placeholder rows keep the table shape.
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
            }
            result.Append(StringTable.BoZ());
        }

        /// <summary>
        /// Bulletin1 result for the participant-count renderers: each percent is a share of
        /// participants, not of claims.
        /// </summary>
        private void CreateNodeResult(AgendaItem agendaItem, ProcedureStage meetingId, global::System.Boolean participantRegistry, global::System.Int32 numberOfParticipantsVoted, global::System.Int32 numberOfParticipantsRegistered, ref global::System.Text.StringBuilder result)
        {
            int znamenatel = 0;
            if (agendaItem.ВариантыГолосования != null)
            {
                String numberSum = String.Empty;
                // participantRegistry false divides by the registered count and uses the Elq
                // label; true divides by the voted count with ElR. Example: 3 votes among 12
                // registered give 3 / 12 * 100 = 25.
                if (participantRegistry == false)
                {
                    numberSum = StringTable.Elq();
                    znamenatel = numberOfParticipantsRegistered;
                }
                else
                {
                    numberSum = StringTable.ElR();
                    znamenatel = numberOfParticipantsVoted;
                }
                foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                {
                    if (answerItem.ЗначениеОтвета == StringTable.CaM())
                    {
                        // ElC is written only before the CaM answer.
                        result.Append(StringTable.ElC());
                        result.Append(string.Format(StringTable.Elr(), answerItem.КоличествоГолосов));
                        // The count suffix follows the same exact-text split as the stage-based
                        // layout, here with Eln, ElO and Elo.
                        if (answerItem.КоличествоГолосов == StringTable.aGo())
                        {
                            result.Append(StringTable.Eln());
                        }
                        else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                        {
                            result.Append(StringTable.ElO());
                        }
                        else
                        {
                            result.Append(StringTable.Elo());
                        }
                        // The vote count must parse as an invariant-culture number. A denominator
                        // of 0 gives a percent of 0.
                        result.Append(string.Format(StringTable.ElS(), CommonHelpers.DecimalToText(znamenatel == 0 ? 0m : decimal.Parse(answerItem.КоличествоГолосов, CultureInfo.InvariantCulture) / znamenatel * 100), numberSum));
                    }
                    if (answerItem.ЗначениеОтвета == StringTable.Eld())
                    {
                        result.Append(string.Format(StringTable.Els(), answerItem.КоличествоГолосов));
                        if (answerItem.КоличествоГолосов == StringTable.aGo())
                        {
                            result.Append(StringTable.Eln());
                        }
                        else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                        {
                            result.Append(StringTable.ElO());
                        }
                        else
                        {
                            result.Append(StringTable.Elo());
                        }
                        result.Append(string.Format(StringTable.ElS(), CommonHelpers.DecimalToText(znamenatel == 0 ? 0m : decimal.Parse(answerItem.КоличествоГолосов, CultureInfo.InvariantCulture) / znamenatel * 100), numberSum));
                    }
                    if (answerItem.ЗначениеОтвета == StringTable.Elf())
                    {
                        result.Append(string.Format(StringTable.ElT(), answerItem.КоличествоГолосов));
                        if (answerItem.КоличествоГолосов == StringTable.aGo())
                        {
                            result.Append(StringTable.Eln());
                        }
                        else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                        {
                            result.Append(StringTable.ElO());
                        }
                        else
                        {
                            result.Append(StringTable.Elo());
                        }
                        // The Elf answer uses the Elt format for its percent, while the other two
                        // answers use ElS.
                        result.Append(string.Format(StringTable.Elt(), CommonHelpers.DecimalToText(znamenatel == 0 ? 0m : decimal.Parse(answerItem.КоличествоГолосов, CultureInfo.InvariantCulture) / znamenatel * 100), numberSum));
                    }
                }
            }
            else
            {
                // Without answers, three fixed placeholder fragments are written.
                result.Append(StringTable.ElU());
                result.Append(StringTable.Elu());
                result.Append(StringTable.ElV());
            }
        }

        /// <summary>
        /// Table form of the participant-count result. Its header uses Elv and ElW where the
        /// stage-based table has BPC and ElM.
        /// </summary>
        private void CreateNodeTable(AgendaItem agendaItem, ProcedureStage meetingId, global::System.Boolean participantRegistry, global::System.Int32 numberOfParticipantsVoted, global::System.Int32 numberOfParticipantsRegistered, ref global::System.Text.StringBuilder result)
        {
            result.Append(StringTable.Elk());
            result.Append(StringTable.bQu()).Append(StringTable.ElL()).Append(StringTable.Bcm()).Append(StringTable.BoV()).Append(StringTable.Elv()).Append(StringTable.Ell()).Append(StringTable.BoV()).Append(StringTable.ElW()).Append(StringTable.Elm())
                .Append(StringTable.BoV()).Append(StringTable.BoY());
            if (agendaItem.ВариантыГолосования != null)
            {
                // The same denominator choice as the participant-count CreateNodeResult:
                // registered count with Elq, or voted count with ElR.
                int znamenatel = 0;
                String numberSum = String.Empty;
                if (participantRegistry == false)
                {
                    numberSum = StringTable.Elq();
                    znamenatel = numberOfParticipantsRegistered;
                }
                else
                {
                    numberSum = StringTable.ElR();
                    znamenatel = numberOfParticipantsVoted;
                }
                int n = 1;
                foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                {
                    result.Append(StringTable.BoU());
                    result.Append(string.Format(StringTable.Elw(), n.ToString(), answerItem.ЗначениеОтвета, answerItem.КоличествоГолосов));
                    if (answerItem.КоличествоГолосов == StringTable.aGo())
                    {
                        result.Append(StringTable.ElX());
                    }
                    else if (answerItem.КоличествоГолосов == StringTable.Bpa() || answerItem.КоличествоГолосов == StringTable.ra() || answerItem.КоличествоГолосов == StringTable.rA())
                    {
                        result.Append(StringTable.Elx());
                    }
                    else
                    {
                        result.Append(StringTable.ElY());
                    }
                    // Each row's percent is the count over the denominator times 100; for example
                    // 4 of 16 gives 25, and a zero denominator gives 0.
                    result.Append(string.Format(StringTable.Ely(), CommonHelpers.DecimalToText(znamenatel == 0 ? 0m : decimal.Parse(answerItem.КоличествоГолосов, CultureInfo.InvariantCulture) / znamenatel * 100), numberSum));
                    result.Append(StringTable.BoY());
                    n++;
                }
            }
            else
            {
                // Without answers, five ElQ placeholder rows are written, as in the stage-based
                // table.
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
                result.Append(StringTable.ElQ());
            }
            result.Append(StringTable.BoZ());
        }

        /// <summary>
        /// Writes a Bulletin3 table with one row per named variant, closed by BoZ.
        /// </summary>
        private void CreateNodeZero(AgendaItem agendaItem, ref global::System.Text.StringBuilder result)
        {
            result.Append(StringTable.ElZ());
            result.Append(StringTable.bQu()).Append(StringTable.Elz()).Append(StringTable.EMA()).Append(StringTable.BoV()).Append(StringTable.EMa()).Append(StringTable.EMB()).Append(StringTable.BoV()).Append(StringTable.BoY());
            if (agendaItem.ВариантыГолосования != null)
            {
                string datаSumVote = string.Empty;
                // The label is EMC for the EMb vote method and EMc otherwise, whatever the meeting
                // type.
                if (agendaItem.типРасчетаГолосов == StringTable.EMb())
                {
                    datаSumVote = StringTable.EMC();
                }
                else
                {
                    datаSumVote = StringTable.EMc();
                }
                foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                {
                    // Variants whose НазваниеВарианта equals aGo or Bpa are left out of the table.
                    if (answerItem.НазваниеВарианта != StringTable.aGo() && answerItem.НазваниеВарианта != StringTable.Bpa())
                    {
                        decimal количествоГолосов;
                        decimal.TryParse(answerItem.КоличествоГолосов.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out количествоГолосов);
                        // A positive parsed count adds the percent label; a zero or unparsable
                        // count uses the EMe format without it.
                        if (количествоГолосов > 0)
                        {
                            result.Append(StringTable.EMD()).Append(answerItem.НазваниеВарианта).Append(StringTable.EMd()).Append(string.Format(StringTable.EME(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()), datаSumVote)).Append(StringTable.bqh());
                        }
                        else
                        {
                            result.Append(StringTable.EMD()).Append(answerItem.НазваниеВарианта).Append(StringTable.EMd()).Append(string.Format(StringTable.EMe(), FormatSum(CommonHelpers.DecimalToText(decimal.Parse(answerItem.ТребованияСумма, CultureInfo.InvariantCulture))), answerItem.КоличествоГолосов.Replace(StringTable.BJ(), StringTable.Pf()))).Append(StringTable.bqh());
                        }
                    }
                }
            }
            else
            {
                // Without recorded variants, nine fixed placeholder fragments are written.
                result.Append(StringTable.EMF());
                result.Append(StringTable.EMf());
                result.Append(StringTable.EMG());
                result.Append(StringTable.EMg());
                result.Append(StringTable.EMH());
                result.Append(StringTable.EMh());
                result.Append(StringTable.EMI());
                result.Append(StringTable.EMi());
                result.Append(StringTable.EMJ());
            }
            result.Append(StringTable.BoZ());
        }

        /// <summary>
        /// Writes a Bulletin4 table with one row per candidate: position, candidate name, creditor
        /// name and vote count as a formatted sum.
        /// </summary>
        private void CreateNodeOnline(AgendaItem agendaItem, ref global::System.Text.StringBuilder result)
        {
            result.Append(StringTable.EMj());
            result.Append(StringTable.bQu()).Append(StringTable.ElL()).Append(StringTable.EMK()).Append(StringTable.BoV()).Append(StringTable.ElM()).Append(StringTable.EMk()).Append(StringTable.BoV()).Append(StringTable.Elv()).Append(StringTable.EML()).Append(StringTable.BoV()).Append(StringTable.EMl()).Append(StringTable.EMM()).Append(StringTable.BoV()).Append(StringTable.BoY());
            // Rows are written only when the vote object, its CandidateHeads and at least one
            // entry all exist; otherwise four EMm placeholder rows are written.
            if (agendaItem.ГолосованиеПоВопросу != null && agendaItem.ГолосованиеПоВопросу.CandidateHeads != null && agendaItem.ГолосованиеПоВопросу.CandidateHeads.Any())
            {
                int n = 0;
                foreach (CandidateHead candidate in agendaItem.ГолосованиеПоВопросу.CandidateHeads)
                {
                    n++;
                    double voteCount = candidate.VoteCount;
                    decimal голоса;
                    // The double is turned into text with the current culture, commas become dots,
                    // and the text is parsed with the invariant culture. Example: 12,5 under a
                    // comma-decimal culture becomes "12.5" and parses to 12.5. NumberStyles.Any
                    // also accepts exponent forms such as "1E-05", and a failed parse leaves 0.
                    decimal.TryParse(voteCount.ToString().Replace(',', '.'), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out голоса);
                    result.Append(StringTable.bqL()).Append(n.ToString()).Append(StringTable.CDp()).Append(candidate.CandidateName).Append(StringTable.CDp()).Append(candidate.CreditorName).Append(StringTable.bqm()).Append(FormatSum(CommonHelpers.DecimalToText(голоса))).Append(StringTable.bqh());
                }
            }
            else
            {
                result.Append(StringTable.EMm());
                result.Append(StringTable.EMm());
                result.Append(StringTable.EMm());
                result.Append(StringTable.EMm());
            }
            result.Append(StringTable.BoZ());
        }

        /// <summary>
        /// Splits a sum on '.' or ',' and fills a format: one part goes into EMn, and two or more
        /// parts put the first two into EMO. Example: "1234.56" gives "1234" and "56".
        /// </summary>
        private string FormatSum(string value)
        {
            string result = string.Empty;
            string[] parts = value.Split(new char[] { '.', ',' });
            if (parts.Length == 0 || value.Length == 0)
            {
                result = StringTable.EMN();
            }
            if (parts.Length == 1)
            {
                result = string.Format(StringTable.EMn(), parts[0]);
            }
            if (parts.Length >= 2)
            {
                result = string.Format(StringTable.EMO(), parts[0], parts[1]);
            }
            return result;
        }

        /// <summary>
        /// Builds the results section. First each v() item gets its header and Bulletin1-style
        /// stage result. Then, when at least one V() item is included, a title list of those items
        /// follows, and after it their full result blocks.
        /// </summary>
        public global::System.String Compose(global::System.Guid arbitrManagerID, global::System.Guid personId, global::System.Guid assemblyId)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            ProcedureStage meetingId = BulletinRepository.GetBulletinType(assemblyId);
            StringBuilder result = new StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            string debtorName = GetDebtorName(arbitrManagerID);
            // v() must be non-null. Its items all use the Bulletin1 layout and invalid-ballot
            // note, whatever their own bulletin type.
            if (собрание.v().Count > 0)
            {
                foreach (AgendaItem agendaItem in собрание.v())
                {
                    string datаSumVote = schitatPercent(meetingId, agendaItem.типРасчетаГолосов, agendaItem.учетГолосовЗалогКредиторов);
                    result.Append(StringTable.EMo()).Append(StringTable.EMP() + agendaItem.названиеВопроса + StringTable.EMp()).Append(StringTable.BPm() + debtorName + WithDebtorSuffix(StringTable.ELU(), personId) + StringTable.ELu()).Append(StringTable.BPm() + datаSumVote + StringTable.BPN()).Append(StringTable.EMQ());
                    CreateNodeResult(agendaItem, meetingId, ref result);
                    CreateCompanyNode(result, agendaItem, собрание, BulletinTypes.Bulletin1);
                    result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.EMq());
                }
            }

            // The first included V() item triggers the EMR and EMr heading, and break stops the
            // scan so that the heading is written once.
            bool естьДополнительныеВопросы = false;
            foreach (AgendaItem agendaItem in собрание.V())
            {
                if (agendaItem.включенВповестку)
                {
                    result.Append(StringTable.EMR()).Append(StringTable.EMr());
                    естьДополнительныеВопросы = true;
                    break;
                }
            }
            if (естьДополнительныеВопросы)
            {
                foreach (AgendaItem agendaItem in собрание.V())
                {
                    if (agendaItem.включенВповестку)
                    {
                        // Title list: each included title, then bzI after items not voted on, then
                        // bSY after each; bRF follows the list.
                        result.Append(StringTable.bSx() + agendaItem.названиеВопроса);
                        if (agendaItem.вопросБезГолосования)
                        {
                            result.Append(StringTable.bzI());
                        }
                        result.Append(StringTable.bSY());
                    }
                }
                result.Append(StringTable.bRF());
                string additionalName = GetDebtorName(arbitrManagerID);
                foreach (AgendaItem agendaItem in собрание.V())
                {
                    if (agendaItem.включенВповестку)
                    {
                        // Additional items not voted on get only a heading with their own list
                        // number; voted ones get the full block, with a layout chosen by bulletin
                        // type.
                        if (agendaItem.вопросБезГолосования)
                        {
                            result.Append(StringTable.BPm()).Append(StringTable.EMS()).Append(agendaItem.номерВсписке).Append(StringTable.ELR()).Append(WithDebtorSuffix(StringTable.ELr(), personId)).Append(additionalName).Append(StringTable.ELS()).Append(StringTable.BPm()).Append(StringTable.ELs());
                        }
                        else
                        {
                            string datаSumVote = schitatPercent(meetingId, agendaItem.типРасчетаГолосов, agendaItem.учетГолосовЗалогКредиторов);
                            result.Append(StringTable.EMs() + agendaItem.номерВсписке + StringTable.EMT() + WithDebtorSuffix(StringTable.ELr(), personId) + debtorName + StringTable.ELS()).Append(StringTable.BPm()).Append(StringTable.ELT()).Append(string.IsNullOrEmpty(agendaItem.формулировкаРешения) ? agendaItem.названиеВопроса : agendaItem.формулировкаРешения).Append(StringTable.ELt())
                                .Append(StringTable.BPN()).Append(StringTable.BPm() + debtorName + WithDebtorSuffix(StringTable.ELU(), personId) + StringTable.ELu()).Append(StringTable.BPm() + datаSumVote + StringTable.BPN()).Append(StringTable.BPm()).Append(StringTable.ELV());
                            switch (agendaItem.типБюллетеня)
                            {
                                case BulletinTypes.Bulletin1:
                                    CreateNodeResult(agendaItem, meetingId, ref result);
                                    break;
                                case BulletinTypes.Bulletin2:
                                    CreateNodeTable(agendaItem, meetingId, ref result);
                                    break;
                                case BulletinTypes.Bulletin3:
                                    CreateNodeZero(agendaItem, ref result);
                                    break;
                                case BulletinTypes.Bulletin4:
                                    CreateNodeOnline(agendaItem, ref result);
                                    break;
                            }
                            CreateCompanyNode(result, agendaItem, собрание, agendaItem.типБюллетеня);
                            result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                        }
                    }
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Same structure as the three-argument Compose but with participant-count results. v()
        /// items use the participant-count Bulletin1 layout, and additional items are numbered by
        /// position among included ones. Only Bulletin1 and Bulletin2 items get a result block.
        /// </summary>
        public global::System.String Assemble(global::System.Guid arbitrManagerID, global::System.Guid personId, global::System.Guid assemblyId)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            ProcedureStage meetingId = BulletinRepository.GetBulletinType(assemblyId);
            StringBuilder result = new StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            string debtorName = GetDebtorName(arbitrManagerID);
            if (собрание.v().Count > 0)
            {
                foreach (AgendaItem agendaItem in собрание.v())
                {
                    string datаSumVote = schitatPercent(meetingId, agendaItem.типРасчетаГолосов, agendaItem.учетГолосовЗалогКредиторов);
                    result.Append(StringTable.EMo()).Append(StringTable.EMP() + agendaItem.названиеВопроса + StringTable.EMp()).Append(StringTable.BPm() + debtorName + WithDebtorSuffix(StringTable.ELU(), personId) + StringTable.ELu()).Append(StringTable.BPm() + datаSumVote + StringTable.BPN()).Append(StringTable.BPm()).Append(StringTable.ELV());
                    // P() chooses the denominator, with R() as the voted count and r() as the
                    // registered count.
                    CreateNodeResult(agendaItem, meetingId, собрание.P(), собрание.R(), собрание.r(), ref result);
                    CreateCompanyNode(result, agendaItem, собрание, BulletinTypes.Bulletin1);
                    result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.EMq());
                }
            }

            // The heading is written once, on the first included V() item.
            bool естьДополнительныеВопросы = false;
            foreach (AgendaItem agendaItem in собрание.V())
            {
                if (agendaItem.включенВповестку)
                {
                    result.Append(StringTable.EMR()).Append(StringTable.EMr());
                    естьДополнительныеВопросы = true;
                    break;
                }
            }
            if (естьДополнительныеВопросы)
            {
                foreach (AgendaItem agendaItem in собрание.V())
                {
                    if (agendaItem.включенВповестку)
                    {
                        result.Append(StringTable.bSx() + agendaItem.названиеВопроса);
                        if (agendaItem.вопросБезГолосования)
                        {
                            result.Append(StringTable.bzI());
                        }
                        result.Append(StringTable.bSY());
                    }
                }
                result.Append(StringTable.bRF());
                // n counts every included additional item, voted on or not, so numbering follows
                // position and list numbers are ignored.
                int n = 1;
                foreach (AgendaItem agendaItem in собрание.V())
                {
                    if (agendaItem.включенВповестку)
                    {
                        string datаSumVote = schitatPercent(meetingId, agendaItem.типРасчетаГолосов, agendaItem.учетГолосовЗалогКредиторов);
                        result.Append(StringTable.EMs() + n.ToString() + StringTable.EMT() + WithDebtorSuffix(StringTable.ELr(), personId) + debtorName + StringTable.ELS()).Append(StringTable.BPm()).Append(StringTable.ELT()).Append(string.IsNullOrEmpty(agendaItem.формулировкаРешения) ? agendaItem.названиеВопроса : agendaItem.формулировкаРешения).Append(StringTable.ELt())
                            .Append(StringTable.BPN()).Append(StringTable.BPm() + debtorName + WithDebtorSuffix(StringTable.ELU(), personId) + StringTable.ELu()).Append(StringTable.BPm() + datаSumVote + StringTable.BPN()).Append(StringTable.BPm()).Append(StringTable.ELV());
                        switch (agendaItem.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                CreateNodeResult(agendaItem, meetingId, собрание.P(), собрание.R(), собрание.r(), ref result);
                                break;
                            case BulletinTypes.Bulletin2:
                                CreateNodeTable(agendaItem, meetingId, собрание.P(), собрание.R(), собрание.r(), ref result);
                                break;
                        }
                        CreateCompanyNode(result, agendaItem, собрание, agendaItem.типБюллетеня);
                        result.Append(StringTable.ELv()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                        n++;
                    }
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Counts the invalid ballots of one question and appends a summary. It writes the fixed
        /// EMU fragment when there are none and a count sentence otherwise. For meetings that are
        /// not Stage2 or Stage3 the sentence also gives the claim sum and vote percent of those
        /// ballots.
        /// </summary>
        private void CreateCompanyNode(StringBuilder result, AgendaItem agendaItem, ItemStatusHelper assembly, BulletinTypes TypeBaul)
        {
            int numberAnswerException = 0;
            decimal ПроголосовалоТребованиеСуммаВсего = 0;
            decimal ПроголосовалоИтогоКГ = 0;
            DefaultVote production;
            // Bulletin4 reads invalid ballots from the question's vote object. Every
            // NotValidBulletines entry whose Value is true counts, and its Key is looked up as a
            // participant id.
            if (TypeBaul == BulletinTypes.Bulletin4)
            {
                if (agendaItem.ГолосованиеПоВопросу != null)
                {
                    production = agendaItem.ГолосованиеПоВопросу;

                    if (production.NotValidBulletines != null && production.NotValidBulletines.Any())
                    {
                        foreach (var item in production.NotValidBulletines)
                        {
                            if (item.Value == true)
                            {
                                numberAnswerException += 1;
                                // For Bulletin4 the sums are added whatever the meeting type.
                                СообщитьГолоса(assembly, agendaItem, item.Key.ToString(), ref ПроголосовалоТребованиеСуммаВсего, ref ПроголосовалоИтогоКГ);
                            }
                        }
                    }
                }
            }
            else if (agendaItem.ГолосаПользователей != null)
            {
                // Other bulletin types walk the users' votes: Bulletin1 treats VoteQuestion equal
                // to EMt as invalid, and the rest use IsBulletinNotValid, where null means valid.
                foreach (UserVote item in agendaItem.ГолосаПользователей)
                {
                    bool AnswerValidation = false;

                    if (TypeBaul == BulletinTypes.Bulletin1)
                    {
                        AnswerValidation = (item.VoteQuestion != null && item.VoteQuestion == StringTable.EMt());
                    }
                    else
                    {
                        AnswerValidation = item.IsBulletinNotValid == null ? false : (Boolean)item.IsBulletinNotValid;
                    }

                    if (AnswerValidation)
                    {
                        numberAnswerException += 1;
                        // Sums are gathered only when the bulletin type read through c() is
                        // neither Stage2 nor Stage3; otherwise only the count grows.
                        if ((BulletinRepository.GetBulletinType(assembly.c()) != ProcedureStage.Stage2) && (BulletinRepository.GetBulletinType(assembly.c()) != ProcedureStage.Stage3))
                        {
                            СообщитьГолоса(assembly, agendaItem, item.Id.ToString(), ref ПроголосовалоТребованиеСуммаВсего, ref ПроголосовалоИтогоКГ);
                        }

                    }

                }
            }

            if (numberAnswerException == 0)
            {
                result.Append(StringTable.EMU());
            }
            else
            {
                string start = StringTable.BPm();
                // The label is chosen from o() and the question's vote method.
                string datаSumVote = рассчитатьПроцентГолосов(assembly.o(), agendaItem.типРасчетаГолосов);
                if (BulletinRepository.GetBulletinType(assembly.c()) != ProcedureStage.Stage2 &&
                    BulletinRepository.GetBulletinType(assembly.c()) != ProcedureStage.Stage3)
                {
                    #region Группа сообщений об итогах голосования
                    // The format is picked by the last digit of the count: 1 takes EMu, 2 to 4
                    // take EMV, and other digits take EMv. Examples: 21 gives EMu, 12 gives EMV,
                    // 15 gives EMv.
                    switch (numberAnswerException % 10)
                    {
                        case 1: start = start + StringTable.EMu(); break;
                        case 2:
                        case 3:
                        case 4: start = start + StringTable.EMV(); break;
                        default: start = start + StringTable.EMv(); break;
                    }
                    #endregion
                    // Arguments in order: the count, the formatted claim sum, the percent
                    // formatted invariantly with ELB and BJ replaced by Pf, and the vote label.
                    result.AppendFormat(start, numberAnswerException, FormatSum(CommonHelpers.DecimalToText(ПроголосовалоТребованиеСуммаВсего)),
                        string.Format(CultureInfo.InvariantCulture, StringTable.ELB(), ПроголосовалоИтогоКГ).Replace(StringTable.BJ(),
                        StringTable.Pf()), datаSumVote);

                    result.Append(StringTable.BPN());
                    // Returns after its own BPN, so the BPN at the end of the else branch is not
                    // written a second time.
                    return;
                }
                else
                {
                    #region Группа сообщений об итогах голосования
                    // Stage2 and Stage3 meetings get only the count, with the same last-digit
                    // choice among EMW, EMw and EMX.
                    switch (numberAnswerException % 10)
                    {
                        case 1:
                            result.AppendFormat(StringTable.EMW(), numberAnswerException);
                            break;
                        case 2:
                        case 3:
                        case 4:
                            result.AppendFormat(StringTable.EMw(), numberAnswerException);
                            break;
                        default:
                            result.AppendFormat(StringTable.EMX(), numberAnswerException);
                            break;
                    }
                    #endregion
                }
                result.Append(StringTable.BPN());
            }

        }

        /// <summary>
        /// Returns the percent label used in result rows. Stage4 tells three vote methods apart
        /// (EMb, EMY and any other), while every other meeting type tells only EMb from the rest.
        /// </summary>
        private string рассчитатьПроцентГолосов(ProcedureStage meetingPattern, global::System.String voteMethod)
        {
            string datаSumVote = string.Empty;
            if (meetingPattern == ProcedureStage.Stage4)
            {
                if (voteMethod == StringTable.EMb())
                {
                    datаSumVote = StringTable.EMx();
                }
                else if (voteMethod == StringTable.EMY())
                {
                    datаSumVote = StringTable.EMy();
                }
                else
                {
                    datаSumVote = StringTable.EMZ();
                }
            }
            else
            {
                if (voteMethod == StringTable.EMb())
                {
                    datаSumVote = StringTable.EMC();
                }
                else
                {
                    datаSumVote = StringTable.EMc();
                }
            }
            return datаSumVote;
        }

        /// <summary>
        /// определение заголовка
        /// </summary>
        private string schitatPercent(ProcedureStage meetingPattern, global::System.String voteMethod, global::System.Boolean учетГолосовЗалогКредиторов)
        {
            // Heading label: Stage4 chooses by vote method alone, Stage2 always gets EmB, and the
            // remaining types choose by vote method and by whether pledge creditors' votes count,
            // giving four combinations.
            string datаSumVote = string.Empty;
            if (meetingPattern == ProcedureStage.Stage4)
            {
                if (voteMethod == StringTable.EMb())
                {
                    datаSumVote = StringTable.EMz();
                }
                else if (voteMethod == StringTable.EMY())
                {
                    datаSumVote = StringTable.EmA();
                }
                else
                {
                    datаSumVote = StringTable.Ema();
                }
            }
            else if (meetingPattern == ProcedureStage.Stage2)
            {
                datаSumVote = StringTable.EmB();
            }
            else
            {
                if (voteMethod == StringTable.EMb())
                {
                    if (учетГолосовЗалогКредиторов)
                    {
                        datаSumVote = StringTable.Emb();
                    }
                    else
                    {
                        datаSumVote = StringTable.EmC();
                    }
                }
                else
                {
                    if (учетГолосовЗалогКредиторов)
                    {
                        datаSumVote = StringTable.Emc();
                    }
                    else
                    {
                        datаSumVote = StringTable.EmD();
                    }
                }
            }
            return datаSumVote;
        }

        private void СообщитьГолоса(ItemStatusHelper assembly, AgendaItem agendaItem, string participantId, ref decimal суммаТребований, ref decimal процентГолосов)
        {
            // Adds one invalid ballot's claim sum and vote percent to CreateCompanyNode's totals.
            // The id text is parsed by new Guid inside the predicate, so text that is not a Guid
            // throws FormatException. An id with no matching participant adds nothing.
            AssemblyParticipant item = assembly.x().FirstOrDefault(p => p.ID == new Guid(participantId));
            if (item != null)
            {
                // When pledge creditors' votes count, ClaimPawnSum is included: ClaimSum 100 and
                // ClaimPawnSum 40 add 140, and the percent is PresentVotePercent for EMb or
                // VotePercent otherwise. Otherwise only ClaimSum is added, with the matching
                // unsecured percent.
                if (agendaItem.учетГолосовЗалогКредиторов)
                {
                    суммаТребований += item.ClaimSum + item.ClaimPawnSum;
                    if (agendaItem.типРасчетаГолосов == StringTable.EMb())
                    {
                        процентГолосов += item.PresentVotePercent;

                    }
                    else
                    {
                        процентГолосов += item.VotePercent;

                    }
                }
                else
                {
                    суммаТребований += item.ClaimSum;
                    if (agendaItem.типРасчетаГолосов == StringTable.EMb())
                    {
                        процентГолосов += item.PresentVoteUnsecuredPercent;
                    }
                    else
                    {
                        процентГолосов += item.VoteUnsecuredPercent;
                    }
                }
            }
        }

        public global::System.String Assemble(global::System.Guid arbitrManagerID, global::System.Guid assemblyId)
        {
            // Lists included W() items with their decisions; an empty id returns an empty string.
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            StringBuilder result = new StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            foreach (AgendaItem agendaItem in собрание.W())
            {
                // n advances before the inclusion check, so fallback numbers keep the positions of
                // excluded items: an excluded first item followed by an unnumbered included one
                // prints 2.
                n++;
                if (agendaItem.включенВповестку)
                {
                    result.Append(StringTable.Emd()).Append(StringTable.EmE()).Append(agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString()).Append(StringTable.aCW()).Append(agendaItem.названиеВопроса).Append(StringTable.aCo()).Append(StringTable.ELS())
                        .Append(StringTable.Eme() + GetDebtorName(arbitrManagerID) + StringTable.EmF()).Append(StringTable.Emf()).Append(agendaItem.номерВсписке != StringTable.ao() ? agendaItem.номерВсписке : n.ToString()).Append(StringTable.EmG()).Append(StringTable.Emg()).Append(agendaItem.принятоеРешение).Append(StringTable.ELW());
                }
            }
            return result.ToString();
        }

        public global::System.String Format(global::System.Guid assemblyId, int number = -1)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            // Builds an XmlDocument describing every agenda item of the meeting and returns its
            // OuterXml.
            XmlDocument doc = new XmlDocument();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            XmlNode root = doc.AppendChild(doc.CreateElement(StringTable.EmH()));
            // The first child holds the UseDefaultCulture value of AppConfig.k() as bool text.
            root.AppendChild(doc.CreateElement(StringTable.Emh())).InnerText = AppConfig.k().UseDefaultCulture.ToString();
            // The default number of -1 leaves the EmI element out, and 0 or more writes it.
            if (number > -1)
            {
                root.AppendChild(doc.CreateElement(StringTable.EmI())).InnerText = number.ToString();
            }
            List<AgendaItem> вопросы = собрание.u();
            XmlNode itemsNode = root.AppendChild(doc.CreateElement(StringTable.cMF()));
            // presentMethod holds EMb, and each item's flag records whether its vote method equals
            // it.
            string presentMethod = StringTable.EMb();
            int n = 0;
            foreach (AgendaItem agendaItem in вопросы)
            {
                n++;
                XmlNode node = itemsNode.AppendChild(doc.CreateElement(StringTable.dmr()));
                // The decision goes into a CDATA section after each bLA is replaced by bLa.
                node.AppendChild(doc.CreateElement(StringTable.Emi())).AppendChild(doc.CreateCDataSection(agendaItem.принятоеРешение.Replace(StringTable.bLA(), StringTable.bLa())));
                node.AppendChild(doc.CreateElement(StringTable.EmJ())).InnerText = agendaItem.формулировкаРешения;
                node.AppendChild(doc.CreateElement(StringTable.Emj())).InnerText = agendaItem.включенВповестку.ToString();
                node.AppendChild(doc.CreateElement(StringTable.EmK())).InnerText = BulletinTypesHelper.BulletinCode(agendaItem.типБюллетеня);
                node.AppendChild(doc.CreateElement(StringTable.BXA())).InnerText = agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString();
                XmlNode variants = node.AppendChild(doc.CreateElement(StringTable.Emk()));
                // Answer variants are written only for Bulletin2 items that have answers. Each
                // value passes EscapeXml and has Environment.NewLine replaced by Vj before it is
                // set as InnerText.
                if (agendaItem.типБюллетеня == BulletinTypes.Bulletin2 && agendaItem.ВариантыГолосования != null)
                {
                    foreach (VoteResult answerItem in agendaItem.ВариантыГолосования)
                    {
                        variants.AppendChild(doc.CreateElement(StringTable.EmL())).AppendChild(doc.CreateElement(StringTable.dvZ())).InnerText = EscapeXml(answerItem.ЗначениеОтвета).Replace(Environment.NewLine, StringTable.Vj());
                    }
                }
                node.AppendChild(doc.CreateElement(StringTable.Eml())).InnerText = (agendaItem.типРасчетаГолосов == presentMethod).ToString();
                node.AppendChild(doc.CreateElement(StringTable.EmM())).InnerText = agendaItem.учетГолосовЗалогКредиторов.ToString();
            }

            // v() items are always marked with lF and Bulletin9's code. Those without a list
            // number are numbered by their own counter m, and each gets an empty variants element.
            List<AgendaItem> вопросыБезБюллетеня = собрание.v();
            int m = 0;
            foreach (AgendaItem agendaItem in вопросыБезБюллетеня)
            {
                m++;
                XmlNode node = itemsNode.AppendChild(doc.CreateElement(StringTable.dmr()));
                node.AppendChild(doc.CreateElement(StringTable.Emi())).AppendChild(doc.CreateCDataSection(agendaItem.принятоеРешение.Replace(StringTable.bLA(), StringTable.bLa())));
                node.AppendChild(doc.CreateElement(StringTable.EmJ())).InnerText = agendaItem.формулировкаРешения;
                node.AppendChild(doc.CreateElement(StringTable.Emj())).InnerText = StringTable.lF();
                node.AppendChild(doc.CreateElement(StringTable.EmK())).InnerText = BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin9);
                node.AppendChild(doc.CreateElement(StringTable.BXA())).InnerText = agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : m.ToString();
                node.AppendChild(doc.CreateElement(StringTable.Emk()));
                node.AppendChild(doc.CreateElement(StringTable.Eml())).InnerText = (agendaItem.типРасчетаГолосов == presentMethod).ToString();
                node.AppendChild(doc.CreateElement(StringTable.EmM())).InnerText = agendaItem.учетГолосовЗалогКредиторов.ToString();
            }

            List<AgendaItem> дополнительныеВопросы = собрание.V();
            // k starts at 1 and grows only after included items, so an excluded item shares the
            // next number. Example: included, excluded, included gives 1, 2, 2, each followed by
            // Emm.
            int k = 1;
            foreach (AgendaItem agendaItem in дополнительныеВопросы)
            {
                XmlNode node = itemsNode.AppendChild(doc.CreateElement(StringTable.dmr()));
                node.AppendChild(doc.CreateElement(StringTable.Emi())).AppendChild(doc.CreateCDataSection(agendaItem.принятоеРешение.Replace(StringTable.bLA(), StringTable.bLa())));
                node.AppendChild(doc.CreateElement(StringTable.EmJ())).InnerText = agendaItem.формулировкаРешения;
                node.AppendChild(doc.CreateElement(StringTable.Emj())).InnerText = agendaItem.включенВповестку.ToString();
                node.AppendChild(doc.CreateElement(StringTable.EmK())).InnerText = BulletinTypesHelper.BulletinCode(agendaItem.типБюллетеня);
                node.AppendChild(doc.CreateElement(StringTable.BXA())).InnerText = k.ToString() + StringTable.Emm();
                node.AppendChild(doc.CreateElement(StringTable.Emk()));
                node.AppendChild(doc.CreateElement(StringTable.Eml())).InnerText = (agendaItem.типРасчетаГолосов == presentMethod).ToString();
                node.AppendChild(doc.CreateElement(StringTable.EmM())).InnerText = agendaItem.учетГолосовЗалогКредиторов.ToString();
                if (agendaItem.включенВповестку)
                {
                    k++;
                }
            }
            return doc.OuterXml;
        }

        public global::System.String Format(global::System.Guid arbitrManagerID, global::System.Guid assemblyId, global::System.Boolean full)
        {
            // Writes a plain agenda of included u() items between BPm and BPN, or four Ekh
            // placeholders when u() is null.
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            StringBuilder result = new StringBuilder();
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            if (собрание.u() != null)
            {
                result.Append(StringTable.BPm());
                int n = 0;
                foreach (AgendaItem agendaItem in собрание.u())
                {
                    // n counts all items, included or not, so fallback numbers stay positional.
                    n++;
                    if (agendaItem.включенВповестку)
                    {
                        if (agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null)
                        {
                            result.Append(agendaItem.номерВсписке + StringTable.aCW() + agendaItem.названиеВопроса);
                        }
                        else
                        {
                            result.Append(n.ToString() + StringTable.aCW() + agendaItem.названиеВопроса);
                        }
                        // bzI is added only when the item is not voted on and its
                        // вопросБезГолосованияУстановлен text equals bbg.
                        if (agendaItem.вопросБезГолосования && agendaItem.вопросБезГолосованияУстановлен == StringTable.bbg())
                        {
                            result.Append(StringTable.bzI());
                        }
                        result.Append(StringTable.EkH());
                    }
                }
                result.Append(StringTable.BPN());
            }
            else
            {
                result.Append(StringTable.Ekh());
                result.Append(StringTable.Ekh());
                result.Append(StringTable.Ekh());
                result.Append(StringTable.Ekh());
            }
            return result.ToString();
        }

        public BulletinRepository.BulletinDraft[] BuildAgendaItemDtos(global::System.Guid assemblyId, global::System.Boolean onlyIncluded = false)
        {
            // Converts W() items into BulletinDraft objects; an empty id returns an empty array.
            List<BulletinRepository.BulletinDraft> items = new List<BulletinRepository.BulletinDraft>();
            if (assemblyId == global::System.Guid.Empty)
            {
                return items.ToArray();
            }
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            foreach (AgendaItem agendaItem in собрание.W())
            {
                n++;
                BulletinRepository.BulletinDraft item = new BulletinRepository.BulletinDraft();
                // MeetingId and ReferenceId are set to Guid.Empty and Summary to an empty string.
                // IsVisible receives учетГолосовЗалогКредиторов.
                item.MeetingId(Guid.Empty);
                item.Title(agendaItem.названиеВопроса);
                item.Summary(string.Empty);
                item.Notes(agendaItem.принятоеРешение);
                item.IsEnabled(agendaItem.включенВповестку);
                item.CustomText(agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString());
                item.ReferenceId(Guid.Empty);
                item.BulletinType(agendaItem.типБюллетеня);
                item.IsVisible(agendaItem.учетГолосовЗалогКредиторов);
                // Every item is built and numbered, and onlyIncluded filters only what is added,
                // so fallback numbers stay positional.
                if (!onlyIncluded || agendaItem.включенВповестку)
                {
                    items.Add(item);
                }
            }
            return items.ToArray();
        }

        public global::System.String FormatShort(global::System.Guid arbitrManagerID, global::System.Guid assemblyId, global::System.Boolean markAll = false)
        {
            if (assemblyId == global::System.Guid.Empty)
            {
                return global::System.String.Empty;
            }
            // Builds a one-string agenda of included u() items by concatenation, each closed by
            // CachedString745.
            string result = string.Empty;
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            int n = 0;
            foreach (AgendaItem agendaItem in собрание.u())
            {
                n++;
                if (agendaItem.включенВповестку)
                {
                    result += agendaItem.номерВсписке != StringTable.ao() && agendaItem.номерВсписке != null ? agendaItem.номерВсписке : n.ToString();
                    result += StringTable.aCW();
                    result += agendaItem.названиеВопроса;
                    // The condition reduces to: the item is not voted on, and either markAll is
                    // set or вопросБезГолосованияУстановлен equals bbg.
                    if ((agendaItem.вопросБезГолосования && agendaItem.вопросБезГолосованияУстановлен == StringTable.bbg() && !markAll) || (agendaItem.вопросБезГолосования && markAll))
                    {
                        result += StringTable.bbH();
                    }
                    result += StringTable.CachedString745();
                }
            }
            return result;
        }

        public global::System.String Preview(global::System.Guid arbitrManagerID, global::System.Guid personId)
        {
            // Joins EmN, the debtor name, the suffixed Emn and EmO.
            return StringTable.EmN() + GetDebtorName(arbitrManagerID) + WithDebtorSuffix(StringTable.Emn(), personId) + StringTable.EmO();
        }

        private string WithDebtorSuffix(string text, global::System.Guid personId)
        {
            // Loads DebtorRepository2.B(personId) on every call. When the first row's C flag is
            // false, EgH is appended before the final d() fragment.
            if (!DebtorRepository2.B(personId).A[0].C)
            {
                text += StringTable.EgH();
            }
            return string.Concat(text, StringTable.d());
        }

        private string GetDebtorName(global::System.Guid arbitrManagerID)
        {
            string result = string.Empty;
            global::CreditorRegistry.ManagerProcedureDataSet profile = ProcedureService.LoadByIdentifier(arbitrManagerID);
            // Returns an empty string unless A.au is above zero; otherwise DebtorRepository2.A
            // supplies the name for the first row's A value.
            if (profile.A.au > 0)
            {
                result = DebtorRepository2.A(profile.A[0].A, false, null, false, null);
            }
            return result;
        }

        private void AppendTag(StringBuilder result, XmlDocument doc, string tag, string value)
        {
            string text = string.Empty;
            if (!string.IsNullOrEmpty(value))
            {
                text = value;
            }
            // Writes bEz formatted with the tag, then the value, then Emo formatted with the tag;
            // a null or empty value leaves the element empty.
            result.AppendFormat(StringTable.bEz(), tag);
            // The value is appended as is, so braces inside it are kept literally.
            result.Append(text);
            result.AppendFormat(StringTable.Emo(), tag);
        }

        private string EscapeXml(string value)
        {
            StringBuilder result = new StringBuilder();
            // Copies the value one character at a time. Five specific characters are replaced by
            // StringTable fragments and other characters are kept, except control characters,
            // which survive only when they are whitespace and valid XML characters. Example: tab,
            // carriage return and line feed are kept, and U+0001 is dropped.
            for (int i = 0; value.Length > i; i++)
            {
                char symbol = value[i];
                if (symbol.ToString() == StringTable.mw())
                {
                    result.Append(StringTable.bnf());
                }
                else if (symbol.ToString() == StringTable.adk())
                {
                    result.Append(StringTable.bnG());
                }
                else if (symbol.ToString() == StringTable.adL())
                {
                    result.Append(StringTable.bng());
                }
                else if (symbol.ToString() == StringTable.rZ())
                {
                    result.Append(StringTable.bnH());
                }
                else if (symbol.ToString() == StringTable.Lp())
                {
                    result.Append(StringTable.bnh());
                }
                else if (!char.IsControl(symbol) || (char.IsWhiteSpace(symbol) && XmlConvert.IsXmlChar(symbol)))
                {
                    result.Append(symbol);
                }
            }
            return result.ToString();
        }

        private string GetPercentFormat(decimal value)
        {
            // Chooses how many decimals a percent gets. Zero uses ELB. Otherwise digits starts at
            // 3 and rises until value * 100 rounded to that many places is non-zero, and the
            // format is dYu + digits + Lp.
            if (value == 0)
            {
                return StringTable.ELB();
            }
            int digits = 3;
            // Example: 0.0000001 times 100 is 0.00001, which rounds to 0 at 3 and 4 places but not
            // at 5, so digits is 5. If even 9 places round to zero, ELB is returned.
            while (decimal.Round(value * 100, digits) == 0)
            {
                if (digits == 9)
                {
                    return StringTable.ELB();
                }
                digits++;
            }
            return StringTable.dYu() + digits.ToString() + StringTable.Lp();
        }

        public global::System.String DescribeShort(global::System.Guid assemblyId, global::System.Boolean show)
        {
            // Writes the short participant list from y(): voting participants as voting nodes and
            // the rest as non-voting nodes, each kind with its own counter starting at 1. It then
            // adds the number of voters, T() as the total, and whether the two are equal.
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            List<AssemblyParticipant> участники = собрание.y();
            StringBuilder result = new StringBuilder();
            XmlDocument doc = new XmlDocument();
            result.AppendLine(StringTable.EkY() + собрание.K().ToShortDateString() + StringTable.Eky());
            if (!string.IsNullOrEmpty(собрание.Q().AddressString))
            {
                AppendTag(result, doc, StringTable.WD(), EscapeXml(собрание.Q().AddressString));
            }
            AppendTag(result, doc, StringTable.bly(), собрание.K().ToString(StringTable.EmP()));
            // s() is written as it comes, without EscapeXml.
            AppendTag(result, doc, StringTable.Emp(), собрание.s());
            int количествоГолосующих = 1;
            int количествоНеГолосующих = 1;
            int проголосовало = 0;
            int всего = собрание.T();
            foreach (AssemblyParticipant participant in участники)
            {
                if (participant.CanVote)
                {
                    CreateNodeVotingCreditor(ref result, ref количествоГолосующих, doc, participant, show);
                    // проголосовало counts participants with CanVote, so the EmR tag is True only
                    // when that count equals T(), for example 7 of 7.
                    проголосовало++;
                }
                else
                {
                    CreateNodeNonVotingCreditor(ref result, ref количествоНеГолосующих, doc, participant, show);
                }
            }
            AppendTag(result, doc, StringTable.EmQ(), проголосовало.ToString());
            AppendTag(result, doc, StringTable.Emq(), всего.ToString());
            AppendTag(result, doc, StringTable.EmR(), (проголосовало == всего).ToString());
            return result.ToString();
        }

        public global::System.String Summarize(global::System.Guid assemblyId, global::System.Boolean show)
        {
            // Writes the absentee-vote participant list from Z(), with r() and R() as header
            // values.
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            List<AssemblyParticipant> участники = собрание.Z();
            StringBuilder result = new StringBuilder();
            XmlDocument doc = new XmlDocument();
            result.AppendLine(StringTable.EkY() + собрание.K().ToShortDateString() + StringTable.Eky());
            if (!string.IsNullOrEmpty(собрание.Q().AddressString))
            {
                AppendTag(result, doc, StringTable.WD(), EscapeXml(собрание.Q().AddressString));
            }
            AppendTag(result, doc, StringTable.bly(), собрание.K().ToString(StringTable.EmP()));
            AppendTag(result, doc, StringTable.Emr(), собрание.r().ToString());
            AppendTag(result, doc, StringTable.EmS(), собрание.R().ToString());
            int количествоГолосующих = 1;
            int количествоНеГолосующих = 1;
            foreach (AssemblyParticipant participant in участники)
            {
                if (participant.CanVote)
                {
                    CreateNodeAbsenteeVoter(ref result, ref количествоГолосующих, doc, participant, show);
                }
                else
                {
                    // Non-voters get r() as offset, so their numbers continue after it: with r()
                    // equal to 5 the first non-voter is numbered 6.
                    CreateNodeAbsenteeNonVoter(ref result, ref количествоНеГолосующих, doc, participant, собрание.r(), show);
                }
            }
            return result.ToString();
        }

        public global::System.String SummarizeShort(global::System.Guid assemblyId, global::System.Boolean show)
        {
            // Writes the meeting notice fields: the date in two formats, the U() address unless
            // the meeting is Stage3, the count of voted u() items, w().A.f, and the P()-dependent
            // second-date fields.
            ItemStatusHelper собрание = new ItemStatusHelper(assemblyId);
            StringBuilder result = new StringBuilder();
            XmlDocument doc = new XmlDocument();
            result.AppendLine(string.Concat(StringTable.EkY(), собрание.K().ToShortDateString(), StringTable.Eky()));
            if (!string.IsNullOrEmpty(собрание.Q().AddressString))
            {
                AppendTag(result, doc, StringTable.WD(), EscapeXml(собрание.Q().AddressString));
            }
            AppendTag(result, doc, StringTable.bly(), собрание.K().ToString(StringTable.EmP()));
            AppendTag(result, doc, StringTable.blY(), собрание.K().ToString(StringTable.rv()));
            if (собрание.o() != ProcedureStage.Stage3 && !string.IsNullOrEmpty(собрание.U().AddressString))
            {
                AppendTag(result, doc, StringTable.Ems(), EscapeXml(собрание.U().AddressString));
            }
            string вопросы = string.Empty;
            int количествоВопросов = 0;
            foreach (AgendaItem agendaItem in собрание.u())
            {
                if (!agendaItem.вопросБезГолосования)
                {
                    количествоВопросов++;
                }
            }
            // Exactly one voted question uses EmT; any other count, 0 included, uses Emt.
            if (количествоВопросов == 1)
            {
                вопросы = string.Format(StringTable.EmT(), количествоВопросов.ToString());
            }
            else
            {
                вопросы = string.Format(StringTable.Emt(), количествоВопросов.ToString());
            }
            AppendTag(result, doc, StringTable.EmU(), вопросы);
            AppendTag(result, doc, StringTable.Emu(), собрание.w().A.f.ToString());
            // With P() set, m(), N(), n() and q() fill the four fields, with the q() address only
            // when it is non-empty. Otherwise fixed placeholders fill all four.
            if (собрание.P())
            {
                AppendTag(result, doc, StringTable.EmV(), собрание.m().ToString(StringTable.EmP()));
                AppendTag(result, doc, StringTable.Emv(), собрание.N().ToString(StringTable.rv()));
                AppendTag(result, doc, StringTable.EmW(), собрание.n().ToString(StringTable.rv()));
                if (!string.IsNullOrEmpty(собрание.q().AddressString))
                {
                    AppendTag(result, doc, StringTable.Emw(), EscapeXml(собрание.q().AddressString));
                }
            }
            else
            {
                AppendTag(result, doc, StringTable.EmV(), StringTable.bzr());
                AppendTag(result, doc, StringTable.Emv(), StringTable.rW());
                AppendTag(result, doc, StringTable.EmW(), StringTable.rW());
                AppendTag(result, doc, StringTable.Emw(), StringTable.EmX());
            }
            return result.ToString();
        }

        private void CreateNodeVotingCreditor(ref StringBuilder result, ref int count, XmlDocument doc, AssemblyParticipant participant, bool service = false)
        {
            result.AppendLine(StringTable.ELC());
            string address = StringTable.ao();
            // Address text cascade, first match wins. Passport and address give Emx; document and
            // address give EmY; neither passport nor document gives the bare address. No address
            // with Document equal to ao() gives Emy with the passport, and no address and no
            // passport give EmZ with the document. Any other case keeps ao().
            if (!service)
            {
                if (!string.IsNullOrEmpty(participant.PassportData) && !string.IsNullOrEmpty(participant.Address))
                {
                    address = string.Format(StringTable.Emx(), participant.Address, participant.PassportData);
                }
                else if (!string.IsNullOrEmpty(participant.Document) && !string.IsNullOrEmpty(participant.Address))
                {
                    address = string.Format(StringTable.EmY(), participant.Address, participant.Document);
                }
                else if (string.IsNullOrEmpty(participant.PassportData) && string.IsNullOrEmpty(participant.Document))
                {
                    address = participant.Address;
                }
                else if (string.IsNullOrEmpty(participant.Address) && participant.Document == StringTable.ao())
                {
                    address = string.Format(StringTable.Emy(), participant.PassportData);
                }
                else if (string.IsNullOrEmpty(participant.Address) && string.IsNullOrEmpty(participant.PassportData))
                {
                    address = string.Format(StringTable.EmZ(), participant.Document);
                }
                // The address tag is written only when service is false and is escaped like the
                // name.
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(address));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            AppendTag(result, doc, StringTable.ELe(), count.ToString());
            AppendTag(result, doc, StringTable.ELF(), StringTable.LocalText511());
            result.AppendLine(StringTable.ELi());
            result.AppendLine(StringTable.ELJ());
            count++;
        }

        private void CreateNodeNonVotingCreditor(ref StringBuilder result, ref int count, XmlDocument doc, AssemblyParticipant participant, bool service = false)
        {
            // Writes a non-voting node: representative, document, the GetParticipantAddress result
            // unless service is set, name, the fixed ELe text and the running number in ELF.
            result.AppendLine(StringTable.ELC());
            AppendTag(result, doc, StringTable.Ks(), EscapeXml(participant.RepresentativeName));
            AppendTag(result, doc, StringTable.bki(), EscapeXml(participant.Document));
            if (!service)
            {
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(GetParticipantAddress(participant)));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            AppendTag(result, doc, StringTable.ELe(), StringTable.LocalText511());
            AppendTag(result, doc, StringTable.ELF(), count.ToString());
            result.AppendLine(StringTable.ELJ());
            count++;
        }

        private void CreateNodeAbsenteeVoter(ref StringBuilder result, ref int count, XmlDocument doc, AssemblyParticipant participant, bool service = false)
        {
            // Absentee voting node: the fixed mz and o() markers and the ID, followed by one of
            // two blocks. For service output these are formatted passport, representative and
            // document lines, each only when non-empty; otherwise the escaped representative,
            // document and address.
            result.AppendLine(StringTable.ELC());
            AppendTag(result, doc, StringTable.ELc(), StringTable.mz());
            AppendTag(result, doc, StringTable.LocalText698(), participant.ID.ToString());
            AppendTag(result, doc, StringTable.Emz(), StringTable.o());
            if (service)
            {
                if (!string.IsNullOrEmpty(participant.PassportData))
                {
                    AppendTag(result, doc, StringTable.ENA(), string.Format(StringTable.ENa(), participant.PassportData));
                }
                if (!string.IsNullOrEmpty(participant.RepresentativeName))
                {
                    AppendTag(result, doc, StringTable.Ks(), string.Format(StringTable.ENB(), participant.RepresentativeName));
                }
                if (!string.IsNullOrEmpty(participant.Document))
                {
                    AppendTag(result, doc, StringTable.bki(), string.Format(StringTable.ENb(), participant.Document));
                }
            }
            else
            {
                AppendTag(result, doc, StringTable.Ks(), EscapeXml(participant.RepresentativeName));
                AppendTag(result, doc, StringTable.bki(), EscapeXml(participant.Document));
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(GetParticipantAddress(participant)));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            AppendTag(result, doc, StringTable.ELe(), count.ToString());
            AppendTag(result, doc, StringTable.ELF(), StringTable.LocalText511());
            result.AppendLine(StringTable.ELi());
            result.AppendLine(StringTable.ELJ());
            count++;
        }

        private void CreateNodeAbsenteeNonVoter(ref StringBuilder result, ref int count, XmlDocument doc, AssemblyParticipant participant, int offset, bool service = false)
        {
            result.AppendLine(StringTable.ELC());
            AppendTag(result, doc, StringTable.ELc(), StringTable.mz());
            AppendTag(result, doc, StringTable.Ks(), EscapeXml(participant.RepresentativeName));
            AppendTag(result, doc, StringTable.bki(), EscapeXml(participant.Document));
            AppendTag(result, doc, StringTable.CachedString773(), participant.Status);
            AppendTag(result, doc, StringTable.LocalText698(), participant.ID.ToString());
            if (service)
            {
                if (!string.IsNullOrEmpty(participant.Address))
                {
                    AppendTag(result, doc, StringTable.WD(), string.Format(StringTable.cia(), participant.Address));
                }
                if (!string.IsNullOrEmpty(participant.PassportData))
                {
                    AppendTag(result, doc, StringTable.ENA(), string.Format(StringTable.ENa(), participant.PassportData));
                }
                if (!string.IsNullOrEmpty(participant.RepresentativeName))
                {
                    AppendTag(result, doc, StringTable.Ks(), string.Format(StringTable.ENB(), participant.RepresentativeName));
                }
                if (!string.IsNullOrEmpty(participant.Document))
                {
                    AppendTag(result, doc, StringTable.bki(), string.Format(StringTable.ENb(), participant.Document));
                }
            }
            else
            {
                AppendTag(result, doc, StringTable.Ks(), EscapeXml(participant.RepresentativeName));
                AppendTag(result, doc, StringTable.bki(), EscapeXml(participant.Document));
                AppendTag(result, doc, StringTable.ELd(), EscapeXml(GetParticipantAddress(participant)));
            }
            AppendTag(result, doc, StringTable.bjn(), EscapeXml(participant.Name));
            AppendTag(result, doc, StringTable.ELe(), StringTable.LocalText511());
            // The number is offset plus this writer's own counter, so non-voters follow the count
            // the caller passes as offset.
            AppendTag(result, doc, StringTable.ELF(), (offset + count).ToString());
            AppendTag(result, doc, StringTable.ELg(), StringTable.btn());
            result.AppendLine(StringTable.ELJ());
            count++;
        }

        private string GetParticipantAddress(AssemblyParticipant participant)
        {
            // Chooses between passport and address by asking the morpher whether the uppercased
            // name is a full personal name. If the analysis reports ЯвляетсяФИО, the passport data
            // formatted with Emy is returned, or empty when there is none. Otherwise the plain
            // address is returned, or empty. A null analysis counts as not a personal name.
            string result = string.Empty;
            IСклоняемое разбор = new Склонятель().Проанализировать(participant.Name.ToUpper());
            bool являетсяФио = false;
            if (разбор != null)
            {
                являетсяФио = разбор.ЯвляетсяФИО;
            }
            if (являетсяФио)
            {
                if (!string.IsNullOrEmpty(participant.PassportData))
                {
                    result = string.Format(StringTable.Emy(), participant.PassportData);
                }
            }
            else if (!string.IsNullOrEmpty(participant.Address))
            {
                result = participant.Address;
            }
            return result;
        }
    }
}
