/*
 * Builds the correspondence section of the report: outgoing letters, each with its incoming
 * replies, and incoming letters, each with the outgoing letters that answer them. Collect loads
 * the active incoming and outgoing rows once, picks the procedure start date, and passes the same
 * row objects to both builders, outgoing first. Each builder copies the row references into
 * working lists, repeatedly takes the first row that qualifies as a root, attaches its replies,
 * and clears reply links on related rows. Those links are cleared on the shared rows themselves,
 * so the order of the two calls affects the result. Each list is finally sorted by a date text
 * parsed back into a date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.DocumentScanning;
using App.Mail.Tracking;
using AppointmentSync;
using DataAccess;
using PersonalPropertyReports;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using IncomingMailRow = CreditorRegistry.IncomingMailDataSet.IncomingMailRow;
using MailOutRow = CreditorRegistry.MailOutDataSet.MailOutRow;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class MailData
    {
        public static Корреспонденция Collect(ManagerProcedureRow manProcRow, DateTime dateReport)
        {
            var listMailIn = DocumentRepository.GetActiveDocuments(manProcRow.IdentifierValue4).IncomingMail.ToList();
            var listMailOut = RecordRepository3.LoadActive(manProcRow.IdentifierValue4).MailOutTable.ToList();
            //дата начала процедуры
            var procedureStartDate = manProcRow.IsColumn36Null() ? manProcRow.DateValue1 : manProcRow.DateValue13;
            // The outgoing list is built first. It nulls ContactId on some outgoing rows, and
            // those rows then no longer match as answers to incoming letters in СобратьВходящие.
            return new Корреспонденция
            {
                Исходящие = СобратьИсходящие(procedureStartDate, listMailIn, listMailOut, dateReport),
                Входящие = СобратьВходящие(procedureStartDate, listMailIn, listMailOut, dateReport)
            };
        }


        /// <summary>
        /// Исходящие,  а к ним ответы из входящих
        /// </summary>
        private static List<Исходящее> СобратьИсходящие(DateTime procedureStartDate, List<IncomingMailRow> mailInList, List<MailOutRow> mailOutList, DateTime dateReport)
        {
            var ret = new List<Исходящее>();
            // With no outgoing rows there is nothing to list, so the copying and the loop are
            // skipped.
            if (mailOutList.Count == 0)
            {
                return ret;
            }
            //Отбор корневых
            List<MailOutRow> moRoot;//моРоот
            var listMailIn = new List<IncomingMailRow>();
            var listMailOut = new List<MailOutRow>();
            foreach (var inRow in mailInList)
            {
                listMailIn.Add(inRow);
            }
            foreach (var outRow in mailOutList)
            {
                listMailOut.Add(outRow);
            }
            // Each pass re-runs the root query, because the previous pass may have cleared
            // ContactId on more rows and turned them into roots. Removing the handled root at the
            // end shrinks the list by one, so the loop ends once no root remains.
            do
            {
                // A root is an outgoing row with no ContactId whose CreatedOn is null or falls in
                // the period, inclusive at both ends. Because && binds tighter than ||, a row with
                // a null CreatedOn qualifies whatever the dates.
                moRoot = listMailOut.Where(r => (!r.IsCreatedOnNull() && r.CreatedOn >= procedureStartDate && r.CreatedOn <= dateReport || r.IsCreatedOnNull()) && r.IsContactIdNull()).ToList();
                if (moRoot.Count == 0)
                {
                    break;
                }
                var mo = new Исходящее
                {
                    Id = moRoot[0].Id,
                    ДатаОтправки = moRoot[0].IsCreatedOnNull() ? string.Empty : moRoot[0].CreatedOn.ToShortDateString(),
                    ДатаПолучения = moRoot[0].IsSentOnNull() ? string.Empty : moRoot[0].SentOn.ToShortDateString(),
                    Получатель = moRoot[0].Body,
                    ТипЗапроса = moRoot[0].Category.ToString(),
                    Содержание = moRoot[0].ErrorText,
                    ОтветыНаИсходящее = new List<Письмо>()
                };

                // Replies are incoming rows whose ReplyToId equals the root's Id and whose
                // DateReceived is null or not after dateReport. There is no lower date bound here,
                // so a reply received before the procedure start is still attached.
                var replyInList = mailInList.Where(inRow => !inRow.IsReplyToIdNull() && inRow.ReplyToId == moRoot[0].Id && (inRow.IsDateReceivedNull() || (!inRow.IsDateReceivedNull() && inRow.DateReceived <= dateReport))).ToList();
                if (replyInList != null && replyInList.Count > 0)
                {
                    var replysID = new List<Guid>();
                    foreach (var replyRow in replyInList)
                    {
                        mo.ОтветыНаИсходящее.Add(new Письмо
                        {
                            Id = replyRow.Id,
                            Адресат = replyRow.Addresser,
                            Дата = replyRow.IsDateReceivedNull() ? string.Empty : replyRow.DateReceived.ToShortDateString(),
                            Содержание = replyRow.Name
                        });
                        replysID.Add(replyRow.Id);
                    }
                    //эти ответы больше не выводим в дочернюю таблицу корреспонденции
                    foreach (var outRow in listMailOut.Where(lm => !lm.IsContactIdNull() && replysID.Contains(lm.ContactId)))
                    {
                        // This edits the row objects shared with mailOutList, not copies of them.
                        // An outgoing row that referred to one of these replies then passes the
                        // root filter on a later pass and is listed as its own outgoing entry.
                        outRow.SetContactIdNull();
                    }
                }
                ret.Add(mo);
                listMailOut.Remove(moRoot[0]);
            } while (moRoot.Count > 0);
            // The sort key is the send date already formatted by ToShortDateString under the
            // current culture. For chronological order, DateParser.ParseDateOrNull has to read
            // that same format.
            ret = LambdaCaches.SortBy<Исходящее, string, DateTime?>(ret, x => x.ДатаОтправки, false, true, DateParser.ParseDateOrNull).ToList();
            return ret;
        }

        /// <summary>
        /// Входящие, а к ним исходящие 
        /// </summary>
        private static List<Входящее> СобратьВходящие(DateTime procedureStartDate, List<IncomingMailRow> mailInList, List<MailOutRow> mailOutList, DateTime dateReport)
        {
            // Unlike the outgoing builder, there is no early return here. An empty incoming list
            // simply makes the first root query empty, and the loop breaks.
            var ret = new List<Входящее>();
            List<IncomingMailRow> miRoot;//миРоот
            var listMailIn = new List<IncomingMailRow>();
            var listMailOut = new List<MailOutRow>();
            foreach (var inRow in mailInList)
            {
                listMailIn.Add(inRow);
            }
            foreach (var outRow in mailOutList)
            {
                listMailOut.Add(outRow);
            }
            do
            {
                // A root is an incoming row with no ReplyToId whose DateReceived is null or lies
                // within the period, inclusive at both ends; rows with a null date qualify
                // regardless.
                miRoot = listMailIn.Where(r => (r.IsDateReceivedNull()==false && r.DateReceived >= procedureStartDate && r.DateReceived <= dateReport || r.IsDateReceivedNull()) && r.IsReplyToIdNull()).ToList();
                if (miRoot.Count == 0)
                {
                    break;
                }
                var mi = new Входящее
                {
                    Id = miRoot[0].Id,
                    ДатаОтправки = miRoot[0].IsDateSentNull() ? string.Empty : miRoot[0].DateSent.ToShortDateString(),
                    ДатаПолучения = miRoot[0].IsDateReceivedNull() ? string.Empty : miRoot[0].DateReceived.ToShortDateString(),
                    Отправитель = miRoot[0].Addresser,
                    ТипЗапроса = miRoot[0].RequestType.ToString(),
                    Содержание = miRoot[0].Name,
                    ОтветыНаВходящее = new List<Письмо>()
                };

                // Answers are outgoing rows that point at this root through ContactId, with
                // CreatedOn null or inside the period. Rows whose ContactId was cleared earlier by
                // СобратьИсходящие no longer match.
                var replyOutList = listMailOut.Where(outRow => !outRow.IsContactIdNull() && outRow.ContactId == miRoot[0].Id && (outRow.IsCreatedOnNull() || (outRow.CreatedOn >= procedureStartDate && outRow.CreatedOn <= dateReport))).ToList();
                if (replyOutList != null && replyOutList.Count > 0)
                {
                    var replysID = new List<Guid>();
                    foreach (var replyRow in replyOutList)
                    {
                        mi.ОтветыНаВходящее.Add(new Письмо
                        {
                            Id = replyRow.Id,
                            Адресат = replyRow.Body,
                            Дата = replyRow.IsCreatedOnNull() ? string.Empty : replyRow.CreatedOn.ToShortDateString(),
                            Содержание = replyRow.ErrorText
                        });
                        replysID.Add(replyRow.Id);
                    }
                    //эти ответы больше не выводим в дочернюю таблицу корреспонденции
                    foreach (var inRow in listMailIn.Where(lm => !lm.IsReplyToIdNull() && replysID.Contains(lm.ReplyToId)))
                    {
                        // Incoming rows that replied to one of these answers lose their ReplyToId,
                        // so later passes pick them up as separate roots. The change is made on
                        // the row objects themselves.
                        inRow.SetReplyToIdNull();
                    }
                }
                ret.Add(mi);
                listMailIn.Remove(miRoot[0]);
            } while (miRoot.Count > 0);
            // Incoming entries are ordered by the received-date text, parsed back the same way as
            // in the outgoing list.
            ret = LambdaCaches.SortBy<Входящее, string, DateTime?>(ret, x => x.ДатаПолучения, false, true, DateParser.ParseDateOrNull).ToList();
            return ret;
        }

        private static string GetMeasureResult(MailOutRow mailOutRow, List<IncomingMailRow> listMailIn, OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo debtorInfo)
        {
            var ret = new StringBuilder();
            var mailInForAppl = listMailIn.Where(x => x.IsReplyToIdNull() == false && x.ReplyToId == mailOutRow.Id).ToList();
            string nameFIOPerson = string.Empty;
            foreach (var mailInRow in mailInForAppl)
            {
                if (mailInRow.IsExecutionResult)//если результат исполнения
                {
                    if (mailOutRow.IsCategoryNull())
                    {
                        nameFIOPerson = TextUtils.DeclinePhrase(mailInRow.Addresser, OBVEVO.Domain.Declension.Padezh.Genitive);
                    }
                    //в финанализе адресат будет "от кого-то других"
                    else if (mailOutRow.Category == 13.ToString())
                    {
                        nameFIOPerson = debtorInfo.FullNameGenetive;
                    }
                    else if (mailOutRow.Category == 11.ToString())
                    {
                        nameFIOPerson = debtorInfo.ShortName;
                        var dirfirstname = debtorInfo.DirectorFirstName;
                        if (!string.IsNullOrEmpty(dirfirstname))
                        {
                            nameFIOPerson += ", " + TitleDeclensionFormatter.Decline(dirfirstname, OBVEVO.Domain.Declension.Padezh.Genitive, false);
                        }

                    }
                    else
                    {
                        nameFIOPerson = TextUtils.DeclinePhrase(mailInRow.Addresser, OBVEVO.Domain.Declension.Padezh.Genitive);
                    }
                    if (mailInRow.IsDateReceivedNull() == true)
                    {
                        if (mailInRow.IsNameNull() || string.IsNullOrEmpty(mailInRow.Name))
                        {
                            ret.AppendFormat("Получен ответ от {0}", nameFIOPerson);
                        }
                        else
                        {
                            ret.Append(mailInRow.Name.Trim());
                        }
                    }
                    else
                    {
                        if (mailInRow.IsNameNull())
                        {
                            ret.AppendFormat("{0} получен ответ от {1}", mailInRow.DateReceived.ToShortDateString(), nameFIOPerson);
                        }
                        else
                        {
                            string sourceMessage = string.Empty;
                            if (mailInRow.Name.Length > 1)
                            {
                                Regex dateMatch = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");
                                string message = mailInRow.Name;
                                if (dateMatch.Match(mailInRow.Name).Success)
                                    message = dateMatch.Replace(message, "").Trim();
                                sourceMessage = message;
                            }
                            else
                                sourceMessage = mailInRow.Name;
                            ret.AppendFormat("{0} {1}", mailInRow.DateReceived.ToShortDateString(), sourceMessage.Trim());
                        }
                    }
                }
            }
            return ret.ToString();
        }
    }
}
