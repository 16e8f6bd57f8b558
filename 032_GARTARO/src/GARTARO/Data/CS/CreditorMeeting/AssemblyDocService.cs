/*
 * Builds the HTML fragments, text-built XML snippets and counts that fill printed creditor-meeting
 * documents: agenda summaries, minutes paragraphs with vote tables, bulletin XML and lists of
 * representatives. Each meeting is read through AssemblyAdapter and the OBVEVO BO classes. Each
 * public method is a separate entry point keyed by a meeting or manager-procedure id. It builds
 * its own adapter and StringBuilder, so no state is kept between calls. The agenda printers share
 * private helpers for per-bulletin vote tables, the invalid-bulletin sentence, vote-basis phrases
 * and rouble/kopeck splitting. The representative builders write element text through
 * AddXmlElement and pass running row numbers and sums by reference, so single rows and group rows
 * share one numbering.
 */
using GARTARO.Data.CS.CreditorMeeting.Interface;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.Declension;
using Slepov.Russian.Morpher;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;

namespace GARTARO.Data.CS.CreditorMeeting
{
    /// <summary>
    /// Сервис по обработке данных собрания для печати документов и заполнения форм
    /// </summary>
    public class AssemblyDocService : IAssemblyDocService
    {
        /// <summary>
        /// Получить количество реднрезентованных голосов
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerId"></param>
        /// <param name="procedureID"></param>
        /// <param name="debtorId"></param>
        /// <returns></returns>
        public string GetAssemblyRepresentativeCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId)
        {
            // Looks up the manager-procedure row by manager, procedure and debtor. The code below
            // reads row [0] of this result and of the debtor table, so an empty result makes the
            // indexer throw instead of producing a zero count.
            ManagerProcedureDS dsManagerProcedure = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);

            AssemblyDS dsAssembly;
            // The debtor row decides which meeting type is searched. A debtor for which
            // DeptorBO.IsBuilder is true is looked up under AssemblyType.BuilderCreditors. Any
            // other debtor is looked up under AssemblyType.Creditors.
            DeptorDS dsDeptor = DeptorBO.GetById(dsManagerProcedure.ManagerProcedure[0].deptor_id);
            if (DeptorBO.IsBuilder(dsDeptor.Deptor[0]))
            {
                dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
            }
            else
            {
                dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
            }

            // Guid.Empty means no meeting was chosen. It stays so when the returned table has no
            // rows or every row is dated in the future, and the method then returns "0".
            Guid assemblyId = Guid.Empty;
            // Every row whose date is not in the future overwrites assemblyId, so the last such
            // row in table order wins. Only the date part of the meeting is compared with the
            // current moment. A meeting set for later today therefore qualifies, because today's
            // date at midnight is less than or equal to DateTime.Now.
            foreach (AssemblyDS.AssemblyRow dr in dsAssembly.Assembly)
            {
                if (dr.assembly_date.Date <= DateTime.Now)
                {
                    assemblyId = dr.assembly_id;
                }
            }

