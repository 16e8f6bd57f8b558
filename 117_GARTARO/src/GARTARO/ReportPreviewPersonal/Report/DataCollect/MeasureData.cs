/*
 * Builds the array of measures for a report from two sources: measures stored as JSON in the
 * procedure row's measure field, and outgoing letters whose result text is assembled from the
 * replies to them. The two Collect overloads do the same work. The first queries the business
 * objects by procedure id and date period; the second reads from a preloaded
 * ManagerReportPreviewDataBuffer. Both filter the JSON measures against the report date, turn each
 * outgoing letter into a measure, and call GetInfoByIncomingMailOut with the same cutoff date.
 * JSON measures come first in the returned array, followed by the letter-based ones.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using OBVEVO.Domain;
using OBVEVO.Domain.Debtor;
using GARTARO.ReportPreviewPersonal.Models;

using System.Text.RegularExpressions;
using System.Text;
using OBVEVO.Domain.Declension;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using GARTARO.ReportPreviewPersonal.Report.Models;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public class MeasureData
    {
        /// <summary>
        /// Loads outgoing and incoming mail and debtor data itself; dateReport null means no date
        /// filter for JSON measures and the current time as the period end.
        /// </summary>
        public static Мера[] Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            var listMeasures = new List<Мера>();
            var jsMeasures =
                Newtonsoft.Json.JsonConvert.DeserializeObject<List<МераМодель>>(manProcRow.measure);
            // A null list from deserialization simply skips the JSON part; letter-based measures
            // are still collected.
            if (jsMeasures != null)
            {
                foreach (var jsSimpelMeasure in jsMeasures)
                {
                    // A JSON measure is kept unless it has a date later than the report date and
                    // an empty result. For example, with a report date of the 1st, a measure dated
                    // the 5th with an empty result is dropped, while the same measure with result
                    // "x" is kept.
                    if (
                        (jsSimpelMeasure.ДатаПринятойМеры == null ||
                         dateReport == null ||
                         !(jsSimpelMeasure.ДатаПринятойМеры > dateReport))
                        || !String.IsNullOrEmpty(jsSimpelMeasure.Результат))
                    {
                        listMeasures.Add(new Мера()
                        {
                            Дата_принятой_меры = jsSimpelMeasure.ДатаПринятойМеры,
                            Вид_меры = jsSimpelMeasure.ВидМеры,
                            Принятая_мера = jsSimpelMeasure.ПринятаяМера,
                            Результат = jsSimpelMeasure.Результат
                        });
                    }
                }
            }


            // The period starts at proc_start_resolute when set, otherwise at procedure_start, and
            // ends at dateEnd, which also limits which replies count.
            DateTime dateStart = manProcRow.Isproc_start_resoluteNull()
                                     ? manProcRow.procedure_start
                                     : manProcRow.proc_start_resolute;
            DateTime dateEnd = dateReport == null ? DateTime.Now : dateReport.Value;
            var listMailOutRows = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(manProcRow.manproc_id, dateStart,
                                                                                        dateEnd, true).MailOut.ToList();
            // Debtor info and incoming mail are fetched only when at least one outgoing letter
            // exists, so an empty period costs no further queries.
            if (listMailOutRows.Count > 0)
            {
                var dataDebtor = DeptorBO.GetDebtorInfo(manProcRow.deptor_id);
                var dataMailIn = MailInBO.GetByManProcIdAndIncludeReport(manProcRow.manproc_id, true).MailIn.ToList();
                foreach (var mailOutRow in listMailOutRows)
                {
                    var measure = new Мера();
                    // A letter without a send date yields a measure with a null date rather than a
                    // default DateTime.
                    if (mailOutRow.Issend_dateNull()) measure.Дата_принятой_меры = null;
                    else
                        measure.Дата_принятой_меры = mailOutRow.send_date;
                    measure.Вид_меры = "Иные меры";
                    // The letter's report_string is preferred; an empty or whitespace-only one
                    // falls back to the document name.
                    if (string.IsNullOrWhiteSpace(mailOutRow.report_string))
                        measure.Принятая_мера = mailOutRow.document_name;
                    else
                        measure.Принятая_мера = mailOutRow.report_string;

                    measure.Результат = GetInfoByIncomingMailOut(mailOutRow, dataMailIn, dataDebtor, dateEnd);
                    listMeasures.Add(measure);
                }
            }
           
            return listMeasures.ToArray();
        }

        /// <summary>
        /// Same result as the other overload, but all rows come from the buffer, and the debtor is
        /// built from the buffered row instead of being looked up by id.
        /// </summary>
        public static Мера[] Collect(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var listMeasures = new List<Мера>();
            var jsMeasures =
                Newtonsoft.Json.JsonConvert.DeserializeObject<List<МераМодель>>(dataBuffer.ManagerProcedureRow.measure);
            if (jsMeasures != null)
            {
                foreach (var jsSimpelMeasure in jsMeasures)
                {
                    if (
                        (jsSimpelMeasure.ДатаПринятойМеры == null ||
                         dateReport == null ||
                         !(jsSimpelMeasure.ДатаПринятойМеры > dateReport))
                        || !String.IsNullOrEmpty(jsSimpelMeasure.Результат))
                    {
                        listMeasures.Add(new Мера()
                        {
                            Дата_принятой_меры = jsSimpelMeasure.ДатаПринятойМеры,
                            Вид_меры = jsSimpelMeasure.ВидМеры,
                            Принятая_мера = jsSimpelMeasure.ПринятаяМера,
                            Результат = jsSimpelMeasure.Результат
                        });
                    }
                }
            }


            // The buffer selects the letters up to the cutoff; with no report date the current
            // time is used here and again when building results.
            var listMailOutRows = dataBuffer.GetMeasureFromMailOut(dateReport ?? DateTime.Now);
            if (listMailOutRows.Any())
            {
                var dataDebtor = DeptorBO.GetDebtorInfo2(dataBuffer.DebtorRow);
                var dataMailIn = dataBuffer.MailDS.MailIn.ToList();
                foreach (var mailOutRow in listMailOutRows)
                {
                    var measure = new Мера();
                    if (mailOutRow.Issend_dateNull()) measure.Дата_принятой_меры = null;
                    else
                        measure.Дата_принятой_меры = mailOutRow.send_date;
                    measure.Вид_меры = "Иные меры";
                    if (string.IsNullOrWhiteSpace(mailOutRow.report_string))
                        measure.Принятая_мера = mailOutRow.document_name;
                    else
                        measure.Принятая_мера = mailOutRow.report_string;

                    measure.Результат = GetInfoByIncomingMailOut(mailOutRow, dataMailIn, dataDebtor, dateReport ?? DateTime.Now);
                    listMeasures.Add(measure);
                }
            }

            return listMeasures.ToArray();
        }

        private static string GetInfoByIncomingMailOut(MailOutDS.MailOutRow mailOutRow, List<MailDS.MailInRow> listMailIn, OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo dataDebtor, DateTime dateReport)
        {
            // Replies are matched through reply_id equal to the letter's mail_id; a reply with no
            // receipt date always passes, and a dated one only if received on or before the
            // cutoff.
            var listMailInWhere = listMailIn
                                .Where(mailIn => 
                                    ((!mailIn.Isreply_idNull()) && (mailIn.reply_id == mailOutRow.mail_id))
                                        && ((mailIn.Isreceipt_dateNull())
                                    || ((!mailIn.Isreceipt_dateNull()) && (mailIn.receipt_date <= dateReport)))).ToList();
            var sb = new StringBuilder();
            var from = String.Empty;
            foreach (var mailInRow in listMailInWhere)
            {
                // Replies not flagged include_report add nothing, even when they match the letter.
                if (mailInRow.include_report)
                {

                    // The wording of "from" depends on the letter's type_request: the strings "13"
                    // and "11" select debtor-based names, and null or any other value uses the
                    // reply's sender in the genitive case.
                    if (mailOutRow.Istype_requestNull())
                    {
                        from = mailInRow.sender.GetTextToPadezh(Padezh.Genitive);
                    }
                    else if (mailOutRow.type_request == 13.ToString())
                    {
                        from = dataDebtor.FullNameGenetive;
                    }
                    else if (mailOutRow.type_request == 11.ToString())
                    {
                        // For "11" the debtor's short name is used, followed by a comma and the
                        // director's first name in the genitive when that name is present.
                        from = dataDebtor.ShortName;
                        var firsartNameDirector = dataDebtor.DirectorFirstName;
                        if (!string.IsNullOrEmpty(firsartNameDirector))
                            from = from + ", " + firsartNameDirector.GetFIOToPadezh(Padezh.Genitive, false);
                    }
                    else
                    {
                        from = mailInRow.sender.GetTextToPadezh(Padezh.Genitive);
                    }

                    // Undated replies contribute their trimmed report_string, or a generic "reply
                    // received from" phrase when it is null or empty.
                    if (mailInRow.Isreceipt_dateNull())
                    {
                        if (mailInRow.Isreport_stringNull() || string.IsNullOrEmpty(mailInRow.report_string))
                        {
                            sb.AppendFormat("Получен ответ от {0}", from);
                        }
                        else
                            sb.Append(mailInRow.report_string.Trim());
                    }
                    else
                    {
                        if (mailInRow.Isreport_stringNull())
                        {
                            // A dated reply with a null report_string gets the receipt date
                            // followed by the generic phrase.
                            sb.AppendFormat("{0} получен ответ от {1}", mailInRow.receipt_date.ToShortDateString(), from);
                        }
                        else
                        {
                            var result = String.Empty;
                            // A report_string that begins with a dd.dd.dddd date has that prefix
                            // removed, so only the receipt date is shown in front of the text.
                            // Strings of length zero or one skip the regex.
                            if (mailInRow.report_string.Length > 1)
                            {
                                Regex regexObj = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");
                                var stroka = mailInRow.report_string;
                                if (regexObj.Match(mailInRow.report_string).Success)
                                {
                                    stroka = regexObj.Replace(stroka, "").Trim();
                                }
                                result = stroka;
                            }
                            else
                            {
                                result = mailInRow.report_string;
                            }
                            sb.AppendFormat("{0} {1}", mailInRow.receipt_date.ToShortDateString(), result.Trim());
                        }
                    }
                }
            }
            // Pieces from several replies are appended without any separator; no matching replies
            // gives an empty string.
            return sb.ToString();
        }
    }
}
