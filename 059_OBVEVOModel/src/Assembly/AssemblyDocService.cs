/*
 * Turns stored creditor-meeting data into text for printed documents: HTML table cells and
 * paragraphs for meeting summaries and protocols, plain-text agenda lines, a Bulletin XML
 * document, and sequences of <tag>text</tag> lines for representative lists and notices. Each
 * public method builds a fresh AssemblyAdapter from an assembly ID or row, reads its question and
 * participant lists, and writes into a local StringBuilder or XmlDocument that it returns as a
 * string. Private helpers choose the bulletin table layout, Russian plural and gendered word
 * forms, percent phrases, and ruble-and-kopeck text. Ref counters and running totals carry row
 * numbering and sums from one helper call to the next within a single document.
 */
using GARTARO.NameDeclension.Core.MorpherDeclension;
using OBVEVO.Domain.Declension;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Model.Assembly.Interfaces;
using Slepov.Russian.Morpher;

namespace OBVEVO.Model.Assembly
{
    /// <summary>
    /// The class has no fields. Every call reloads what it needs through the BO classes and
    /// AssemblyAdapter, so output reflects the stored data at call time and public methods can be
    /// called in any order.
    /// </summary>
    public class AssemblyDocService : IAssemblyDocService
    {
        /// <summary>
        /// Returns, as a string, how many voting participants the selected creditor meeting had. It
        /// returns "0" when no meeting qualifies and when the meeting's type is Committee or
        /// Builders. The procedure is found from the manager, procedure and debtor IDs.
        /// </summary>
        public string GetAssemblyRepresentativeCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId)
        {
            // ManagerProcedure[0] and Deptor[0] are read without checking the row count, so a
            // lookup that finds no row makes the typed table indexer throw instead of returning
            // "0".
            ManagerProcedureDS manDS = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);
            DeptorDS deptor = DeptorBO.GetById(manDS.ManagerProcedure[0].deptor_id);

            AssemblyDS assDS;

