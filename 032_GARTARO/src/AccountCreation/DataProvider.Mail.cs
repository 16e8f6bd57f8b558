/*
 * Builds the correspondence section of a procedure report from its incoming and outgoing mail
 * rows. BuildCorrespondence loads both mail sets, picks the start date of the reporting window,
 * and passes the same lists to two mirror-image converters: one lists outgoing letters with the
 * incoming replies to each, the other lists incoming letters with the outgoing replies to each.
 * Each converter works through a copy of its list, repeatedly taking the first top-level letter
 * (reply_id empty) dated inside the window, attaching the rows that answer it and removing it,
 * until no candidate is left; the result is then sorted by date. CreateStringMailOut separately
 * turns the included replies to one outgoing letter into a single text.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using static OBVEVO.Data.ManagerProcedureDS;
using static OBVEVO.Data.MailDS;
using static OBVEVO.Data.MailOutDS;
using OBVEVO.Domain.Debtor.DebtorData;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using _AmaHelpers = GARTARO.Data.CS.ManagerProcedure.Report.Helpers;

namespace AccountCreation
{
    /// <summary>
    /// Выбока данных для отчета
    /// </summary>
    internal class CorrespondenceReportBuilder
    {
        /// <summary>
        /// Построить модель отчета
        /// </summary>
        public static Корреспонденция BuildCorrespondence(ManagerProcedureRow row, DateTime dateToBuildModel)
        {
            // Both sets are loaded by manproc_id and turned into lists so the converters can query
            // them repeatedly.
            var mailIn = MailInBO.GetByManProcIdAndIncludeOtherData(row.manproc_id).MailIn.ToList();
            var mailOut = MailOutBO.GetByManProcIdAndIncludeOtherData(row.manproc_id).MailOut.ToList();
            // The resolution date of the procedure start wins when present; otherwise
            // procedure_start becomes the lower bound of the reporting window.
            var procedureStart = (row.Isproc_start_resoluteNull()) ? row.procedure_start : row.proc_start_resolute;
            // Object initializer members are assigned in order, so the outgoing conversion runs
            // first. The row objects are shared between both calls, so its Setreply_idNull calls
            // are already applied when the incoming conversion filters rows.
            return new Корреспонденция()
            {
                Исходящие = ConvertMailOutWithReply(procedureStart, mailIn, mailOut, dateToBuildModel),
                Входящие = ConvertMailInWithReply(procedureStart, mailIn, mailOut, dateToBuildModel)
            };
        }

        /// <summary>
        /// Преобразовать исходящую корреспонденцию в расширенную модель
        /// </summary>
        private static List<Исходящее> ConvertMailOutWithReply(
            DateTime procedureStart,
            List<MailInRow> mailIn,
            List<MailOutRow> mailOut,
            DateTime dateToBuildModel)
        {
            var result = new List<Исходящее>();
            // With no outgoing letters nothing is listed. The incoming converter has no such early
            // exit and simply breaks out of its loop on the first pass.
            if (mailOut.Count == 0)
            {
                return result;
            }

            // Working lists: emitted rows are removed from these, leaving the caller's lists
            // intact, though the rows themselves are the same objects.
            var _mailInTemp = new List<MailInRow>();
            var _mailOutTemp = new List<MailOutRow>();

            foreach (var mail in mailIn)
            {
                _mailInTemp.Add(mail);
            }
            foreach (var mail in mailOut)
            {
                _mailOutTemp.Add(mail);
            }

            while (true)
            {
                // Candidates are outgoing rows that are not replies (reply_id null) and were sent
                // between procedureStart and dateToBuildModel inclusive; undated rows always
                // qualify. The query is rebuilt on every pass because the loop removes rows and
                // clears reply_id values.
                var letter = _mailOutTemp.Where(mailOutRow => (!mailOutRow.Issend_dateNull() && (mailOutRow.send_date >= procedureStart && mailOutRow.send_date <= dateToBuildModel)
                        || mailOutRow.Issend_dateNull()) && mailOutRow.Isreply_idNull()).ToList();
                // Each pass removes one row from _mailOutTemp, so the loop ends once no candidate
                // remains.
                if (letter.Count == 0)
                    break;

                var item = new Исходящее
                {
                    Id = letter[0].mail_id,
                    ДатаОтправки = letter[0].Issend_dateNull() ? string.Empty : letter[0].send_date.ToShortDateString(),
                    ДатаПолучения = letter[0].Isreceipt_dateNull() ? string.Empty : letter[0].receipt_date.ToShortDateString(),
                    Получатель = letter[0].sender,
                    ТипЗапроса = letter[0].type_request.ToString(),
                    Содержание = letter[0].report_string,
                    ОтветыНаИсходящее = new List<Письмо>()
                };

                // Replies are incoming rows pointing at this letter. Only an upper bound applies,
                // so a reply received before procedureStart is still attached, and undated replies
                // always are.
                var replyMailIn = _mailInTemp.Where(g => !g.Isreply_idNull()
                    && g.reply_id == letter[0].mail_id
                    && ((!g.Isreceipt_dateNull() && g.receipt_date <= dateToBuildModel) || g.Isreceipt_dateNull())).ToList();

                if (replyMailIn != null && replyMailIn.Count > 0)
                {
                    var prependApplidIds = new List<Guid>();
                    foreach (var prepend in replyMailIn)
                    {
                        item.ОтветыНаИсходящее.Add(new Письмо
                        {
                            Id = prepend.mail_id,
                            Адресат = prepend.sender,
                            Дата = prepend.Isreceipt_dateNull() ? string.Empty : prepend.receipt_date.ToShortDateString(),
                            Содержание = prepend.report_string
                        });
                        prependApplidIds.Add(prepend.mail_id);
                    }

                    // Outgoing rows that answer one of these replies lose their reply_id, which
                    // makes them top-level candidates for a later pass. Example: outgoing A,
                    // incoming B replying to A, outgoing C replying to B; pass one emits A with B
                    // attached and clears C's reply_id, and pass two emits C on its own if its
                    // send date fits the window.
                    foreach (var item1 in _mailOutTemp.Where(g => !g.Isreply_idNull() && prependApplidIds.Contains(g.reply_id)))
                        item1.Setreply_idNull();
                }

                result.Add(item);
                // Removing the emitted row guarantees progress; without it the same first
                // candidate would be picked on every pass.
                _mailOutTemp.Remove(letter[0]);
            };

            // Dates are held as short-date strings, so ordering goes through ConvertStringToDate
            // to compare them as dates rather than as text.
            result = SortHelper.SortByField<Исходящее, string, DateTime?>(result, d => d.ДатаОтправки, false, true, _AmaHelpers.ConvertHelper.ConvertStringToDate).ToList();
            return result;
        }
        /// <summary>
        /// Преобразовать входящую корреспонденцию в расширенную модель
        /// </summary>
        /// <param name="procedureStart">Дата начала процедуры</param>
        private static List<Входящее> ConvertMailInWithReply(DateTime procedureStart, List<MailInRow> mailIn, List<MailOutRow> mailOut, DateTime dateToBuildModel)
        {
            var result = new List<Входящее>();

            var _mailInTemp = new List<MailInRow>();
            var _mailOutTemp = new List<MailOutRow>();

            foreach (var mail in mailIn)
            {
                _mailInTemp.Add(mail);
            }
            foreach (var mail in mailOut)
            {
                _mailOutTemp.Add(mail);
            }

            while (true)
            {
                // Mirror of the outgoing filter, keyed on receipt date: top-level incoming rows
                // received within the window, plus undated ones.
                var letter = _mailInTemp.Where(mailInRow => (!mailInRow.Isreceipt_dateNull() && (mailInRow.receipt_date >= procedureStart && mailInRow.receipt_date <= dateToBuildModel)
                        || mailInRow.Isreceipt_dateNull()) && mailInRow.Isreply_idNull()).ToList();
                if (letter.Count == 0)
                    break;

                // Incoming items take their request type from type_reply, not type_request.
                var item = new Входящее
                {
                    Id = letter[0].mail_id,
                    ДатаОтправки = letter[0].Issend_dateNull() ? string.Empty : letter[0].send_date.ToShortDateString(),
                    ДатаПолучения = letter[0].Isreceipt_dateNull() ? string.Empty : letter[0].receipt_date.ToShortDateString(),
                    Отправитель = letter[0].sender,
                    ТипЗапроса = letter[0].type_reply.ToString(),
                    Содержание = letter[0].report_string,
                    ОтветыНаВходящее = new List<Письмо>()
                };

                // Unlike the outgoing converter, replies here must also be sent on or after
                // procedureStart; undated replies still count.
                var replyMailOut = _mailOutTemp.Where(g => !g.Isreply_idNull()
                    && g.reply_id == letter[0].mail_id
                    && ((!g.Issend_dateNull() && g.send_date >= procedureStart && g.send_date <= dateToBuildModel) || g.Issend_dateNull())).ToList();

                if (replyMailOut != null && replyMailOut.Count > 0)
                {
                    var prependApplidIds = new List<Guid>();
                    foreach (var reply in replyMailOut)
                    {
                        item.ОтветыНаВходящее.Add(new Письмо
                        {
                            Id = reply.mail_id,
                            Адресат = reply.sender,
                            Дата = reply.Issend_dateNull() ? string.Empty : reply.send_date.ToShortDateString(),
                            Содержание = reply.report_string
                        });
                        prependApplidIds.Add(reply.mail_id);
                    }

                    // Incoming rows answering these outgoing replies are promoted to top-level
                    // letters, as in the outgoing converter.
                    foreach (var item1 in _mailInTemp.Where(g => !g.Isreply_idNull() && prependApplidIds.Contains(g.reply_id)))
                        item1.Setreply_idNull();
                }

                result.Add(item);
                _mailInTemp.Remove(letter[0]);
            };
            // Incoming items are ordered by receipt date.
            result = SortHelper.SortByField<Входящее, string, DateTime?>(result, d => d.ДатаПолучения, false, true, _AmaHelpers.ConvertHelper.ConvertStringToDate).ToList();

            return result;
        }

        /// <summary>
        /// Concatenates, with no separator, one fragment per incoming reply to mailOut that has
        /// include_report set; when no reply qualifies, an empty string is returned.
        /// </summary>
        private static string CreateStringMailOut(MailOutRow mailOut, List<MailInRow> mailIns, DebtorFullInfo debtor)
        {           
            StringBuilder result = new StringBuilder();            
            List<MailInRow> mailInReplies = mailIns.Where(g => !g.Isreply_idNull() && g.reply_id == mailOut.mail_id).ToList();
            String sender = String.Empty;
            foreach (MailInRow item in mailInReplies) 
            {
                if (item.include_report)
                {
                    // The sender label depends on the outgoing letter's request type. Type 13 uses
                    // the debtor's genitive full name, and type 11 the short name plus the
                    // director's name when one is set. Every other case, including a null type,
                    // declines the reply's sender to the nominative.
                    if(mailOut.Istype_requestNull())
                    {
                        sender = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(item.sender, OBVEVO.Domain.Declension.Padezh.Nominative);
                    }
                    else if (mailOut.type_request == 13.ToString())
                    {
                        sender = debtor.FullNameGenetive;
                    }
                    else if (mailOut.type_request == 11.ToString())
                    {
                        sender = debtor.ShortName;
                        string Director = debtor.DirectorFirstName;
                        if (!String.IsNullOrEmpty(Director))
                        {
                            sender += ", " + GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(Director, OBVEVO.Domain.Declension.Padezh.Nominative, false);
                        }
                    }
                    else
                    {
                        sender = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(item.sender, OBVEVO.Domain.Declension.Padezh.Nominative);
                    }
                    // Undated replies use the stored text, trimmed, or a generic phrase naming the
                    // sender when the text is null or empty.
                    if (item.Isreceipt_dateNull())
                    {
                        if (item.Isreport_stringNull() || String.IsNullOrEmpty(item.report_string))
                        {
                            result.AppendFormat("Получен ответ от {0}", sender);
                        }
                        else
                        {
                            result.Append(item.report_string.Trim());
                        }
                    }
                    else
                    {
                        // Dated replies always start with the receipt date. Only a null text falls
                        // back to the generic phrase, so an empty text yields just the date
                        // followed by a space.
                        if (item.Isreport_stringNull())
                        {
                            result.AppendFormat("{0} получен ответ от {1}", item.receipt_date.ToShortDateString(), sender);
                        }
                        else
                        {
                            string strResult = string.Empty;
                            if (item.report_string.Length > 1)
                            {
                                // A leading dd.dd.dddd block is stripped so the line does not
                                // carry a date twice; texts of one character skip the check.
                                Regex pattern = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");
                                strResult = item.report_string;
                                if (pattern.Match(item.report_string).Success)
                                {
                                    strResult = pattern.Replace(strResult, "").Trim();
                                }
                            }
                            else
                            {
                                strResult = item.report_string;
                            }
                            result.AppendFormat("{0} {1}", item.receipt_date.ToShortDateString(), strResult.Trim());
                        }
                    }
                }
            }
            return result.ToString();
        }
    }
}
