/*
 * Builds the correspondence section of a report from a procedure's incoming and outgoing mail
 * rows, loaded either through the business-object layer by procedure id or from a preview data
 * buffer. Both entry points choose a period start and pass the same row lists, with the action
 * execution date as the upper bound, to two list builders. One lists outgoing letters with their
 * incoming answers; the other lists incoming letters with their outgoing answers. Each builder
 * repeatedly takes the first row in the period that is not itself a reply (null reply_id) and
 * attaches its direct replies. It then turns the replies to those replies into new top-level rows
 * by clearing their reply_id. A separate helper composes a text summary of the incoming answers to
 * one outgoing letter.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Helpers;
using OBVEVO.Domain.Declension;
using GARTARO.NameDeclension.Core.MorpherDeclension;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using OBVEVO.Domain.Debtor.DebtorData;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Data = OBVEVO.Data;

namespace App.Claims
{
	/// <summary>
	/// Stateless: every member is static and works only on rows passed in or loaded during the
	/// call.
	/// </summary>
	class CorrespondenceReportBuilder
	{

        /// <summary>
        /// корреспонденция XML модель атрибутов
        /// </summary>
        /// <param name="managerProcedureRow">данные процедуры</param>
        /// <param name="actionExecutionDate">дата исполнения поручения</param>
        /// <returns>корреспонденция XML модель атрибутов</returns>
        public static GARTARO.ReportPreviewPersonal.Report.Models.Корреспонденция
            BuildFromProcedure(OBVEVO.Data
            .ManagerProcedureDS.ManagerProcedureRow
            managerProcedureRow, DateTime actionExecutionDate)
        {
            // Every mail row of the procedure is loaded here; all period filtering happens later
            // in the list builders.
            List<Data.MailDS.MailInRow> mailInRowList = MailInBO
                .GetByManProcIdAndIncludeOtherData(
                managerProcedureRow.manproc_id).MailIn.ToList();
            List<Data.MailOutDS.MailOutRow> mailOutRowList = MailOutBO
                .GetByManProcIdAndIncludeOtherData(
                managerProcedureRow.manproc_id).MailOut.ToList();
            // The period starts at proc_start_resolute when it is set and falls back to
            // procedure_start otherwise; top-level rows dated before it are left out.
            DateTime report_period = managerProcedureRow
                .Isproc_start_resoluteNull() ? managerProcedureRow
                .procedure_start : managerProcedureRow.proc_start_resolute;
            var model = new GARTARO.ReportPreviewPersonal.Report.Models
                .Корреспонденция();
            // Outgoing is built before incoming, and both calls get the same row lists. The
            // outgoing builder clears reply_id on the shared rows, so the incoming call sees those
            // rows with the cleared value.
            model.Исходящие = CorrespondenceReportBuilder
                .getAMA_ReportPreviewPersonal_Report_Исходящее_List
                (report_period, mailInRowList, mailOutRowList,
                actionExecutionDate);
            model.Входящие = CorrespondenceReportBuilder
                .getAMA_ReportPreviewPersonal_Report_Входящее_List(report_period,
                mailInRowList, mailOutRowList,
                actionExecutionDate);
            return model;
        }

        /// <summary>
		/// корреспонденция XML модель атрибутов
		/// </summary>
		/// <param name="dataBuffer">буфер данных</param>
		/// <param name="actionExecutionDate">дата исполнения поручения</param>
		/// <returns>корреспонденция XML модель атрибутов</returns>
		public static GARTARO.ReportPreviewPersonal.Report.Models.Корреспонденция
			BuildFromBuffer(ManagerReportPreviewDataBuffer dataBuffer,
						DateTime actionExecutionDate)
		{
			List<Data.MailDS.MailInRow> MailInRowList = dataBuffer.GetMailInIncludeOtherData().ToList();
			List<Data.MailOutDS.MailOutRow> MailOutRowList = dataBuffer.GetMailOutIncludeOtherData().ToList();
			// The buffer path takes the period start from the buffer's ProcedureStart as is, with
			// no proc_start_resolute fallback.
			DateTime report_period = dataBuffer.ProcedureStart;

			var model = new GARTARO.ReportPreviewPersonal.Report.Models.Корреспонденция();

			model.Исходящие = getAMA_ReportPreviewPersonal_Report_Исходящее_List(report_period, MailInRowList
				, MailOutRowList, actionExecutionDate);
			model.Входящие = getAMA_ReportPreviewPersonal_Report_Входящее_List(report_period, MailInRowList
				, MailOutRowList, actionExecutionDate);

			return model;
		}
		
		/// <summary>
        /// исходящее список XML моделей атрибутов
        /// </summary>
        /// <param name="Issend_dateProcReport">дата отчетного периода</param>
        /// <param name="mailInRowList">почта входящая</param>
        /// <param name="mailOutRowList">почта исходящяя</param>
        /// <param name="actionExecutionDate">дата исполнения поручения</param>
        /// <returns>исходящее список XML моделей атрибутов</returns>
        private static List<GARTARO.ReportPreviewPersonal.Report.Models.Исходящее>
            getAMA_ReportPreviewPersonal_Report_Исходящее_List(DateTime
            Issend_dateProcReport, List<Data.MailDS.MailInRow>
            mailInRowList, List<Data.MailOutDS.MailOutRow>
            mailOutRowList, DateTime actionExecutionDate)
        {
            List<GARTARO.ReportPreviewPersonal.Report.Models.Исходящее> result
                = new List<GARTARO.ReportPreviewPersonal.Report.Models.Исходящее>();
            // With no outgoing rows the empty result is returned without sorting. The incoming
            // builder has no such shortcut and relies on its loop finding no candidates.
            if (mailOutRowList.Count == 0)
            {
                return result;
            }
            // The working lists copy only references. Removing a row from MailOutRowList leaves
            // the caller's list intact, but Setreply_idNull below changes the row object itself,
            // and that change persists after the method returns.
            List<Data.MailDS.MailInRow> MailInRowList = new List<OBVEVO.Data
                .MailDS.MailInRow>();
            List<Data.MailOutDS.MailOutRow> MailOutRowList = new List<OBVEVO.Data
                .MailOutDS.MailOutRow>();
            foreach (var rowMailIn in mailInRowList)
            {
                MailInRowList.Add(rowMailIn);
            }
            foreach (var rowMailOut in mailOutRowList)
            {
                MailOutRowList.Add(rowMailOut);
            }

       
            // Each pass handles one row and removes it from MailOutRowList, so the loop runs at
            // most once per outgoing row. Clearing reply_id can turn existing rows into candidates
            // but never adds rows.
            while (true)
            {
                // Candidates are rows with a null reply_id that are either undated or sent within
                // [Issend_dateProcReport, actionExecutionDate], both ends inclusive. The list is
                // rebuilt on every pass because the previous pass removed a row and may have
                // cleared reply_id on others.
                List<Data.MailOutDS.MailOutRow> mailJustOutAndHasNoResponces =
                    MailOutRowList.Where(mo => ((!mo.Issend_dateNull()
                    && mo.send_date >= Issend_dateProcReport
                    && mo.send_date <= actionExecutionDate) || mo
                    .Issend_dateNull()) && mo.Isreply_idNull()).ToList();

                if (mailJustOutAndHasNoResponces.Count == 0)
                {
                    break;
                }

                GARTARO.ReportPreviewPersonal.Report.Models.Исходящее value_Исходящее
                    = new GARTARO.ReportPreviewPersonal.Report.Models.Исходящее();
                // Only the first candidate is used per pass, in MailOutRowList order; the sort at
                // the end decides the output order.
                value_Исходящее.Id = mailJustOutAndHasNoResponces[0].mail_id;
                value_Исходящее.ДатаОтправки = mailJustOutAndHasNoResponces[0]
                    .Issend_dateNull() ? String.Empty : mailJustOutAndHasNoResponces[0]
                    .send_date.ToShortDateString();
                value_Исходящее.ДатаПолучения = mailJustOutAndHasNoResponces[0]
                    .Isreceipt_dateNull() ? String.Empty : mailJustOutAndHasNoResponces[0]
                    .receipt_date.ToShortDateString();
                // Получатель is filled from the row's sender field as stored. Missing send or
                // receipt dates become empty strings, not null.
                value_Исходящее.Получатель = mailJustOutAndHasNoResponces[0].sender;
                value_Исходящее.ТипЗапроса = mailJustOutAndHasNoResponces[0]
                    .type_request.ToString();
                value_Исходящее.Содержание = mailJustOutAndHasNoResponces[0]
                    .report_string;
                value_Исходящее.ОтветыНаИсходящее = new List<GARTARO.ReportPreviewPersonal
                    .Report.Models.Письмо>();

                // Replies are searched in the caller's mailInRowList, not in a working copy. An
                // incoming row counts if its reply_id equals this letter's mail_id and it is
                // undated or received on or before actionExecutionDate; unlike the candidate
                // filter, there is no lower period bound here.
                var mailInResponcesToMailOutJust = mailInRowList
                    .Where(mi => !mi.Isreply_idNull() &&
                    mi.reply_id == mailJustOutAndHasNoResponces[0].mail_id &&
                    ((mi.Isreceipt_dateNull() || !mi.Isreceipt_dateNull() &&
                    mi.receipt_date <= actionExecutionDate))).ToList();

                if (mailInResponcesToMailOutJust != null &&
                    mailInResponcesToMailOutJust.Count > 0)
                {
                    List<Guid> responcesIdList = new List<Guid>();
                    foreach (var mailInResponceToMailOutJust in
                        mailInResponcesToMailOutJust)
                    {
                        value_Исходящее.ОтветыНаИсходящее.Add(new GARTARO.ReportPreviewPersonal
                            .Report.Models.Письмо
                        {
                            Id = mailInResponceToMailOutJust.mail_id,
                            Адресат = mailInResponceToMailOutJust.sender,
                            Дата = mailInResponceToMailOutJust.Isreceipt_dateNull()
                            ? String.Empty : mailInResponceToMailOutJust.receipt_date.ToShortDateString(),
                            Содержание = mailInResponceToMailOutJust.report_string
                        });
                        responcesIdList.Add(mailInResponceToMailOutJust.mail_id);
                    }

                    // Outgoing rows that answer one of these replies lose their reply_id, so a
                    // later pass lists them on their own. Example: outgoing A, incoming B replying
                    // to A, outgoing C replying to B. Pass one lists A with answer B and clears
                    // C.reply_id; pass two lists C if it is undated or sent within the period.
                    foreach (var mailOutNestedInJust in MailOutRowList.Where(mo =>
                        !mo.Isreply_idNull() && responcesIdList.Contains(mo.reply_id)))
                    {
                        mailOutNestedInJust.Setreply_idNull();
                    }
                }

                result.Add(value_Исходящее);
                // Removing the handled row is what moves the loop forward; without it the same
                // candidate would be picked on every pass.
                MailOutRowList.Remove(mailJustOutAndHasNoResponces[0]);
                if (mailJustOutAndHasNoResponces.Count == 0)
                {
                    break;
                }
            }

            // ДатаОтправки is a short-date string, so the sort converts it back to a date through
            // ConvertHelper.ConvertStringToDate.
            result = SortHelper.SortByField(result, p => p.ДатаОтправки, false,
                true, ConvertHelper.ConvertStringToDate).ToList();

            return result;
        }

        /// <summary>
        /// входящее список XML моделей атрибутов
        /// </summary>
        /// <param name="beginPeriod">дата отчетного периода</param>     
        /// <param name="mailInRowList">почта входящая</param>
        /// <param name="mailOutRowList">почта исходящяя</param>
        /// <param name="actionExecutionDate">дата исполнения поручения</param>
        /// <returns>входящее список XML моделей атрибутов</returns>
        private static List<GARTARO.ReportPreviewPersonal.Report.Models.Входящее>
            getAMA_ReportPreviewPersonal_Report_Входящее_List(DateTime beginPeriod,
            List<Data.MailDS.MailInRow> mailInRowList, List<Data.MailOutDS
            .MailOutRow> mailOutRowList, DateTime actionExecutionDate)
        {
            List<GARTARO.ReportPreviewPersonal.Report.Models.Входящее> result
                = new List<GARTARO.ReportPreviewPersonal.Report.Models.Входящее>();
            List<Data.MailDS.MailInRow> MailInRowList = new
                List<Data.MailDS.MailInRow>();
            List<Data.MailOutDS.MailOutRow> MailOutRowList = new
                List<Data.MailOutDS.MailOutRow>();
            foreach (var rowMailIn in mailInRowList)
            {
                MailInRowList.Add(rowMailIn);
            }
            foreach (var rowMailOut in mailOutRowList)
            {
                MailOutRowList.Add(rowMailOut);
            }
            while (true)
            {
                // Mirrors the outgoing filter, using receipt_date. Candidates are incoming rows
                // with a null reply_id that are undated or received within [beginPeriod,
                // actionExecutionDate], both ends inclusive.
                List<Data.MailDS.MailInRow> mailJustInAndHasNoResponcess =
                    MailInRowList.Where(mi => ((!mi.Isreceipt_dateNull()
                    && mi.receipt_date >= beginPeriod && mi.receipt_date
                    <= actionExecutionDate) || mi.Isreceipt_dateNull())
                    && mi.Isreply_idNull()).ToList();
                if (mailJustInAndHasNoResponcess.Count == 0)
                {
                    break;
                }
                GARTARO.ReportPreviewPersonal.Report.Models.Входящее
                    value_Входящее = new GARTARO.ReportPreviewPersonal.Report
                    .Models.Входящее();
                value_Входящее.Id = mailJustInAndHasNoResponcess[0].mail_id;
                value_Входящее.ДатаОтправки = mailJustInAndHasNoResponcess[0]
                    .Issend_dateNull() ? String.Empty : mailJustInAndHasNoResponcess[0]
                    .send_date.ToShortDateString();
                value_Входящее.ДатаПолучения = mailJustInAndHasNoResponcess[0]
                    .Isreceipt_dateNull() ? String.Empty : mailJustInAndHasNoResponcess[0]
                    .receipt_date.ToShortDateString();
                value_Входящее.Отправитель = mailJustInAndHasNoResponcess[0]
                    .sender;
                // ТипЗапроса comes from type_reply here, whereas outgoing entries use
                // type_request.
                value_Входящее.ТипЗапроса = mailJustInAndHasNoResponcess[0]
                    .type_reply.ToString();
                value_Входящее.Содержание = mailJustInAndHasNoResponcess[0]
                    .report_string;
                value_Входящее.ОтветыНаВходящее = new List<GARTARO.ReportPreviewPersonal
                    .Report.Models.Письмо>();
                // Answers come from the working MailOutRowList. Unlike the incoming answers in the
                // outgoing builder, they are bounded on both sides: undated or sent between
                // beginPeriod and actionExecutionDate.
                var mailOutResponcesToMailInJust = MailOutRowList.Where(mo
                    => !mo.Isreply_idNull() && mo.reply_id ==
                    mailJustInAndHasNoResponcess[0].mail_id &&
                    ((mo.Issend_dateNull() || mo.send_date >=
                    beginPeriod && mo.send_date <= actionExecutionDate)))
                    .ToList();
                if (mailOutResponcesToMailInJust != null && mailOutResponcesToMailInJust.Count > 0)
                {
                    List<Guid> responcesIdList = new List<Guid>();
                    foreach (var mailOutResponceToMailInJust in
                        mailOutResponcesToMailInJust)
                    {
                        value_Входящее.ОтветыНаВходящее.Add(new GARTARO.ReportPreviewPersonal
                          .Report.Models.Письмо
                        {
                            Id = mailOutResponceToMailInJust.mail_id,
                            Адресат = mailOutResponceToMailInJust.sender,
                            Дата = mailOutResponceToMailInJust.Issend_dateNull()
                           ? String.Empty
                           : mailOutResponceToMailInJust.send_date.ToShortDateString(),
                            Содержание = mailOutResponceToMailInJust.report_string
                        });
                        responcesIdList.Add(mailOutResponceToMailInJust.mail_id);
                    }
                    // Incoming rows that reply to these answers lose their reply_id and become
                    // candidates on a later pass. Example: incoming X, outgoing Y replying to X,
                    // incoming Z replying to Y. X is listed with answer Y, and Z is listed next as
                    // its own entry if its receipt date fits the period.
                    foreach (var mailInNestedInJust in MailInRowList.Where(mi =>
                       !mi.Isreply_idNull() && responcesIdList.Contains(mi.reply_id)))
                    {
                        mailInNestedInJust.Setreply_idNull();
                    }
                }
                result.Add(value_Входящее);
                MailInRowList.Remove(mailJustInAndHasNoResponcess[0]);
                if (mailJustInAndHasNoResponcess.Count == 0)
                {
                    break;
                }
            }
            // Ordered by receipt date, which is converted back from its short-date string for the
            // comparison.
            result = SortHelper.SortByField(result, p => p.ДатаПолучения,
                false, true, ConvertHelper.ConvertStringToDate).ToList();
            return result;
        }

        /// <summary>
        /// The method returns the response text from incoming mail as a parameter to the outgoing.
        /// </summary>
        /// <param name="mailOut">row out mail</param>
        /// <param name="mailIns">List of rows incoming mail</param>
        /// <param name="debtor">the debtor</param>
        private static String GetResponseTextIn(Data.MailOutDS.MailOutRow mailOut, List<Data.MailDS.MailInRow> mailIns, DebtorFullInfo debtor)
        {
            StringBuilder stringBuilder = new StringBuilder();

            // Only incoming rows whose reply_id equals mailOut.mail_id are used, and those with
            // include_report false are skipped. Each kept row appends one fragment to the builder.
            List<Data.MailDS.MailInRow> mailInRowList = mailIns.Where(emI => !emI.Isreply_idNull() && emI.reply_id == mailOut.mail_id).ToList();

            String toWho = String.Empty;
            foreach (Data.MailDS.MailInRow mailIn in mailInRowList)
            {

                if (!mailIn.include_report)
                {
                    continue;
                }

                // toWho names the responder in the genitive case. Creditor requests use the
                // debtor's genitive full name. ГИБДД requests use the debtor's short name plus the
                // director's first name in genitive. Any other type, or a null type_request, uses
                // the sender declined to genitive. The null check comes first because reading a
                // null typed column throws.
                if (mailOut.Istype_requestNull())
                {
                    toWho = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, Padezh.Genitive);
                }
                else if (mailOut.type_request == GARTARO.Domain.TypeRequestEnum.Кредиторам.ToString())
                {
                    toWho = debtor.FullNameGenetive;
                }
                else if (mailOut.type_request == GARTARO.Domain.TypeRequestEnum.ГИБДД.ToString())
                {
                    toWho = debtor.ShortName;
                    String DirectorFirstName = debtor.DirectorFirstName;
                    if (!String.IsNullOrEmpty(DirectorFirstName))
                    {
                        toWho += ", " + GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(DirectorFirstName, Padezh.Genitive, false);
                    }
                }
                else
                {
                    toWho = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(mailIn.sender, Padezh.Genitive);
                }
                // toWho appears only when the report text is missing or empty; otherwise the
                // stored text is used. With no receipt date, the fragment gets no date prefix.
                if (mailIn.Isreceipt_dateNull())
                {
                    if (mailIn.Isreport_stringNull() || String.IsNullOrEmpty(mailIn.report_string))
                    {
                        stringBuilder.AppendFormat("Получен ответ от {0}", toWho);
                    }
                    else
                    {
                        stringBuilder.Append(mailIn.report_string.Trim());
                    }
                }
                else if (mailIn.Isreport_stringNull())
                {
                    // A receipt date with no report text gives "<short date> получен ответ от
                    // <toWho>".
                    stringBuilder.AppendFormat("{0} получен ответ от {1}", mailIn.receipt_date.ToShortDateString(), toWho);
                }
                else
                {
                    String tempStr= string.Empty;
                    // A leading dd.dd.dddd pattern is stripped from the report text, so the
                    // fragment starts with the receipt date taken from the row. Texts of length 0
                    // or 1 skip the check and are used as they are.
                    if (mailIn.report_string.Length > 1)
                    {
                        Regex checkDateRegex = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");
                        String tempStr2 = mailIn.report_string;
                        if (checkDateRegex.Match(mailIn.report_string).Success)
                        { 
                         tempStr2 = (checkDateRegex.Replace(tempStr2, "")).Trim();
                        }
                        tempStr = tempStr2;
                    }
                    else
                    {
                        tempStr = mailIn.report_string;
                    }

                    stringBuilder.AppendFormat("{0} {1}", mailIn.receipt_date.ToShortDateString(), tempStr.Trim());
                }
            }

            return stringBuilder.ToString();
        }
    }
}