            // Builder debtors are matched against BuilderCreditors meetings and all other debtors
            // against Creditors meetings. GetAssemblyParticipantListCount and
            // GetAssemblyParticipantSum make the same choice.
            if (DeptorBO.IsBuilder(deptor.Deptor[0]))
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
            }
            else
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
            }

            Guid assemblyId = Guid.Empty;

            // Keeps the last row in the data set's own order whose day is not after now; this is
            // not the latest date. Date drops the time, so a meeting at 10:00 today becomes
            // midnight today, which is <= now, and still counts. When no row qualifies, assemblyId
            // stays Guid.Empty and the count stays 0.
            foreach (AssemblyDS.AssemblyRow assRow in assDS.Assembly)
            {
                if (assRow.assembly_date.Date <= DateTime.Now)
                    assemblyId = assRow.assembly_id;
            }

            int countParticipant = 0;
            // Guid.Empty means no meeting on or before today, so no adapter is built.
            if (!assemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);
                AssemblyBO.AgendaItem[] questions = assemblyAdapter.GetAgendaItems();
                // Committee and Builders meetings keep the count at 0.
                if (assemblyAdapter.Type != AssemblyType.Committee && assemblyAdapter.Type != AssemblyType.Builders)
                {
                    // Only the first agenda item's IsWithSecuredCreditorVotes decides which list
                    // is counted; FirstOrDefault gives false for an empty array. When it is true,
                    // representatives flagged _canvote are counted. Otherwise the count is of
                    // voting participants with a positive ClaimSum, which leaves out a creditor
                    // holding only a pawn claim with ClaimSum 0.
                    if (questions != null && questions.Select(i => i.IsWithSecuredCreditorVotes).FirstOrDefault())
                        countParticipant = assemblyAdapter.Участники.AssemblyRepresentative.Count(i => i._canvote);
                    else
                        countParticipant = assemblyAdapter.AssemblyParticipantList.Count(i => i.CanVote && i.ClaimSum > decimal.Zero);
                }
            }

            // The count is formatted with the current culture's integer format.
            return countParticipant.ToString();
        }

        /// <summary>
        /// Builds HTML table cells that summarise every done or failed meeting of assemblyType in
        /// the procedure, oldest first: a date cell spanning all rows, two publication cells, then
        /// one row per question with its decision. Each meeting's block starts with bare &lt;td&gt;
        /// cells and no opening &lt;tr&gt;. An unknown manProcID gives an empty string.
        /// </summary>
        public string GetAssemblyAgendaSummary(Guid manProcID, AssemblyType assemblyType)
        {
            ManagerProcedureDS manDS = ManagerProcedureBO.GetByManProcId(manProcID);

            // An empty ManagerProcedure table returns here, so the [0] index below is only reached
            // when a row exists.
            if (!manDS.ManagerProcedure.Any())
                return string.Empty;

            StringBuilder stringBuilder = new StringBuilder();

            AssemblyDS assDS = AssemblyBO.GetByManProcIDByType(manDS.ManagerProcedure[0].manproc_id, assemblyType);
            // Sorting by assembly_date makes the output chronological regardless of the order of
            // rows in the data set.
            foreach (AssemblyDS.AssemblyRow assRow in assDS.Assembly.AsEnumerable().OrderBy(i => i.assembly_date))
            {

                //все вопросы
                int totalCountRows = 0;
                // A new adapter is built for every meeting in the set, including meetings that are
                // neither done nor failed and so are skipped below.
                AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assRow.assembly_id);
                // A status value of 3 marks a meeting that did not take place. Such a meeting is
                // still listed, with a quorum message in place of decisions.
                bool assFailed = assemblyAdapter.СтатусСобрания == 3; //Собрание Не состоялось

                // A meeting that is neither done nor failed adds nothing to the output.
                if (assRow.done || assFailed)
                {
                    #region Количество строк

                    // totalCountRows is the rowspan shared by the date cell and both publication
                    // cells. Each non-empty section adds one header row plus one row per question.
                    // Example: 4 main questions and 2 included additional questions give (4 + 1) +
                    // (2 + 1) = 8. Additional questions not flagged включенВповестку are left out
                    // of the count, which matches the rows written later.
                    if (assemblyAdapter.ОсновныеВопросы != null && assemblyAdapter.ОсновныеВопросы.Count > 0)
                    {
                        totalCountRows += (assemblyAdapter.ОсновныеВопросы.Count) + 1;

                    }
                    if (assemblyAdapter.ДополнительныеВопросы != null && assemblyAdapter.ДополнительныеВопросы.Count(i => i.включенВповестку) > 0)
                    {
                        totalCountRows += assemblyAdapter.ДополнительныеВопросы.Count(i => i.включенВповестку) + 1;

                    }
                    #endregion

                    // ToShortDateString follows the current thread culture, so the date format
                    // depends on where this runs.
                    stringBuilder.Append("<td align=\"center\" valign=\"center\" rowspan=\"")
                        .Append(totalCountRows)
                        .Append("\">")
                        .Append(assemblyAdapter.AssemblyDate.Date.ToShortDateString());
                    // Absentee meetings get a second line in the date cell that names the voting
                    // form.
                    if( assemblyAdapter.IsAbsentee)
                    {
                        stringBuilder.Append("<br/>(собрание в форме заочного голосования)");
                    }
                    stringBuilder.Append("</td>");
                    // The publication cells are written next to the main-questions header. When
                    // there is no main list, the block below writes them next to the additional
                    // header instead, so each meeting gets them once.
                    if (assemblyAdapter.ОсновныеВопросы != null)
                    {


                        stringBuilder.Append("<td colspan=\"2\">Основные вопросы</td>");
                        stringBuilder.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                        stringBuilder.Append(totalCountRows);
                        stringBuilder.Append("\">");
                        // A null publication date means there was no notice, and a dash is
                        // written. Convert.ToDateTime turns the stored value into a DateTime
                        // before the date part is taken.
                        if (assemblyAdapter.датаПубликацииЕФРСБ != null)
                        {
                            stringBuilder.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                            assemblyAdapter.номерСообщенияЕФРСБ, Convert.ToDateTime(assemblyAdapter.датаПубликацииЕФРСБ).Date.ToShortDateString());
                        }
                        else
                        {
                            stringBuilder.Append("-");
                        }
                        // Only Builders summaries whose procedure is not flagged by
                        // DBCommon.ProcedureForPhysical add a newspaper notice line under the
                        // registry notice, and only when that notice's date is set.
                        if(assemblyType == AssemblyType.Builders)
                        {
                            if (!DBCommon.ProcedureForPhysical(manDS.ManagerProcedure[0].procedure_id))
                            {
                                if (assemblyAdapter.датаПубликацииОбъявления != null)
                                {
                                    stringBuilder.AppendFormat("<br/><br/>Газета «Коммерсантъ» № {0} объявление № {1} от {2}",
                                        assemblyAdapter.номерГазеты,
                                        assemblyAdapter.номерОбъявления,
                                        Convert.ToDateTime(assemblyAdapter.датаПубликацииОбъявления).Date.ToShortDateString()
                                    );
                                }
                            }
                        }
                       
                        stringBuilder.Append("</td>");

                        // The second rowspan cell holds the notice of the meeting's results and
                        // follows the same null-to-dash rule as the first.
                        stringBuilder.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                        stringBuilder.Append(totalCountRows);
                        stringBuilder.Append("\">");
                        if (assemblyAdapter.датаПубликацииРезультатовЕФРСБ != null)
                        {
                            stringBuilder.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                            assemblyAdapter.номерСообщенияОРезультатахЕФРСБ, Convert.ToDateTime(assemblyAdapter.датаПубликацииРезультатовЕФРСБ).Date.ToShortDateString());
                        }
                        else
                        {
                            stringBuilder.Append("-");
                        }
                        stringBuilder.Append("</td>");

                        // firstRow makes a failed meeting write its single quorum cell only once,
                        // on the first question row. The cell's rowspan equals the main-question
                        // count, so it covers every question row.
                        bool firstRow = true;
                        int index = 0;

                        foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
                        {
                            index++;
                            stringBuilder.Append("<tr>");
                            stringBuilder.Append("<td>");
                            // A null or empty номерВсписке falls back to the question's 1-based
                            // position in the list. Example: stored numbers "", "2а" and null
                            // print as 1, 2а and 3.
                            stringBuilder.Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString());
                            stringBuilder.Append(". ");
                            stringBuilder.Append(agendaRow.названиеВопроса);
                            stringBuilder.Append("</td>");

                            // A held meeting gets one decision cell per row. A question flagged
                            // вопросБезГолосования shows the fixed no-vote text instead of
                            // принятоеРешение.
                            if (!assFailed)
                            {
                                stringBuilder.Append("<td>");
                                if (agendaRow.вопросБезГолосования)
                                {
                                    stringBuilder.Append("По данному вопросу голосование не проводилось");
                                }
                                else
                                {
                                    stringBuilder.Append(agendaRow.принятоеРешение);
                                }
                                stringBuilder.Append("</td>");
                            }
                            else
                            {
                                #region Если собрание не состоялось

                                if (firstRow)
                                {
                                    stringBuilder.Append("<td align=\"left\" valign=\"top\" rowspan=\"");
                                    stringBuilder.Append(assemblyAdapter.ОсновныеВопросы.Count);
                                    stringBuilder.Append("\">");
                                    // Committee meetings use the word for a sitting instead of the
                                    // word for a meeting; the quorum reason is the same.
                                    if (assemblyType == AssemblyType.Committee)
                                    {
                                        stringBuilder.Append("Заседание не состоялось по причине отсутствия кворума");
                                    }
                                    else
                                    {
                                        stringBuilder.Append("Собрание не состоялось по причине отсутствия кворума");
                                    }
                                    stringBuilder.Append("</td>");
                                    firstRow = false;
                                }

                                #endregion
                            }

                            stringBuilder.Append("</tr>");
                        }
                    }
                    // Only additional questions flagged включенВповестку are listed. They are
                    // numbered 1, 2, 3 by counterAgenda whatever their номерВсписке holds.
                    if (assemblyAdapter.ДополнительныеВопросы != null && assemblyAdapter.ДополнительныеВопросы.Count(i => i.включенВповестку) > 0)
                    {
                        stringBuilder.Append("<td colspan=\"2\">Дополнительные вопросы</td>");

                        // When the main list is null, the two publication cells were not written
                        // above, so they are written here with the same rowspan.
                        if (assemblyAdapter.ОсновныеВопросы == null)
                        {
                            stringBuilder.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                            stringBuilder.Append(totalCountRows);
                            stringBuilder.Append("\">");
                            if (assemblyAdapter.датаПубликацииЕФРСБ != null)
                            {
                                stringBuilder.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                assemblyAdapter.номерСообщенияЕФРСБ, Convert.ToDateTime(assemblyAdapter.датаПубликацииЕФРСБ).Date.ToShortDateString());
                            }
                            else
                            {
                                stringBuilder.Append("-");
                            }
                            stringBuilder.Append("</td>");


                            stringBuilder.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                            stringBuilder.Append(totalCountRows);
                            stringBuilder.Append("\">");
                            if (assemblyAdapter.датаПубликацииРезультатовЕФРСБ != null)
                            {
                                stringBuilder.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                assemblyAdapter.номерСообщенияОРезультатахЕФРСБ, Convert.ToDateTime(assemblyAdapter.датаПубликацииРезультатовЕФРСБ).Date.ToShortDateString());
                            }
                            else
                            {
                                stringBuilder.Append("-");
                            }
                            stringBuilder.Append("</td>");
                        }

                        int counterAgenda = 1;

                        foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы.Where(i => i.включенВповестку))
                        {
                            stringBuilder.Append("<tr>");
                            stringBuilder.Append("<td>");
                            stringBuilder.Append(counterAgenda);
                            stringBuilder.Append(". ");
                            stringBuilder.Append(agendaRow.названиеВопроса);
                            stringBuilder.Append("</td>");
                            // For a failed meeting the additional rows get only the question cell.
                            // This section has no quorum cell.
                            if (!assFailed)
                            {
                                stringBuilder.Append("<td>");
                                if (agendaRow.вопросБезГолосования)
                                {
                                    stringBuilder.Append("По данному вопросу голосование не проводилось");
                                }
                                else
                                {
                                    stringBuilder.Append(agendaRow.принятоеРешение);
                                }
                                stringBuilder.Append("</td>");
                            }

                            stringBuilder.Append("</tr>");

                            counterAgenda++;
                        }

                    }
                }
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Selects the meeting exactly as GetAssemblyRepresentativeCount does and returns, as a
        /// string, how many of its participants are flagged Registred. Committee and Builders
        /// meetings, and procedures with no meeting on or before today, give "0".
        /// </summary>
        public string GetAssemblyParticipantListCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId)
        {
            ManagerProcedureDS manDS = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);
            DeptorDS deptor = DeptorBO.GetById(manDS.ManagerProcedure[0].deptor_id);

            AssemblyDS assDS;

            if (DeptorBO.IsBuilder(deptor.Deptor[0]))
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
            }
            else
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
            }

            Guid assemblyId = Guid.Empty;

            // The last qualifying row in set order wins. Dates are compared by day only, so a
            // meeting later today counts.
            foreach (AssemblyDS.AssemblyRow assRow in assDS.Assembly)
            {
                if (assRow.assembly_date.Date <= DateTime.Now)
                    assemblyId = assRow.assembly_id;
            }

            int countParticipant = 0;
            if (!assemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);
                if (assemblyAdapter.Type != AssemblyType.Committee && assemblyAdapter.Type != AssemblyType.Builders)
                {
                    // Registered participants are counted whether or not they can vote and
                    // whatever their claim sums.
                    countParticipant = assemblyAdapter.AssemblyParticipantList.Count(i => i.Registred);
                }
            }

            return countParticipant.ToString();
        }

        /// <summary>
        /// Returns the claim total for the procedure's selected meeting, which is found from
        /// manProcID rather than from manager, procedure and debtor IDs. With isTotalSummForNAndRD
        /// set, the adapter's CalculateAssemblyParticipantSumWithPenalty(manProcID) is returned;
        /// otherwise AssemblyPresentParticipantClaimSum. decimal.Zero comes back when no meeting on
        /// or before today qualifies.
        /// </summary>
        public decimal GetAssemblyParticipantSum(Guid manProcID, bool isTotalSummForNAndRD = false)
        {
            ManagerProcedureDS manDS = ManagerProcedureBO.GetByManProcId(manProcID); 

            // ManagerProcedure[0] is read without a check, so an unknown manProcID throws here
            // instead of returning zero.
            DeptorDS deptor = DeptorBO.GetById(manDS.ManagerProcedure[0].deptor_id);

            AssemblyDS assDS;

            if (DeptorBO.IsBuilder(deptor.Deptor[0]))
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
            }
            else
            {
                assDS = AssemblyBO.GetFirstDoneAssembly(manDS.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
            }

            Guid assemblyId = Guid.Empty;

            foreach (AssemblyDS.AssemblyRow assRow in assDS.Assembly)
            {
                if (assRow.assembly_date.Date <= DateTime.Now)
                    assemblyId = assRow.assembly_id;
            }

            decimal result = decimal.Zero;
            
            if (!assemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);
                List<AssemblyParticipant> lstparticipant = assemblyAdapter.AssemblyParticipantList;
                if(isTotalSummForNAndRD)
                {
                    // The penalty-inclusive sum is left entirely to the adapter and receives the
                    // same manProcID this method was given.
                    result = assemblyAdapter.CalculateAssemblyParticipantSumWithPenalty(manProcID);
                } else
                {
                    result = assemblyAdapter.AssemblyPresentParticipantClaimSum;
                }
                
            }

            return result;
        }

        /// <summary>
        /// Writes a creditor meeting's representative list as a sequence of tag lines with no root
        /// element: a comment with the meeting date, address and date tags, one
        /// &lt;representative&gt; element per row, then total tags. Voting participants outside
        /// claim groups come first, then claim groups, then participants who cannot vote. Two
        /// counters number the rows: number_included for rows that count in the vote and
        /// number_notincluded for the rest.
        /// </summary>
        public string GenerateRepresentativeXmlDocument(Guid assemblyID, bool forAssembly)
        {
            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);
            List<AssemblyParticipant> participants = assemblyAdapter.AssemblyParticipantList;
            // This flag sets the weighting for the whole list. With secured questions, ClaimSum
            // and ClaimPawnSum both carry votes. Without them, only ClaimSum votes and pawn
            // amounts are listed as not included.
            bool естьВопросыДляЗалоговыхКредиторов = assemblyAdapter.ЕстьВопросыДляЗалоговыхКредиторов();

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();
            output.AppendLine("<!-- Используются данные собрания от " + assemblyAdapter.AssemblyDate.ToShortDateString() + " -->");
            // The address tag is written only when an address string exists, and it is escaped by
            // xmlEncode.
            if (!string.IsNullOrEmpty(assemblyAdapter.АдресСобрания.AddressString))
            {
                appendTag(output, xmldom, "address", xmlEncode(assemblyAdapter.АдресСобрания.AddressString));
            }
            // The custom format prints the day without padding and the month name from the current
            // culture, followed by a literal suffix.
            appendTag(output, xmldom, "date", assemblyAdapter.AssemblyDate.ToString("d MMMM yyyy г."));
            // Both counters start at 1 and are advanced by the writer overloads through ref, so
            // numbering runs across all three passes below.
            int includeIndex = 1;
            int notIncludeIndex = 1;
            decimal суммаГолосующихПрисутствующих = 0;
            decimal суммаГолосовОтРеестраГолосующих = 0;
            decimal суммаГолосовПрисутствующих = 0;

            // Only voting participants enter this loop. Participants who cannot vote are written
            // after the groups.
            List<AssemblyParticipant> assemblyParticiapts = participants.Where(i => i.CanVote).ToList();

            foreach (AssemblyParticipant participant in assemblyParticiapts)
            {
                // Participants with a ClaimGroupIdArray are written as members of their groups by
                // AddClaimGroupIntoXml, so they are skipped here and listed only once.
                if (participant.ClaimGroupIdArray != null)
                    continue;

                if (естьВопросыДляЗалоговыхКредиторов)
                {
                    // A participant with neither an ordinary nor a secured claim is left out of
                    // the list entirely.
                    if (participant.ClaimSum == 0 && participant.ClaimPawnSum == 0)
                        continue;

                    // A pawn-only participant (ClaimSum 0) shows VotePercent in the last percent
                    // column; every other participant shows PresentVoteUnsecuredPercent.
                    decimal vote = participant.ClaimSum == 0 ? participant.VotePercent : participant.PresentVoteUnsecuredPercent;

                    // The present share divides the full claim by all present claims. Example:
                    // ClaimSum 300 and ClaimPawnSum 200 against an
                    // AssemblyPresentParticipantClaimSum of 1000 give 0.5, printed as 50,000 %.
                    // The present total must be non-zero here, because decimal division by zero
                    // throws.
                    AppendRepresentativeTag(ref output, ref includeIndex, xmldom, participant, participant.ClaimSum + participant.ClaimPawnSum, participant.ClaimPawnSum,
                        participant.ClaimSum, participant.VotePercent, (participant.ClaimSum + participant.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum,
                           vote, participant.RepresentativeName, participant.Document, forAssembly);

                    // The three running totals add claim amounts and fractions row by row and feed
                    // the creditorsum and percent tags at the end. AddClaimGroupIntoXml adds its
                    // groups to the same totals through ref.
                    суммаГолосующихПрисутствующих += participant.ClaimSum + participant.ClaimPawnSum;
                    суммаГолосовПрисутствующих += (participant.ClaimSum + participant.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum;
                    суммаГолосовОтРеестраГолосующих += participant.VotePercent;
                }
                else
                {
                    // In the unsecured weighting only ClaimSum carries votes.
                    if (participant.ClaimSum == 0 && participant.ClaimPawnSum == 0)
                        continue;

                    // A pawn-only participant has no unsecured votes, so it gets only a
                    // not-included row, and that row's claim_sum shows its ClaimPawnSum.
                    if (participant.ClaimSum == 0 && participant.ClaimPawnSum > 0)
                    {
                        AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, participant, forAssembly);
                        continue;
                    }

                    // The share is taken against present unsecured claims only. Example: ClaimSum
                    // 100 against an AssemblyPresentParticipantUnsecuredClaimSum of 400 gives
                    // 0.25, printed as 25,000 %.
                    AppendRepresentativeTag(ref output, ref includeIndex, xmldom, participant, participant.ClaimSum, participant.ClaimPawnSum,
                        participant.ClaimSum, participant.VoteUnsecuredPercent, participant.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum,
                           participant.PresentVoteUnsecuredPercent, participant.RepresentativeName, participant.Document, forAssembly);
                    суммаГолосующихПрисутствующих += participant.ClaimSum;

                    суммаГолосовПрисутствующих += participant.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum;
                    суммаГолосовОтРеестраГолосующих += participant.VoteUnsecuredPercent;

                    // A participant holding both amounts appears twice: the included row above for
                    // ClaimSum, and a not-included row here whose claim_sum is its ClaimPawnSum.
                    if (participant.ClaimSum > 0 && participant.ClaimPawnSum > 0)
                    {
                        AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, participant, forAssembly);
                    }
                }
            }

            // Claim groups are read from the adapter and matched to members by ID inside
            // AddClaimGroupIntoXml.
            List<AssemblyGroupClaim> assembyClaimGroups = assemblyAdapter.AssemblyGroupClaimList;

            // includeIndex and notIncludeIndex are passed by reference. The group rows continue the
            // numbering, and the not-voting creditors written afterwards continue after them.
            AddClaimGroupIntoXml(ref output, xmldom, assemblyAdapter, assembyClaimGroups, participants, ref includeIndex, ref notIncludeIndex, естьВопросыДляЗалоговыхКредиторов, ref суммаГолосующихПрисутствующих, ref суммаГолосовОтРеестраГолосующих, ref суммаГолосовПрисутствующих);

            // Participants who cannot vote continue the not-included numbering where the groups
            // left it.
            foreach (AssemblyParticipant participant in participants.Where(i => !i.CanVote).ToList())
            {
                AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, participant, forAssembly);
            }

            // totalcreditorsum is always the full claim total. totalcreditorvotesum is the full
            // total when there are secured questions and the unsecured total when there are not.
            appendTag(output, xmldom, "totalcreditorsum", Util.FormatCurrency(assemblyAdapter.AssemblyParticipantClaimSum));
            appendTag(output, xmldom, "totalcreditorvotesum", естьВопросыДляЗалоговыхКредиторов
                ? Util.FormatCurrency(assemblyAdapter.AssemblyParticipantClaimSum)
                : Util.FormatCurrency(assemblyAdapter.AssemblyParticipantUnsecuredClaimSum));
            // creditorsum is the sum of claim amounts actually listed as voting rows, with groups
            // counted once each.
            appendTag(output, xmldom, "creditorsum", Util.FormatCurrency(суммаГолосующихПрисутствующих));
            // P3 under the invariant culture prints 0.4567 as "45.670 %", and Replace turns the
            // point into a comma, giving "45,670 %".
            appendTag(output, xmldom, "creditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", суммаГолосовОтРеестраГолосующих).Replace(".", ","));
            appendTag(output, xmldom, "presentcreditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", суммаГолосовПрисутствующих).Replace(".", ","));

            return output.ToString();
        }

        /// <summary>
        /// Appends rows for claim groups, where several participants share one claim, and continues
        /// the numbering and totals of GenerateRepresentativeXmlDocument through the ref
        /// parameters. Every group member gets its own row, but each row carries the group's sums
        /// and percents, and the totals grow once per group rather than once per member.
        /// </summary>
        public void AddClaimGroupIntoXml(ref StringBuilder output, XmlDocument xmldom
            , AssemblyAdapter assemblyAdapter, List<AssemblyGroupClaim> assemblyClaimGroups, List<AssemblyParticipant> assemblyParticiapts
            , ref int includeIndex, ref int notIncludeIndex, bool естьВопросыДляЗалоговыхКредиторов
            , ref decimal суммаГолосующихПрисутствующих
            , ref decimal суммаГолосовОтРеестраГолосующих
            , ref decimal суммаГолосовПрисутствующих)
        {
            foreach (AssemblyGroupClaim assemblyGroupClaim in assemblyClaimGroups)
            {
                // Members are first taken from the participant list by ClaimGroupIdArray
                // membership. Co-creditors from AssemblyCoCoreditorParticipantList in the same
                // group are then appended unless their ID is already present, so a creditor in
                // both lists is listed once.
                List<AssemblyParticipant> groupParticipants = assemblyParticiapts.Where(c =>
                     c.ClaimGroupIdArray != null && c.ClaimGroupIdArray.Contains(assemblyGroupClaim.ID)).ToList();
                List<Guid> participantClaimToDetailItems = groupParticipants.Select(i => i.ID).ToList();

                // The co-creditor list is fetched again from the adapter for every group.
                List<AssemblyParticipant> commonCreditorList = assemblyAdapter.AssemblyCoCoreditorParticipantList;

                List<AssemblyParticipant> groupCommonParticipants = commonCreditorList.Where(c =>
                     c.ClaimGroupIdArray != null && c.ClaimGroupIdArray.Contains(assemblyGroupClaim.ID) && !participantClaimToDetailItems.Contains(c.ID)).ToList();
                groupParticipants.AddRange(groupCommonParticipants);

                // Groups flagged CanVote follow the same secured and unsecured split as single
                // participants; all other groups go to the not-included branch at the end.
                if (assemblyGroupClaim.CanVote)
                {
                    if (естьВопросыДляЗалоговыхКредиторов)
                    {
                        if (assemblyGroupClaim.ClaimSum > 0 || assemblyGroupClaim.ClaimPawnSum > 0)
                        {
                            // Same rule as for single participants: a group with ClaimSum 0 shows
                            // VotePercent, and any other group shows PresentVoteUnsecuredPercent.
                            decimal votePercent = assemblyGroupClaim.ClaimSum == 0 ? assemblyGroupClaim.VotePercent : assemblyGroupClaim.PresentVoteUnsecuredPercent;

                            int groupIndex = 0;

                            //вывод ответственного представителя
                            string docGroupParticipant = groupParticipants.Where(i => !String.IsNullOrEmpty(i.Document)).Select(i => i.Document).FirstOrDefault();
                            string individualName = groupParticipants.Where(i => !String.IsNullOrEmpty(i.RepresentativeName)).Select(i => i.RepresentativeName).FirstOrDefault();
                            
                            foreach (var claimParticipant in groupParticipants)
                            {
                                claimParticipant.Document = docGroupParticipant;
                                claimParticipant.RepresentativeName = individualName;

                                // creditors_count is the member count on the group's first row and
                                // 1 on the others; 3 members give 3, 1, 1. Every row advances
                                // includeIndex, so that group uses three numbers. Group rows
                                // always pass forAssembly false, so they get creditor_data
                                // whatever the caller's flag.
                                AppendRepresentativeTag(ref output, ref includeIndex, xmldom, claimParticipant, 
                                    assemblyGroupClaim.ClaimSum + assemblyGroupClaim.ClaimPawnSum,
                                    assemblyGroupClaim.ClaimPawnSum,
                                    assemblyGroupClaim.ClaimSum, 
                                    assemblyGroupClaim.VotePercent,
                                    (assemblyGroupClaim.ClaimSum + assemblyGroupClaim.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum,
                                    votePercent,
                                    assemblyGroupClaim.RepresentativeName, assemblyGroupClaim.Document, forAssembly: false, isGroupClaim: true, countGroup: groupIndex == 0 ? groupParticipants.Count : 1);

                                groupIndex++;
                            }

                            // The totals are added after the member loop, once per group.
                            суммаГолосующихПрисутствующих += assemblyGroupClaim.ClaimSum + assemblyGroupClaim.ClaimPawnSum;
                            суммаГолосовПрисутствующих += (assemblyGroupClaim.ClaimSum + assemblyGroupClaim.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum;
                            суммаГолосовОтРеестраГолосующих += assemblyGroupClaim.VotePercent;
                        }
                    }
                    else
                    {
                        // Without secured questions, a group with only a pawn claim gets only
                        // not-included rows, each showing the group's ClaimPawnSum.
                        if (assemblyGroupClaim.ClaimSum == 0 && assemblyGroupClaim.ClaimPawnSum > 0)
                        {
                            int groupIndex = 0;
                            foreach (var claimParticipant in groupParticipants)
                            {
                                AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, claimParticipant, false, true, groupIndex == 0 ? groupParticipants.Count : 1, assemblyGroupClaim.ClaimPawnSum);
                                 groupIndex++;
                            }
                            
                        }
                        else if (assemblyGroupClaim.ClaimSum > 0 || assemblyGroupClaim.ClaimPawnSum > 0)
                        {
                            int groupIndex = 0;
                            foreach (var claimParticipant in groupParticipants)
                            {
                                // The share is the group's ClaimSum over present unsecured claims,
                                // so that total must be non-zero here.
                                AppendRepresentativeTag(ref output, ref includeIndex, xmldom, claimParticipant, assemblyGroupClaim.ClaimSum, assemblyGroupClaim.ClaimPawnSum,
                                assemblyGroupClaim.ClaimSum, assemblyGroupClaim.VoteUnsecuredPercent, assemblyGroupClaim.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum,
                                    assemblyGroupClaim.PresentVoteUnsecuredPercent, assemblyGroupClaim.RepresentativeName, assemblyGroupClaim.Document, forAssembly: false, isGroupClaim: true, countGroup: groupIndex == 0 ? groupParticipants.Count : 1);
                                groupIndex++;
                            }
                            суммаГолосующихПрисутствующих += assemblyGroupClaim.ClaimSum;

                            суммаГолосовПрисутствующих += assemblyGroupClaim.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum;
                            суммаГолосовОтРеестраГолосующих += assemblyGroupClaim.VoteUnsecuredPercent;

                            // A group holding both amounts is listed twice: included rows for the
                            // ordinary claim and not-included rows for the pawn part. groupIndex
                            // is reset so the second set again starts with the full member count.
                            if (assemblyGroupClaim.ClaimSum > 0 && assemblyGroupClaim.ClaimPawnSum > 0)
                            {
                                groupIndex = 0;
                                foreach (var claimParticipant in groupParticipants)
                                {
                                    AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, claimParticipant, false, true, groupIndex == 0 ? groupParticipants.Count : 1, assemblyGroupClaim.ClaimPawnSum);
                                    groupIndex++;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Groups that cannot vote get not-included rows only, with the group's pawn
                    // amount, and add nothing to the totals.
                    int groupIndex = 0;
                    foreach (var claimParticipant in groupParticipants)
                    {
                        AppendRepresentativeTag(ref output, ref notIncludeIndex, xmldom, claimParticipant, false, true, groupIndex == 0 ? groupParticipants.Count : 1, assemblyGroupClaim.ClaimPawnSum);
                        groupIndex++;
                    }
                }
            }
        }

        /// <summary>
        /// Добавление представителя кредитора в документ
        /// </summary>
        private void AppendRepresentativeTag(ref StringBuilder output, ref int includeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, decimal claimSum, decimal claimPawnSum,
            decimal claimSumUnsecured, decimal votePercent, decimal presentVoteClaimSum, decimal presentVoteUnsecuredPercent, string представитель, string документПредставителя, bool forAssembly = false,
            bool isGroupClaim = false, int countGroup = 1)
        {
            // Writes one included row. number_included takes the counter's current value,
            // number_notincluded is 0, an <include /> marker is added, and the counter passed by
            // ref then advances. Percents go through GetPercentFormat so that a tiny share does
            // not print as 0,000 %. name and doc come from the parameters, not from the
            // participant.
            output.AppendLine("<representative>");
            appendTag(output, xmldom, "is_group_claim", isGroupClaim.ToString());
            appendTag(output, xmldom, "creditors_count", countGroup.ToString());
            appendTag(output, xmldom, "name", xmlEncode(представитель));
            appendTag(output, xmldom, "doc", xmlEncode(документПредставителя));
            appendTag(output, xmldom, "status", assemblyParticipant.Status);
            appendTag(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());
            if (!forAssembly)
                appendTag(output, xmldom, "creditor_data", xmlEncode(CarryParticipantData(assemblyParticipant)));
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "registrationTime", assemblyParticipant.RegistrationTime);
            appendTag(output, xmldom, "number_included", includeIndex.ToString());
            appendTag(output, xmldom, "number_notincluded", "0");
            appendTag(output, xmldom, "claim_sum", Util.FormatCurrency(claimSum));
            appendTag(output, xmldom, "secured_claim_sum", Util.FormatCurrency(claimPawnSum));
            appendTag(output, xmldom, "unsecured_claim_sum", Util.FormatCurrency(claimSumUnsecured));
            // Example: a votePercent of 0.0000001 gets "{0:P5}" and prints as 0,00001 %.
            appendTag(output, xmldom, "vote_percent", string.Format(CultureInfo.InvariantCulture, GetPercentFormat(votePercent), votePercent).Replace(".", ","));
            appendTag(output, xmldom, "present_vote_percent", string.Format(CultureInfo.InvariantCulture, GetPercentFormat(presentVoteClaimSum), presentVoteClaimSum).Replace(".", ","));
            appendTag(output, xmldom, "unsecured_present_vote_percent", string.Format(CultureInfo.InvariantCulture, GetPercentFormat(presentVoteUnsecuredPercent), presentVoteUnsecuredPercent).Replace(".", ","));
            // This column always shows the participant's own VoteUnsecuredPercent; group rows pass
            // no value for it.
            appendTag(output, xmldom, "unsecured_vote_percent", string.Format(CultureInfo.InvariantCulture, GetPercentFormat(assemblyParticipant.VoteUnsecuredPercent), assemblyParticipant.VoteUnsecuredPercent).Replace(".", ","));
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            includeIndex++;
        }

        /// <summary>
        /// Добавление представителя кредитора в документ
        /// </summary>
        private void AppendRepresentativeTag(ref StringBuilder output, ref int notIncludeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, bool forAssembly = false,
            bool isGroupClaim = false, int countGroup = 1, decimal claimSum = 0)
        {
            // Writes one not-included row. number_included is 0 and number_notincluded takes the
            // counter, which then advances. Unlike the included overload, it writes no <include />
            // marker and no unsecured columns, and it reads name and doc from the participant. C#
            // picks this overload whenever the argument after the participant is a bool rather
            // than a decimal.
            output.AppendLine("<representative>");
            appendTag(output, xmldom, "is_group_claim", isGroupClaim.ToString());
            appendTag(output, xmldom, "creditors_count", countGroup.ToString());
            appendTag(output, xmldom, "registrationTime", assemblyParticipant.RegistrationTime);
            appendTag(output, xmldom, "name", xmlEncode(assemblyParticipant.RepresentativeName));
            appendTag(output, xmldom, "doc", xmlEncode(assemblyParticipant.Document));
            appendTag(output, xmldom, "status", assemblyParticipant.Status);
            appendTag(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());
            if (!forAssembly)
                appendTag(output, xmldom, "creditor_data", xmlEncode(CarryParticipantData(assemblyParticipant)));
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "number_included", "0");
            appendTag(output, xmldom, "number_notincluded", notIncludeIndex.ToString());
            // Group rows show the claimSum they were passed, which is the group's pawn amount.
            // Other rows show the participant's own ClaimPawnSum. A zero amount prints as a dash.
            decimal claimPawnSum = isGroupClaim ? claimSum : assemblyParticipant.ClaimPawnSum;
            appendTag(output, xmldom, "claim_sum", claimPawnSum == 0 ? "—" : Util.FormatCurrency(claimPawnSum));
            appendTag(output, xmldom, "vote_percent", "—");
            output.AppendLine("</representative>");
            notIncludeIndex++;
        }

        /// <summary>
        /// Lists main questions and included additional questions as three-column HTML rows, with a
        /// blank middle cell and the decision in the last cell. Section headers are bare &lt;td&gt;
        /// cells without a &lt;tr&gt;. An empty assemblyID gives an empty string.
        /// </summary>
        public string GetQuestionList(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;

            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            if (assemblyAdapter.ОсновныеВопросы != null)
            {
                stringBuilder.Append("<td colspan=\"3\" align=\"center\">Основные вопросы</td>");
                int index = 0;
                foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
                {
                    index++;
                    stringBuilder.Append("<tr>");
                    stringBuilder.Append("<td>");
                    stringBuilder.Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString());
                    stringBuilder.Append(". ");
                    stringBuilder.Append(agendaRow.названиеВопроса);
                    stringBuilder.Append("</td>");
                    stringBuilder.Append("<td>&#xA0;</td>");
                    stringBuilder.Append("<td>");
                    if (agendaRow.вопросБезГолосования)
                    {
                        stringBuilder.Append("По данному вопросу голосование не проводилось");
                    }
                    else
                    {
                        stringBuilder.Append(agendaRow.принятоеРешение);
                    }
                    stringBuilder.Append("</td>");
                    stringBuilder.Append("</tr>");
                }
            }
            // Additional questions not flagged включенВповестку are skipped both in this test and
            // in the loop. The remaining ones are numbered from 1 whatever their номерВсписке.
            if (assemblyAdapter.ДополнительныеВопросы != null && assemblyAdapter.ДополнительныеВопросы.Count(i => i.включенВповестку) > 0)
            {
                stringBuilder.Append("<td colspan=\"3\" align=\"center\">Дополнительные вопросы</td>");

                int counterAgenda = 1;

                foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы.Where(i => i.включенВповестку))
                {
                    stringBuilder.Append("<tr>");
                    stringBuilder.Append("<td>");
                    stringBuilder.Append(counterAgenda);
                    stringBuilder.Append(". ");
                    stringBuilder.Append(agendaRow.названиеВопроса);
                    stringBuilder.Append("</td>");
                    stringBuilder.Append("<td>&#xA0;</td>");
                    stringBuilder.Append("<td>");
                    if (agendaRow.вопросБезГолосования)
                    {
                        stringBuilder.Append("По данному вопросу голосование не проводилось");
                    }
                    else
                    {
                        stringBuilder.Append(agendaRow.принятоеРешение);
                    }
                    stringBuilder.Append("</td>");
                    stringBuilder.Append("</tr>");

                    counterAgenda++;
                }

            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Writes the protocol text for each included main question. Every question gets a speaker
        /// line. A voting question then gets the wording put to the vote, the basis for the
        /// percentages, the vote table for its bulletin type, the invalid-bulletin line and the
        /// decision. A question without voting gets an optional report sentence and a no-vote note
        /// instead.
        /// </summary>
        public string GetAgendaPoints(Guid manProcID, Guid deptorID, Guid managerID, Guid procedureID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            // The meeting type decides the percent wording, and whether the vote tables show plain
            // counts or claim sums.
            AssemblyType type = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            int index = 0;

            // The manager's short name is loaded once here, but AddManagerSex reloads the manager
            // record on each of its calls.
            string manProcName = GetManagerShortName(manProcID);

            string debtorName = DeptorBO.GetDeptorName(deptorID);
            // Deptor[0] is read without a check. Its sex flag feeds the name declension below.
            DeptorDS.DeptorRow debRow = DeptorBO.GetById(deptorID).Deptor[0];

            foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
            {
                // Questions not flagged включенВповестку produce nothing and do not advance index.
                if (!agendaRow.включенВповестку)
                    continue;
                if (agendaRow.вопросБезГолосования)
                {
                    string text = "";
                    // The report sentence is chosen by the question's opening words. A title that
                    // matches none of the prefixes, or a financial manager's report under any
                    // other procedure type, leaves text empty.
                    if (agendaRow.названиеВопроса.StartsWith("Отчет конкурсного управляющего") || agendaRow.названиеВопроса.StartsWith("Отчёт конкурсного управляющего"))
                    {
                        text = "Конкурсный управляющий ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры конкурсного производства в отношении " +
                               debtorName + " и приложенными к нему материалами. ";
                    }
                    else if (agendaRow.названиеВопроса.StartsWith("Отчет временного управляющего"))
                    {
                        text = "Временный управляющий ознакомил присутствующих с отчетом временного управляющего " + debtorName + " и приложенными к нему материалами. ";
                    }
                    else if (agendaRow.названиеВопроса.StartsWith("Отчет внешнего управляющего"))
                    {
                        text = "Внешний управляющий ознакомил присутствующих с отчетом внешнего управляющего " + debtorName + " и приложенными к нему материалами. ";
                    }
                    else if (agendaRow.названиеВопроса.StartsWith("Отчет финансового управляющего")
                        && procedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)))
                    {
                        // The debtor's name is put into the genitive case, with the negated sex
                        // flag passed as the third argument.
                        text = "Финансовый управляющий ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры реструктуризации долгов в отношении "
                            + ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Genitive, !debRow.sex) + " и приложенными к нему материалами. ";
                    }
                    else if (agendaRow.названиеВопроса.StartsWith("Отчет финансового управляющего")
                        && procedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)))
                    {
                        text = "Финансовый управляющий ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры реализации имущества в отношении "
                            + ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Genitive, !debRow.sex) + " и приложенными к нему материалами. ";
                    }
                    // The number is printed as stored, without the positional fallback that voting
                    // questions use.
                    stringBuilder.Append("<p>")
                    .Append("<b>По вопросу №")
                    .Append(agendaRow.номерВсписке)
                    .Append("</b> повестки дня ")
                    .Append(AddManagerSex("выступил", managerID))
                    .Append(manProcName)
                    .Append(".</p>")
                    .Append("<p>")
                    .Append(text)
                    .Append("По данному вопросу голосование не проводилось. ")
                    .Append("</p>");
                    // Вопрос без голосования
                    continue;
                }
                // index counts only included voting questions, so the positional fallback skips
                // excluded and no-vote items. Example: if item 1 has no vote and item 2 has no
                // number, item 2 prints as 1.
                index++;

                // The three-argument overload returns a full sentence on the vote base that also
                // reflects counting of secured votes. The two-argument overload, used inside the
                // bulletin helpers, returns a phrase that follows a percent.
                var type3 = GetTypeResultPercentage(type, agendaRow.типРасчетаГолосов, agendaRow.учетГолосовЗалогКредиторов);

                // An empty формулировкаРешения falls back to the question title for the wording
                // put to the vote.
                stringBuilder.Append("<p>")
                    .Append("<b>По вопросу №")
                    .Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString())
                    .Append("</b> повестки дня ")
                    .Append(AddManagerSex("выступил", managerID))
                    .Append(manProcName)
                    .Append(".</p>")
                    .Append("<p>")
                    .Append("Формулировка решения, поставленного на голосование: <b>«")
                    .Append(string.IsNullOrEmpty(agendaRow.формулировкаРешения) ? agendaRow.названиеВопроса : agendaRow.формулировкаРешения)
                    .Append("»</b>")
                    .Append("</p>")
                    .Append("<p>"+ manProcName + AddManagerSex(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                    .Append("<p>" + type3 + "</p>")
                    .Append("<p>")
                    .Append("<b>Голосовали:</b> <br/>");
                // Bulletin types other than these four write no vote table but still get the
                // invalid-bulletin line and the decision.
                switch (agendaRow.типБюллетеня)
                {
                    case BulletinTypes.Bulletin1:
                        appendBulletinVoteCountOnly(agendaRow, type, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin2:
                        appendBulletinIndividual(agendaRow, type, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin3:
                        appendBulletinVoteCountWithSum(agendaRow, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin4:
                        appendBulletinIndividualWithSum(agendaRow, ref stringBuilder);
                        break;
                }

                
                // Invalid bulletins are reported before the decision, inside the paragraph that
                // the decision line closes.
                appendInvalidBulletines(stringBuilder, agendaRow, assemblyAdapter, agendaRow.типБюллетеня);
                stringBuilder.Append("<b>Решили: ")
                   .Append(agendaRow.принятоеРешение)
                   .Append("</b></p>");
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Writes the voting results of each included main question for an absentee meeting, using
        /// bordered paragraphs instead of speaker text before the wording. Questions without voting
        /// keep a speaker line and a no-vote note; text stays empty there, so no report sentence is
        /// added.
        /// </summary>
        public string GetAgendaAbsenteePoints(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            AssemblyType type = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);
            int index = 0;
            string manProcName = GetManagerShortName(manProcID);
            foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
            {
                if (!agendaRow.включенВповестку)
                    continue;
                if (agendaRow.вопросБезГолосования)
                {
                    string text = "";
                    stringBuilder.Append("<p>")
                    .Append("<b>По вопросу №")
                    .Append(agendaRow.номерВсписке)
                    .Append("</b> повестки дня ")
                    .Append(AddManagerSex("выступил", managerID))
                    .Append(manProcName)
                    .Append(".</p>")
                    .Append("<p>")
                    .Append(text)
                    .Append("По данному вопросу голосование не проводилось. ")
                    .Append("</p>");
                    // Вопрос без голосования
                    continue;
                }
                // As in GetAgendaPoints, index counts only included voting questions, and it
                // drives the number fallback.
                index++;

                stringBuilder.Append("<p border='1' style='border-top: 1.5pt solid black'>")
                   .Append("Результаты голосования по <span style='font-size:12pt'><b>вопросу №")
                   .Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString())
                   .Append("</b></span> повестки дня собрания кредиторов: </p>")
                   .Append("<p>")
                   .Append("<b>Формулировка решения, поставленного на голосование: «")
                   .Append(string.IsNullOrEmpty(agendaRow.формулировкаРешения) ? agendaRow.названиеВопроса : agendaRow.формулировкаРешения)
                   .Append("»</b>")
                   .Append("</p>")
                   .Append("<p>")
                   .Append("<b>Голосовали:</b> <br/>");
                switch (agendaRow.типБюллетеня)
                {
                    case BulletinTypes.Bulletin1:
                        appendBulletinVoteCountOnly(agendaRow, type, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin2:
                        appendBulletinIndividual(agendaRow, type, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin3:
                        appendBulletinVoteCountWithSum(agendaRow, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin4:
                        appendBulletinIndividualWithSum(agendaRow, ref stringBuilder);
                        break;
                }

                appendInvalidBulletines(stringBuilder, agendaRow, assemblyAdapter, agendaRow.типБюллетеня);
                // index counts only included voting questions, so this closing paragraph with a
                // bottom border opens only when that count equals the full ОсновныеВопросы count.
                // It then sits just before the last decision line.
                if (index == assemblyAdapter.ОсновныеВопросы.Count)
                {
                    stringBuilder.Append("</p><p border='1' style='border-bottom: 1.5pt solid black'>");
                }
                stringBuilder.Append("<b>Решили: ")
                   .Append(agendaRow.принятоеРешение)
                   .Append("</b></p>");
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Writes the voting results of each included main question for a meeting of workers. It
        /// uses the worker overloads of the bulletin helpers, which show vote counts and shares of
        /// a worker total instead of claim sums. Only bulletin types 1 and 2 get a vote table, and
        /// questions without voting are not handled separately.
        /// </summary>
        public string GetAgendaWorkerPoints(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            AssemblyType type = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);
            int index = 0;
            string manProcName = GetManagerShortName(manProcID);
            foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
            {
                if (!agendaRow.включенВповестку)
                    continue;
                index++;

                stringBuilder.Append("<p border='1' style='border-top: 1.5pt solid black'>")
                   .Append("Результаты голосования по <span style='font-size:12pt'><b>вопросу №")
                   .Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString())
                   .Append("</b></span> повестки дня собрания работников, бывших работников: </p>")
                   .Append("<p>")
                   .Append("<b>Формулировка решения, поставленного на голосование: «")
                   .Append(string.IsNullOrEmpty(agendaRow.формулировкаРешения) ? agendaRow.названиеВопроса : agendaRow.формулировкаРешения)
                   .Append("»</b>")
                   .Append("</p>")
                   .Append("<p>")
                   .Append("<b>Голосовали:</b> <br/>");

                switch (agendaRow.типБюллетеня)
                {
                    case BulletinTypes.Bulletin1:
                        // IsAbsentee decides the base of the percentage: all workers for an
                        // absentee meeting, registered workers otherwise.
                        appendBulletinVoteCountOnly(agendaRow, type, assemblyAdapter.IsAbsentee, assemblyAdapter.КоличествоРаботников, assemblyAdapter.КоличествоЗарегистрированных, ref stringBuilder);
                        break;
                    case BulletinTypes.Bulletin2:
                        appendBulletinIndividual(agendaRow, type, assemblyAdapter.IsAbsentee, assemblyAdapter.КоличествоРаботников, assemblyAdapter.КоличествоЗарегистрированных, ref stringBuilder);
                        break;
                }

                appendInvalidBulletines(stringBuilder, agendaRow, assemblyAdapter, agendaRow.типБюллетеня);
                // Same rule as in the absentee method: the bottom-border paragraph opens only when
                // every main question was counted.
                if (index == assemblyAdapter.ОсновныеВопросы.Count)
                {
                    stringBuilder.Append("<p border='1' style='border-bottom: 1.5pt solid black'>");
                }
                stringBuilder.Append("<b>Решили: ")
                   .Append(agendaRow.принятоеРешение)
                   .Append("</b></p>");
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Returns true when any question title equals the fixed title exactly; the comparison is
        /// sensitive to case and whitespace. The adapter is built from the given row, not reloaded
        /// by ID.
        /// </summary>
        public bool GetAssemblyForContinueRI(AssemblyDS.AssemblyRow assemblyRow)
        {
            var adapter = new AssemblyAdapter(assemblyRow);
            var res = adapter.Вопросы.Any(i => i.названиеВопроса == "Продление процедуры реализации имущества");
            if (res)
                return true;
            else
                return false;
        }

        /// <summary>
        /// True when some question has the committee-member election title, or has the committee
        /// formation title together with exactly the matching decision text. Both comparisons are
        /// exact.
        /// </summary>
        public bool GetAssemblyWithQuestionAboutCommCreditors(AssemblyDS.AssemblyRow assemblyRow)
        {
            var adapter = new AssemblyAdapter(assemblyRow);
            var res = adapter.Вопросы.Any(i => i.названиеВопроса == "Избрание членов комитета кредиторов" || (i.названиеВопроса == "Образование комитет кредиторов" && i.принятоеРешение == "Образовать комитет кредиторов"));
            if (res)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Writes the yes, no and abstain results of one question. Committee meetings get plain
        /// lines with a vote count and a Russian plural. Other meetings get a table with the claim
        /// sum in rubles and kopecks and the share before a percent sign. A null variant list
        /// writes blank placeholders to fill by hand.
        /// </summary>
        private void appendBulletinVoteCountOnly(AgendaItem agenda, AssemblyType assemblyType, ref StringBuilder stringBuilder)
        {

            if (agenda.ВариантыГолосования != null)
            {
                // strPersent is the phrase naming the base of the percentage, appended after a
                // positive share.
                string strPersent = GetTypeResultPercentage(assemblyType, agenda.типРасчетаГолосов);
                foreach (VoteResult vr in agenda.ВариантыГолосования)
                {
                    if (vr.ЗначениеОтвета == "yes")
                    {
                        if (assemblyType == AssemblyType.Committee)
                        {
                            stringBuilder.Append(string.Format("«ЗА»&#xA0;— {0}", vr.КоличествоГолосов));
                            // Only the exact strings "1" to "4" choose the singular or few form;
                            // any other string, such as "5" or "10", gets the many form.
                            if (vr.КоличествоГолосов == "1")
                            {
                                stringBuilder.Append(" голос<br/>");
                            }
                            else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                            {
                                stringBuilder.Append(" голоса<br/>");
                            }
                            else
                            {
                                stringBuilder.Append(" голосов<br/>");
                            }
                        }
                        else
                        {

                            // The yes variant opens the table and the absent variant closes it, so
                            // a well-formed table needs the variants in yes, no, absent order with
                            // each one present.
                            stringBuilder.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr>");
                            decimal result;
                            // TryParse leaves result at 0 when КоличествоГолосов is not a number,
                            // and a share of 0 prints without the base phrase. ТребованияСумма, by
                            // contrast, goes through decimal.Parse and throws unless it is an
                            // invariant-culture number.
                            decimal.TryParse(vr.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                            if (result > 0)
                            {
                                // SumToString splits the formatted sum at its first point or comma
                                // into rubles and kopecks. Replace turns a share such as "12.5"
                                // into 12,5 before the percent sign.
                                stringBuilder.Append(string.Format(
                                                           "<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td>",
                                                           SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                                           vr.КоличествоГолосов.Replace(".", ","), strPersent));
                            }
                            else
                            {
                                stringBuilder.Append(string.Format(
                                                           "<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td>",
                                                            SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                                           vr.КоличествоГолосов.Replace(".", ",")));
                            }
                            stringBuilder.Append("</tr>");
                        }
                    }
                    if (vr.ЗначениеОтвета == "no")
                    {
                        if (assemblyType == AssemblyType.Committee)
                        {
                            stringBuilder.Append(string.Format("«ПРОТИВ»&#xA0;— {0}", vr.КоличествоГолосов));
                            if (vr.КоличествоГолосов == "1")
                            {
                                stringBuilder.Append(" голос<br/>");
                            }
                            else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                            {
                                stringBuilder.Append(" голоса<br/>");
                            }
                            else
                            {
                                stringBuilder.Append(" голосов<br/>");
                            }
                        }
                        else
                        {
                            decimal result;
                            decimal.TryParse(vr.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                            if (result > 0)
                            {
                                stringBuilder.Append(string.Format(
                                                           "<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td></tr>",
                                                           SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                                           vr.КоличествоГолосов.Replace(".", ","), strPersent));
                            }
                            else
                            {
                                stringBuilder.Append(string.Format(
                                                           "<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td></tr>",
                                                           SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                                           vr.КоличествоГолосов.Replace(".", ",")));
                            }
                        }
                    }
                    if (vr.ЗначениеОтвета == "absent")
                    {
                        if (assemblyType == AssemblyType.Committee)
                        {
                            stringBuilder.Append(string.Format("«ВОЗДЕРЖАЛИСЬ»&#xA0;— {0}", vr.КоличествоГолосов));
                            if (vr.КоличествоГолосов == "1")
                            {
                                stringBuilder.Append(" голос<br/>");
                            }
                            else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                            {
                                stringBuilder.Append(" голоса<br/>");
                            }
                            else
                            {
                                stringBuilder.Append(" голосов<br/>");
                            }
                        }
                        else
                        {
                            decimal result;
                            decimal.TryParse(vr.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                            if (result > 0)
                            {
                                stringBuilder.Append(string.Format(
                                    "<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td></tr>",
                                    SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))), vr.КоличествоГолосов.Replace(".", ","), strPersent));
                            }
                            else
                            {
                                stringBuilder.Append(string.Format(
                                    "<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td></tr>",
                                    SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))), vr.КоличествоГолосов.Replace(".", ",")));
                            }
                            stringBuilder.Append("</table>");
                        }
                    }
                }
            }
            else
            {
                // When no results are stored, placeholder lines with blanks let the form be
                // completed by hand.
                if (assemblyType == AssemblyType.Committee)
                {
                    stringBuilder.Append("«ЗА»&#xA0;— ____ голосов<br/>");
                    stringBuilder.Append("«ПРОТИВ»&#xA0;— ____ голосов<br/>");
                    stringBuilder.Append("«ВОЗДЕРЖАЛИСЬ»&#xA0;— ____ голосов<br/>");
                }
                else
                {
                    stringBuilder.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr><td align='right' width='10%'>«ЗА»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____ %).</td></tr>");
                    stringBuilder.Append("<tr><td align='right' width='10%'>«ПРОТИВ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____%).</td></tr>");
                    stringBuilder.Append("<tr><td align='right' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____ %).</td></tr></table>");
                }
            }
        }

        /// <summary>
        /// Writes a numbered table of decision variants with the vote for each. Committee rows show
        /// a count with its plural word; other meetings show the claim sum and the share. A null
        /// variant list writes five empty rows to fill by hand.
        /// </summary>
        private void appendBulletinIndividual(AgendaItem agenda, AssemblyType assemblyType, ref StringBuilder stringBuilder)
        {
            stringBuilder.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            stringBuilder.Append("<tr align=\"center\">")
               .Append("<td width=\"5%\">")
               .Append("№ п/п")
               .Append("</td>")
               .Append("<td>")
               .Append("Варианты решения")
               .Append("</td>")
               .Append("<td width=\"30%\">")
               .Append("ЗА")
               .Append("</td>")
               .Append("</tr>");
            if (agenda.ВариантыГолосования != null)
            {
                string strPersent = GetTypeResultPercentage(assemblyType, agenda.типРасчетаГолосов);
                int index = 1;
                foreach (VoteResult vr in agenda.ВариантыГолосования)
                {
                    stringBuilder.Append("<tr>");
                    if (assemblyType == AssemblyType.Committee)
                    {
                        // ЗначениеОтвета is printed as the variant's text here, whereas the
                        // count-only layout compares it with yes, no and absent.
                        stringBuilder.Append(string.Format(
                            "<td align=\"center\">{0}</td><td>&#xA0;{1}</td><td>&#xA0;{2} ", index.ToString(), vr.ЗначениеОтвета,
                          vr.КоличествоГолосов));
                        if (vr.КоличествоГолосов == "1")
                        {
                            stringBuilder.Append(" голос</td>");
                        }
                        else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                        {
                            stringBuilder.Append(" голоса</td>");
                        }
                        else
                        {
                            stringBuilder.Append(" голосов</td>");
                        }
                    }
                    else
                    {

                        decimal result;
                        decimal.TryParse(vr.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                        // The base phrase follows the share only when the share parses as
                        // positive.
                        if (result > 0)
                        {
                            stringBuilder.Append(
                                string.Format(
                                    "<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2} (<b>{3}</b> % {4}).</td>",
                                    index.ToString(), vr.ЗначениеОтвета, SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    vr.КоличествоГолосов.Replace(".", ","), strPersent));
                        }
                        else
                        {
                            stringBuilder.Append(
                                string.Format(
                                    "<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2} (<b>{3}</b> %).</td>",
                                    index.ToString(), vr.ЗначениеОтвета, SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    vr.КоличествоГолосов.Replace(".", ",")));
                        }
                    }
                    stringBuilder.Append("</tr>");

                    index++;
                }
            }
            else
            {
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
            }
            stringBuilder.Append("</table>");
        }

        /// <summary>
        /// Worker-meeting version of the yes, no and abstain layout. Each line shows the vote count
        /// with its plural and that count's share of countVoices. countVoices is the registered
        /// count for a present meeting and the total worker count for an absentee one.
        /// </summary>
        private void appendBulletinVoteCountOnly(AgendaItem agenda, AssemblyType assemblyType, bool isAbsentee, int countAllVoices, int countRegisteredVoices, ref StringBuilder stringBuilder)
        {
            int countVoices = 0;
            if (agenda.ВариантыГолосования != null)
            {
                string strPersent = String.Empty;
                if (!isAbsentee)
                {
                    strPersent = "от числа голосов работников, бывших работников должника, присутствующих на собрании";
                    countVoices = countRegisteredVoices;
                }
                else
                {
                    strPersent = "от общего числа голосов работников, бывших работников должника";
                    countVoices = countAllVoices;
                }


                foreach (VoteResult vr in agenda.ВариантыГолосования)
                {
                    if (vr.ЗначениеОтвета == "yes")
                    {
                        
                        // As in the creditor layout, the yes line opens the table and the absent
                        // line closes it.
                        stringBuilder.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr>");
                        stringBuilder.Append(string.Format(
                            "<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}", vr.КоличествоГолосов));
                        if (vr.КоличествоГолосов == "1")
                        {
                            stringBuilder.Append(" голос</td>");
                        }
                        else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                        {
                            stringBuilder.Append(" голоса</td>");
                        }
                        else
                        {
                            stringBuilder.Append(" голосов</td>");
                        }
                        stringBuilder.Append(string.Format(
                            "<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr>",
                            Util.FormatCurrency(decimal.Parse(vr.КоличествоГолосов, CultureInfo.InvariantCulture)/countVoices*100), strPersent));
                    }
                    if (vr.ЗначениеОтвета == "no")
                    {
                        stringBuilder.Append(string.Format(
                            "<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}", vr.КоличествоГолосов));
                        if (vr.КоличествоГолосов == "1")
                        {
                            stringBuilder.Append(" голос</td>");
                        }
                        else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                        {
                            stringBuilder.Append(" голоса</td>");
                        }
                        else
                        {
                            stringBuilder.Append(" голосов</td>");
                        }
                        stringBuilder.Append(string.Format(
                            "<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr>",
                            Util.FormatCurrency(decimal.Parse(vr.КоличествоГолосов, CultureInfo.InvariantCulture)/countVoices*100), strPersent));
                    }
                    if (vr.ЗначениеОтвета == "absent")
                    {
                        stringBuilder.Append(string.Format(
                            "<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}", vr.КоличествоГолосов));
                        if (vr.КоличествоГолосов == "1")
                        {
                            stringBuilder.Append(" голос</td>");
                        }
                        else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                        {
                            stringBuilder.Append(" голоса</td>");
                        }
                        else
                        {
                            stringBuilder.Append(" голосов</td>");
                        }
                        stringBuilder.Append(string.Format(
                            "<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr></table>",
                            Util.FormatCurrency(decimal.Parse(vr.КоличествоГолосов, CultureInfo.InvariantCulture)/countVoices*100), strPersent));

                    }
                }
            }
            else
            {
                stringBuilder.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr><td align='right' width='10%'>«ЗА»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr>");
                stringBuilder.Append("<tr><td align='right' width='10%'>«ПРОТИВ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr>");
                stringBuilder.Append("<tr><td align='right' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr></table>");
            }
        }

        /// <summary>
        /// Worker version of the variant table. Each row shows the variant's vote count with its
        /// plural and the share of the selected worker total, computed as in the worker count-only
        /// layout.
        /// </summary>
        private void appendBulletinIndividual(AgendaItem agenda, AssemblyType assemblyType, bool isAbsentee, int countAllVoices, int countRegisteredVoices, ref StringBuilder stringBuilder)
        {
            stringBuilder.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            stringBuilder.Append("<tr align=\"center\">")
               .Append("<td width=\"5%\">")
               .Append("№ п/п")
               .Append("</td>")
               .Append("<td width=\"40%\">")
               .Append("Варианты решения")
               .Append("</td>")
               .Append("<td width=\"45%\">")
               .Append("ЗА")
               .Append("</td>")
               .Append("</tr>");
            if (agenda.ВариантыГолосования != null)
            {
                int countVoices = 0;
                string strPersent = String.Empty;
                if (!isAbsentee)
                {
                    strPersent = "от числа голосов работников, бывших работников должника, присутствующих на собрании";
                    countVoices = countRegisteredVoices;
                }
                else
                {
                    strPersent = "от общего числа голосов работников, бывших работников должника";
                    countVoices = countAllVoices;
                }
                int index = 1;
                foreach (VoteResult vr in agenda.ВариантыГолосования)
                {
                    stringBuilder.Append("<tr>");
                    stringBuilder.Append(string.Format(
                        "<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2}", index.ToString(),
                        vr.ЗначениеОтвета,
                        vr.КоличествоГолосов));
                    if (vr.КоличествоГолосов == "1")
                    {
                        stringBuilder.Append(" голос ");
                    }
                    else if (vr.КоличествоГолосов == "2" || vr.КоличествоГолосов == "3" || vr.КоличествоГолосов == "4")
                    {
                        stringBuilder.Append(" голоса ");
                    }
                    else
                    {
                        stringBuilder.Append(" голосов ");
                    }
                    // Same percent arithmetic as the worker count-only layout: the count over the
                    // selected total, times 100.
                    stringBuilder.Append(string.Format(
                        "(<b>{0} %</b> {1})</td>", Util.FormatCurrency(decimal.Parse(vr.КоличествоГолосов, CultureInfo.InvariantCulture)/countVoices*100), strPersent));
                    stringBuilder.Append("</tr>");

                    index++;
                }
            }
            else
            {
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
            }
            stringBuilder.Append("</table>");
        }

        /// <summary>
        /// Writes a table of committee-size options with the claim sum and share voted for each.
        /// Variants named "1" and "2" are skipped, and the placeholder rows start at 3, so only
        /// sizes of three or more appear.
        /// </summary>
        private void appendBulletinVoteCountWithSum(AgendaItem agendaRow, ref StringBuilder stringBuilder)
        {
            stringBuilder.Append("<table border=\"1\" width=\"70%\" cellpadding=\"3\" align=\"center\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            stringBuilder.Append("<tr align=\"center\">")
               .Append("<td width=\"40%\" align=\"center\"><b>Количественный состав комитета кредиторов</b>")
               .Append("</td>")
               .Append("<td width=\"60%\" align=\"center\" valign='top'><b>ЗА</b>")
               .Append("</td>")
               .Append("</tr>");

            if (agendaRow.ВариантыГолосования != null)
            {
                string strPersent = string.Empty;

                // Only the exact present-calc string chooses the present-creditors phrase; any
                // other value, including null, gives the register phrase.
                if (agendaRow.типРасчетаГолосов == "От числа присутствующих на собрании")
                {
                    strPersent = "от числа голосов конкурсных кредиторов и уполномоченных органов, принявших участие в собрании";
                }
                else
                {
                    strPersent = "от числа голосов конкурсных кредиторов и уполномоченных органов требования которых включены в реестр требований кредиторов";
                }


                foreach (VoteResult vr in agendaRow.ВариантыГолосования)
                {
                    if (vr.НазваниеВарианта == "1" || vr.НазваниеВарианта == "2")
                        continue;
                    decimal result;
                    decimal.TryParse(vr.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                    if (result > 0)
                    {
                        stringBuilder.Append("<tr><td align=\"center\" valign='top'>")
                            .Append(vr.НазваниеВарианта)
                            .Append("</td><td valign='top'>")
                            .Append(string.Format("{0} (<b>{1}</b> % {2})", SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))), vr.КоличествоГолосов.Replace(".", ","), strPersent))
                            .Append("</td></tr>");
                    }
                    else
                    {
                        stringBuilder.Append("<tr><td align=\"center\" valign='top'>")
                            .Append(vr.НазваниеВарианта)
                            .Append("</td><td valign='top'>")
                            .Append(string.Format("{0} (<b>{1}</b> %)", SumToString(Util.FormatCurrency(decimal.Parse(vr.ТребованияСумма, CultureInfo.InvariantCulture))), vr.КоличествоГолосов.Replace(".", ",")))
                            .Append("</td></tr>");
                    }
                }
            }
            else
            {
                // Placeholder rows list sizes 3 to 11 with empty vote cells to fill by hand.
                stringBuilder.Append("<tr><td align=\"center\">3</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">4</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">5</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">6</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">7</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">8</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">9</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">10</td><td></td></tr>");
                stringBuilder.Append("<tr><td align=\"center\">11</td><td></td></tr>");
            }
            stringBuilder.Append("</table>");
        }

        /// <summary>
        /// Writes the candidate table for electing committee members: number, candidate, the
        /// creditor the candidate represents, and the votes cast. With no voting data or no
        /// candidates, four blank rows are written.
        /// </summary>
        private void appendBulletinIndividualWithSum(AgendaItem agendaRow, ref StringBuilder stringBuilder)
        {
            stringBuilder.Append("<table border=\"1\" width=\"100%\" cellpadding=\"3\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            stringBuilder.Append("<tr align=\"center\">")
               .Append("<td width=\"5%\">")
               .Append("<b>№ п/п</b>")
               .Append("</td>")
               .Append("<td width=\"30%\">")
               .Append("<b>Ф.И.О. кандидата в члены комитета кредиторов</b>")
               .Append("</td>")
               .Append("<td width=\"40%\">")
               .Append("<b>Наименование (Ф.И.О.) кредитора, представителем которого является кандидат</b>")
               .Append("</td>")
               .Append("<td width=\"25%\">")
               .Append("<b>Число голосов, отданное за кандидата</b>")
               .Append("</td>")
               .Append("</tr>");
            if (agendaRow.ГолосованиеПоВопросу != null && agendaRow.ГолосованиеПоВопросу.CandidateHeads != null && agendaRow.ГолосованиеПоВопросу.CandidateHeads.Any())
            {
                int index = 0;
                foreach (CandidateHead candidateHead in agendaRow.ГолосованиеПоВопросу.CandidateHeads)
                {
                    index++;

                    decimal result;
                    // TryParse turns a VoteCount that is not a number into 0, which then shows as
                    // a zero sum through SumToString.
                    decimal.TryParse(candidateHead.VoteCount.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
                    stringBuilder.Append("<tr><td>")
                        .Append(index.ToString())
                        .Append("</td><td>")
                        .Append(candidateHead.CandidateName)
                        .Append("</td><td>")
                        .Append(candidateHead.CreditorName)
                        .Append("</td><td align=\"right\">")
                        .Append(SumToString(Util.FormatCurrency(result)))
                        .Append("</td></tr>");
                }
            }
            else
            {
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                stringBuilder.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
            }
            stringBuilder.Append("</table>");
        }

        /// <summary>
        /// Splits a formatted amount at points and commas into rubles and kopecks. Example:
        /// "1500.25" gives "1500 руб. 25 коп.", and "1500" gives "1500 руб. 00 коп.". When there
        /// are several separators, only the first two parts are used.
        /// </summary>
        private string SumToString(string sum)
        {
            string sumString = string.Empty;

            string[] sums = sum.Split('.', ',');
            if (sums.Length == 0 || sum.Length == 0)
            {
                sumString = "____ руб. ____ коп.";
            }

            if (sums.Length == 1)
            {
                sumString = String.Format("{0} руб. 00 коп.", sums[0]);
            }

            if (sums.Length >= 2)
            {
                sumString = String.Format("{0} руб. {1} коп.", sums[0], sums[1]);
            }
            return sumString;
        }

        /// <summary>
        /// Writes protocol text for the Заявки items and the included additional questions. Each
        /// Заявки item gets a count-only vote table and its decision. Then comes an ordered list of
        /// included additional questions, followed by a detailed block for each one in the style of
        /// GetAgendaPoints. An empty assemblyID gives an empty string.
        /// </summary>
        public string GetAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            AssemblyType type = AssemblyBO.GetAssemblyType(assemblyID);

            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            string strManShort = GetManagerShortName(manProcID);

            // Every Заявки item is rendered with the count-only bulletin and counted as Bulletin1
            // for invalid bulletins, whatever its own bulletin type.
            if (assemblyAdapter.Заявки.Count > 0)
            {
                foreach (AgendaItem newAgendaRow in assemblyAdapter.Заявки)
                {
                    string strPersent = GetTypeResultPercentage(type, newAgendaRow.типРасчетаГолосов,
                                                                newAgendaRow.учетГолосовЗалогКредиторов);

                    stringBuilder.Append("<p>Вопрос, поставленный на голосование: ")
                       .Append("<b>«" + newAgendaRow.названиеВопроса + "»</b>")
                       .Append("</p>")
                       .Append("<p>" + strManShort + AddManagerSex(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                       .Append("<p>" + strPersent + "</p>")
                       .Append("<p><b>Голосовали:</b> <br/>");

                    appendBulletinVoteCountOnly(newAgendaRow, type, ref stringBuilder);
                    appendInvalidBulletines(stringBuilder, newAgendaRow, assemblyAdapter, BulletinTypes.Bulletin1);
                    stringBuilder.Append("<b>Решили: ").Append(newAgendaRow.принятоеРешение).Append("</b></p>")
                   .Append("</p>");
                }
            }

            bool isAdditionalQuestion = false;
            // This pass only writes the list header, and only when at least one additional
            // question is included; break stops at the first one found.
            foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
            {
                if (agendaRow.включенВповестку)
                {
                    stringBuilder.Append("<p>В повестку дня включены следующие дополнительные вопросы:</p>")
                       .Append("<ol>");

                    isAdditionalQuestion = true;

                    break;
                }
            }

            if (isAdditionalQuestion)
            {
                #region Вопросы в повестку включены

                foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
                {
                    if (agendaRow.включенВповестку)
                    {
                        // Listed titles are not numbered here; the <ol> numbers them in the
                        // rendered HTML, and no-vote questions get a parenthetical note.
                        stringBuilder.Append("<li>" + agendaRow.названиеВопроса);
                        if (agendaRow.вопросБезГолосования)
                        {
                            stringBuilder.Append(" (вопрос не ставится на голосование)");
                        }
                        stringBuilder.Append("</li>");
                    }
                }

                stringBuilder.Append("</ol>");

                int index = 1;
                string manProcName = GetManagerShortName(manProcID);

                // Detailed blocks take their number from номерВсписке as stored, with no
                // positional fallback.
                foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
                {
                    if (agendaRow.включенВповестку)
                    {
                        if (agendaRow.вопросБезГолосования)
                        {
                            stringBuilder.Append("<p>")
                            .Append("<b>По дополнительному вопросу №")
                            .Append(agendaRow.номерВсписке)
                            .Append("</b> повестки дня ")
                            .Append(AddManagerSex("выступил", managerID))
                            .Append(manProcName)
                            .Append(".</p>")
                            .Append("<p>")
                            .Append("По данному вопросу голосование не проводилось. ")
                            .Append("</p>");
                            continue;
                        }

                        var type3 = GetTypeResultPercentage(type, agendaRow.типРасчетаГолосов, agendaRow.учетГолосовЗалогКредиторов);

                        // This heading has no text naming the agenda, unlike the main-question
                        // blocks.
                        stringBuilder.Append("<p><b>По дополнительному вопросу №" + agendaRow.номерВсписке + "</b> " + AddManagerSex("выступил", managerID) + strManShort + ".</p>")
                           .Append("<p>")
                           .Append("Формулировка решения, поставленного на голосование: <b>«")
                           .Append(string.IsNullOrEmpty(agendaRow.формулировкаРешения) ? agendaRow.названиеВопроса : agendaRow.формулировкаРешения)
                           .Append("»</b>")
                           .Append("</p>")
                           .Append("<p>" + strManShort + AddManagerSex(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                           .Append("<p>" + type3 + "</p>")
                           .Append("<p>")
                           .Append("<b>Голосовали:</b> <br/>");
                        switch (agendaRow.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                appendBulletinVoteCountOnly(agendaRow, type, ref stringBuilder);
                                break;
                            case BulletinTypes.Bulletin2:
                                appendBulletinIndividual(agendaRow, type, ref stringBuilder);
                                break;
                            case BulletinTypes.Bulletin3:
                                appendBulletinVoteCountWithSum(agendaRow, ref stringBuilder);
                                break;
                            case BulletinTypes.Bulletin4:
                                appendBulletinIndividualWithSum(agendaRow, ref stringBuilder);
                                break;
                        }

                        appendInvalidBulletines(stringBuilder, agendaRow, assemblyAdapter, agendaRow.типБюллетеня);
                        stringBuilder.Append("<b>Решили: ").Append(agendaRow.принятоеРешение).Append("</b></p>");
                        index++;
                    }
                }

                #endregion
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Worker-meeting counterpart of GetAgendaPointsAdditional. Vote tables come from the
        /// worker overloads, additional questions are numbered by their position among the included
        /// ones, and questions without voting are not handled separately.
        /// </summary>
        public string GetWorkerAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            AssemblyType type = AssemblyBO.GetAssemblyType(assemblyID);

            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);
            string strManShort = GetManagerShortName(manProcID);
            if (assemblyAdapter.Заявки.Count > 0)
            {
                foreach (AgendaItem newAgendaRow in assemblyAdapter.Заявки)
                {
                    string strPersent = GetTypeResultPercentage(type, newAgendaRow.типРасчетаГолосов,
                                                                newAgendaRow.учетГолосовЗалогКредиторов);
                    stringBuilder.Append("<p>Вопрос, поставленный на голосование: ")
                       .Append("<b>«" + newAgendaRow.названиеВопроса + "»</b>")
                       .Append("</p>")
                       .Append("<p>" + strManShort + AddManagerSex(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                       .Append("<p>" + strPersent + "</p>")
                       .Append("<p>")
                       .Append("<b>Голосовали:</b> <br/>");

                    // Заявки items use the worker count-only layout, with the same
                    // absentee-dependent total as the main questions.
                    appendBulletinVoteCountOnly(newAgendaRow, type, assemblyAdapter.IsAbsentee, assemblyAdapter.КоличествоРаботников, assemblyAdapter.КоличествоЗарегистрированных, ref stringBuilder);
                    appendInvalidBulletines(stringBuilder, newAgendaRow, assemblyAdapter, BulletinTypes.Bulletin1);
                    stringBuilder.Append("<b>Решили: ").Append(newAgendaRow.принятоеРешение).Append("</b></p>")
                   .Append("</p>");
                }
            }

            bool isAdditionalQuestion = false;
            foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
            {
                if (agendaRow.включенВповестку)
                {
                    stringBuilder.Append("<p>В повестку дня включены следующие дополнительные вопросы:</p>")
                       .Append("<ol>");

                    isAdditionalQuestion = true;

                    break;
                }
            }

            if (isAdditionalQuestion)
            {
                #region Вопросы в повестку включены

                foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
                {
                    if (agendaRow.включенВповестку)
                    {
                        stringBuilder.Append("<li>" + agendaRow.названиеВопроса);
                        if (agendaRow.вопросБезГолосования)
                        {
                            stringBuilder.Append(" (вопрос не ставится на голосование)");
                        }
                        stringBuilder.Append("</li>");
                    }
                }

                stringBuilder.Append("</ol>");

                int index = 1;

                foreach (AgendaItem agendaRow in assemblyAdapter.ДополнительныеВопросы)
                {
                    if (agendaRow.включенВповестку)
                    {
                        string strPersent = GetTypeResultPercentage(type, agendaRow.типРасчетаГолосов, agendaRow.учетГолосовЗалогКредиторов);

                        // index starts at 1 and counts only included questions, so the numbers run
                        // 1, 2, 3 whatever номерВсписке holds.
                        stringBuilder.Append("<p><b>По дополнительному вопросу №" + index.ToString() + "</b> " + AddManagerSex("выступил", managerID) + strManShort + ".</p>")
                           .Append("<p>")
                           .Append("Формулировка решения, поставленного на голосование: <b>«")
                           .Append(string.IsNullOrEmpty(agendaRow.формулировкаРешения) ? agendaRow.названиеВопроса : agendaRow.формулировкаРешения)
                           .Append("»</b>")
                           .Append("</p>")
                           .Append("<p>" + strManShort + AddManagerSex(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                           .Append("<p>" + strPersent + "</p>")
                           .Append("<p>")
                           .Append("<b>Голосовали:</b> <br/>");

                        switch (agendaRow.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                appendBulletinVoteCountOnly(agendaRow, type, assemblyAdapter.IsAbsentee, assemblyAdapter.КоличествоРаботников, assemblyAdapter.КоличествоЗарегистрированных, ref stringBuilder);
                                break;
                            case BulletinTypes.Bulletin2:
                                appendBulletinIndividual(agendaRow, type, assemblyAdapter.IsAbsentee, assemblyAdapter.КоличествоРаботников, assemblyAdapter.КоличествоЗарегистрированных, ref stringBuilder);
                                break;
                        }

                        appendInvalidBulletines(stringBuilder, agendaRow, assemblyAdapter, agendaRow.типБюллетеня);
                        stringBuilder.Append("<b>Решили: ").Append(agendaRow.принятоеРешение).Append("</b></p>");
                        index++;
                    }
                }

                #endregion
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Counts the invalid bulletins for one question and appends a sentence about them, or a
        /// fixed sentence when there are none. For creditor meetings the sentence also gives the
        /// claim sum and the share those bulletins carried, gathered by addInvalidBulletines.
        /// Committee and Builders meetings report only the count.
        /// </summary>
        private void appendInvalidBulletines( StringBuilder stringBuilder, AgendaItem agendaRow, AssemblyAdapter adapter, BulletinTypes BulletineType)
        {
            int invalidBulletineCount = 0;
            decimal invalidBullentineSum = 0;
            decimal invalidBullentinePersent = 0;

            // Bulletin4 keeps its invalid marks in a dictionary keyed by participant ID, and only
            // entries whose value is true are counted.
            if (BulletineType == BulletinTypes.Bulletin4)
            {
                if (agendaRow.ГолосованиеПоВопросу != null)
                {
                    DefaultVote voting = agendaRow.ГолосованиеПоВопросу;
                    if (voting.NotValidBulletines != null && voting.NotValidBulletines.Any())
                    {
                        foreach (KeyValuePair<Guid, bool> item in voting.NotValidBulletines)
                        {
                            if (item.Value)
                            {
                                invalidBulletineCount++;
                                addInvalidBulletines(adapter, agendaRow, item.Key.ToString(), ref invalidBullentineSum, ref invalidBullentinePersent);
                            }
                        }
                    }
                }
            }
            else
            {
                if (agendaRow.ГолосаПользователей != null)
                {
                    foreach (UserVote vote in agendaRow.ГолосаПользователей)
                    {
                        UserVote itemvote = vote;

                        bool isNotValidBulletin;
                        // Bulletin1 marks a spoiled bulletin by the vote value "discard". Other
                        // types use the nullable IsBulletinNotValid, where null counts as valid.
                        if (BulletineType == BulletinTypes.Bulletin1)
                        {
                            isNotValidBulletin = itemvote.VoteQuestion != null
                                                 && itemvote.VoteQuestion == "discard";
                        }
                        else
                        {
                            isNotValidBulletin = itemvote.IsBulletinNotValid.HasValue
                                                 ? itemvote.IsBulletinNotValid.Value
                                                 : false;
                        }

                        if (isNotValidBulletin)
                        {
                            invalidBulletineCount++;
                            // The meeting type is read again from AssemblyBO for each invalid vote
                            // instead of being taken from adapter.Type.
                            if (AssemblyBO.GetAssemblyType(adapter.AssemblyID) != AssemblyType.Committee && AssemblyBO.GetAssemblyType(adapter.AssemblyID) != AssemblyType.Builders)
                            {
                                addInvalidBulletines(adapter, agendaRow, itemvote.Id.ToString(),
                                                 ref invalidBullentineSum, ref invalidBullentinePersent);
                            }
                        }
                    }
                }
            }

            if (invalidBulletineCount == 0)
            {
                stringBuilder.Append("<p>Бюллетеней недействительных нет.</p>");
            }
            else
            {
                string invalidBulletin = "<p>";
                // The two-argument percent phrase fills the last placeholder of the creditor
                // sentence.
                string strPersent = GetTypeResultPercentage(adapter.Type, agendaRow.типРасчетаГолосов);
                if (AssemblyBO.GetAssemblyType(adapter.AssemblyID) != AssemblyType.Committee && AssemblyBO.GetAssemblyType(adapter.AssemblyID) != AssemblyType.Builders)
                {
                    // The last digit of the count picks the Russian form: 1 gives the singular, 2
                    // to 4 the few form, anything else the many form. Example: 21 bulletins take
                    // the singular form and 7 take the many form.
                    switch (invalidBulletineCount%10)
                    {
                        case 1:
                            invalidBulletin += "{0} бюллетень признан недействительным, в совокупности содержащий {1} ({2} {3}) голосов.";
                            break;
                        case 2:
                        case 3:
                        case 4:
                            invalidBulletin += "{0} бюллетеня признаны недействительными, в совокупности содержащие {1} ({2} {3}) голосов.";
                            break;
                        default:
                            invalidBulletin += "{0} бюллетеней признаны недействительными, в совокупности содержащие {1} ({2} {3}) голосов.";
                            break;
                    }

                    // The share is a fraction printed with P3 and a comma, so 0.125 prints as
                    // 12,500 %, followed by the base phrase.
                    stringBuilder.AppendFormat(invalidBulletin, invalidBulletineCount, SumToString(Util.FormatCurrency(invalidBullentineSum)),
                        string.Format(CultureInfo.InvariantCulture, "{0:P3}", invalidBullentinePersent).Replace(".", ","),
                        strPersent);
                    stringBuilder.Append("</p>");
                }
                else
                {
                    switch (invalidBulletineCount%10)
                    {
                        case 1:
                            // Committee and Builders bulletins count one vote each, so the same
                            // number fills both places in the sentence.
                            stringBuilder.AppendFormat("{0} бюллетень признан недействительным, в совокупности содержащий {0} голос.", invalidBulletineCount);
                            break;
                        case 2:
                        case 3:
                        case 4:
                            stringBuilder.AppendFormat("{0} бюллетеня признаны недействительными, в совокупности содержащие {0} голоса.", invalidBulletineCount);
                            break;
                        default:
                            stringBuilder.AppendFormat("{0} бюллетеней признаны недействительными, в совокупности содержащие {0} голосов.", invalidBulletineCount);
                            break;
                    }
                    stringBuilder.Append("</p>");
                }
            }
        }

        /// <summary>
        /// Returns the lower-case phrase naming the base of a percentage, placed after the number
        /// in vote tables. Builders meetings distinguish three calculation types and all other
        /// meetings two. Any unmatched value falls through to the register-based phrase, and
        /// matching compares типРасчетаГолосов exactly.
        /// </summary>
        private string GetTypeResultPercentage(AssemblyType type, string resultType)
        {
            string result = string.Empty;
            if (type == AssemblyType.Builders)
            {
                if (resultType == "От числа присутствующих на собрании")
                {
                    result = "от числа голосов конкурсных кредиторов, принявших участие в собрании";
                }
                else if (resultType == "3/4 от числа участвующих в голосовании по соответствующему вопросу")
                {
                    result = "от числа участвующих в голосовании по вопросу";
                }
                else
                {
                    result = "от числа голосов конкурсных кредиторов требования которых включены в реестр требований участников строительства";
                }
            }
            else
            {
                if (resultType == "От числа присутствующих на собрании")
                {
                    result = "от числа голосов конкурсных кредиторов и уполномоченных органов, принявших участие в собрании";
                }
                else
                {
                    result = "от числа голосов конкурсных кредиторов и уполномоченных органов требования которых включены в реестр требований кредиторов";
                }
            }
            return result;
        }

        /// <summary>
        /// Returns a full sentence describing the vote base, used in a question's heading.
        /// Committee meetings always get the sentence about a majority of all committee members.
        /// Other non-Builders meetings vary by whether the base is those present or the register,
        /// and by whether secured creditors' votes count.
        /// </summary>
        private string GetTypeResultPercentage(AssemblyType type, string resultType, bool isSecuredParticipant)
        {
            string result = string.Empty;
            if (type == AssemblyType.Builders)
            {
                if (resultType == "От числа присутствующих на собрании")
                {
                    result = "Голосование от числа голосов конкурсных кредиторов, принявших участие в собрании";
                }
                else if (resultType == "3/4 от числа участвующих в голосовании по соответствующему вопросу")
                {
                    result = "Голосование от числа участвующих в голосовании по вопросу";
                }
                else
                {
                    result = "Голосование от числа голосов конкурсных кредиторов требования которых включены в реестр требований участников строительства";
                }
            }
            else if(type == AssemblyType.Committee)
            {
                result = "Решения принимаются большинством голосов от общего количества членов комитета кредиторов";
            }
            else
            {
                if (resultType == "От числа присутствующих на собрании")
                {
                    if (isSecuredParticipant)
                    {
                        result = "Голосование от числа присутствующих на собрании кредиторов, с учётом залоговых.";
                    }
                    else
                    {
                        result = "Голосование от числа присутствующих на собрании кредиторов.";
                    }
                }
                else
                {
                    if (isSecuredParticipant)
                    {
                        result = "Голосование от общего числа, включённых в реестр кредиторов, с учётом залоговых.";
                    }
                    else
                    {
                        result = "Голосование от общего числа, включённых в реестр кредиторов.";
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Adds one invalid bulletin's claim amount and vote share to the running totals. key must
        /// be a GUID string, because new Guid throws on anything else, and an ID with no matching
        /// participant adds nothing. Example: ClaimSum 100 and ClaimPawnSum 50 add 150 when secured
        /// votes count and 100 when they do not.
        /// </summary>
        private void addInvalidBulletines(AssemblyAdapter adaptor, AgendaItem agenda, string key, ref  decimal invalidBullentineSum, ref  decimal invalidBullentinePersent)
        {
            // The GUID is parsed again for every participant the predicate checks.
            AssemblyParticipant itemPart = adaptor.AssemblyParticipantList.FirstOrDefault(c => c.ID == new Guid(key));
            if (itemPart != null)
            {
                if (agenda.учетГолосовЗалогКредиторов)
                {
                    invalidBullentineSum += itemPart.ClaimSum + itemPart.ClaimPawnSum;
                    // The present-calc text chooses the present-based percent; any other
                    // calculation type uses the register-based one.
                    if (agenda.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        invalidBullentinePersent += itemPart.PresentVotePercent;
                    }
                    else
                    {
                        invalidBullentinePersent += itemPart.VotePercent;
                    }
                }
                else
                {
                    invalidBullentineSum += itemPart.ClaimSum;
                    if (agenda.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        invalidBullentinePersent += itemPart.PresentVoteUnsecuredPercent;
                    }
                    else
                    {
                        invalidBullentinePersent += itemPart.VoteUnsecuredPercent;
                    }
                }
            }
        }

        #region Протокол

        #region Повестка собрания

        /// <summary>
        /// Writes a pair of paragraphs for each included question in the full Вопросы list: one
        /// naming what was heard, and one giving the manager's name and the decision taken.
        /// </summary>
        public string GetAgendaPointsNew(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            int index = 0;
            foreach (AgendaItem agendaRow in assemblyAdapter.Вопросы)
            {
                // index advances before the inclusion check, so the positional fallback counts
                // excluded questions too. Example: if item 2 is excluded, an unnumbered item 3
                // still prints as 3. GetManagerShortName is reloaded for every question.
                index++;
                if (!agendaRow.включенВповестку) continue;

                stringBuilder.Append("<p class=\"indent\">")
                       .Append("<b>Слушали: ")
                       .Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString())
                       .Append(". ")
                       .Append(agendaRow.названиеВопроса)
                       .Append("</b>")
                       .Append(".</p>")
                       .Append("<p class=\"indent\"><u>" + GetManagerShortName(manProcID) + ":</u>")
                       .Append(" По результатам голосования по ")
                       .Append((agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString())
                       .Append(" вопросу повестки собрания ")
                       .Append("<b>принято решение: ")
                       .Append(agendaRow.принятоеРешение)
                       .Append("</b></p>");
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Builds a Bulletin XML document describing every question: main questions, then Заявки
        /// items, then additional questions. Each becomes an Item under Agenda with its decision,
        /// wording, inclusion flag, bulletin code, number and two calculation flags. Only main
        /// Bulletin2 questions get Variant entries. The serialized OuterXml is returned, and an
        /// empty assemblyID gives an empty string.
        /// </summary>
        public string GetXMLAgenda(Guid assemblyID, int printNumber = -1)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            XmlDocument xdom = new XmlDocument();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            XmlNode rootItem = xdom.AppendChild(xdom.CreateElement("Bulletin"));

            // ShowPercents copies a global setting as text, so the XML reflects the setting's
            // value at the time of the call.
            rootItem.AppendChild(xdom.CreateElement("ShowPercents"))
                .InnerText = Settings.Instance.AShowCreditorPercentsInBulletins.ToString();
            // The default of -1 leaves out PrintNumber; any value of zero or more is written.
            if (printNumber > -1)
            {
                rootItem.AppendChild(xdom.CreateElement("PrintNumber"))
                    .InnerText = printNumber.ToString();
            }
            var mainAgenda = assemblyAdapter.ОсновныеВопросы;

            //Основные вопросы
            XmlNode ndAgenda = rootItem.AppendChild(xdom.CreateElement("Agenda"));
            const string strTotalPerecent = "От числа присутствующих на собрании";

            int count = 0;
            foreach (var agendaRow in mainAgenda)
            {
                count++;
                XmlNode ndItem = ndAgenda.AppendChild(xdom.CreateElement("Item"));
                // A CDATA section cannot contain "]]>", so that sequence is broken with a space
                // first. принятоеРешение must not be null, because Replace is called on it.
                ndItem.AppendChild(xdom.CreateElement("Decision"))
                    .AppendChild(xdom.CreateCDataSection(agendaRow.принятоеРешение.Replace("]]>", "]] >")));
                ndItem.AppendChild(xdom.CreateElement("DecisionToVote")).InnerText = agendaRow.формулировкаРешения;
                ndItem.AppendChild(xdom.CreateElement("InAgenda")).InnerText = agendaRow.включенВповестку.ToString();
                ndItem.AppendChild(xdom.CreateElement("BulletinType")).InnerText = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypesHelper.BulletinCode(agendaRow.типБюллетеня);
                ndItem.AppendChild(xdom.CreateElement("Number")).InnerText = (agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : count.ToString();
                XmlNode ndVariants = ndItem.AppendChild(xdom.CreateElement("Variants"));

                // Only Bulletin2 questions list their variants. Other questions keep an empty
                // Variants element.
                if (agendaRow.типБюллетеня == BulletinTypes.Bulletin2)
                {
                    if (agendaRow.ВариантыГолосования != null)
                    {
                        foreach (VoteResult vr in agendaRow.ВариантыГолосования)
                        {
                            XmlNode ndVariant = ndVariants.AppendChild(xdom.CreateElement("Variant"));
                            ndVariant.AppendChild(xdom.CreateElement("font")).InnerText = xmlEncode(vr.ЗначениеОтвета).Replace(System.Environment.NewLine, "<br/>");
                        }
                    }

                }
                // IsPresentCalcPercent is True only when типРасчетаГолосов equals the present-calc
                // text exactly.
                ndItem.AppendChild(xdom.CreateElement("IsPresentCalcPercent")).InnerText =
                    (agendaRow.типРасчетаГолосов == strTotalPerecent).ToString();
                ndItem.AppendChild(xdom.CreateElement("IsSecuredCalcPercent")).InnerText =
                    agendaRow.учетГолосовЗалогКредиторов.ToString();
            }

            //Заявки
            var newAgenda = assemblyAdapter.Заявки;

            count = 0;
            foreach (var newAgendaRow in newAgenda)
            {
                count++;
                XmlNode ndItem = ndAgenda.AppendChild(xdom.CreateElement("Item"));
                ndItem.AppendChild(xdom.CreateElement("Decision")).AppendChild(xdom.CreateCDataSection(newAgendaRow.принятоеРешение.Replace("]]>", "]] >")));
                ndItem.AppendChild(xdom.CreateElement("DecisionToVote")).InnerText = newAgendaRow.формулировкаРешения;
                // Заявки items are always marked as in the agenda and use the Bulletin9 code with
                // an empty Variants element.
                ndItem.AppendChild(xdom.CreateElement("InAgenda")).InnerText = "True";
                ndItem.AppendChild(xdom.CreateElement("BulletinType")).InnerText = OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin9);
                ndItem.AppendChild(xdom.CreateElement("Number")).InnerText = (newAgendaRow.номерВсписке != "" && newAgendaRow.номерВсписке != null) ? newAgendaRow.номерВсписке : count.ToString();
                ndItem.AppendChild(xdom.CreateElement("Variants"));
                ndItem.AppendChild(xdom.CreateElement("IsPresentCalcPercent")).InnerText =
                    (newAgendaRow.типРасчетаГолосов == strTotalPerecent).ToString();
                ndItem.AppendChild(xdom.CreateElement("IsSecuredCalcPercent")).InnerText =
                    newAgendaRow.учетГолосовЗалогКредиторов.ToString();
            }

            //Дополнительные вопросы
            var additionalAgenda = assemblyAdapter.ДополнительныеВопросы;

            int countIndex = 1;
            foreach (var additionalRow in additionalAgenda)
            {
                XmlNode ndItem = ndAgenda.AppendChild(xdom.CreateElement("Item"));
                ndItem.AppendChild(xdom.CreateElement("Decision")).AppendChild(xdom.CreateCDataSection(additionalRow.принятоеРешение.Replace("]]>", "]] >")));
                ndItem.AppendChild(xdom.CreateElement("DecisionToVote")).InnerText = additionalRow.формулировкаРешения;
                ndItem.AppendChild(xdom.CreateElement("InAgenda")).InnerText =
                    additionalRow.включенВповестку.ToString();
                ndItem.AppendChild(xdom.CreateElement("BulletinType")).InnerText =
                    OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypesHelper.BulletinCode(additionalRow.типБюллетеня);
                // Additional questions are numbered with a suffix text. countIndex grows only
                // after an included question, so an excluded question shares the number of the
                // next included one. Example: included, excluded, included gives 1, 2, 2.
                ndItem.AppendChild(xdom.CreateElement("Number")).InnerText =
                    countIndex.ToString() + " дополнительному";
                ndItem.AppendChild(xdom.CreateElement("Variants"));
                ndItem.AppendChild(xdom.CreateElement("IsPresentCalcPercent")).InnerText =
                    (additionalRow.типРасчетаГолосов == strTotalPerecent).ToString();
                ndItem.AppendChild(xdom.CreateElement("IsSecuredCalcPercent")).InnerText =
                    additionalRow.учетГолосовЗалогКредиторов.ToString();

                if (additionalRow.включенВповестку)
                    countIndex++;
            }
            return xdom.OuterXml;
        }

        /// <summary>
        /// Writes the included main questions as one HTML paragraph with a line break after each.
        /// The no-vote note appears only when вопросБезГолосованияУстановлен equals
        /// "свойстваВопроса". A null main list writes four empty list items instead.
        /// </summary>
        public string GetAgendaSimple(Guid manProcID, Guid assemblyID, bool isProtocol)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            if (assemblyAdapter.ОсновныеВопросы != null)
            {
                stringBuilder.Append("<p>");

                int index = 0;
                foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
                {
                    // index grows before the inclusion check, so the number fallback counts
                    // excluded questions too.
                    index++;
                    if (!agendaRow.включенВповестку)
                        continue;
                    if (agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null)
                    {
                        stringBuilder.Append(agendaRow.номерВсписке + ". " + agendaRow.названиеВопроса);
                    }
                    else
                    {
                        stringBuilder.Append(index.ToString() + ". " + agendaRow.названиеВопроса);
                    }
                    if (agendaRow.вопросБезГолосования && agendaRow.вопросБезГолосованияУстановлен == "свойстваВопроса")
                    {
                        stringBuilder.Append(" (вопрос не ставится на голосование)");
                    }
                    stringBuilder.Append(".<br/>");
                }

                stringBuilder.Append("</p>");
            }
            else
            {
                stringBuilder.Append("<li></li>");
                stringBuilder.Append("<li></li>");
                stringBuilder.Append("<li></li>");
                stringBuilder.Append("<li></li>");
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Converts every question in Вопросы into an AssemblyBO.AgendaItem with an empty ID and
        /// message, or only the included questions when isOnlyInAgenda is set. An empty assemblyID
        /// gives an empty array, never null.
        /// </summary>
        public AssemblyBO.AgendaItem[] GetAgendaArray(Guid assemblyID, bool isOnlyInAgenda = false)
        {
            List<AssemblyBO.AgendaItem> script = new List<AssemblyBO.AgendaItem>();
            if (assemblyID == Guid.Empty) return script.ToArray();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            int index = 0;
            foreach (AgendaItem agendaRow in assemblyAdapter.Вопросы)
            {
                index++;
                AssemblyBO.AgendaItem item = new AssemblyBO.AgendaItem();
                item.Id = Guid.Empty;
                item.Title = agendaRow.названиеВопроса;
                item.Message = string.Empty;
                item.Result = agendaRow.принятоеРешение;
                item.InAgenda = agendaRow.включенВповестку;
                // The fallback index counts every question, included or not, so fallback numbers
                // are the same in both modes.
                item.Number = (agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString();
                item.IdBulletinUser = Guid.Empty;
                item.BulletinType = agendaRow.типБюллетеня;
                // IsPresentCalcPercent is filled from the calculation type.
                item.IsPresentCalcPercent = agendaRow.типРасчетаГолосов == "От числа присутствующих на собрании";

                if (isOnlyInAgenda)
                {
                    if(agendaRow.включенВповестку)
                        script.Add(item);
                } else
                {
                    script.Add(item);
                }
                
            }

            return script.ToArray();
        }

        /// <summary>
        /// Returns the included main questions as plain-text lines, each ending in CRLF. An empty
        /// assemblyID gives an empty string.
        /// </summary>
        public string GetAgendaList(Guid manProcID, Guid assemblyID, bool isProtocol = false)
        {
            if (assemblyID == Guid.Empty) return string.Empty;
            string text = string.Empty;

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            int index = 0;
            foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
            {
                index++;
                if (!agendaRow.включенВповестку)
                    continue;
                text += (agendaRow.номерВсписке != "" && agendaRow.номерВсписке != null) ? agendaRow.номерВсписке : index.ToString();
                text += ". ";
                text += agendaRow.названиеВопроса;

                // && binds tighter than ||. Outside a protocol, the no-vote note requires that the
                // no-vote flag came from the question's properties; in a protocol, every no-vote
                // question gets it.
                if (agendaRow.вопросБезГолосования && agendaRow.вопросБезГолосованияУстановлен == "свойстваВопроса" && !isProtocol ||
                    agendaRow.вопросБезГолосования && isProtocol)
                {
                    text += " (вопрос не ставится на голосование).";
                }

                text += "\r\n";
            }

            return text;
        }

        /// <summary>
        /// Builds the closing sentence of a protocol from the manager's name and the verb in the
        /// manager's gender.
        /// </summary>
        public string GetAgendaIsOver(Guid manProcID, Guid managerID)
        {
            return "Повестка собрания исчерпана, " + GetManagerShortName(manProcID) + AddManagerSex(" объявил", managerID) + " о закрытии собрания.";
        }

        #endregion

        #region Субмодуль

        /// <summary>
        /// Добавляет к слову "а" если пол управляющего - женский
        /// </summary>
        /// <param name="добавитьК">Окончательное слово</param>
        /// <param name="managerID"></param>
        private string AddManagerSex(string добавитьК, Guid managerID)
        {
            // Manager[0] is read without a check, so an unknown managerID throws. A false sex flag
            // gets the feminine ending. Example: "выступил" comes back as "выступила" followed by
            // two spaces for a woman, and as "выступил" with one space for a man.
            ManagerDS.ManagerRow managerRow = ManagerBO.GetById(managerID).Manager[0];

            if (!managerRow.sex) // если пол управляющего - женский
            {
                добавитьК += "а ";
            }

            return добавитьК + " ";
        }

        /// <summary>
        /// Получение краткого ФИО управляющего
        /// </summary>
        private string GetManagerShortName(Guid manProcID)
        {
            string strreturn = string.Empty;
            // An unknown manProcID gives an empty name instead of throwing.
            ManagerProcedureDS manDS = ManagerProcedureBO.GetByManProcId(manProcID);
            if (manDS.ManagerProcedure.Count > 0)
            {
                strreturn = ManagerBO.GetManagerName(manDS.ManagerProcedure[0].manager_id, false);
            }
            return strreturn;
        }
        #endregion

        #endregion

        /// <summary>
        /// Writes a committee meeting's member list in the same tag-line form as
        /// GenerateRepresentativeXmlDocument, without sums. Voting members get included numbers and
        /// the others not-included numbers. The closing tags give the voting count, the committee
        /// size and whether the two are equal.
        /// </summary>
        public string GenerateRepresentativeCommCreditorsXmlDocument(Guid assemblyId, bool isProtocol)
        {
            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);
            List<AssemblyParticipant> participants = assemblyAdapter.CommAssemblyParticipantList;

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();
            output.AppendLine("<!-- Используются данные собрания от " + assemblyAdapter.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assemblyAdapter.АдресСобрания.AddressString))
            {
                appendTag(output, xmldom, "address", xmlEncode(assemblyAdapter.АдресСобрания.AddressString));
            }
            appendTag(output, xmldom, "date", assemblyAdapter.AssemblyDate.ToString("«d» MMMM yyyy г."));

            // The notification text is appended without xmlEncode, so any markup in it passes into
            // the output unchanged.
            appendTag(output, xmldom, "comm_assembly_notification", assemblyAdapter.УведомлениеТекст);

            int includeIndex = 1;
            int notIncludeIndex = 1;
            int countCanVote = 0;
            int commCreditorsCount = assemblyAdapter.CommCreditorsCount;

            foreach (AssemblyParticipant participant in participants)
            {
                if (participant.CanVote)
                {
                    AppendRepresentative(ref output, ref includeIndex, xmldom, participant, isProtocol);
                    countCanVote++;
                }
                else
                {
                    AppendNotCanVoteRepresentative(ref output, ref notIncludeIndex, xmldom, participant, isProtocol);
                }
            }

            appendTag(output, xmldom, "count_registered_commcreditors", countCanVote.ToString());
            appendTag(output, xmldom, "count_commcreditors", commCreditorsCount.ToString());
            // isAllCommCreditors is True only when the voting count equals CommCreditorsCount
            // exactly.
            appendTag(output, xmldom, "isAllCommCreditors", (countCanVote == commCreditorsCount).ToString());

            return output.ToString();
        }

        /// <summary>
        /// Writes a worker meeting's participant list together with the registered and total worker
        /// counts. Voting workers are numbered from 1 as included rows; workers who cannot vote are
        /// numbered after the registered count.
        /// </summary>
        public string GenerateRepresentativeWorkerXmlDocument(Guid assemblyId, bool isProtocol)
        {
            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);
            List<AssemblyParticipant> participants = assemblyAdapter.WorkerAssemblyParticipantList;

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();
            output.AppendLine("<!-- Используются данные собрания от " + assemblyAdapter.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assemblyAdapter.АдресСобрания.AddressString))
            {
                appendTag(output, xmldom, "address", xmlEncode(assemblyAdapter.АдресСобрания.AddressString));
            }
            appendTag(output, xmldom, "date", assemblyAdapter.AssemblyDate.ToString("«d» MMMM yyyy г."));

            appendTag(output, xmldom, "count_vote", assemblyAdapter.КоличествоЗарегистрированных.ToString());
            appendTag(output, xmldom, "count_worker", assemblyAdapter.КоличествоРаботников.ToString());

            int includeIndex = 1;
            int notIncludeIndex = 1;
            int countCanVote = 0;

            foreach (AssemblyParticipant participant in participants)
            {
                if (participant.CanVote)
                {
                    AppendWorkerRepresentative(ref output, ref includeIndex, xmldom, participant, isProtocol);
                    countCanVote++;
                }
                else
                {
                    // Passing КоличествоЗарегистрированных offsets the not-included numbers: with
                    // 5 registered, the first non-voting row is 6 and the next is 7.
                    AppendWorkerRepresentative(ref output, ref notIncludeIndex, xmldom, participant, assemblyAdapter.КоличествоЗарегистрированных, isProtocol);
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Writes the tag lines for an absentee meeting notice: date, time, addresses, a sentence
        /// on the number of bulletin sheets, the representative count and the period for reviewing
        /// results. For a meeting that is not absentee, the review tags hold blank lines to fill by
        /// hand.
        /// </summary>
        public string GenerateDataAbsenteeAssemblyXmlDocument(Guid assemblyId, bool isProtocol)
        {
            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyId);

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();
            output.AppendLine("<!-- Используются данные собрания от " + assemblyAdapter.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assemblyAdapter.АдресСобрания.AddressString))
            {
                appendTag(output, xmldom, "address", xmlEncode(assemblyAdapter.АдресСобрания.AddressString));
            }
            appendTag(output, xmldom, "date", assemblyAdapter.AssemblyDate.ToString("«d» MMMM yyyy г."));
            appendTag(output, xmldom, "time", assemblyAdapter.AssemblyDate.ToString("HH часов mm минут"));
            // Builders meetings never get the acquaintance address.
            if (assemblyAdapter.Type != AssemblyType.Builders && !string.IsNullOrEmpty(assemblyAdapter.AcquaintanceAddress.AddressString))
            {
                appendTag(output, xmldom, "address_asq", xmlEncode(assemblyAdapter.AcquaintanceAddress.AddressString));
            }

            string agendaCount = string.Empty;
            int count = 0;

            // Only questions with voting are counted, one sheet each.
            foreach (AgendaItem agendaRow in assemblyAdapter.ОсновныеВопросы)
            {
                if(!agendaRow.вопросБезГолосования )
                    count++;
            }

            // Only a count of exactly one uses the singular sentence; zero and every larger count
            // use the plural one.
            if (count == 1)
            {
                agendaCount = string.Format("Бюллетень для голосования на {0} листе.", count.ToString());
            }
            else
            {
                agendaCount = string.Format("Бюллетени для голосования на {0} листах.", count.ToString());
            }
            appendTag(output, xmldom, "agenda_count", agendaCount);

            // The count covers every representative in Участники, voting or not.
            appendTag(output, xmldom, "count_registry_member", assemblyAdapter.Участники.AssemblyRepresentative.Count.ToString());

            if (assemblyAdapter.IsAbsentee)
            {
                appendTag(output, xmldom, "date_asq_with_solutions", assemblyAdapter.AssemblyDateAsqWithSolutions.ToString("«d» MMMM yyyy г."));
                appendTag(output, xmldom, "begin_time_asq_with_solutions", assemblyAdapter.AssemblyBeginTimeAsqWithSolutions.ToString("HH часов mm минут"));
                appendTag(output, xmldom, "end_time_asq_with_solutions", assemblyAdapter.AssemblyEndTimeAsqWithSolutions.ToString("HH часов mm минут"));
                if(!string.IsNullOrEmpty(assemblyAdapter.АдресОзнакомленияСРезультатами.AddressString))
                {
                    appendTag(output, xmldom, "address_asq_with_solutions", xmlEncode(assemblyAdapter.АдресОзнакомленияСРезультатами.AddressString));
                }
            } else
            {
                appendTag(output, xmldom, "date_asq_with_solutions", "«___» ______________ ______ года");
                appendTag(output, xmldom, "begin_time_asq_with_solutions", "___ часов ___ минут");
                appendTag(output, xmldom, "end_time_asq_with_solutions", "___ часов ___ минут");
                appendTag(output, xmldom, "address_asq_with_solutions", "_________________________");
            }
                

            return output.ToString();
        }

        /// <summary>
        /// Writes one included committee-member row, with creditor_data built from address and
        /// identity details, and then advances the counter. The checks run in order and the first
        /// match wins: passport and address, then document and address, then the bare address when
        /// there is neither passport nor document, then passport alone, then document alone.
        /// </summary>
        private void AppendRepresentative(ref StringBuilder output, ref int includeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, bool forAssembly = false)
        {
            output.AppendLine("<representative>");
            string creditorData="";
            if (!forAssembly)
            {
                if (!String.IsNullOrEmpty(assemblyParticipant.PassportData) && !String.IsNullOrEmpty(assemblyParticipant.Address))
                {
                    creditorData = String.Format("{0}, паспорт {1}", assemblyParticipant.Address, assemblyParticipant.PassportData);
                }
                else if (!String.IsNullOrEmpty(assemblyParticipant.Document) && !String.IsNullOrEmpty(assemblyParticipant.Address))
                {
                    creditorData = String.Format("{0}, документ удостоверяющий личность {1}", assemblyParticipant.Address, assemblyParticipant.Document);
                }
                else if ((String.IsNullOrEmpty(assemblyParticipant.PassportData)) && (String.IsNullOrEmpty(assemblyParticipant.Document)))
                {
                    creditorData = assemblyParticipant.Address;
                }
                else if ((String.IsNullOrEmpty(assemblyParticipant.Address)) && (assemblyParticipant.Document == "" ))
                {
                    creditorData = String.Format("паспорт {0}", assemblyParticipant.PassportData);
                }
                else if ((String.IsNullOrEmpty(assemblyParticipant.Address)) && (String.IsNullOrEmpty(assemblyParticipant.PassportData)))
                {
                    creditorData = String.Format("документ удостоверяющий личность {0}",  assemblyParticipant.Document);
                }
                appendTag(output, xmldom, "creditor_data", xmlEncode(creditorData));
            }
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "number_included", includeIndex.ToString());
            appendTag(output, xmldom, "number_notincluded", "0");
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            includeIndex++;
        }

        /// <summary>
        /// Writes one not-included committee row with the representative's name and document, then
        /// advances the not-included counter. Unlike the included form, it writes no &lt;include
        /// /&gt; marker.
        /// </summary>
        private void AppendNotCanVoteRepresentative(ref StringBuilder output, ref int notIncludeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, bool forAssembly=false)
        {
            output.AppendLine("<representative>");
            appendTag(output, xmldom, "name", xmlEncode(assemblyParticipant.RepresentativeName));
            appendTag(output, xmldom, "doc", xmlEncode(assemblyParticipant.Document));
            if (!forAssembly)
                appendTag(output, xmldom, "creditor_data", xmlEncode(CarryParticipantData(assemblyParticipant)));
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "number_included", "0");
            appendTag(output, xmldom, "number_notincluded", notIncludeIndex.ToString());
            output.AppendLine("</representative>");
            notIncludeIndex++;
        }

        /// <summary>
        /// Writes one included worker row and advances the counter. With forAssembly set, each
        /// non-empty field gets a labelled text and is written without xmlEncode. Otherwise name,
        /// doc and creditor_data are written escaped and may be empty.
        /// </summary>
        private void AppendWorkerRepresentative(ref StringBuilder output, ref int includeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, bool forAssembly = false)
        {
            output.AppendLine("<representative>");
            appendTag(output, xmldom, "is_group_claim", "false");
            appendTag(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());
            appendTag(output, xmldom, "is_vote", "true");
            if (forAssembly)
            {
                if (!string.IsNullOrEmpty(assemblyParticipant.PassportData))
                { appendTag(output, xmldom, "passport_data", (string.Format("паспортные данные: {0}", assemblyParticipant.PassportData))); }
                if (!string.IsNullOrEmpty(assemblyParticipant.RepresentativeName))
                { appendTag(output, xmldom, "name", (string.Format("представитель: {0}", assemblyParticipant.RepresentativeName))); }
                if (!string.IsNullOrEmpty(assemblyParticipant.Document))
                { appendTag(output, xmldom, "doc", (string.Format("документ, подтверждающий полномочия: {0}", assemblyParticipant.Document))); }
            }
            else
            {
                appendTag(output, xmldom, "name", xmlEncode(assemblyParticipant.RepresentativeName));
                appendTag(output, xmldom, "doc", xmlEncode(assemblyParticipant.Document));
                appendTag(output, xmldom, "creditor_data", xmlEncode(CarryParticipantData(assemblyParticipant)));
            }
            
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "number_included", includeIndex.ToString());
            appendTag(output, xmldom, "number_notincluded", "0");
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            includeIndex++;
        }

        /// <summary>
        /// Writes one not-included worker row. number_notincluded is count plus the counter, so
        /// numbering continues after the registered workers, and vote_percent is a dash.
        /// </summary>
        private void AppendWorkerRepresentative(ref StringBuilder output, ref int notIncludeIndex, XmlDocument xmldom, AssemblyParticipant assemblyParticipant,int count, bool forAssembly = false)
        { 
            output.AppendLine("<representative>");
            appendTag(output, xmldom, "is_group_claim", "false");
            appendTag(output, xmldom, "name", xmlEncode(assemblyParticipant.RepresentativeName));
            appendTag(output, xmldom, "doc", xmlEncode(assemblyParticipant.Document));
            appendTag(output, xmldom, "status", assemblyParticipant.Status);
            appendTag(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());
            if (forAssembly)
            {
                if (!string.IsNullOrEmpty(assemblyParticipant.Address))
                { appendTag(output, xmldom, "address", (string.Format("адрес: {0}", assemblyParticipant.Address))); }
                if (!string.IsNullOrEmpty(assemblyParticipant.PassportData))
                { appendTag(output, xmldom, "passport_data", (string.Format("паспортные данные: {0}", assemblyParticipant.PassportData))); }
                if (!string.IsNullOrEmpty(assemblyParticipant.RepresentativeName))
                { appendTag(output, xmldom, "name", (string.Format("представитель: {0}", assemblyParticipant.RepresentativeName))); }
                if (!string.IsNullOrEmpty(assemblyParticipant.Document))
                { appendTag(output, xmldom, "doc", (string.Format("документ, подтверждающий полномочия: {0}", assemblyParticipant.Document))); }
            }
            else
            {
                appendTag(output, xmldom, "name", xmlEncode(assemblyParticipant.RepresentativeName));
                appendTag(output, xmldom, "doc", xmlEncode(assemblyParticipant.Document));
                appendTag(output, xmldom, "creditor_data", xmlEncode(CarryParticipantData(assemblyParticipant)));
            }
            appendTag(output, xmldom, "creditor", xmlEncode(assemblyParticipant.Name));
            appendTag(output, xmldom, "number_included", "0");
            appendTag(output, xmldom, "number_notincluded", (count + notIncludeIndex).ToString());
            appendTag(output, xmldom, "vote_percent","—");
            output.AppendLine("</representative>");
            notIncludeIndex++;
        }

        /// <summary>
        /// Chooses the identity detail for creditor_data: the passport when the Склонятель analysis
        /// reports the name as ЯвляетсяФИО, the address for any other name. The name is upper-cased
        /// first, and a null result from Проанализировать counts as not a person. Missing data
        /// gives an empty string, and participant.Name must not be null.
        /// </summary>
        private string CarryParticipantData(AssemblyParticipant participant)
        {
            string carryData = string.Empty;

            Склонятель склонятель = new Склонятель();
            IСклоняемое склоняемое = склонятель.Проанализировать(participant.Name.ToUpper(), new Признак[0]);

            bool isIndividual = false;
            if (склоняемое != null)
                isIndividual = склоняемое.ЯвляетсяФИО;

            if (isIndividual)
            {
                if (!string.IsNullOrEmpty(participant.PassportData))
                    carryData = String.Format("паспорт {0}", participant.PassportData);
            }
            else
            {
                if (!string.IsNullOrEmpty(participant.Address))
                    carryData = participant.Address;
            }

            return carryData;
        }

        /// <summary>
        /// Writes one line of the form &lt;tagName&gt;text&lt;/tagName&gt; followed by CRLF; null
        /// or empty text gives an empty element. Nothing is escaped here, so callers run xmlEncode
        /// when the text may contain markup.
        /// </summary>
        private void appendTag(StringBuilder output, XmlDocument dom, string tagName, string tagText)
        {
            string tagOut = string.Empty;

            if (!string.IsNullOrEmpty(tagText))
            {
                tagOut = tagText;
            }

            output.AppendFormat("<{0}>", tagName);
            // The tag text is appended as plain text, so a literal '{' or '}' in it is kept as is.
            // xmlEncode also turns braces into character references.
            output.Append(tagOut);
            output.AppendFormat("</{0}>\r\n", tagName);
        }

        /// <summary>
        /// Escapes &amp;, &lt; and &gt; as entities and braces as numeric references. Control
        /// characters are dropped unless they are whitespace that XML allows, such as tab, line
        /// feed and carriage return. Example: "A &amp; B{1}" becomes "A &amp;amp;
        /// B&amp;#123;1&amp;#125;". input must not be null, since its Length is read directly.
        /// </summary>
        private string xmlEncode(string input)
        {
            StringBuilder result = new StringBuilder();

            for (int i = 0; input.Length > i; i++)
            {
                char currentChar = input[i];

                if (currentChar == '&')
                {
                    result.Append("&amp;");
                }
                else if (currentChar == '<')
                {
                    result.Append("&lt;");
                }
                else if (currentChar == '>')
                {
                    result.Append("&gt;");
                }
                else if (currentChar == '{')
                {
                    result.Append("&#123;");
                }
                else if (currentChar == '}')
                {
                    result.Append("&#125;");
                }
                else if (!char.IsControl(currentChar) || (char.IsWhiteSpace(currentChar) && XmlConvert.IsXmlChar(currentChar)))
                {
                    result.Append(currentChar);
                }
            }


            return result.ToString();
        }

        /// <summary>
        /// Picks a P format with enough decimals that a small share does not print as zero.
        /// Starting at 3, it raises the precision until percent * 100 rounded to that many places
        /// is non-zero; if the value is still zero at 9 places, it falls back to P3. Example:
        /// 0.0000001 times 100 is 0.00001, zero at 3 and 4 places and non-zero at 5, so "{0:P5}" is
        /// returned.
        /// </summary>
        private string GetPercentFormat(decimal percent)
        {
            // A share of exactly zero returns P3 at once and prints as 0,000 %.
            if (percent == 0)
                return "{0:P3}";

            int count = 3;
            while (Decimal.Round(percent * 100, count) == 0)
            {
                if (count == 9)
                    return "{0:P3}";
                count++;
            }
            return "{0:P" + count + "}";
        }
    }
}