            int count = 0;
            if (!assemblyId.Equals(Guid.Empty))
            {
                // The adapter is built from the chosen id. Its Type then decides whether anything
                // is counted: committee and builders meetings leave the count at zero.
                AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);
                AssemblyBO.AgendaItem[] agendaItems = assembly.GetAgendaItems();
                if (assembly.Type != AssemblyType.Committee
                    && assembly.Type != AssemblyType.Builders)
                {
                    // Only the first agenda item's IsWithSecuredCreditorVotes flag is read,
                    // because FirstOrDefault takes the first projected value. An empty array
                    // yields false and a null array skips this branch. When the flag is true, the
                    // representatives in Участники whose _canvote is set are counted.
                    if (agendaItems != null && agendaItems.Select(_ => _.IsWithSecuredCreditorVotes).FirstOrDefault())
                    {
                        count = assembly.Участники.AssemblyRepresentative.Count(_ => _._canvote);
                    }
                    else
                    {
                        // Otherwise participants count only if they can vote and have a positive
                        // ClaimSum. For example, three voting participants with sums 100, 0 and 50
                        // give 2.
                        count = assembly.AssemblyParticipantList.Count(_ => _.CanVote && _.ClaimSum > 0M);
                    }
                }
            }

            // The number is returned as invariant-free integer text, ready to be put into a
            // document template.
            return count.ToString();
        }

        /// <summary>
        /// Получить повестку собрания
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyType"></param>
        /// <returns></returns>
        public string GetAssemblyAgendaSummary(Guid manProcID, AssemblyType assemblyType)
        {
            // The manager procedure is found by its own id. When no row exists, the method returns
            // an empty string and writes no table cells.
            ManagerProcedureDS dsManagerProcedure = ManagerProcedureBO.GetByManProcId(manProcID);
            if (!dsManagerProcedure.ManagerProcedure.Any())
            {
                return string.Empty;
            }

            // The string collects table cells for every meeting of the requested type that is done
            // or has status 3. Each meeting gets a date cell and two publication cells, all
            // spanning its rows, and then one row per printed question.
            StringBuilder str = new StringBuilder();
            // Meetings are walked in ascending date order, so the summary runs chronologically. A
            // meeting that is neither done nor at status 3 contributes nothing.
            foreach (AssemblyDS.AssemblyRow dr in AssemblyBO.GetByManProcIDByType(dsManagerProcedure.ManagerProcedure[0].manproc_id, assemblyType).Assembly.AsEnumerable().OrderBy(_ => _.assembly_date))
            {
                // rowSpanValue is the number of table rows one meeting occupies: one header row
                // plus one row per question, for each non-empty question section. Example: 3 main
                // questions and 2 included additional questions give (3 + 1) + (2 + 1) = 7.
                int rowSpanValue = 0;
                AssemblyAdapter assembly = new AssemblyAdapter(dr.assembly_id);
                // Status value 3 changes the decision column. A single no-quorum cell spanning all
                // main-question rows replaces the per-question decisions, and additional questions
                // get no decision cell at all.
                bool isMeetingWasCancel = assembly.СтатусСобрания == 3;

                if (dr.done || isMeetingWasCancel)
                {
                    if (assembly.ОсновныеВопросы != null)
                    {
                        if (assembly.ОсновныеВопросы.Count > 0)
                        {
                            rowSpanValue += assembly.ОсновныеВопросы.Count + 1;
                        }
                    }

                    if (assembly.ДополнительныеВопросы != null)
                    {
                        // Only additional questions marked включенВповестку count. Excluded ones
                        // add neither rows nor rowspan.
                        if (assembly.ДополнительныеВопросы.Count(_ => _.включенВповестку) > 0)
                        {
                            rowSpanValue += assembly.ДополнительныеВопросы.Count(_ => _.включенВповестку) + 1;
                        }
                    }

                    // The date cell is appended without an opening <tr>, so it extends whatever
                    // row is open around this fragment. Its rowspan makes it cover the question
                    // rows appended after it.
                    str.Append("<td align=\"center\" valign=\"center\" rowspan=\"").Append(rowSpanValue).Append("\">");
                    str.Append(assembly.AssemblyDate.Date.ToShortDateString());
                    // Absentee meetings get an extra note under the date in the same cell.
                    if (assembly.IsAbsentee)
                    {
                        str.Append("<br/>(собрание в форме заочного голосования)");
                    }
                    str.Append("</td>");


                    // The main-questions header row and both publication cells are written here
                    // only when a main-question list exists. When that list is null, the same
                    // publication cells are written in the additional-questions block instead, so
                    // a meeting never gets them twice.
                    if (assembly.ОсновныеВопросы != null)
                    {
                        str.Append("<td colspan=\"2\">Основные вопросы</td>");

                        str.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                        str.Append(rowSpanValue);
                        str.Append("\">");
                        // A missing ЕФРСБ publication date prints a dash. Otherwise the message
                        // number and the date part of the publication are shown, formatted with
                        // the current culture's short date pattern.
                        if (assembly.датаПубликацииЕФРСБ != null)
                        {
                            str.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                assembly.номерСообщенияЕФРСБ, Convert.ToDateTime(assembly.датаПубликацииЕФРСБ).Date.ToShortDateString());
                        }
                        else
                        {
                            str.Append("-");
                        }

                        // The newspaper announcement line is added only when all three conditions
                        // hold: the meeting is a builders meeting, DBCommon.ProcedureForPhysical
                        // is false for the procedure, and an announcement date exists.
                        if (assemblyType == AssemblyType.Builders &&
                            !DBCommon.ProcedureForPhysical(dsManagerProcedure.ManagerProcedure[0].procedure_id) &&
                            assembly.датаПубликацииОбъявления != null)
                        {
                            str.AppendFormat("<br/><br/>Газета «Коммерсантъ» № {0} объявление № {1} от {2}",
                                assembly.номерГазеты, assembly.номерОбъявления, Convert.ToDateTime(assembly.датаПубликацииОбъявления).Date.ToShortDateString());
                        }

                        str.Append("</td>");

                        str.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                        str.Append(rowSpanValue);
                        str.Append("\">");
                        // The second publication cell shows the results message in the same way,
                        // with a dash when its date is missing.
                        if (assembly.датаПубликацииРезультатовЕФРСБ != null)
                        {
                            str.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                assembly.номерСообщенияОРезультатахЕФРСБ, Convert.ToDateTime(assembly.датаПубликацииРезультатовЕФРСБ).Date.ToShortDateString());
                        }
                        else
                        {
                            str.Append("-");
                        }
                        str.Append("</td>");

                        // isFirstRowWithAgenda makes sure a status 3 meeting gets its no-quorum
                        // cell only once, in the first question row. That cell's rowspan equals
                        // the main-question count, so the later rows need no decision cell.
                        bool isFirstRowWithAgenda = true;
                        int counterMainIssue = 0;
                        foreach (AgendaItem item in assembly.ОсновныеВопросы)
                        {
                            counterMainIssue++;

                            str.Append("<tr>");
                            str.Append("<td>");
                            // The number falls back to the running position when номерВсписке is
                            // empty. For example, the third main question with no stored number
                            // prints "3. ".
                            str.Append(string.IsNullOrEmpty(item.номерВсписке) ? counterMainIssue.ToString() : item.номерВсписке);
                            str.Append(". ");
                            str.Append(item.названиеВопроса);
                            str.Append("</td>");

                            if (!isMeetingWasCancel)
                            {
                                str.Append("<td>");
                                // A question without voting prints a fixed sentence in place of
                                // the decision.
                                if (item.вопросБезГолосования)
                                {
                                    str.Append("По данному вопросу голосование не проводилось");
                                }
                                else
                                {
                                    str.Append(item.принятоеРешение);
                                }
                                str.Append("</td>");
                            }
                            else if (isFirstRowWithAgenda)
                            {
                                str.Append("<td align=\"left\" valign=\"top\" rowspan=\"");
                                str.Append(assembly.ОсновныеВопросы.Count);
                                str.Append("\">");

                                // Committee meetings use the word for a sitting (заседание); every
                                // other type uses the word for a meeting (собрание).
                                if (assemblyType == AssemblyType.Committee)
                                {
                                    str.Append("Заседание не состоялось по причине отсутствия кворума");
                                }
                                else
                                {
                                    str.Append("Собрание не состоялось по причине отсутствия кворума");
                                }

                                str.Append("</td>");
                                isFirstRowWithAgenda = false;
                            }

                            str.Append("</tr>");
                        }
                    }

                    if (assembly.ДополнительныеВопросы != null)
                    {
                        if (assembly.ДополнительныеВопросы.Count(_ => _.включенВповестку) > 0)
                        {
                            str.Append("<td colspan=\"2\">Дополнительные вопросы</td>");

                            // Main questions being null means the publication cells were not
                            // written above, so they are written here with the same row span.
                            if (assembly.ОсновныеВопросы == null)
                            {
                                str.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                                str.Append(rowSpanValue);
                                str.Append("\">");
                                if (assembly.датаПубликацииЕФРСБ != null)
                                {
                                    str.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                        assembly.номерСообщенияЕФРСБ, Convert.ToDateTime(assembly.датаПубликацииЕФРСБ).Date.ToShortDateString());
                                }
                                else
                                {
                                    str.Append("-");
                                }

                                str.Append("</td>");

                                str.Append("<td align=\"center\" valign=\"center\" rowspan=\"");
                                str.Append(rowSpanValue);
                                str.Append("\">");
                                if (assembly.датаПубликацииРезультатовЕФРСБ != null)
                                {
                                    str.AppendFormat("&#34;Единый Федеральный реестр сведений о банкротстве&#34; Сообщение № {0}, от {1}",
                                        assembly.номерСообщенияОРезультатахЕФРСБ, Convert.ToDateTime(assembly.датаПубликацииРезультатовЕФРСБ).Date.ToShortDateString());
                                }
                                else
                                {
                                    str.Append("-");
                                }

                                str.Append("</td>");
                            }

                            // Additional questions are numbered from 1 by their position among
                            // included questions. номерВсписке is never used here.
                            int coountAdditionalIssue = 1;
                            foreach (AgendaItem aditem in assembly.ДополнительныеВопросы.Where(_ => _.включенВповестку))
                            {
                                str.Append("<tr>");
                                str.Append("<td>");
                                str.Append(coountAdditionalIssue);
                                str.Append(". ");
                                str.Append(aditem.названиеВопроса);
                                str.Append("</td>");

                                // For a status 3 meeting, additional rows carry only the question
                                // cell, because no spanning cell covers them.
                                if (!isMeetingWasCancel)
                                {
                                    str.Append("<td>");
                                    if (aditem.вопросБезГолосования)
                                    {
                                        str.Append("По данному вопросу голосование не проводилось");
                                    }
                                    else
                                    {
                                        str.Append(aditem.принятоеРешение);
                                    }
                                    str.Append("</td>");
                                }

                                str.Append("</tr>");

                                coountAdditionalIssue++;
                            }
                        }
                    }
                }
            }

            // If no meeting qualifies, the result is an empty string.
            return str.ToString();
        }

        /// <summary>
        /// Получение количества участинков собрания
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerId"></param>
        /// <param name="procedureID"></param>
        /// <param name="debtorId"></param>
        /// <param name="isNewReportAU"></param>
        /// <returns></returns>
        public string GetAssemblyParticipantListCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId, bool isNewReportAU = false)
        {
            // Same procedure and debtor lookup as GetAssemblyRepresentativeCount, including the
            // need for row [0] to exist in both tables.
            ManagerProcedureDS dsManagerProcedure = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);

            AssemblyDS dsAssembly;
            DeptorDS dsDeptor = DeptorBO.GetById(dsManagerProcedure.ManagerProcedure[0].deptor_id);
            if (DeptorBO.IsBuilder(dsDeptor.Deptor[0]))
            {
                // isNewReportAU widens the search to GetFirstDoneOrIncompleteAssembly for both
                // debtor kinds. Without it, only GetFirstDoneAssembly is used.
                if (isNewReportAU)
                {
                    dsAssembly = AssemblyBO.GetFirstDoneOrIncompleteAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
                }
                else
                {
                    dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
                }
            }
            else
            {
                if (isNewReportAU)
                {
                    dsAssembly = AssemblyBO.GetFirstDoneOrIncompleteAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
                }
                else
                {
                    dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
                }
            }

            Guid assemblyId = Guid.Empty;
            // As in the other counters, the last row in table order whose date part is today or
            // earlier wins.
            foreach (AssemblyDS.AssemblyRow dr in dsAssembly.Assembly)
            {
                if (dr.assembly_date.Date <= DateTime.Now)
                {
                    assemblyId = dr.assembly_id;
                }
            }

            int count = 0;
            if (!assemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);
                // Committee and builders meetings report zero participants.
                if (assembly.Type != AssemblyType.Committee
                    && assembly.Type != AssemblyType.Builders)
                {
                    // Counts participants marked Registred, whether or not they can vote or hold
                    // claims. For example, four registered participants of whom one cannot vote
                    // still give 4.
                    count = assembly.AssemblyParticipantList.Count(_ => _.Registred);
                }
            }

            return count.ToString();
        }

        /// <summary>
        /// Получить сумму голосов собрания
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="isTotalSummForNAndRD"></param>
        /// <param name="isNewReportAU"></param>
        /// <returns></returns>
        public decimal GetAssemblyParticipantSum(Guid manProcID, bool isTotalSummForNAndRD = false, bool isNewReportAU = false)
        {
            // Here the manager procedure is found by manProcID alone. Row [0] of the procedure
            // table and of the debtor table must exist.
            ManagerProcedureDS dsManagerProcedure = ManagerProcedureBO.GetByManProcId(manProcID);

            AssemblyDS dsAssembly;
            DeptorDS dsDeptor = DeptorBO.GetById(dsManagerProcedure.ManagerProcedure[0].deptor_id);
            if (DeptorBO.IsBuilder(dsDeptor.Deptor[0]))
            {
                if (isNewReportAU)
                {
                    dsAssembly = AssemblyBO.GetFirstDoneOrIncompleteAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
                }
                else
                {
                    dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.BuilderCreditors);
                }
            }
            else
            {
                if (isNewReportAU)
                {
                    dsAssembly = AssemblyBO.GetFirstDoneOrIncompleteAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
                }
                else
                {
                    dsAssembly = AssemblyBO.GetFirstDoneAssembly(dsManagerProcedure.ManagerProcedure[0].manproc_id, AssemblyType.Creditors);
                }
            }
                        
            // Picks the last meeting in table order whose date part is not after now. If none
            // qualifies, the method returns 0M.
            Guid assemblyId = Guid.Empty;
            foreach (AssemblyDS.AssemblyRow dr in dsAssembly.Assembly)
            {
                if (dr.assembly_date.Date <= DateTime.Now )
                {
                    assemblyId = dr.assembly_id;
                }
            }

            decimal decSumm = 0M;
            if (!assemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);
                List<AssemblyParticipant> participants = assembly.AssemblyParticipantList;
                // isTotalSummForNAndRD selects the adapter's penalty-inclusive calculation for
                // this manager procedure. Otherwise the claim sum of the participants present is
                // returned.
                if (isTotalSummForNAndRD)
                {
                    decSumm = assembly.CalculateAssemblyParticipantSumWithPenalty(manProcID);
                }
                else
                {
                    decSumm = assembly.AssemblyPresentParticipantClaimSum;
                }
            }

            return decSumm;
        }

        /// <summary>
        /// Генерация представителей участников строительства в виде XML документа
        /// </summary>
        /// <param name="assemblyID"></param>
        /// <param name="forAssembly"></param>
        /// <returns></returns>
        public string GenerateRepresentativeXmlDocument(Guid assemblyID, bool forAssembly)
        {
            // The adapter supplies participants, claim groups and meeting sums.
            // hasQuestionForPledgers decides whether pawn (secured) sums are added into each
            // voting row and into the closing totals.
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            List<AssemblyParticipant> assemblyParticiapts = assembly.AssemblyParticipantList;
            bool hasQuestionForPledgers = assembly.ЕстьВопросыДляЗалоговыхКредиторов();

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();

            // An XML comment records which meeting date the list was built from. The elements that
            // follow have no common root, so the result is a fragment for a template to embed.
            output.AppendLine("<!-- Используются данные собрания от " + assembly.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assembly.АдресСобрания.AddressString))
            {
                // The address is escaped first, because AddXmlElement appends the value exactly as
                // given.
                AddXmlElement(output, xmldom, "address", GenerateValidXmlString(assembly.АдресСобрания.AddressString));
            }
            // The date uses a custom pattern of day, month name and year with a "г." suffix, and
            // the month name comes from the current culture.
            AddXmlElement(output, xmldom, "date", assembly.AssemblyDate.ToString("d MMMM yyyy г."));

            // includeIndex numbers the rows of counted creditors and notIncludeIndex numbers the
            // excluded rows. Both start at 1. claimSum, claimPercent and claimPresentPercent add
            // up only the included rows, for the totals written at the end.
            int includeIndex = 1, notIncludeIndex = 1;
            decimal claimSum = 0, claimPercent = 0, claimPresentPercent = 0;
            // Only voting participants outside any claim group are handled in this loop.
            // Participants with a group id array are written per group later.
            foreach (AssemblyParticipant aParticipant in assemblyParticiapts.Where(_ => _.CanVote).ToList())
            {
                if (aParticipant.ClaimGroupIdArray == null)
                {
                    // When pledger questions are on the agenda, a participant with any non-zero
                    // unsecured or pawn sum is written once as included, with both sums combined
                    // into one figure.
                    if (hasQuestionForPledgers)
                    {
                        if (aParticipant.ClaimSum != decimal.Zero || aParticipant.ClaimPawnSum != decimal.Zero)
                        {
                            // When the unsecured ClaimSum is zero, the registry-based VotePercent
                            // is shown as the present percentage. Otherwise
                            // PresentVoteUnsecuredPercent is shown.
                            decimal presentVotePercent = aParticipant.ClaimSum == 0 ? aParticipant.VotePercent : aParticipant.PresentVoteUnsecuredPercent;
                            // Включен
                            AppendRepresentativeXml(ref output, ref includeIndex, xmldom, aParticipant,
                                    aParticipant.ClaimSum + aParticipant.ClaimPawnSum,
                                    aParticipant.ClaimPawnSum, aParticipant.ClaimSum,
                                    aParticipant.VotePercent,
                                    ((aParticipant.ClaimSum + aParticipant.ClaimPawnSum) / assembly.AssemblyPresentParticipantClaimSum),
                                    presentVotePercent,
                                    aParticipant.RepresentativeName,
                                    aParticipant.Document, forAssembly);
                            // The present share is the combined sum divided by the meeting's
                            // present claim sum. For example, 300 of a present total of 1200 adds
                            // 0.25. That divisor must be non-zero whenever a row is written here,
                            // since decimal division by zero throws.
                            claimSum += aParticipant.ClaimSum + aParticipant.ClaimPawnSum;
                            claimPresentPercent += (aParticipant.ClaimSum + aParticipant.ClaimPawnSum) / assembly.AssemblyPresentParticipantClaimSum;
                            claimPercent += aParticipant.VotePercent;
                        }
                    }
                    else
                    {
                        if (aParticipant.ClaimSum != decimal.Zero || aParticipant.ClaimPawnSum != decimal.Zero)
                        {
                            // Without pledger questions, a participant with a zero ClaimSum and a
                            // positive pawn sum appears only as an excluded row that shows its
                            // pawn sum.
                            if (aParticipant.ClaimSum == decimal.Zero && aParticipant.ClaimPawnSum > decimal.Zero)
                            {
                                // Не включен
                                AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, aParticipant,
                                    forAssembly, false, 1, decimal.Zero);
                            }
                            else
                            {
                                // Включен
                                AppendRepresentativeXml(ref output, ref includeIndex, xmldom, aParticipant,
                                        aParticipant.ClaimSum,
                                        aParticipant.ClaimPawnSum, aParticipant.ClaimSum,
                                        aParticipant.VoteUnsecuredPercent,
                                        (aParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum),
                                        aParticipant.PresentVoteUnsecuredPercent,
                                        aParticipant.RepresentativeName,
                                        aParticipant.Document, forAssembly);
                                // Included rows in this branch use the unsecured sum against the
                                // present unsecured claim sum. For example, a ClaimSum of 100 with
                                // a present unsecured total of 400 adds 0.25 to
                                // claimPresentPercent.
                                claimSum += aParticipant.ClaimSum;
                                claimPresentPercent += (aParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum);
                                claimPercent += aParticipant.VoteUnsecuredPercent;
                                // A participant with both sums positive gets a second, excluded
                                // row for the pawn part. For example, ClaimSum 100 and
                                // ClaimPawnSum 50 give an included row for 100 and an excluded row
                                // showing 50.
                                if (aParticipant.ClaimSum > decimal.Zero && aParticipant.ClaimPawnSum > decimal.Zero)
                                {
                                    // Не включен
                                    AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, aParticipant,
                                        forAssembly, false, 1, decimal.Zero);
                                }
                            }

                        }
                    }
                }
            }

            // The loop above skipped grouped participants, so this list drives their rows instead,
            // and their sums join the same running totals.
            List<AssemblyGroupClaim> assemblyClaimGroups = assembly.AssemblyGroupClaimList;
            // The indexes are passed by reference, so numbering inside the groups carries back
            // here. Participants that cannot vote continue after the group rows.
            AddClaimGroupIntoXml(ref output, xmldom, assembly, assemblyClaimGroups, assemblyParticiapts, ref includeIndex, ref notIncludeIndex, hasQuestionForPledgers, ref claimSum, ref claimPercent, ref claimPresentPercent);
            
            // Non-voting participants come last. Each gets an excluded row with its own pawn sum,
            // or a dash when that sum is zero, numbered after the excluded group rows.
            foreach (AssemblyParticipant aParticipant in assemblyParticiapts.Where(_ => !_.CanVote).ToList())
            {
                AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, aParticipant,
                                        forAssembly, false, 1, decimal.Zero);
            }

            // totalcreditorsum is always the full claim sum of all participants.
            // totalcreditorvotesum repeats it when pledger questions exist and uses the unsecured
            // total otherwise, matching the choice made for each row above.
            AddXmlElement(output, xmldom, "totalcreditorsum", Util.FormatCurrency(assembly.AssemblyParticipantClaimSum));
            AddXmlElement(output, xmldom, "totalcreditorvotesum", hasQuestionForPledgers ? Util.FormatCurrency(assembly.AssemblyParticipantClaimSum) : Util.FormatCurrency(assembly.AssemblyParticipantUnsecuredClaimSum));
            // creditorsum and the two percentages below come only from rows written as included,
            // individual and group alike.
            AddXmlElement(output, xmldom, "creditorsum", Util.FormatCurrency(claimSum));
            // Percentages use the invariant P3 pattern, and the decimal point is then swapped for
            // a comma. For example, 0.12345 formats as "12.345 %" and prints as "12,345 %".
            AddXmlElement(output, xmldom, "creditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", claimPercent).Replace(".", ","));
            AddXmlElement(output, xmldom, "presentcreditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", claimPresentPercent).Replace(".", ","));
            
            return output.ToString();
        }

        /// <summary>
        /// Добавить группы требований в XML представителей
        /// </summary>
        /// <param name="output"></param>
        /// <param name="xmldom"></param>
        /// <param name="assemblyAdapter"></param>
        /// <param name="assemblyClaimGroups"></param>
        /// <param name="assemblyParticiapts"></param>
        /// <param name="includeIndex"></param>
        /// <param name="notIncludeIndex"></param>
        /// <param name="естьВопросыДляЗалоговыхКредиторов"></param>
        /// <param name="суммаГолосующихПрисутствующих"></param>
        /// <param name="суммаГолосовОтРеестраГолосующих"></param>
        /// <param name="суммаГолосовПрисутствующих"></param>
        public void AddClaimGroupIntoXml(ref StringBuilder output, XmlDocument xmldom, AssemblyAdapter assemblyAdapter, List<AssemblyGroupClaim> assemblyClaimGroups, List<AssemblyParticipant> assemblyParticiapts, ref int includeIndex, ref int notIncludeIndex, bool естьВопросыДляЗалоговыхКредиторов,
                                          ref decimal суммаГолосующихПрисутствующих, ref decimal суммаГолосовОтРеестраГолосующих, ref decimal суммаГолосовПрисутствующих)
        {
            // Each group collects its members from the participant list. It then adds co-creditors
            // from AssemblyCoCoreditorParticipantList that carry the group id and are not already
            // present by ID, so no member is written twice.
            foreach (AssemblyGroupClaim group in assemblyClaimGroups)
            {
                List<AssemblyParticipant> groupParticipants = assemblyParticiapts.Where(_ => _.ClaimGroupIdArray != null && _.ClaimGroupIdArray.Contains(group.ID)).ToList();
                List<Guid> participantIds = groupParticipants.Select(_ => _.ID).ToList();
                List<AssemblyParticipant> absentSecured = assemblyAdapter.AssemblyCoCoreditorParticipantList.Where(_ => _.ClaimGroupIdArray != null && _.ClaimGroupIdArray.Contains(group.ID) && !participantIds.Contains(_.ID)).ToList();                
                groupParticipants.AddRange(absentSecured);
                // A group that cannot vote is written at the bottom of this method, entirely as
                // excluded rows showing the group's pawn sum.
                if (group.CanVote)
                {
                    if (естьВопросыДляЗалоговыхКредиторов)
                    {
                        if (group.ClaimSum > decimal.Zero || group.ClaimPawnSum > decimal.Zero)
                        {
                            // The present-percentage rule is the same as for individuals: a zero
                            // group ClaimSum falls back to the group's VotePercent.
                            decimal presentVotePercent = group.ClaimSum == 0 ? group.VotePercent : group.PresentVoteUnsecuredPercent;
                            int secondCounter = 0;
                            // The first non-empty document and the first non-empty representative
                            // name among the members are copied onto every member below. These are
                            // the same objects as in the caller's list, so the non-voting rows
                            // written afterwards in GenerateRepresentativeXmlDocument see the
                            // copied values.
                            string document = groupParticipants.Where(_ => !string.IsNullOrEmpty(_.Document)).Select(_ => _.Document).FirstOrDefault();
                            string representativeName = groupParticipants.Where(_ => !string.IsNullOrEmpty(_.RepresentativeName)).Select(_ => _.RepresentativeName).FirstOrDefault();
                            // Включен
                            foreach (AssemblyParticipant participant in groupParticipants)
                            {
                                participant.Document = document;
                                participant.RepresentativeName = representativeName;
                                // Every member gets its own row carrying the group's figures, name
                                // and document. creditors_count is the member count on the first
                                // row and 1 afterwards, so three members give 3, 1, 1. forAssembly
                                // is fixed to false, so every group row includes creditor_data.
                                AppendRepresentativeXml(ref output, ref includeIndex, xmldom, participant,
                                        group.ClaimSum + group.ClaimPawnSum,
                                        group.ClaimPawnSum, group.ClaimSum,
                                        group.VotePercent,
                                        ((group.ClaimSum + group.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum),
                                        presentVotePercent,
                                        group.RepresentativeName,
                                        group.Document, false, true, secondCounter == 0 ? groupParticipants.Count : 1);
                                secondCounter++;
                            }
                            // Totals are added once per group, not once per member row. A group of
                            // three members with a combined sum of 900 therefore adds 900 once.
                            суммаГолосующихПрисутствующих += group.ClaimSum + group.ClaimPawnSum;
                            суммаГолосовПрисутствующих += ((group.ClaimSum + group.ClaimPawnSum) / assemblyAdapter.AssemblyPresentParticipantClaimSum);
                            суммаГолосовОтРеестраГолосующих += group.VotePercent;
                        }
                    }
                    else
                    {
                        // Without pledger questions, a group that has only a pawn sum is written
                        // entirely as excluded rows showing that sum.
                        if (group.ClaimSum == decimal.Zero && group.ClaimPawnSum > decimal.Zero)
                        {
                            int secondCounter = 0;
                            foreach (AssemblyParticipant participant in groupParticipants)
                            {
                                // Не включен
                                AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, participant,
                                    false, true, secondCounter == 0 ? groupParticipants.Count : 1, group.ClaimPawnSum);
                                secondCounter++;
                            }
                        }
                        else
                        {
                            // Otherwise included rows use the group's unsecured figures. A group
                            // with both sums positive also gets a second full set of excluded rows
                            // for the pawn part.
                            if (group.ClaimSum > decimal.Zero || group.ClaimPawnSum > decimal.Zero)
                            {
                                int secondCounter = 0;
                                foreach (AssemblyParticipant participant in groupParticipants)
                                {
                                    // Включен
                                    AppendRepresentativeXml(ref output, ref includeIndex, xmldom, participant,
                                            group.ClaimSum,
                                            group.ClaimPawnSum, group.ClaimSum,
                                            group.VoteUnsecuredPercent,
                                            (group.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum),
                                            group.PresentVoteUnsecuredPercent,
                                            group.RepresentativeName,
                                            group.Document, false, true, secondCounter == 0 ? groupParticipants.Count : 1);
                                    secondCounter++;
                                }
                                суммаГолосующихПрисутствующих += group.ClaimSum;
                                // The present share divides the group's unsecured sum by the
                                // meeting's present unsecured claim sum, which must therefore be
                                // non-zero whenever this branch runs.
                                суммаГолосовПрисутствующих += (group.ClaimSum / assemblyAdapter.AssemblyPresentParticipantUnsecuredClaimSum);
                                суммаГолосовОтРеестраГолосующих += group.VoteUnsecuredPercent;                                
                                if (group.ClaimSum > decimal.Zero && group.ClaimPawnSum > decimal.Zero)
                                {
                                    // secondCounter is reset so that the first excluded row again
                                    // carries the member count, as the first included row did.
                                    secondCounter = 0;
                                    foreach (AssemblyParticipant participant in groupParticipants)
                                    {
                                        // Не включен
                                        AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, participant,
                                            false, true, secondCounter == 0 ? groupParticipants.Count : 1, group.ClaimPawnSum);
                                        secondCounter++;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    int secondCounter = 0;
                    foreach (AssemblyParticipant participant in groupParticipants)
                    {
                        // Не включен
                        AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, participant,
                            false, true, secondCounter == 0? groupParticipants.Count : 1, group.ClaimPawnSum);
                        secondCounter++;
                    }
                }
            }
        }

        /// <summary>
        /// Сгенерировать xml узла представителя
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="claimSum"></param>
        /// <param name="unsecuredClaimSum"></param>
        /// <param name="claimVoteSum"></param>
        /// <param name="votePercent"></param>
        /// <param name="presnetPercent"></param>
        /// <param name="presentVotePercent"></param>
        /// <param name="representativeName"></param>
        /// <param name="document"></param>
        /// <param name="forAssembly"></param>
        /// <param name="isGroupClaim"></param>
        /// <param name="creditorsCount"></param>
        private void AppendRepresentativeXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person,
                                    decimal claimSum, decimal unsecuredClaimSum, decimal claimVoteSum,
                                    decimal votePercent, decimal presnetPercent, decimal presentVotePercent,
                                    string representativeName, string document, bool forAssembly, bool isGroupClaim = false, int creditorsCount = 1)
        {
            // Writes one included row. parcel is the caller's running include index and goes up by
            // one after each row, so consecutive calls give 1, 2, 3. The trailing <include />
            // element marks these rows; excluded rows lack it.
            output.AppendLine("<representative>");
            // The group flag and member count let the template join the rows that belong to one
            // claim group.
            AddXmlElement(output, xmldom, "is_group_claim", isGroupClaim.ToString());
            AddXmlElement(output, xmldom, "creditors_count", creditorsCount.ToString());
            AddXmlElement(output, xmldom, "name", GenerateValidXmlString(representativeName));
            AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(document));
            AddXmlElement(output, xmldom, "status", person.Status);
            AddXmlElement(output, xmldom, "contact_id", person.ID.ToString());
            // creditor_data, which is the passport or address text from
            // GetCreditorDataForNonRegistered, is added only when the list is not for the meeting
            // form.
            if (!forAssembly)
            {
                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(GetCreditorDataForNonRegistered(person)));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            AddXmlElement(output, xmldom, "registrationTime", person.RegistrationTime);
            AddXmlElement(output, xmldom, "number_included", parcel.ToString());
            AddXmlElement(output, xmldom, "number_notincluded", "0");
            // The fifth argument goes to claim_sum, the sixth to secured_claim_sum and the seventh
            // to unsecured_claim_sum. Callers pass the pawn sum as the sixth and the unsecured sum
            // as the seventh.
            AddXmlElement(output, xmldom, "claim_sum", Util.FormatCurrency(claimSum));
            AddXmlElement(output, xmldom, "secured_claim_sum", Util.FormatCurrency(unsecuredClaimSum));
            AddXmlElement(output, xmldom, "unsecured_claim_sum", Util.FormatCurrency(claimVoteSum));
            // Each percentage gets as many decimals as GetStrFormat needs to show a non-zero
            // value, and then its decimal point becomes a comma.
            AddXmlElement(output, xmldom, "vote_percent", string.Format(CultureInfo.InvariantCulture, GetStrFormat(votePercent), votePercent).Replace(".", ","));
            AddXmlElement(output, xmldom, "present_vote_percent", string.Format(CultureInfo.InvariantCulture, GetStrFormat(presnetPercent), presnetPercent).Replace(".", ","));
            AddXmlElement(output, xmldom, "unsecured_present_vote_percent", string.Format(CultureInfo.InvariantCulture, GetStrFormat(presentVotePercent), presentVotePercent).Replace(".", ","));
            // This percentage is taken from the person, not from the arguments, so group rows show
            // each member's own unsecured share.
            AddXmlElement(output, xmldom, "unsecured_vote_percent", string.Format(CultureInfo.InvariantCulture, GetStrFormat(person.VoteUnsecuredPercent), person.VoteUnsecuredPercent).Replace(".", ","));
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Сгенерировать xml узла представителей
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="forAssembly"></param>
        /// <param name="isGroupClaim"></param>
        /// <param name="creditorsCount"></param>
        /// <param name="claimPawnSum"></param>
        private void AppendRepresentativeXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person,
                                    bool forAssembly, bool isGroupClaim = false, int creditorsCount = 1, decimal claimPawnSum = decimal.Zero)
        {
            // Writes one excluded row. parcel is the running excluded index, number_included is
            // fixed at "0", and no <include /> element is written.
            output.AppendLine("<representative>");
            AddXmlElement(output, xmldom, "is_group_claim", isGroupClaim.ToString());
            AddXmlElement(output, xmldom, "creditors_count", creditorsCount.ToString());
            AddXmlElement(output, xmldom, "registrationTime", person.RegistrationTime);
            AddXmlElement(output, xmldom, "name", GenerateValidXmlString(person.RepresentativeName));
            AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(person.Document));
            AddXmlElement(output, xmldom, "status", person.Status);
            AddXmlElement(output, xmldom, "contact_id", person.ID.ToString());
            if (!forAssembly)
            {
                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(GetCreditorDataForNonRegistered(person)));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            AddXmlElement(output, xmldom, "number_included", "0");
            AddXmlElement(output, xmldom, "number_notincluded", parcel.ToString());
            // Group rows show the amount passed in; individual rows show the person's own pawn
            // sum. A zero amount prints an em dash instead of a currency value.
            decimal sum = isGroupClaim ? claimPawnSum : person.ClaimPawnSum;
            AddXmlElement(output, xmldom, "claim_sum", sum == 0 ? "—" : Util.FormatCurrency(sum));
            AddXmlElement(output, xmldom, "vote_percent", "—");
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Получить список вопросов
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetQuestionList(Guid manProcID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string without loading anything.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }

            StringBuilder output = new StringBuilder();

            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            // Produces a three-column block for each section: question, an empty spacer cell and
            // the decision. Each section's header cell is appended without a surrounding <tr>.
            if (assembly.ОсновныеВопросы != null)
            {
                output.Append("<td colspan=\"3\" align=\"center\">Основные вопросы</td>");
                int counterMainIssue = 0;
                foreach (AgendaItem item in assembly.ОсновныеВопросы)
                {
                    counterMainIssue++;
                    output.Append("<tr>");
                    output.Append("<td>");
                    // Main questions use номерВсписке when present and otherwise their position in
                    // the main list.
                    output.Append(string.IsNullOrEmpty(item.номерВсписке) ? counterMainIssue.ToString() : item.номерВсписке);
                    output.Append(". ");
                    output.Append(item.названиеВопроса);
                    output.Append("</td>");
                    output.Append("<td>&#xA0;</td>");
                    output.Append("<td>");
                    if (item.вопросБезГолосования)
                    {
                        output.Append("По данному вопросу голосование не проводилось");
                    }
                    else
                    {
                        output.Append(item.принятоеРешение);
                    }
                    output.Append("</td>");
                    output.Append("</tr>");
                }
            }

            if (assembly.ДополнительныеВопросы != null)
            {
                // The additional section appears only if at least one additional question is
                // included. Those questions are numbered by position among included ones.
                if (assembly.ДополнительныеВопросы.Count(_ => _.включенВповестку) > 0)
                {
                    output.Append("<td colspan=\"3\" align=\"center\">Дополнительные вопросы</td>");
                    int coountAdditionalIssue = 1;
                    foreach (AgendaItem aditem in assembly.ДополнительныеВопросы.Where(_ => _.включенВповестку))
                    {
                        output.Append("<tr>");
                        output.Append("<td>");
                        output.Append(coountAdditionalIssue);
                        output.Append(". ");
                        output.Append(aditem.названиеВопроса);
                        output.Append("</td>");
                        output.Append("<td>&#xA0;</td>");
                        output.Append("<td>");

                        if (aditem.вопросБезГолосования)
                        {
                            output.Append("По данному вопросу голосование не проводилось");
                        }
                        else
                        {
                            output.Append(aditem.принятоеРешение);
                        }

                        output.Append("</td>");
                        output.Append("</tr>");

                        coountAdditionalIssue++;
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Получить пункты повестки
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="deptorID"></param>
        /// <param name="managerID"></param>
        /// <param name="procedureID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetAgendaPoints(Guid manProcID, Guid deptorID, Guid managerID, Guid procedureID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            // The meeting type drives the vote-basis text and the report wording. The manager
            // name, debtor name, debtor row and nominative manager title are loaded once before
            // the loop.
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            int issueCounter = 0;
            string pollManager = GetPollManager(manProcID);
            string debtorName = DeptorBO.GetDeptorName(deptorID);
            DeptorDS.DeptorRow deptorRow = DeptorBO.GetById(deptorID).Deptor[0];

            // ManagerTitleController.GetTitle is given row [0] of the procedure looked up by
            // manProcID, so that row must exist.
            string managerTitle = ManagerTitleController.GetTitle(
                ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure[0], Padezh.Nominative, true, true, true);

            // Only main questions included in the agenda produce paragraphs. Excluded ones are
            // skipped and do not move issueCounter.
            foreach (AgendaItem item in assembly.ОсновныеВопросы)
            {
                if (item.включенВповестку)
                {
                    // A question without voting prints a speaker paragraph. Report questions
                    // recognised by their title prefix also get a sentence about the report; any
                    // other title leaves reportText empty.
                    if (item.вопросБезГолосования)
                    {
                        string reportText = "";

                        // Prefixes are tested in order and the first match wins. Both spellings,
                        // "Отчет" and "Отчёт", are accepted only for this first report wording.
                        if (item.названиеВопроса.StartsWith("Отчет конкурсного управляющего")
                            || item.названиеВопроса.StartsWith("Отчёт конкурсного управляющего"))
                        {
                            reportText = managerTitle + " ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры конкурсного производства в отношении " +
                                debtorName + " и приложенными к нему материалами. ";
                        }
                        else
                        if (item.названиеВопроса.StartsWith("Отчет временного управляющего"))
                        {
                            reportText = managerTitle + " ознакомил присутствующих с отчетом временного управляющего " +
                                debtorName + " и приложенными к нему материалами. ";
                        }
                        else
                        if (item.названиеВопроса.StartsWith("Отчет внешнего управляющего"))
                        {
                            reportText = managerTitle + " ознакомил присутствующих с отчетом внешнего управляющего " +
                                debtorName + " и приложенными к нему материалами. ";
                        }
                        else
                        if (item.названиеВопроса.StartsWith("Отчет финансового управляющего")
                            && procedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)))
                        {
                            reportText = managerTitle + " ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры реструктуризации долгов в отношении " +
                                ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Genitive, deptorRow.sex == false)
                                + " и приложенными к нему материалами. ";
                        }
                        else
                        if (item.названиеВопроса.StartsWith("Отчет финансового управляющего")
                            && procedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)))
                        {
                            reportText = managerTitle + " ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры реализации имущества в отношении " +
                                ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Genitive, deptorRow.sex == false)
                                + " и приложенными к нему материалами. ";
                        }
                        else
                        if (item.названиеВопроса.StartsWith("Отчет финансового управляющего")
                            && assemblyType == AssemblyType.Creditors
                                && !assembly.IsAbsentee
                            && procedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)))
                        {
                            reportText = "Финансовый управляющий ознакомил присутствующих с отчетом о своей деятельности и о ходе проведения процедуры реализации имущества в отношении " +
                                ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Genitive, deptorRow.sex == false)
                                + " и приложенными к нему материалами. ";
                        }

                        // The number printed here is номерВсписке as stored, with no counter
                        // fallback, unlike voted questions.
                        output
                        .Append("<p>")
                        .Append("<b>По вопросу №")
                        .Append(item.номерВсписке)
                        .Append("</b> повестки дня ")
                        .Append(GetVMS("выступил", managerID))
                        .Append(pollManager)
                        .Append(".</p>")
                        .Append("<p>")
                        .Append(reportText)
                        .Append("По данному вопросу голосование не проводилось. </p>");
                    }
                    else
                    {
                        // issueCounter counts only voted questions, so a fallback number skips
                        // questions without voting. For example, a voted question following one
                        // no-vote question, both without stored numbers, prints 1.
                        issueCounter++;
                        // voteCalcText states the basis of the count. It depends on the meeting
                        // type, the calculation type and whether secured votes are counted.
                        string voteCalcText = GetCPTR(assemblyType, item.типРасчетаГолосов, item.учетГолосовЗалогКредиторов);

                        // When no formal wording exists, the question title is quoted as the
                        // decision put to the vote.
                        output
                        .Append("<p>")
                        .Append("<b>По вопросу №")
                        .Append(string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке)
                        .Append("</b> повестки дня ")
                        .Append(GetVMS("выступил", managerID))
                        .Append(pollManager)
                        .Append(".</p>")
                        .Append("<p>")
                        .Append("Формулировка решения, поставленного на голосование: <b>«")
                        .Append(string.IsNullOrEmpty(item.формулировкаРешения) ? item.названиеВопроса : item.формулировкаРешения)
                        .Append("»</b>")
                        .Append("</p>")
                        .Append("<p>" + pollManager + GetVMS(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                        .Append("<p>" + voteCalcText + "</p>")
                        .Append("<p>")
                        .Append("<b>Голосовали:</b> <br/>");

                        // The vote block depends on the bulletin type. Any other type writes
                        // nothing between "Голосовали:" and the invalid-bulletin sentence.
                        switch (item.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType, ref output);
                                break;
                            case BulletinTypes.Bulletin2:
                                AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(item, assemblyType, ref output);
                                break;
                            case BulletinTypes.Bulletin3:
                                AppendCommitmentsForCommittees(item, ref output);
                                break;
                            case BulletinTypes.Bulletin4:
                                AppendCommitmentsForVoteCandidatesInCommittee(item, ref output);
                                break;
                        }

                        // The invalid-bulletin sentence follows the vote block inside the
                        // paragraph opened before "Голосовали:", and the decision line closes that
                        // paragraph.
                        AppendCountNotValidBulletinsIntoXml(output, item, assembly, item.типБюллетеня);
                        output.Append("<b>Решили: ")
                            .Append(item.принятоеРешение)
                            .Append("</b></p>");
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Получить пункты повестки собрания, проводившегося в форме заочного голосования
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetAgendaAbsenteePoints(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            int issueCounter = 0;
            string pollManager = GetPollManager(manProcID);

            foreach (AgendaItem item in assembly.ОсновныеВопросы)
            {
                if (item.включенВповестку)
                {
                    if (item.вопросБезГолосования)
                    {
                        // reportText is never filled in this absentee version, so questions
                        // without voting get only the speaker paragraph and the fixed sentence.
                        string reportText = "";

                        output
                        .Append("<p>")
                        .Append("<b>По вопросу №")
                        .Append(item.номерВсписке)
                        .Append("</b> повестки дня ")
                        .Append(GetVMS("выступил", managerID))
                        .Append(pollManager)
                        .Append(".</p>")
                        .Append("<p>")
                        .Append(reportText)
                        .Append("По данному вопросу голосование не проводилось. </p>");
                    }
                    else
                    {
                        issueCounter++;

                        // Each voted question opens a paragraph with a heavy top border, which
                        // separates the questions in the printed result.
                        output
                        .Append("<p border='1' style='border-top: 1.5pt solid black'>")
                        .Append("Результаты голосования по <span style='font-size:12pt'><b>вопросу №")
                        .Append(string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке)
                        .Append("</b></span> повестки дня собрания кредиторов: </p>")
                        .Append("<p>")
                        .Append("<b>Формулировка решения, поставленного на голосование: «")
                        .Append(string.IsNullOrEmpty(item.формулировкаРешения) ? item.названиеВопроса : item.формулировкаРешения)
                        .Append("»</b>")
                        .Append("</p>")
                        .Append("<p>")
                        .Append("<b>Голосовали:</b> <br/>");

                        switch (item.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType, ref output);
                                break;
                            case BulletinTypes.Bulletin2:
                                AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(item, assemblyType, ref output);
                                break;
                            case BulletinTypes.Bulletin3:
                                AppendCommitmentsForCommittees(item, ref output);
                                break;
                            case BulletinTypes.Bulletin4:
                                AppendCommitmentsForVoteCandidatesInCommittee(item, ref output);
                                break;
                        }

                        AppendCountNotValidBulletinsIntoXml(output, item, assembly, item.типБюллетеня);

                        // The bottom-border paragraph is opened only when issueCounter equals the
                        // number of main questions. issueCounter counts voted included questions
                        // only: with four main questions of which one is without voting, it stops
                        // at 3 and this branch is not taken.
                        if (issueCounter == assembly.ОсновныеВопросы.Count)
                        {
                            output.Append("</p><p border='1' style='border-bottom: 1.5pt solid black'>");
                        }

                        output.Append("<b>Решили: ")
                            .Append(item.принятоеРешение)
                            .Append("</b></p>");
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Получить повестку собрания для работников, бывших ранее
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetAgendaWorkerPoints(Guid manProcID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            int issueCounter = 0;
            string pollManager = GetPollManager(manProcID);

            // Worker meetings have no branch for questions without voting: every included question
            // is printed with a vote block, and issueCounter counts all included questions.
            foreach (AgendaItem item in assembly.ОсновныеВопросы)
            {
                if (item.включенВповестку)
                {
                    issueCounter++;
                    output
                    .Append("<p border='1' style='border-top: 1.5pt solid black'>")
                    .Append("Результаты голосования по <span style='font-size:12pt'><b>вопросу №")
                    .Append(string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке)
                    .Append("</b></span> повестки дня собрания работников, бывших работников: </p>")
                    .Append("<p>")
                    .Append("<b>Формулировка решения, поставленного на голосование: «")
                    .Append(string.IsNullOrEmpty(item.формулировкаРешения) ? item.названиеВопроса : item.формулировкаРешения)
                    .Append("»</b>")
                    .Append("</p>")
                    .Append("<p>")
                    .Append("<b>Голосовали:</b> <br/>");

                    // Only the fixed and multi-variant bulletins have worker versions. Both
                    // receive the absentee flag, the worker count and the registered count, which
                    // they use to compute head-count percentages.
                    switch (item.типБюллетеня)
                    {
                        case BulletinTypes.Bulletin1:
                            AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType,
                                assembly.IsAbsentee, assembly.КоличествоРаботников, assembly.КоличествоЗарегистрированных, ref output);
                            break;
                        case BulletinTypes.Bulletin2:
                            AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(item, assemblyType,
                                assembly.IsAbsentee, assembly.КоличествоРаботников, assembly.КоличествоЗарегистрированных, ref output);
                            break;
                    }

                    AppendCountNotValidBulletinsIntoXml(output, item, assembly, item.типБюллетеня);

                    // The bottom border is reached when every main question is included, since
                    // only included questions advance issueCounter.
                    if (issueCounter == assembly.ОсновныеВопросы.Count)
                    {
                        output.Append("<p border='1' style='border-bottom: 1.5pt solid black'>");
                    }

                    output.Append("<b>Решили: ")
                        .Append(item.принятоеРешение)
                        .Append("</b></p>");
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Проверка, что в повестке собрания есть вопрос о продлении процедуры реализации имущества
        /// </summary>
        /// <param name="assemblyRow"></param>
        /// <returns></returns>
        public bool GetAssemblyForContinueRI(AssemblyDS.AssemblyRow assemblyRow)
        {
            // This overload builds the adapter from a row that is already loaded instead of an id.
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyRow);
            // The title must match exactly, including case and spacing. Every question in Вопросы
            // is checked, whether or not it is included in the agenda.
            if (assembly.Вопросы.Any(_ => _.названиеВопроса == "Продление процедуры реализации имущества"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Проверка, что в повестке собрания есть вопрос о комитете кредиторов
        /// </summary>
        /// <param name="assemblyRow"></param>
        /// <returns></returns>
        public bool GetAssemblyWithQuestionAboutCommCreditors(AssemblyDS.AssemblyRow assemblyRow)
        {
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyRow);
            // Returns true for an exact match on the title for electing committee members. It also
            // returns true for the formation question, but only when its decision text equals the
            // forming decision exactly.
            if (assembly.Вопросы.Any(_ => _.названиеВопроса == "Избрание членов комитета кредиторов" ||
            (_.названиеВопроса == "Образование комитет кредиторов" && _.принятоеРешение == "Образовать комитет кредиторов")))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Добавляет в xml результаты голосования по вопросу с фиксированными вариантами ответа (ЗА, ПРОТИВ, ВОЗДЕРЖАЛИСЬ)
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="assemblyType"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(AgendaItem agendaItem, AssemblyType assemblyType, ref StringBuilder output)
        {
            // Without variants, the method writes a blank form with underscore lines for each of
            // the three answers, to be filled in by hand.
            if (agendaItem.ВариантыГолосования != null)
            {
                // voteType is appended only to rows whose parsed vote percentage is positive.
                string voteType = GetVT(assemblyType, agendaItem.типРасчетаГолосов);

                foreach (VoteResult item in agendaItem.ВариантыГолосования)
                {
                    // Answers are matched by the exact values "yes", "no" and "absent". A variant
                    // with any other value prints nothing.
                    if (item.ЗначениеОтвета == "yes")
                    {
                        // Committee meetings print a head count with the noun in the matching
                        // form. The comparison is textual: only exactly "1" takes "голос", and "2"
                        // to "4" take "голоса". Any other text, such as "21" or "0", takes
                        // "голосов".
                        if (assemblyType == AssemblyType.Committee)
                        {
                            output.Append(string.Format("«ЗА»&#xA0;— {0}", item.КоличествоГолосов));
                            if (item.КоличествоГолосов == "1")
                            {
                                output.Append(" голос<br/>");
                            }
                            else if (item.КоличествоГолосов == "2" ||
                                item.КоличествоГолосов == "3" ||
                                item.КоличествоГолосов == "4")
                            {
                                output.Append(" голоса<br/>");
                            }
                            else
                            {
                                output.Append(" голосов<br/>");
                            }
                        }
                        else
                        {
                            // For other meetings, the rows form a table that is opened only in the
                            // "yes" branch and closed only in the "absent" branch. The markup is
                            // therefore balanced when both answers are present in the list.
                            output.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr>");
                            decimal itemVotes;
                            // КоличествоГолосов holds the percentage as text. TryParse leaves
                            // itemVotes at 0 when the text cannot be parsed, which drops the
                            // vote-basis phrase from the row.
                            decimal.TryParse(item.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out itemVotes);
                            // ТребованияСумма is parsed strictly with the invariant culture, so
                            // non-numeric text makes decimal.Parse throw. The amount is formatted
                            // and split into roubles and kopecks by GetCTS. A dot in the percent
                            // text becomes a comma, so "12.5" prints as "12,5".
                            if (itemVotes > 0)
                                output.Append(string.Format("<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ","),
                                    voteType));
                            else
                                output.Append(string.Format("<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ",")));
                            output.Append("</tr>");
                        }
                    }
                    // The "no" row has the same layout as "yes" but is a complete row of its own,
                    // inside the table opened by "yes".
                    if (item.ЗначениеОтвета == "no")
                    {
                        if (assemblyType == AssemblyType.Committee)
                        {
                            output.Append(string.Format("«ПРОТИВ»&#xA0;— {0}", item.КоличествоГолосов));
                            if (item.КоличествоГолосов == "1")
                            {
                                output.Append(" голос<br/>");
                            }
                            else if (item.КоличествоГолосов == "2" ||
                                item.КоличествоГолосов == "3" ||
                                item.КоличествоГолосов == "4")
                            {
                                output.Append(" голоса<br/>");
                            }
                            else
                            {
                                output.Append(" голосов<br/>");
                            }
                        }
                        else
                        {
                            decimal itemVotes;
                            decimal.TryParse(item.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out itemVotes);
                            if (itemVotes > 0)
                                output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td></tr>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ","),
                                    voteType));
                            else
                                output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td></tr>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ",")));
                        }
                    }
                    // The "absent" row also closes the table after its cells.
                    if (item.ЗначениеОтвета == "absent")
                    {
                        if (assemblyType == AssemblyType.Committee)
                        {
                            output.Append(string.Format("«ВОЗДЕРЖАЛИСЬ»&#xA0;— {0}", item.КоличествоГолосов));
                            if (item.КоличествоГолосов == "1")
                            {
                                output.Append(" голос<br/>");
                            }
                            else if (item.КоличествоГолосов == "2" ||
                                item.КоличествоГолосов == "3" ||
                                item.КоличествоГолосов == "4")
                            {
                                output.Append(" голоса<br/>");
                            }
                            else
                            {
                                output.Append(" голосов<br/>");
                            }
                        }
                        else
                        {
                            decimal itemVotes;
                            decimal.TryParse(item.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out itemVotes);
                            if (itemVotes > 0)
                                output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> % {2}).</td></tr>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ","),
                                    voteType));
                            else
                                output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}</td><td width='50%' valign='top'>(<b>{1}</b> %).</td></tr>",
                                    GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                    item.КоличествоГолосов.Replace(".", ",")));
                            output.Append("</table>");
                        }
                    }
                }
            }
            else
            {
                // Committee blanks ask for head counts; other meeting types get money-amount and
                // percentage blanks inside one table.
                if (assemblyType == AssemblyType.Committee)
                {
                    output.Append("«ЗА»&#xA0;— ____ голосов<br/>");
                    output.Append("«ПРОТИВ»&#xA0;— ____ голосов<br/>");
                    output.Append("«ВОЗДЕРЖАЛИСЬ»&#xA0;— ____ голосов<br/>");
                }
                else
                {
                    output.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr><td align='right' width='10%'>«ЗА»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____ %).</td></tr>");
                    output.Append("<tr><td align='right' width='10%'>«ПРОТИВ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____%).</td></tr>");
                    output.Append("<tr><td align='right' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ руб. ____ коп.</td><td width='50%'>(____ %).</td></tr></table>");
                }
            }
        }

        /// <summary>
        /// Добавляет в xml результаты голосования по вопросу с несколькими вариантами решения
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="assemblyType"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(AgendaItem agendaItem, AssemblyType assemblyType, ref StringBuilder output)
        {
            // The table has a header row and then one row per variant, numbered from 1 in list
            // order.
            output.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            output.Append("<tr align=\"center\">")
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
            // Without variants, five empty rows are written for hand entry.
            if (agendaItem.ВариантыГолосования != null)
            {
                string voteType = GetVT(assemblyType, agendaItem.типРасчетаГолосов);
                int counter = 1;
                foreach (VoteResult item in agendaItem.ВариантыГолосования)
                {
                    output.Append("<tr>");
                    // For committees, the vote column shows a head count with the same textual
                    // noun-form rule as the fixed table. Other meetings show the claim amount and
                    // the percentage.
                    if (assemblyType == AssemblyType.Committee)
                    {
                        output.Append(string.Format("<td align=\"center\">{0}</td><td>&#xA0;{1}</td><td>&#xA0;{2} ",
                            counter.ToString(),
                            item.ЗначениеОтвета,
                            item.КоличествоГолосов));
                        if (item.КоличествоГолосов == "1")
                        {
                            output.Append(" голос</td>");
                        }
                        else if (item.КоличествоГолосов == "2" ||
                            item.КоличествоГолосов == "3" ||
                            item.КоличествоГолосов == "4")
                        {
                            output.Append(" голоса</td>");
                        }
                        else
                        {
                            output.Append(" голосов</td>");
                        }
                    }
                    else
                    {
                        decimal itemVotes;
                        decimal.TryParse(item.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out itemVotes);
                        // As in the fixed table, the vote-basis phrase appears only when the
                        // parsed percentage is positive.
                        if (itemVotes > 0)
                            output.Append(string.Format("<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2} (<b>{3}</b> % {4}).</td>",
                                counter.ToString(),
                                item.ЗначениеОтвета,
                                GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                item.КоличествоГолосов.Replace(".", ","),
                                voteType));
                        else
                            output.Append(string.Format("<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2} (<b>{3}</b> %).</td>",
                                counter.ToString(),
                                item.ЗначениеОтвета,
                                GetCTS(Util.FormatCurrency(decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                item.КоличествоГолосов.Replace(".", ",")));
                    }
                    output.Append("</tr>");
                    counter++;
                }
            }
            else
            {
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
            }
            output.Append("</table>");
        }

        /// <summary>
        /// Добавляет в xml результаты голосования работников, бывших работников по вопросу с фиксированными вариантами ответа
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="assemblyType"></param>
        /// <param name="absentee"></param>
        /// <param name="workersCount"></param>
        /// <param name="registeredCount"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(AgendaItem agendaItem, AssemblyType assemblyType, bool absentee, int workersCount, int registeredCount, ref StringBuilder output)
        {
            // typeOfCalc is the head-count denominator: all workers for an absentee meeting, and
            // registered attendees otherwise. It stays 0 when no variants exist.
            int typeOfCalc = 0;
            if (agendaItem.ВариантыГолосования != null)
            {
                string typeOfCalcStr = string.Empty;
                if (absentee)
                {
                    typeOfCalcStr = "от общего числа голосов работников, бывших работников должника";
                    typeOfCalc = workersCount;
                }
                else
                {
                    typeOfCalcStr = "от числа голосов работников, бывших работников должника, присутствующих на собрании";
                    typeOfCalc = registeredCount;
                }

                // The percentage for each answer is votes / denominator * 100. For example, 3
                // votes with 12 registered give 25. A denominator of 0 prints 0 without dividing,
                // and a non-numeric vote count makes Decimal.Parse throw.
                foreach (VoteResult item in agendaItem.ВариантыГолосования)
                {
                    if (item.ЗначениеОтвета == "yes")
                    {
                        // The "yes" branch opens the table and the "absent" branch closes it, as
                        // in the creditors version.
                        output.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr>");
                        output.Append(string.Format("<td align='right' valign='top' width='10%'>«ЗА»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}",
                            item.КоличествоГолосов));
                        // The noun form is chosen by exact text: "1", then "2" to "4", then
                        // everything else.
                        if (item.КоличествоГолосов == "1")
                        {
                            output.Append(" голос</td>");
                        }
                        else if (item.КоличествоГолосов == "2" ||
                            item.КоличествоГолосов == "3" ||
                            item.КоличествоГолосов == "4")
                        {
                            output.Append(" голоса</td>");
                        }
                        else
                        {
                            output.Append(" голосов</td>");
                        }
                        output.Append(string.Format("<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr>",
                            Util.FormatCurrency(typeOfCalc == 0 ? 0m : Decimal.Parse(item.КоличествоГолосов, CultureInfo.InvariantCulture) / typeOfCalc * 100),
                            typeOfCalcStr));
                    }
                    if (item.ЗначениеОтвета == "no")
                    {
                        // Like the "yes" branch, this row is wrapped in a "<tr>" tag. The
                        // closing "</tr>" comes from the percent cell below.
                        output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ПРОТИВ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}",
                            item.КоличествоГолосов));
                        if (item.КоличествоГолосов == "1")
                        {
                            output.Append(" голос</td>");
                        }
                        else if (item.КоличествоГолосов == "2" ||
                            item.КоличествоГолосов == "3" ||
                            item.КоличествоГолосов == "4")
                        {
                            output.Append(" голоса</td>");
                        }
                        else
                        {
                            output.Append(" голосов</td>");
                        }
                        output.Append(string.Format("<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr>",
                            Util.FormatCurrency(typeOfCalc == 0 ? 0m : Decimal.Parse(item.КоличествоГолосов, CultureInfo.InvariantCulture) / typeOfCalc * 100),
                            typeOfCalcStr));
                    }
                    if (item.ЗначениеОтвета == "absent")
                    {
                        output.Append(string.Format("<tr><td align='right' valign='top' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' valign='top' width='5%'>&#151;</td><td align='center' valign='top' width='20%'>{0}",
                            item.КоличествоГолосов));
                        if (item.КоличествоГолосов == "1")
                        {
                            output.Append(" голос</td>");
                        }
                        else if (item.КоличествоГолосов == "2" ||
                            item.КоличествоГолосов == "3" ||
                            item.КоличествоГолосов == "4")
                        {
                            output.Append(" голоса</td>");
                        }
                        else
                        {
                            output.Append(" голосов</td>");
                        }
                        output.Append(string.Format("<td width='50%' valign='top'>(<b>{0}</b> % {1}).</td></tr></table>",
                            Util.FormatCurrency(typeOfCalc == 0 ? 0m : Decimal.Parse(item.КоличествоГолосов, CultureInfo.InvariantCulture) / typeOfCalc * 100),
                            typeOfCalcStr));
                    }
                }
            }
            else
            {
                // Blank form for hand entry, with head-count and percentage placeholders.
                output.Append("<table width='100%' cellpadding='0' cellspacing='0'><tr><td align='right' width='10%'>«ЗА»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr>");
                output.Append("<tr><td align='right' width='10%'>«ПРОТИВ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr>");
                output.Append("<tr><td align='right' width='10%'>«ВОЗДЕРЖАЛИСЬ»</td><td align='right' width='5%'>&#151;</td><td align='center' width='20%'>____ голосов</td><td width='50%'>(____ %).</td></tr></table>");
            }
        }

        /// <summary>
        /// Добавляет в xml результаты голосования работников, бывших работников по вопросу с несколькими вариантами решения
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="assemblyType"></param>
        /// <param name="absentee"></param>
        /// <param name="workersCount"></param>
        /// <param name="registeredCount"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(AgendaItem agendaItem, AssemblyType assemblyType, bool absentee, int workersCount, int registeredCount, ref StringBuilder output)
        {
            // The header row is followed by one row per variant, numbered from 1.
            output.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            output.Append("<tr align=\"center\">")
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
            if (agendaItem.ВариантыГолосования != null)
            {
                int typeOfCalc = 0;
                string typeOfCalcStr = string.Empty;
                // The denominator is chosen as in the fixed version: registered attendees for an
                // in-person meeting and all workers for an absentee one.
                if (!absentee)
                {
                    typeOfCalcStr = "от числа голосов работников, бывших работников должника, присутствующих на собрании";
                    typeOfCalc = registeredCount;
                }
                else
                {
                    typeOfCalcStr = "от общего числа голосов работников, бывших работников должника";
                    typeOfCalc = workersCount;
                }

                int counter = 1;
                foreach (VoteResult item in agendaItem.ВариантыГолосования)
                {
                    output.Append("<tr>");
                    // The vote cell starts with the head count, and the noun form and percentage
                    // are appended below before the cell is closed.
                    output.Append(string.Format("<td align=\"center\" valign='top'>{0}</td><td valign='top'>&#xA0;{1}</td><td valign='top'>&#xA0;{2}",
                        counter.ToString(),
                        item.ЗначениеОтвета,
                        item.КоличествоГолосов));
                    if (item.КоличествоГолосов == "1")
                    {
                        output.Append(" голос ");
                    }
                    else if (item.КоличествоГолосов == "2" ||
                        item.КоличествоГолосов == "3" ||
                        item.КоличествоГолосов == "4")
                    {
                        output.Append(" голоса ");
                    }
                    else
                    {
                        output.Append(" голосов ");
                    }

                    // The cell opened in the format above is closed before "</tr>".
                    output.Append(string.Format("(<b>{0} %</b> {1})</td>",
                                Util.FormatCurrency(typeOfCalc == 0 ? 0m : Decimal.Parse(item.КоличествоГолосов, CultureInfo.InvariantCulture) / typeOfCalc * 100),
                                typeOfCalcStr));
                    output.Append("</tr>");

                    counter++;
                }
            }
            else
            {
                // Five empty rows serve as a blank for hand entry.
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
            }
            output.Append("</table>");
        }

        /// <summary>
        /// Добавляет в xml результаты голосования о количественном составе комитета кредиторов
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForCommittees(AgendaItem agendaItem, ref StringBuilder output)
        {
            // Общий формат
            output.Append("<table border=\"1\" width=\"70%\" cellpadding=\"3\" align=\"center\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            // The table lists committee sizes with the claim amount and percentage voted for each
            // size.
            output.Append("<tr align=\"center\">")
                .Append("<td width=\"40%\" align=\"center\">")
                .Append("<b>Количественный состав комитета кредиторов</b>")
                .Append("</td>")
                .Append("<td width=\"60%\" align=\"center\" valign='top'>")
                .Append("<b>ЗА</b>")
                .Append("</td>")
                .Append("</tr>");
            if (agendaItem.ВариантыГолосования != null)
            {
                // Only two calculation types are told apart here. Any text other than the
                // present-attendees type uses the registry wording.
                string voteType = string.Empty;
                if (agendaItem.типРасчетаГолосов == "От числа присутствующих на собрании")
                {
                    voteType = "от числа голосов конкурсных кредиторов и уполномоченных органов, принявших участие в собрании";
                }
                else
                {
                    voteType = "от числа голосов конкурсных кредиторов и уполномоченных органов требования которых включены в реестр требований кредиторов";
                }

                foreach (VoteResult item in agendaItem.ВариантыГолосования)
                {
                    // Не выводим несуществующие варианты
                    if (item.НазваниеВарианта == "1" || item.НазваниеВарианта == "2")
                    {
                        continue;
                    }
                    // TryParse leaves itemVotes at 0 for unparsable text, which drops the
                    // vote-basis phrase.
                    decimal itemVotes;
                    decimal.TryParse(item.КоличествоГолосов.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out itemVotes);
                    // Rows with a positive percentage carry the vote-basis phrase; others show
                    // only the amount and the percentage.
                    if (itemVotes > 0)
                        output.Append("<tr><td align=\"center\" valign='top'>")
                            .Append(item.НазваниеВарианта)
                            .Append("</td><td valign='top'>")
                            .Append(string.Format("{0} (<b>{1}</b> % {2})",
                                GetCTS(Util.FormatCurrency(Decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                item.КоличествоГолосов.Replace(".", ","),
                                voteType
                            ))
                            .Append("</td></tr>");
                    else
                        output.Append("<tr><td align=\"center\" valign='top'>")
                            .Append(item.НазваниеВарианта)
                            .Append("</td><td valign='top'>")
                            .Append(string.Format("{0} (<b>{1}</b> %)",
                                GetCTS(Util.FormatCurrency(Decimal.Parse(item.ТребованияСумма, CultureInfo.InvariantCulture))),
                                item.КоличествоГолосов.Replace(".", ",")
                            ))
                            .Append("</td></tr>");
                }
            }
            else
            {
                // Without variants, the blank lists committee sizes 3 to 11 with empty vote cells.
                output.Append("<tr><td align=\"center\">3</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">4</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">5</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">6</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">7</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">8</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">9</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">10</td><td></td></tr>");
                output.Append("<tr><td align=\"center\">11</td><td></td></tr>");
            }
            output.Append("</table>");
        }

        /// <summary>
        /// Добавляет в xml результаты голосования за кандидатов в члены комитета кредиторов
        /// </summary>
        /// <param name="agendaItem"></param>
        /// <param name="output"></param>
        private void AppendCommitmentsForVoteCandidatesInCommittee(AgendaItem agendaItem, ref StringBuilder output)
        {
            output.Append("<table border=\"1\" width=\"100%\" cellpadding=\"3\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            output.Append("<tr align=\"center\">")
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
            // Candidate rows are written only when CandidateHeads exist and are not empty.
            // Otherwise four blank rows are written.
            if (agendaItem.ГолосованиеПоВопросу != null && agendaItem.ГолосованиеПоВопросу.CandidateHeads != null && agendaItem.ГолосованиеПоВопросу.CandidateHeads.Any())
            {
                int count = 0;
                foreach (CandidateHead item in agendaItem.ГолосованиеПоВопросу.CandidateHeads)
                {
                    count++;
                    decimal valuee;
                    // Commas in the vote count become dots before invariant parsing, so "12,5" and
                    // "12.5" both give 12.5, and unparsable text gives 0. The value is then passed
                    // through Util.FormatCurrency and GetCTS, so it prints in the
                    // roubles-and-kopecks form.
                    decimal.TryParse(item.VoteCount.ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out valuee);
                    output.Append("<tr><td>").Append(count.ToString()).Append("</td>")
                        .Append("<td>").Append(item.CandidateName).Append("</td>")
                            .Append("<td>").Append(item.CreditorName).Append("</td>")
                                .Append("<td align=\"right\">").Append(GetCTS(Util.FormatCurrency(valuee))).Append("</td></tr>");
                }
            }
            else
            {
                output.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                output.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
            }
            output.Append("</table>");
        }

        /// <summary>
        /// Splits an amount at dots and commas into rouble and kopeck text. For example, "1500.75"
        /// gives "1500 руб. 75 коп.", and a value with no separator gets "00 коп.". Only the first
        /// two parts of the split are used.
        /// </summary>
        private string GetCTS(string value)
        {
            string result = string.Empty;
            string[] outStr = value.Split(new char[] { '.', ',' });
            if (outStr.Length == 0 || value.Length == 0)
            {
                result = "____ руб. ____ коп.";
            }
            if (outStr.Length == 1)
            {
                result = string.Format("{0} руб. 00 коп.", outStr[0]);
            }
            if (outStr.Length >= 2)
            {
                result = string.Format("{0} руб. {1} коп.", outStr[0], outStr[1]);
            }
            return result;
        }

        /// <summary>
        /// Получить повестку собрания с заявками
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            string pollManager = GetPollManager(manProcID);

            // Applications (Заявки) are printed first. Each uses the fixed bulletin table, and its
            // invalid bulletins are judged as for Bulletin1, that is by a "discard" answer.
            if (assembly.Заявки.Count > 0)
            {
                foreach (AgendaItem item in assembly.Заявки)
                {
                    string voteCalcText = GetCPTR(assemblyType, item.типРасчетаГолосов, item.учетГолосовЗалогКредиторов);
                    output
                    .Append("<p>Вопрос, поставленный на голосование: ")
                    .Append("<b>«" + item.названиеВопроса + "»</b></p>")
                    .Append("<p>" + pollManager + GetVMS(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                    .Append("<p>" + voteCalcText + "</p>")
                    .Append("<p><b>Голосовали:</b> <br/>");

                    AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType, ref output);

                    AppendCountNotValidBulletinsIntoXml(output, item, assembly, BulletinTypes.Bulletin1);

                    output.Append("<b>Решили: ")
                        .Append(item.принятоеРешение)
                        .Append("</b></p></p>");
                }
            }

            bool hasItems = false;
            // The introduction and the opening <ol> are written once, on finding the first
            // included additional question, and the loop stops there.
            foreach (AgendaItem item in assembly.ДополнительныеВопросы)
            {
                if (item.включенВповестку)
                {
                    output.Append("<p>В повестку дня включены следующие дополнительные вопросы:</p>")
                       .Append("<ol>");
                    hasItems = true;
                    break;
                }
            }

            if (hasItems)
            {
                // The list names every included additional question and marks those put forward
                // without voting.
                foreach (AgendaItem item in assembly.ДополнительныеВопросы)
                {
                    if (item.включенВповестку)
                    {
                        output.Append("<li>" + item.названиеВопроса);
                        if (item.вопросБезГолосования)
                        {
                            output.Append(" (вопрос не ставится на голосование)");
                        }
                        output.Append("</li>");
                    }
                }

                output.Append("</ol>");

                int issueCounter = 1;
                string pollManagerAdv = GetPollManager(manProcID);

                // Each included additional question then gets its paragraphs. Numbers come from
                // номерВсписке as stored, with no counter fallback.
                foreach (AgendaItem item in assembly.ДополнительныеВопросы)
                {
                    if (item.включенВповестку)
                    {
                        if (item.вопросБезГолосования)
                        {
                            output
                            .Append("<p>")
                            .Append("<b>По дополнительному вопросу №")
                            .Append(item.номерВсписке)
                            .Append("</b> повестки дня ")
                            .Append(GetVMS("выступил", managerID))
                            .Append(pollManagerAdv)
                            .Append(".</p>")
                            .Append("<p>")
                            .Append("По данному вопросу голосование не проводилось. </p>");
                        }
                        else
                        {
                            // A voted additional question gets the same paragraph sequence as a
                            // main question: speaker, wording, bulletin instructions, vote basis,
                            // votes, invalid bulletins and decision.
                            string voteCalcText = GetCPTR(assemblyType, item.типРасчетаГолосов, item.учетГолосовЗалогКредиторов);
                            output
                            .Append("<p><b>По дополнительному вопросу №" + item.номерВсписке + "</b> " + GetVMS("выступил", managerID) + pollManager + ".</p>")
                            .Append("<p>")
                            .Append("Формулировка решения, поставленного на голосование: <b>«")
                            .Append(string.IsNullOrEmpty(item.формулировкаРешения) ? item.названиеВопроса : item.формулировкаРешения)
                            .Append("»</b>")
                            .Append("</p>")
                            .Append("<p>" + pollManager + GetVMS(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                            .Append("<p>" + voteCalcText + "</p>")
                            .Append("<p>")
                            .Append("<b>Голосовали:</b> <br/>");

                            switch (item.типБюллетеня)
                            {
                                case BulletinTypes.Bulletin1:
                                    AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType, ref output);
                                    break;
                                case BulletinTypes.Bulletin2:
                                    AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(item, assemblyType, ref output);
                                    break;
                                case BulletinTypes.Bulletin3:
                                    AppendCommitmentsForCommittees(item, ref output);
                                    break;
                                case BulletinTypes.Bulletin4:
                                    AppendCommitmentsForVoteCandidatesInCommittee(item, ref output);
                                    break;
                            }

                            AppendCountNotValidBulletinsIntoXml(output, item, assembly, item.типБюллетеня);

                            output.Append("<b>Решили: ")
                                .Append(item.принятоеРешение)
                                .Append("</b></p>");

                            issueCounter++;
                        }
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Получить повестку работников по дополнительным вкросам
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetWorkerAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(assemblyID);
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            string pollManager = GetPollManager(manProcID);

            // Applications are printed with the worker head-count table. Invalid bulletins are
            // judged as for Bulletin1.
            if (assembly.Заявки.Count > 0)
            {
                foreach (AgendaItem item in assembly.Заявки)
                {
                    string voteCalcText = GetCPTR(assemblyType, item.типРасчетаГолосов, item.учетГолосовЗалогКредиторов);
                    output
                    .Append("<p>Вопрос, поставленный на голосование: ")
                    .Append("<b>«" + item.названиеВопроса + "»</b></p>")
                    .Append("<p>" + pollManager + GetVMS(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                    .Append("<p>" + voteCalcText + "</p>")
                    .Append("<p>")
                    .Append("<b>Голосовали:</b> <br/>");

                    AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType,
                                        assembly.IsAbsentee, assembly.КоличествоРаботников, assembly.КоличествоЗарегистрированных, ref output);

                    AppendCountNotValidBulletinsIntoXml(output, item, assembly, BulletinTypes.Bulletin1);

                    output.Append("<b>Решили: ")
                        .Append(item.принятоеРешение)
                        .Append("</b></p></p>");
                }
            }

            bool hasItems = false;
            foreach (AgendaItem item in assembly.ДополнительныеВопросы)
            {
                if (item.включенВповестку)
                {
                    output.Append("<p>В повестку дня включены следующие дополнительные вопросы:</p>")
                       .Append("<ol>");
                    hasItems = true;
                    break;
                }
            }

            if (hasItems)
            {
                foreach (AgendaItem item in assembly.ДополнительныеВопросы)
                {
                    if (item.включенВповестку)
                    {
                        output.Append("<li>" + item.названиеВопроса);
                        if (item.вопросБезГолосования)
                        {
                            output.Append(" (вопрос не ставится на голосование)");
                        }
                        output.Append("</li>");
                    }
                }

                output.Append("</ol>");

                // Unlike the creditors version, additional questions are numbered by issueCounter
                // among included ones. Questions without voting still get a full vote block.
                int issueCounter = 1;
                foreach (AgendaItem item in assembly.ДополнительныеВопросы)
                {
                    if (item.включенВповестку)
                    {
                        string voteCalcText = GetCPTR(assemblyType, item.типРасчетаГолосов, item.учетГолосовЗалогКредиторов);
                        output
                        .Append("<p><b>По дополнительному вопросу №" + issueCounter.ToString() + "</b> " + GetVMS("выступил", managerID) + pollManager + ".</p>")
                        .Append("<p>")
                        .Append("Формулировка решения, поставленного на голосование: <b>«")
                        .Append(string.IsNullOrEmpty(item.формулировкаРешения) ? item.названиеВопроса : item.формулировкаРешения)
                        .Append("»</b>")
                        .Append("</p>")
                        .Append("<p>" + pollManager + GetVMS(" разъяснил", managerID) + " порядок заполнения бюллетеней.</p>")
                        .Append("<p>" + voteCalcText + "</p>")
                        .Append("<p>")
                        .Append("<b>Голосовали:</b> <br/>");

                        // Only bulletins 1 and 2 have worker tables. Other types leave the vote
                        // block empty.
                        switch (item.типБюллетеня)
                        {
                            case BulletinTypes.Bulletin1:
                                AppendCommitmentsForPercentageCountingFixedBulletinTypeIntoXml(item, assemblyType,
                                    assembly.IsAbsentee, assembly.КоличествоРаботников, assembly.КоличествоЗарегистрированных, ref output);
                                break;
                            case BulletinTypes.Bulletin2:
                                AppendCommitmentsForPercentageCountingVariableBulletinTypeIntoXml(item, assemblyType,
                                    assembly.IsAbsentee, assembly.КоличествоРаботников, assembly.КоличествоЗарегистрированных, ref output);
                                break;
                        }

                        AppendCountNotValidBulletinsIntoXml(output, item, assembly, item.типБюллетеня);

                        output.Append("<b>Решили: ")
                            .Append(item.принятоеРешение)
                            .Append("</b></p>");

                        issueCounter++;
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Добавляет информацию о недействительных бюллетенях
        /// </summary>
        /// <param name="output"></param>
        /// <param name="agendaItem"></param>
        /// <param name="assembly"></param>
        /// <param name="bulletinType"></param>
        private void AppendCountNotValidBulletinsIntoXml(StringBuilder output, AgendaItem agendaItem, AssemblyAdapter assembly, BulletinTypes bulletinType)
        {
            // count is the number of invalid bulletins. The sum and the percentage add up the
            // claims and shares of their holders for the sentence below.
            int count = 0;
            decimal notValidBulletinsVotesSum = 0;
            decimal notValidBulletinsVotesSumPercent = 0;
            // For candidate voting (Bulletin4), invalid bulletins come from the NotValidBulletines
            // map. Each entry whose value is true counts, and its key is used as the participant
            // id.
            if (bulletinType == BulletinTypes.Bulletin4)
            {
                if (agendaItem.ГолосованиеПоВопросу != null)
                {
                    DefaultVote defaultVote = agendaItem.ГолосованиеПоВопросу;
                    if (defaultVote.NotValidBulletines != null && defaultVote.NotValidBulletines.Any())
                    {
                        foreach (KeyValuePair<Guid, bool> item in defaultVote.NotValidBulletines)
                        {
                            if (item.Value)
                            {
                                count++;
                                AppendGetTotalValueFromAssembly(assembly, agendaItem, item.Key.ToString(), ref notValidBulletinsVotesSum, ref notValidBulletinsVotesSumPercent);
                            }
                        }
                    }
                }
            }
            else
            {
                if (agendaItem.ГолосаПользователей != null)
                {
                    foreach (UserVote item in agendaItem.ГолосаПользователей)
                    {
                        // For fixed bulletins, a bulletin is invalid when its answer is "discard".
                        // For other types the nullable IsBulletinNotValid flag decides, and null
                        // counts as valid.
                        bool isBulletinNotValid = bulletinType == BulletinTypes.Bulletin1
                            ? (item.VoteQuestion != null && item.VoteQuestion == "discard")
                            : (item.IsBulletinNotValid ?? false);
                        if (isBulletinNotValid)
                        {
                            count++;
                            // Claim amounts are added only outside committee and builders
                            // meetings; those meetings count bulletins only.
                            if (AssemblyBO.GetAssemblyType(assembly.AssemblyID) != AssemblyType.Committee 
                                && AssemblyBO.GetAssemblyType(assembly.AssemblyID) != AssemblyType.Builders)
                            {
                                AppendGetTotalValueFromAssembly(assembly, agendaItem, item.Id.ToString(), ref notValidBulletinsVotesSum, ref notValidBulletinsVotesSumPercent);
                            }
                        }
                    }
                }
            }

            if (count == 0)
            {
                output.Append("<p>Бюллетеней недействительных нет.</p>");
            }
            else
            {
                string text = "<p>";
                string voteType = GetVT(assembly.Type, agendaItem.типРасчетаГолосов);
                if (AssemblyBO.GetAssemblyType(assembly.AssemblyID) != AssemblyType.Committee 
                    && AssemblyBO.GetAssemblyType(assembly.AssemblyID) != AssemblyType.Builders)
                {
                    // The noun form is chosen by the last digit: 1 gives the singular, 2 to 4 the
                    // few form, anything else the many form. For example, 3 gives "3 бюллетеня
                    // признаны недействительными". {1} is the rouble text of the summed claims,
                    // {2} the P3 percentage with a comma, and {3} the vote-basis phrase.
                    switch (count % 10)
                    {
                        case 1: text += "{0} бюллетень признан недействительным, в совокупности содержащий {1} ({2} {3}) голосов."; break;
                        case 2:
                        case 3:
                        case 4: text += "{0} бюллетеня признаны недействительными, в совокупности содержащие {1} ({2} {3}) голосов."; break;
                        default: text += "{0} бюллетеней признаны недействительными, в совокупности содержащие {1} ({2} {3}) голосов."; break;
                    }
                    output.AppendFormat(text,
                        count,
                        GetCTS(Util.FormatCurrency(notValidBulletinsVotesSum)),
                        string.Format(CultureInfo.InvariantCulture, "{0:P3}", notValidBulletinsVotesSumPercent).Replace(".", ","),
                        voteType
                        );
                    output.Append("</p>");
                }
                else
                {
                    // For committee and builders meetings, the same count fills both placeholders,
                    // so three invalid bulletins read as containing 3 votes.
                    switch (count % 10)
                    {
                        case 1: text = "{0} бюллетень признан недействительным, в совокупности содержащий {0} голос."; break;
                        case 2:
                        case 3:
                        case 4: text = "{0} бюллетеня признаны недействительными, в совокупности содержащие {0} голоса."; break;
                        default: text = "{0} бюллетеней признаны недействительными, в совокупности содержащие {0} голосов."; break;
                    }
                    output.AppendFormat(text,
                        count
                        );
                    output.Append("</p>");
                }
            }
        }

        /// <summary>
        /// Возвращает данные о типе задания значений
        /// </summary>
        /// <param name="assemblyType"></param>
        /// <param name="calcType"></param>
        /// <returns></returns>
        private string GetVT(AssemblyType assemblyType, string calcType)
        {
            // Maps the meeting type and the calculation type to the phrase printed after a
            // percentage. Builders meetings know three calculation texts, and any unknown text
            // falls to the registry wording; other meetings know two.
            string voteType = string.Empty;
            if (assemblyType == AssemblyType.Builders)
            {
                if (calcType == "От числа присутствующих на собрании")
                {
                    voteType = "от числа голосов конкурсных кредиторов, принявших участие в собрании";
                }
                else if (calcType == "3/4 от числа участвующих в голосовании по соответствующему вопросу")
                {
                    voteType = "от числа участвующих в голосовании по вопросу";
                }
                else
                {
                    voteType = "от числа голосов конкурсных кредиторов требования которых включены в реестр требований участников строительства";
                }
            }
            else
            {
                if (calcType == "От числа присутствующих на собрании")
                {
                    voteType = "от числа голосов конкурсных кредиторов и уполномоченных органов, принявших участие в собрании";
                }
                else
                {
                    voteType = "от числа голосов конкурсных кредиторов и уполномоченных органов требования которых включены в реестр требований кредиторов";
                }
            }
            return voteType;
        }

        /// <summary>
        /// Возвращает данные о типе задания значений расчета (логика)
        /// </summary>
        /// <param name="assemblyType"></param>
        /// <param name="calcType"></param>
        /// <param name="isWithSecuredCreditorVotes"></param>
        /// <returns></returns>
        private string GetCPTR(AssemblyType assemblyType, string calcType, bool isWithSecuredCreditorVotes)
        {
            // Builds the sentence printed before the votes. Committee meetings always get the
            // majority-of-members text whatever the calculation type. Creditors meetings add "с
            // учётом залоговых" when secured votes are counted.
            string voteType = string.Empty;
            if (assemblyType == AssemblyType.Builders)
            {
                if (calcType == "От числа присутствующих на собрании")
                {
                    voteType = "Голосование от числа голосов конкурсных кредиторов, принявших участие в собрании";
                }
                else if (calcType == "3/4 от числа участвующих в голосовании по соответствующему вопросу")
                {
                    voteType = "Голосование от числа участвующих в голосовании по вопросу";
                }
                else
                {
                    voteType = "Голосование от числа голосов конкурсных кредиторов требования которых включены в реестр требований участников строительства";
                }
            }
            else
            {
                if (assemblyType == AssemblyType.Committee)
                {
                    voteType = "Решения принимаются большинством голосов от общего количества членов комитета кредиторов";
                }
                else
                {
                    if (calcType == "От числа присутствующих на собрании")
                    {
                        if (isWithSecuredCreditorVotes)
                        {
                            voteType = "Голосование от числа присутствующих на собрании кредиторов, с учётом залоговых.";
                        }
                        else
                        {
                            voteType = "Голосование от числа присутствующих на собрании кредиторов.";
                        }
                    }
                    else
                    {
                        if (isWithSecuredCreditorVotes)
                        {
                            voteType = "Голосование от общего числа, включённых в реестр кредиторов, с учётом залоговых.";
                        }
                        else
                        {
                            voteType = "Голосование от общего числа, включённых в реестр кредиторов.";
                        }
                    }
                }
            }
            return voteType;
        }
        
        /// <summary>
        /// Добавляет к суммам сумму требований и процент голосов участника собрания
        /// </summary>
        /// <param name="assembly"></param>
        /// <param name="agendaItem"></param>
        /// <param name="participantId"></param>
        /// <param name="votesSum"></param>
        /// <param name="votesPercent"></param>
        private void AppendGetTotalValueFromAssembly(AssemblyAdapter assembly, AgendaItem agendaItem, string participantId, ref decimal votesSum, ref decimal votesPercent)
        {
            // The id string is turned back into a Guid. Strings produced by Guid.ToString in the
            // caller parse back unchanged; a malformed string makes the Guid constructor throw. An
            // id not found among the participants adds nothing.
            AssemblyParticipant assemblyParticipant = assembly.AssemblyParticipantList.FirstOrDefault(_ => _.ID == new Guid(participantId));
            if (assemblyParticipant != null)
            {
                // When the question counts secured votes, the pawn sum is included and the full
                // share is used; otherwise only the unsecured sum and share. The present or
                // registry share is chosen by calculation type. Example: ClaimSum 100 and
                // ClaimPawnSum 50 add 150 with secured votes and 100 without.
                if (agendaItem.учетГолосовЗалогКредиторов)
                {
                    votesSum = votesSum + (assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum);
                    if (agendaItem.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        votesPercent = votesPercent + assemblyParticipant.PresentVotePercent;
                    }
                    else
                    {
                        votesPercent = votesPercent + assemblyParticipant.VotePercent;
                    }
                }
                else
                {
                    votesSum = votesSum + (assemblyParticipant.ClaimSum);
                    if (agendaItem.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        votesPercent = votesPercent + assemblyParticipant.PresentVoteUnsecuredPercent;
                    }
                    else
                    {
                        votesPercent = votesPercent + assemblyParticipant.VoteUnsecuredPercent;
                    }
                }
            }
        }
        
        /// <summary>
        /// Получить пункты повестки 
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyID"></param>
        /// <returns></returns>
        public string GetAgendaPointsNew(Guid manProcID, Guid assemblyID)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            int issueCounter = 0;

            // Walks the full question list. The counter advances for every question, so fallback
            // numbers show the position in Вопросы even when earlier questions are excluded: an
            // excluded first question followed by an included one prints "2".
            foreach (AgendaItem item in assembly.Вопросы)
            {
                issueCounter++;
                if (item.включенВповестку)
                {
                    // Each included question produces a "Слушали" paragraph and a paragraph naming
                    // the manager with the decision taken.
                    output
                    .Append("<p class=\"indent\">")
                    .Append("<b>Слушали: ")
                    .Append(string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке)
                    .Append(". ")
                    .Append(item.названиеВопроса)
                    .Append("</b>")
                    .Append(".</p>")
                    .Append("<p class=\"indent\"><u>" + GetPollManager(manProcID) + ":</u>")
                    .Append(" По результатам голосования по ")
                    .Append(string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке)
                    .Append(" вопросу повестки собрания ")
                    .Append("<b>принято решение: ")
                    .Append(item.принятоеРешение)
                    .Append("</b></p>");
                }
            }
            return output.ToString();
        }

        /// <summary>
        /// Получить повестку в виде xml
        /// </summary>
        /// <param name="assemblyID"></param>
        /// <param name="printNumber"></param>
        /// <returns></returns>
        public string GetXMLAgenda(Guid assemblyID, int printNumber = -1)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }

            XmlDocument doc = new XmlDocument();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            // Unlike the other builders, this one uses XmlDocument, so InnerText escapes element
            // text. The root Bulletin holds ShowPercents, an optional PrintNumber and Agenda.
            // Agenda has one Item per main question, application and additional question, in that
            // order.
            XmlNode mddocument = doc.AppendChild(doc.CreateElement("Bulletin"));
            XmlNode showHeaderContent = mddocument.AppendChild(doc.CreateElement("ShowPercents"));
            // The setting's boolean text, "True" or "False", is stored for the template.
            showHeaderContent.InnerText = OBVEVO.Common.Settings.Instance.AShowCreditorPercentsInBulletins.ToString();
            // PrintNumber is written only for zero or above, so the default -1 omits it.
            if (printNumber > -1)
            {
                XmlNode pnNode = mddocument.AppendChild(doc.CreateElement("PrintNumber"));
                pnNode.InnerText = printNumber.ToString();
            }
            List<AgendaItem> mainIssues = assembly.ОсновныеВопросы;
            XmlNode agendaNode = mddocument.AppendChild(doc.CreateElement("Agenda"));
            string isPresentCalcPercentStr = "От числа присутствующих на собрании";

            int issueCounter = 0;
            foreach (AgendaItem item in mainIssues)
            {
                issueCounter++;
                XmlNode itemNode = agendaNode.AppendChild(doc.CreateElement("Item"));
                XmlNode decisionNode = itemNode.AppendChild(doc.CreateElement("Decision"));
                // A CDATA section cannot contain "]]>", so any occurrence in the decision is
                // broken up with a space before wrapping.
                decisionNode.AppendChild(doc.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));
                XmlNode decisionText = itemNode.AppendChild(doc.CreateElement("DecisionToVote"));
                decisionText.InnerText = item.формулировкаРешения;
                // Boolean ToString yields "True" or "False", which is the form the template
                // receives.
                itemNode.AppendChild(doc.CreateElement("InAgenda")).InnerText = item.включенВповестку.ToString();
                itemNode.AppendChild(doc.CreateElement("BulletinType")).InnerText = BulletinTypesHelper.BulletinCode(item.типБюллетеня);
                itemNode.AppendChild(doc.CreateElement("Number")).InnerText = string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке;
                XmlNode variantsNode = itemNode.AppendChild(doc.CreateElement("Variants"));
                // Variant texts are written only for multi-variant bulletins (Bulletin2) that have
                // variants. Each becomes a Variant element holding a font element.
                if (item.типБюллетеня == BulletinTypes.Bulletin2 && item.ВариантыГолосования != null)
                {
                    foreach (VoteResult vote in item.ВариантыГолосования)
                    {
                        variantsNode.AppendChild(doc.CreateElement("Variant"))
                            .AppendChild(doc.CreateElement("font"))
                            .InnerText = GenerateValidXmlString(vote.ЗначениеОтвета).Replace(Environment.NewLine, "<br/>");
                    }
                }
                // IsPresentCalcPercent is true only for an exact match with the present-attendees
                // calculation text.
                itemNode.AppendChild(doc.CreateElement("IsPresentCalcPercent")).InnerText = (item.типРасчетаГолосов == isPresentCalcPercentStr).ToString();
                itemNode.AppendChild(doc.CreateElement("IsSecuredCalcPercent")).InnerText = (item.учетГолосовЗалогКредиторов).ToString();
            }

            // Applications always count as in the agenda, use the Bulletin9 code and get no
            // variants. They are numbered by position among applications unless a number is
            // stored.
            List<AgendaItem> applications = assembly.Заявки;
            int counterApplications = 0;
            foreach (var item in applications)
            {
                counterApplications++;
                XmlNode itemNode = agendaNode.AppendChild(doc.CreateElement("Item"));
                XmlNode decisionNode = itemNode.AppendChild(doc.CreateElement("Decision"));
                decisionNode.AppendChild(doc.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));
                XmlNode decisionText = itemNode.AppendChild(doc.CreateElement("DecisionToVote"));
                decisionText.InnerText = item.формулировкаРешения;
                itemNode.AppendChild(doc.CreateElement("InAgenda")).InnerText = "True";
                itemNode.AppendChild(doc.CreateElement("BulletinType")).InnerText = BulletinTypesHelper.BulletinCode(BulletinTypes.Bulletin9);
                itemNode.AppendChild(doc.CreateElement("Number")).InnerText = string.IsNullOrEmpty(item.номерВсписке) ? counterApplications.ToString() : item.номерВсписке;
                XmlNode variantsNode = itemNode.AppendChild(doc.CreateElement("Variants"));
                itemNode.AppendChild(doc.CreateElement("IsPresentCalcPercent")).InnerText = (item.типРасчетаГолосов == isPresentCalcPercentStr).ToString();
                itemNode.AppendChild(doc.CreateElement("IsSecuredCalcPercent")).InnerText = (item.учетГолосовЗалогКредиторов).ToString();
            }

            // Additional questions get the number text "N дополнительному". The counter advances
            // only after included questions, so an excluded one takes the next number: included,
            // excluded, included give 1, 2, 2.
            List<AgendaItem> additionalIssues = assembly.ДополнительныеВопросы;
            int issueCounterAddit = 1;
            foreach (AgendaItem item in additionalIssues)
            {
                XmlNode itemNode = agendaNode.AppendChild(doc.CreateElement("Item"));
                XmlNode decisionNode = itemNode.AppendChild(doc.CreateElement("Decision"));
                decisionNode.AppendChild(doc.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));
                XmlNode decisionText = itemNode.AppendChild(doc.CreateElement("DecisionToVote"));
                decisionText.InnerText = item.формулировкаРешения;
                itemNode.AppendChild(doc.CreateElement("InAgenda")).InnerText = item.включенВповестку.ToString();
                itemNode.AppendChild(doc.CreateElement("BulletinType")).InnerText = BulletinTypesHelper.BulletinCode(item.типБюллетеня);
                itemNode.AppendChild(doc.CreateElement("Number")).InnerText = issueCounterAddit.ToString() + " дополнительному";
                XmlNode variantsNode = itemNode.AppendChild(doc.CreateElement("Variants"));
                itemNode.AppendChild(doc.CreateElement("IsPresentCalcPercent")).InnerText = (item.типРасчетаГолосов == isPresentCalcPercentStr).ToString();
                itemNode.AppendChild(doc.CreateElement("IsSecuredCalcPercent")).InnerText = (item.учетГолосовЗалогКредиторов).ToString();

                if (item.включенВповестку)
                {
                    issueCounterAddit++;
                }
            }

            // The document has no declaration node, so OuterXml starts directly with the Bulletin
            // element.
            return doc.OuterXml;
        }

        /// <summary>
        /// Получить простое описание повестки собрания
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyID"></param>
        /// <param name="isProtocol"></param>
        /// <returns></returns>
        public string GetAgendaSimple(Guid manProcID, Guid assemblyID, bool isProtocol)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }
            StringBuilder output = new StringBuilder();
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);

            // Included main questions become lines in one paragraph, separated by <br/>. The
            // fallback number counts excluded questions too, so it shows the position in the main
            // list.
            if (assembly.ОсновныеВопросы != null)
            {
                output.Append("<p>");
                int issueCounter = 0;
                foreach (AgendaItem item in assembly.ОсновныеВопросы)
                {
                    issueCounter++;
                    if (item.включенВповестку)
                    {
                        if (!string.IsNullOrEmpty(item.номерВсписке))
                        {
                            output.Append(item.номерВсписке + ". " + item.названиеВопроса);
                        }
                        else
                        {
                            output.Append(issueCounter.ToString() + ". " + item.названиеВопроса);
                        }
                        // The no-vote note appears only when the no-vote flag was set through the
                        // question's properties, which is marked by the value "свойстваВопроса".
                        if (item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        {
                            output.Append(" (вопрос не ставится на голосование)");
                        }
                        output.Append(".<br/>");

                    }
                }
                output.Append("</p>");
            }
            else
            {
                // When no main-question list exists, four empty list items are returned in place
                // of the paragraph.
                output.Append("<li></li>");
                output.Append("<li></li>");
                output.Append("<li></li>");
                output.Append("<li></li>");
            }
            return output.ToString();
        }

        /// <summary>
        /// Получить простое описание повестки собрания
        /// </summary>
        /// <param name="assemblyID"></param>
        /// <param name="isOnlyInAgenda"></param>
        /// <returns></returns>
        public AssemblyBO.AgendaItem[] GetAgendaArray(Guid assemblyID, bool isOnlyInAgenda = false)
        {
            // An empty meeting id returns an empty array without loading the meeting.
            List<AssemblyBO.AgendaItem> output = new List<AssemblyBO.AgendaItem>();
            if (assemblyID == Guid.Empty)
            {
                return output.ToArray();
            }
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);

            int issueCounter = 0;
            // Each question in Вопросы is mapped into an AssemblyBO.AgendaItem carrying the title,
            // decision, agenda flag, number and bulletin type. Id and IdBulletinUser are set to
            // Guid.Empty and Message is blank. The fallback number is the position in the full
            // list.
            foreach (AgendaItem item in assembly.Вопросы)
            {
                issueCounter++;
                AssemblyBO.AgendaItem outItem = new AssemblyBO.AgendaItem();
                outItem.Id = Guid.Empty;
                outItem.Title = item.названиеВопроса;

                outItem.Message = string.Empty;
                outItem.Result = item.принятоеРешение;
                outItem.InAgenda = item.включенВповестку;
                outItem.Number = string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке;
                outItem.IdBulletinUser = Guid.Empty;
                outItem.BulletinType = item.типБюллетеня;
                // IsPresentCalcPercent is filled from the calculation type.
                outItem.IsPresentCalcPercent = item.типРасчетаГолосов == "От числа присутствующих на собрании";

                if (isOnlyInAgenda && item.включенВповестку)
                {
                    output.Add(outItem);
                }
                else
                {
                    output.Add(outItem);
                }
            }

            return output.ToArray();
        }

        /// <summary>
        /// Получить простое описание повестки собрания в виде списка
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="assemblyID"></param>
        /// <param name="isProtocol"></param>
        /// <returns></returns>
        public string GetAgendaList(Guid manProcID, Guid assemblyID, bool isProtocol = false)
        {
            // An empty meeting id yields an empty string.
            if (assemblyID == Guid.Empty)
            {
                return string.Empty;
            }

            string output = string.Empty;
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);

            int issueCounter = 0;
            // Builds plain text with one CRLF-terminated line per included main question. The
            // fallback number counts every main question, including excluded ones.
            foreach (AgendaItem item in assembly.ОсновныеВопросы)
            {
                issueCounter++;
                if (item.включенВповестку)
                {
                    output += string.IsNullOrEmpty(item.номерВсписке) ? issueCounter.ToString() : item.номерВсписке;
                    output += ". ";
                    output += item.названиеВопроса;
                    // && binds tighter than ||. In protocol mode every question without voting
                    // gets the note; otherwise only those whose no-vote flag came from the
                    // question's properties.
                    if (item.вопросБезГолосования && item.вопросБезГолосованияУстановлен == "свойстваВопроса" && !isProtocol || item.вопросБезГолосования && isProtocol)
                    {
                        output += " (вопрос не ставится на голосование).";
                    }
                    output += "\r\n";
                }
            }
            return output;
        }

        /// <summary>
        /// Получить описание пункта о завершении повестки
        /// </summary>
        /// <param name="manProcID"></param>
        /// <param name="managerID"></param>
        /// <returns></returns>
        public string GetAgendaIsOver(Guid manProcID, Guid managerID)
        {
            // Builds the closing sentence from the manager's name and the verb in the form
            // matching the manager's sex.
            return "Повестка собрания исчерпана, " + GetPollManager(manProcID) + GetVMS(" объявил", managerID) + " о закрытии собрания.";
        }

        /// <summary>
        /// Получить глагол в форме, соответствующей полу управляющего
        /// </summary>
        /// <param name="verb"></param>
        /// <param name="managerID"></param>
        /// <returns></returns>
        private string GetVMS(string verb, Guid managerID)
        {
            // Manager row [0] must exist. A sex value of true leaves the verb unchanged; false
            // appends the feminine ending "а" and a space. The result always ends in a space, so
            // "выступил" becomes "выступил " or "выступила  ".
            string suffix = ManagerBO.GetById(managerID).Manager[0].sex ? "" : "а ";
            return verb + suffix + " ";
        }

        /// <summary>
        /// Получить ФИО арбитражного управляющего
        /// </summary>
        /// <param name="manProcID"></param>
        /// <returns></returns>
        private string GetPollManager(Guid manProcID)
        {
            string pollManager = string.Empty;
            // Returns an empty name when no procedure row exists for manProcID.
            ManagerProcedureDS dsManagerProcedure = ManagerProcedureBO.GetByManProcId(manProcID);
            if (dsManagerProcedure.ManagerProcedure.Count > 0)
            {
                pollManager = ManagerBO.GetManagerName(dsManagerProcedure.ManagerProcedure[0].manager_id);
            }
            return pollManager;
        }

        /// <summary>
        /// Добавляет в xml документ информацию
        /// </summary>
        /// <param name="output"></param>
        /// <param name="xmldom"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        private void AddXmlElement(StringBuilder output, XmlDocument xmldom, string name, string value)
        {
            // A null or empty value yields an empty element, for example <doc></doc>. Every
            // element is followed by CRLF so the fragment has one element per line.
            var text = string.Empty;

            if (!string.IsNullOrEmpty(value))
            {
                text = value;
            }

            output.AppendFormat("<{0}>", name);
            // The value is appended as plain text, so a literal brace in it is kept as is.
            // GenerateValidXmlString also replaces braces with character references.
            output.Append(text);
            output.AppendFormat("</{0}>\r\n", name);
        }

        /// <summary>
        /// Генерация проверяемого xml файла
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private string GenerateValidXmlString(string value)
        {
            // value must not be null, because its Length is read directly. Example: "A&B{1}"
            // becomes "A&amp;B&#123;1&#125;". Quotes and apostrophes are kept, since the result is
            // used as element text.
            StringBuilder result = new StringBuilder();
            for (int index = 0; value.Length > index; index++)
            {
                char c = value[index];

                // The five characters are replaced with entities so the value is safe both as XML
                // text and in a later AppendFormat. Control characters are dropped unless they are
                // whitespace that XML can hold, such as a tab or a newline.
                if (c.ToString() == "&")
                {
                    result.Append("&amp;");
                }
                else if (c.ToString() == "<")
                {
                    result.Append("&lt;");
                }
                else if (c.ToString() == ">")
                {
                    result.Append("&gt;");
                }
                else if (c.ToString() == "{")
                {
                    result.Append("&#123;");
                }
                else if (c.ToString() == "}")
                {
                    result.Append("&#125;");
                }
                else if (!Char.IsControl(c) || (Char.IsWhiteSpace(c) && XmlConvert.IsXmlChar(c)))
                {
                    result.Append(c);
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Получить необходимое количество 0 для голосоания(?)
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private String GetStrFormat(decimal value)
        {
            // Zero keeps three decimals, because no precision would make it non-zero.
            if (value == decimal.Zero)
            {
                return "{0:P3}";
            }

            // The loop raises the precision from 3 until value * 100 rounded to that many places
            // is non-zero. The largest precision returned is P9, and a value still zero at 9
            // places falls back to P3. Example: 0.0000001 gives 0.00001, which rounds to zero at 3
            // and 4 places but not at 5, so "{0:P5}" is returned.
            int kk = 3;
            for (; decimal.Round(value * 100, kk) == decimal.Zero; kk++)
            {
                if(kk == 9)
                {
                    return "{0:P3}";
                }
            }
            return "{0:P" + kk.ToString() + "}";
        }

        #region Комитет кредиторов

        /// <summary>
        /// Генерация представителей кредиторов ком, комитета кредиторов в виде XML документа по собранию (для бланка и протокола)
        /// </summary>
        /// <param name="assemblyId"></param>
        /// <param name="isProtocol"></param>
        /// <returns></returns>
        public string GenerateRepresentativeCommCreditorsXmlDocument(Guid assemblyId, bool isProtocol)
        {
            // Committee participants come from CommAssemblyParticipantList. Voting members become
            // included rows and the rest excluded rows, each with its own running number.
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);
            List<AssemblyParticipant> assemblyParticiapts = assembly.CommAssemblyParticipantList;

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();

            output.AppendLine("<!-- Используются данные собрания от " + assembly.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assembly.АдресСобрания.AddressString))
            {
                AddXmlElement(output, xmldom, "address", GenerateValidXmlString(assembly.АдресСобрания.AddressString));
            }
            AddXmlElement(output, xmldom, "date", assembly.AssemblyDate.ToString("«d» MMMM yyyy г."));
            // The notification text is written as the element value exactly as the adapter holds
            // it.
            AddXmlElement(output, xmldom, "comm_assembly_notification", assembly.УведомлениеТекст);

            int includeIndex = 1, notIncludeIndex = 1;
            int countRegisteredCommCreditors = 0;
            int countCommCreditors = assembly.CommCreditorsCount;
            foreach (AssemblyParticipant aParticipant in assemblyParticiapts)
            {
                if (aParticipant.CanVote)
                {
                    // Включен
                    AppendRepresentativeCommCreditorXml(ref output, ref includeIndex, xmldom, aParticipant, isProtocol);
                    countRegisteredCommCreditors++;
                }
                else
                {
                    // Не включен
                    AppendRepresentativeWorkerWhoHasntVoteXml(ref output, ref notIncludeIndex, xmldom, aParticipant, isProtocol);
                }
            }

            AddXmlElement(output, xmldom, "count_registered_commcreditors", countRegisteredCommCreditors.ToString());
            AddXmlElement(output, xmldom, "count_commcreditors", countCommCreditors.ToString());
            // isAllCommCreditors is "True" when the number of voting participants equals
            // CommCreditorsCount. For example, 5 of 5 gives "True" and 4 of 5 gives "False".
            AddXmlElement(output, xmldom, "isAllCommCreditors", (countRegisteredCommCreditors == countCommCreditors).ToString());

            return output.ToString();
        }

        /// <summary>
        /// Генерация представителей кредиторов работников и бывших работников в виде XML документа по собранию (для бланка и протокола)
        /// </summary>
        /// <param name="assemblyId"></param>
        /// <param name="isProtocol"></param>
        /// <returns></returns>
        public string GenerateRepresentativeWorkerXmlDocument(Guid assemblyId, bool isProtocol)
        {
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);
            // Worker participants come from WorkerAssemblyParticipantList. Voting workers are
            // written as included rows and the others through the excluded-row overload below.
            List<AssemblyParticipant> assemblyParticiapts = assembly.WorkerAssemblyParticipantList;

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();

            output.AppendLine("<!-- Используются данные собрания от " + assembly.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assembly.АдресСобрания.AddressString))
            {
                AddXmlElement(output, xmldom, "address", GenerateValidXmlString(assembly.АдресСобрания.AddressString));
            }
            AddXmlElement(output, xmldom, "date", assembly.AssemblyDate.ToString("«d» MMMM yyyy г."));
            // count_vote carries the registered count and count_worker the total number of
            // workers, both as integer text.
            AddXmlElement(output, xmldom, "count_vote", assembly.КоличествоЗарегистрированных.ToString());
            AddXmlElement(output, xmldom, "count_worker", assembly.КоличествоРаботников.ToString());

            int includeIndex = 1, notIncludeIndex = 1;
            int countWorkerWhoHasVoteWorker = 0;
            foreach (AssemblyParticipant aParticipant in assemblyParticiapts)
            {
                if (aParticipant.CanVote)
                {
                    // Включен
                    AppendRepresentativeWorkerWhoHasVoteXml(ref output, ref includeIndex, xmldom, aParticipant, isProtocol);
                    countWorkerWhoHasVoteWorker++;
                }
                else
                {
                    // Не включен
                    AppendRepresentativeXml(ref output, ref notIncludeIndex, xmldom, aParticipant, assembly.КоличествоЗарегистрированных, isProtocol);
                }
            }   
            
            return output.ToString();
        }

        /// <summary>
        /// Генерация данных заочного собрания комитетов в виде XML документа по собранию (для бланка и протокола)
        /// </summary>
        /// <param name="assemblyId"></param>
        /// <param name="isProtocol"></param>
        /// <returns></returns>
        public string GenerateDataAbsenteeAssemblyXmlDocument(Guid assemblyId, bool isProtocol)
        {
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyId);

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();

            output.AppendLine("<!-- Используются данные собрания от " + assembly.AssemblyDate.ToShortDateString() + " -->");
            if (!string.IsNullOrEmpty(assembly.АдресСобрания.AddressString))
            {
                AddXmlElement(output, xmldom, "address", GenerateValidXmlString(assembly.АдресСобрания.AddressString));
            }
            AddXmlElement(output, xmldom, "date", assembly.AssemblyDate.ToString("«d» MMMM yyyy г."));
            // The time uses a 24-hour pattern with the words for hours and minutes.
            AddXmlElement(output, xmldom, "time", assembly.AssemblyDate.ToString("HH часов mm минут"));
            // The acquaintance address is written for non-builders meetings only, and only when it
            // is not empty.
            if (assembly.Type != AssemblyType.Builders && !string.IsNullOrEmpty(assembly.AcquaintanceAddress.AddressString))
            {
                AddXmlElement(output, xmldom, "address_asq", GenerateValidXmlString(assembly.AcquaintanceAddress.AddressString));
            }

            string agendaCountString = string.Empty;
            int mainQuestionCount = 0;
            // Counts the main questions that are put to a vote, which are the ones that need a
            // bulletin sheet.
            foreach (AgendaItem item in assembly.ОсновныеВопросы)
            {
                if(!item.вопросБезГолосования)
                {
                    mainQuestionCount++;
                }
            }

            // A count of exactly 1 uses the singular "листе". Any other count, 0 included, uses
            // the plural "листах".
            if (mainQuestionCount == 1)
                agendaCountString = string.Format("Бюллетень для голосования на {0} листе.", mainQuestionCount.ToString());
            else
                agendaCountString = string.Format("Бюллетени для голосования на {0} листах.", mainQuestionCount.ToString());

            AddXmlElement(output, xmldom, "agenda_count", agendaCountString);
            // count_registry_member is the number of representatives held in Участники.
            AddXmlElement(output, xmldom, "count_registry_member", assembly.Участники.AssemblyRepresentative.Count.ToString());
            // Absentee meetings get real dates, times and an address for reviewing results. Other
            // meetings get underscore blanks for hand entry.
            if (assembly.IsAbsentee)
            {
                AddXmlElement(output, xmldom, "date_asq_with_solutions", assembly.AssemblyDateAsqWithSolutions.ToString("«d» MMMM yyyy г."));
                AddXmlElement(output, xmldom, "begin_time_asq_with_solutions", assembly.AssemblyBeginTimeAsqWithSolutions.ToString("HH часов mm минут"));
                AddXmlElement(output, xmldom, "end_time_asq_with_solutions", assembly.AssemblyEndTimeAsqWithSolutions.ToString("HH часов mm минут"));
                if (!string.IsNullOrEmpty(assembly.АдресОзнакомленияСРезультатами.AddressString))
                {
                    AddXmlElement(output, xmldom, "address_asq_with_solutions", GenerateValidXmlString(assembly.АдресОзнакомленияСРезультатами.AddressString));
                }
            }
            else
            {
                AddXmlElement(output, xmldom, "date_asq_with_solutions", "«___» ______________ ______ года");
                AddXmlElement(output, xmldom, "begin_time_asq_with_solutions", "___ часов ___ минут");
                AddXmlElement(output, xmldom, "end_time_asq_with_solutions", "___ часов ___ минут");
                AddXmlElement(output, xmldom, "address_asq_with_solutions", "_________________________");
            }

            return output.ToString();
        }

        /// <summary>
        /// Добавляет в xml документ сведения об участнике собрания комитетов, включенном и неимеющем право голоса в собрании
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="isProtocol"></param>
        private void AppendRepresentativeCommCreditorXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person, bool isProtocol = false)
        {
            output.AppendLine("<representative>");
            // creditor_data is chosen by the first matching case: address and passport, then
            // address and document, then address alone when neither passport nor document is set,
            // then passport alone, then document alone. The passport-alone case needs Document to
            // equal "" exactly. With no address, a passport set and a null Document, no case
            // matches and the text stays empty.
            string creditorsData = "";
            if (!isProtocol)
            {
                if (!String.IsNullOrEmpty(person.PassportData) && !String.IsNullOrEmpty(person.Address))
                {
                    creditorsData = string.Format("{0}, паспорт {1}", person.Address, person.PassportData);
                }
                else if (!String.IsNullOrEmpty(person.Document) && !String.IsNullOrEmpty(person.Address))
                {
                    creditorsData = String.Format("{0}, документ удостоверяющий личность {1}", person.Address, person.Document);
                }
                else if (String.IsNullOrEmpty(person.PassportData) && String.IsNullOrEmpty(person.Document))
                {
                    creditorsData = person.Address;
                }
                else if (String.IsNullOrEmpty(person.Address) && person.Document == "")
                {
                    creditorsData = String.Format("паспорт {0}", person.PassportData);
                }
                else if (String.IsNullOrEmpty(person.Address) && String.IsNullOrEmpty(person.PassportData))
                {
                    creditorsData = String.Format("документ удостоверяющий личность {0}", person.Document);
                }

                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(creditorsData));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            // number_included takes the running include index, which goes up after each row.
            AddXmlElement(output, xmldom, "number_included", parcel.ToString());
            AddXmlElement(output, xmldom, "number_notincluded", "0");
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Добавляет в xml документ сведения об участнике собрания комитетов, неимеющем право голоса в собрании
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="isProtocol"></param>
        private void AppendRepresentativeWorkerWhoHasntVoteXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person, bool isProtocol = false)
        {
            output.AppendLine("<representative>");
            // Excluded committee row: representative, document, optional creditor data and
            // creditor name, with the excluded index as its number.
            AddXmlElement(output, xmldom, "name", GenerateValidXmlString(person.RepresentativeName));
            AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(person.Document));
            if (!isProtocol)
            {
                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(GetCreditorDataForNonRegistered(person)));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            AddXmlElement(output, xmldom, "number_included", "0");
            AddXmlElement(output, xmldom, "number_notincluded", parcel.ToString());
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Добавляет в xml документ сведения о работнике, бывшем работнике, имеющем право голоса в собрании
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="isProtocol"></param>
        private void AppendRepresentativeWorkerWhoHasVoteXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person, bool isProtocol = false)
        {
            output.AppendLine("<representative>");
            AddXmlElement(output, xmldom, "is_group_claim", "false");
            AddXmlElement(output, xmldom, "contact_id", person.ID.ToString());
            AddXmlElement(output, xmldom, "is_vote", "true");
            // In protocol mode only the fields that are set are written, each with a Russian
            // label. The form mode writes name, doc and creditor_data escaped, even when they are
            // empty.
            if (isProtocol)
            {
                if (!string.IsNullOrEmpty(person.PassportData))
                {
                    AddXmlElement(output, xmldom, "passport_data", string.Format("паспортные данные: {0}", person.PassportData));
                }
                if (!string.IsNullOrEmpty(person.RepresentativeName))
                {
                    AddXmlElement(output, xmldom, "name", string.Format("представитель: {0}", person.RepresentativeName));
                }
                if (!string.IsNullOrEmpty(person.Document))
                {
                    AddXmlElement(output, xmldom, "doc", string.Format("документ, подтверждающий полномочия: {0}", person.Document));
                }
            }
            else
            {
                AddXmlElement(output, xmldom, "name", GenerateValidXmlString(person.RepresentativeName));
                AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(person.Document));
                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(GetCreditorDataForNonRegistered(person)));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            // number_included takes the running include index, and number_notincluded is "0".
            AddXmlElement(output, xmldom, "number_included", parcel.ToString());
            AddXmlElement(output, xmldom, "number_notincluded", "0");
            output.AppendLine("<include />");
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Добавляет в xml документ сведения об участнике собрания, зарегистрированном и неимеющем право голоса в собрании
        /// </summary>
        /// <param name="output"></param>
        /// <param name="parcel"></param>
        /// <param name="xmldom"></param>
        /// <param name="person"></param>
        /// <param name="claimCountVote"></param>
        /// <param name="isProtocol"></param>
        private void AppendRepresentativeXml(ref StringBuilder output, ref int parcel, XmlDocument xmldom, AssemblyParticipant person, int claimCountVote, bool isProtocol = false)
        {
            // Excluded row for workers. Its number is offset by claimCountVote, so excluded rows
            // continue after the registered count instead of restarting at 1.
            output.AppendLine("<representative>");
            AddXmlElement(output, xmldom, "is_group_claim", "false");
            AddXmlElement(output, xmldom, "name", GenerateValidXmlString(person.RepresentativeName));
            AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(person.Document));
            AddXmlElement(output, xmldom, "status", person.Status);
            AddXmlElement(output, xmldom, "contact_id", person.ID.ToString());
            // In protocol mode the address, passport, representative and document are each written
            // with a label, only when set.
            if (isProtocol)
            {
                if (!string.IsNullOrEmpty(person.Address))
                {
                    AddXmlElement(output, xmldom, "address", string.Format("адрес: {0}", person.Address));
                }
                if (!string.IsNullOrEmpty(person.PassportData))
                {
                    AddXmlElement(output, xmldom, "passport_data", string.Format("паспортные данные: {0}", person.PassportData));
                }
                if (!string.IsNullOrEmpty(person.RepresentativeName))
                {
                    AddXmlElement(output, xmldom, "name", string.Format("представитель: {0}", person.RepresentativeName));
                }
                if (!string.IsNullOrEmpty(person.Document))
                {
                    AddXmlElement(output, xmldom, "doc", string.Format("документ, подтверждающий полномочия: {0}", person.Document));
                }
            }
            else
            {
                AddXmlElement(output, xmldom, "name", GenerateValidXmlString(person.RepresentativeName));
                AddXmlElement(output, xmldom, "doc", GenerateValidXmlString(person.Document));
                AddXmlElement(output, xmldom, "creditor_data", GenerateValidXmlString(GetCreditorDataForNonRegistered(person)));
            }
            AddXmlElement(output, xmldom, "creditor", GenerateValidXmlString(person.Name));
            AddXmlElement(output, xmldom, "number_included", "0");
            // With claimCountVote 10 and parcel 1, this row is numbered 11, and the next call
            // gives 12.
            AddXmlElement(output, xmldom, "number_notincluded", (claimCountVote + parcel).ToString());
            AddXmlElement(output, xmldom, "vote_percent", "—");
            output.AppendLine("</representative>");
            parcel++;
        }

        /// <summary>
        /// Получить строку о кредиторе не включенном в собрание
        /// </summary>
        /// <param name="person"></param>
        /// <returns></returns>
        private string GetCreditorDataForNonRegistered(AssemblyParticipant person)
        {
            string result = string.Empty;
            // The upper-cased name is analysed by the Склонятель. If the analysis marks it as a
            // personal full name, the passport text is used; otherwise the address is used. A null
            // analysis counts as not a full name, and a chosen field that is empty leaves the
            // result empty.
            IСклоняемое declination = new Склонятель().Проанализировать(person.Name.ToUpper());
            bool isFIO = false;
            if (declination != null)
            {
                isFIO = declination.ЯвляетсяФИО;
            }
            if (isFIO)
            {                
                if (!String.IsNullOrEmpty(person.PassportData))
                {
                    result = String.Format("паспорт {0}", person.PassportData);
                }
            }
            else
            {
                if (!String.IsNullOrEmpty(person.Address))
                {
                    result = person.Address;
                }
            }
            return result;
        }
        #endregion
    }
}
