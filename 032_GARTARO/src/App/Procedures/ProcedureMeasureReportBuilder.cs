/*
 * Builds the measures of a procedure report from two sources: the JSON list in the procedure row's
 * measure column, and the outgoing letters flagged for the report that fall between the procedure
 * start and a cut-off date. Each such letter becomes an "Иные меры" entry. Its result text is
 * assembled by GetLastMailIn from the linked incoming replies, with the sender named in the
 * genitive case. The cut-off is dateFrom when given, otherwise the current time.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace App.Procedures
{
    internal class ProcedureMeasureReportBuilder
    {
        /// <summary>
        /// JSON measures come first in their stored order, followed by one entry per outgoing
        /// letter. A JSON measure is skipped only when it has a date later than dateFrom and no
        /// result, so a measure with a result is kept whatever its date.
        /// </summary>
        public static Мера[] GetMeasures(ManagerProcedureRow row, DateTime? dateFrom = null)
        {
            var measures = new List<Мера>();
            List<МераМодель> managerProcedureMeasures = Newtonsoft.Json.JsonConvert.DeserializeObject<List<МераМодель>>(row.measure);
            if (managerProcedureMeasures != null)
            {
                foreach (МераМодель measure in managerProcedureMeasures)
                {
                    if (measure.ДатаПринятойМеры != null && dateFrom != null && measure.ДатаПринятойМеры > dateFrom && string.IsNullOrEmpty(measure.Результат)) continue;

                    var res = new Мера();
                    res.Дата_принятой_меры = measure.ДатаПринятойМеры;
                    res.Вид_меры = measure.ВидМеры;
                    res.Принятая_мера = measure.ПринятаяМера;
                    res.Результат = measure.Результат;
                    measures.Add(res);
                }
            }

            // The letter period starts at proc_start_resolute when set and otherwise at
            // procedure_start.
            DateTime managerProcedureStartDate = (row.Isproc_start_resoluteNull()) ? row.procedure_start : row.proc_start_resolute;
            DateTime toDate = DateTime.Now;
            if (dateFrom != null) toDate = dateFrom.Value;

            var mailOuts = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(row.manproc_id, managerProcedureStartDate, toDate, true).MailOut.ToList();
            if (mailOuts.Count > 0)
            {
                // Debtor info and incoming letters are loaded once, and only when there is at
                // least one outgoing letter. Every GetLastMailIn call then shares them.
                var debtorInfo = DeptorBO.GetDebtorInfo(row.deptor_id);
                var mailIns = OBVEVO.Data.BO.Mail.MailInBO.GetByManProcIdAndIncludeReport(row.manproc_id, true).MailIn.ToList();
                foreach (var mailOut in mailOuts)
                {
                    Мера res = new Мера();
                    if (mailOut.Issend_dateNull()) res.Дата_принятой_меры = null;
                    else res.Дата_принятой_меры = mailOut.send_date;

                    res.Вид_меры = "Иные меры";

                    // The letter's report text is used when it is not blank, otherwise its
                    // document name.
                    if (string.IsNullOrWhiteSpace(mailOut.report_string)) res.Принятая_мера = mailOut.document_name;
                    else res.Принятая_мера = mailOut.report_string;

                    res.Результат = GetLastMailIn(mailOut, mailIns, debtorInfo, toDate);

                    measures.Add(res);
                }
            }

            return measures.ToArray();
        }

        /// <summary>
        /// Appends one piece of text per matching reply, with no separator between pieces. Returns
        /// an empty string when no reply matches.
        /// </summary>
        private static string GetLastMailIn(OBVEVO.Data.MailOutDS.MailOutRow mailOut, List<OBVEVO.Data.MailDS.MailInRow> mailIns,
            OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo debtorInfo, DateTime toDate)
        {
            var sb = new StringBuilder();
            // A reply matches when its reply_id equals the outgoing letter's mail_id and it either
            // has no receipt date or was received on or before toDate. Replies not flagged
            // include_report are dropped in the loop below.
            var list = mailIns.Where((OBVEVO.Data.MailDS.MailInRow row) => !row.Isreply_idNull() && row.reply_id == mailOut.mail_id && (row.Isreceipt_dateNull() || !row.Isreceipt_dateNull() && row.receipt_date <= toDate)).ToList();
            string senderPadezh = string.Empty;
            foreach (OBVEVO.Data.MailDS.MailInRow mailIn in list)
            {
                if (!mailIn.include_report) { continue; }

                // The sender name depends on the outgoing letter's type_request. For "13" it is
                // the debtor's genitive full name. For "11" it is the debtor's short name plus the
                // director's name in the genitive when present. Any other value, or none, declines
                // the reply's sender to the genitive.
                if (mailOut.Istype_requestNull())
                {
                    senderPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, Padezh.Genitive);
                }
                else if (mailOut.type_request == "13")
                {
                    senderPadezh = debtorInfo.FullNameGenetive;
                }
                else if (mailOut.type_request == "11")
                {
                    senderPadezh = debtorInfo.ShortName;
                    string directorName = debtorInfo.DirectorFirstName;
                    if (!string.IsNullOrEmpty(directorName))
                    {
                        senderPadezh = senderPadezh + ", " + ExclusionWordsName.GetFIOToPadezh(directorName, Padezh.Genitive, false);
                    }
                }
                else
                {
                    senderPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, Padezh.Genitive);
                }

                // Without a receipt date, the reply's own report text is used when non-empty, else
                // a generic phrase. With a date but no report text, the date precedes the generic
                // phrase.
                if (mailIn.Isreceipt_dateNull())
                {
                    if (mailIn.Isreport_stringNull() || string.IsNullOrEmpty(mailIn.report_string))
                    {
                        sb.AppendFormat("Получен ответ от {0}", senderPadezh);
                    }
                    else { sb.Append(mailIn.report_string.Trim()); }

                }
                else if (mailIn.Isreport_stringNull())
                {
                    sb.AppendFormat("{0} получен ответ от {1}", mailIn.receipt_date.ToShortDateString(), senderPadezh);
                }
                else
                {
                    string rs = string.Empty;
                    // A leading dd.dd.dddd date in the report text is removed, since the receipt
                    // date is written in front instead. A one-character text is used as it is.
                    if (mailIn.report_string.Length > 1)
                    {
                        Regex regex = new Regex("^\\d\\d\\.\\d\\d\\.\\d\\d\\d\\d");
                        string item = mailIn.report_string;
                        if (regex.Match(mailIn.report_string).Success)
                        {
                            item = regex.Replace(item, "").Trim();
                        }

                        rs = item;
                    }
                    else
                    {
                        rs = mailIn.report_string;
                    }

                    sb.AppendFormat("{0} {1}", mailIn.receipt_date.ToShortDateString(), rs.Trim());
                }
            }

            return sb.ToString();
        }

    }
}
