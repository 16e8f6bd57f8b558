/*
 * Fills the report text fields of outgoing and incoming letters for every manager procedure.
 * Update stores the target version string, which later picks the outgoing text builder: "3.96"
 * selects GetMailOutReportString and "3.99.1" selects GetMailOutReportString3991; any other value
 * leaves report_string as loaded. For each procedure the outgoing rows are handled first. The
 * debtor info object is then fetched once and passed to the text builder for every incoming row.
 * Changed outgoing rows are saved through MailOutBO and then through an adapter built on
 * GetUpdatingCommand, while incoming rows are saved through MailInBO.
 */
using System;
using System.Data;
using System.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using GARTARO.NameDeclension.Core;
using log4net;
using OBVEVO.Domain.Declension;

namespace OBVEVO.DBUpdate.MailUpdate
{
    public class MailUpdateReportString
    {
        private readonly ILog log = LogManager.GetLogger(typeof(MailUpdateReportString));

        /// <summary>
        /// Set by Update before any per-procedure work. UpdateMailOutForManagerProcedure reads it
        /// to choose the builder, so it has to be set before that method runs.
        /// </summary>
        private string targetVersion;

        public void Update(IDbConnection connection, string version)
        {
            targetVersion = version;
            // Only the two known versions get a start message; any other value still runs the full
            // loop.
            if (targetVersion == "3.96")
                log.InfoFormat("Обновляем данные для отчетов: {0} -- {1}",
                                "3.95.1",
                                "3.96");
            else if (targetVersion == "3.99.1")
                log.InfoFormat("Обновляем данные для отчетов: {0} -- {1}",
                                "3.99.0",
                                "3.99.1");

            // Procedures are processed one after another. An exception in the outgoing step is
            // rethrown and ends the whole loop, leaving later procedures unprocessed.
            var mpDS = ManagerProcedureBO.GetAll(false);
            foreach (var mp in mpDS.ManagerProcedure)
            {
                log.DebugFormat("Обновление для процедуры ID: {0}", mp.manproc_id);
                UpdateMailOutForManagerProcedure(mp);
                // Fetched once per procedure and shared by all its incoming rows.
                // GetMailInReportString reads a property from it by reflection, so its runtime
                // type has to carry that property.
                object deptorFioMrOMsu = DeptorBO.GetDebtorInfo(mp.deptor_id);
                UpdateMailInForManagerProcedure(mp, deptorFioMrOMsu);
                log.DebugFormat("Обновление для процедуры ID: {0} выполнено", mp.manproc_id);
            }

            log.Info("Данные для отчетов обновлены");
        }

        /// <summary>
        /// Обновление для всех исходящих процедуры
        /// </summary>
        /// <param name="manProc">запись процедуры</param>
        private void UpdateMailOutForManagerProcedure(ManagerProcedureDS.ManagerProcedureRow manProc)
        {
            // Any failure in this block, including a non-numeric type_request reaching Int32.Parse
            // in the 3.99.1 builder, is rethrown as a plain Exception that names the procedure id.
            try
            {
                var mailDs = MailOutBO.GetByManProcId(manProc.manproc_id);
                if (mailDs.MailOut.Count == 0)
                {
                    log.DebugFormat("Нет исходящих для процедуры ID: {0}, нечего обновлять", manProc.manproc_id);
                    return;
                }

                foreach (var mail in mailDs.MailOut)
                {
                    // With a target version other than the two handled here, report_string is left
                    // as loaded, and include_report is still set below if that stored text is
                    // non-empty.
                    if (targetVersion == "3.96")
                        mail.report_string = GetMailOutReportString(manProc, mail);
                    else if (targetVersion == "3.99.1")
                        mail.report_string = GetMailOutReportString3991(manProc, mail);

                    // include_report is only ever switched on here. An empty text leaves the flag
                    // as it was loaded.
                    if (!String.IsNullOrEmpty(mail.report_string))
                        mail.include_report = true;
                }

                // GetChanges returns null when no row is in the Modified state; in that case
                // nothing is written for this procedure.
                var mailChanges = (MailOutDS)mailDs.GetChanges(DataRowState.Modified);
                if (mailChanges == null || mailChanges.Tables[0].Rows.Count == 0)
                {
                    log.DebugFormat("Для текущей процедуры c ID {0} не удалось создать хотя бы одно исходящее для отчета... ",
                                    manProc.manproc_id);
                    return;
                }

                MailOutBO.Update396_3991(mailDs);

                // The rows are written a second time through an adapter whose command also covers
                // include_report and report_string. The adapter gets the full dataset and issues
                // the UPDATE only for rows still marked Modified when it runs.
                var updateCommand = GetUpdatingCommand();
                var adapter = DB.g_Connection.GetAdapter();
                // Maps the adapter's default source table name "Table" to the MailOut table of the
                // typed dataset, so Update finds the rows to write.
                adapter.TableMappings.Add("Table", "MailOut");
                adapter.UpdateCommand = updateCommand;
                adapter.Update(mailDs);
            }
            catch (Exception exc)
            {
                throw new Exception(string.Format("Произошла ошибка при обновлении исходящих для процедуры ID: {0}",
                                                  manProc.manproc_id),
                                    exc);
            }
        }

        /// <summary>
        /// The command uses positional "?" placeholders, so parameters must be added in exactly the
        /// order of the SQL text. The SET columns come first and mail_id comes last, for the WHERE
        /// clause. Each parameter names its source column, so the adapter takes every value from
        /// the row being written. The command is created on DB.g_Connection.
        /// </summary>
        private IDbCommand GetUpdatingCommand()
        {
            IDbCommand command = DB.g_Connection.CreateCommand();
            command.CommandText =
                "UPDATE MailOut SET mail_number=?, sender=?, document_name=?, send_date=?, receipt_date=?, " +
                "sender_address=?, original_document_id=?, is_list=?, parent_id=?, author=?, is_return=?, notes=?, " +
                "type_request=?, reply_id=?, contact_id=?, contact_data=?, document_info=?, delivery_date=?, reply_date=?, remember_date=?, " +
                "mail_registry_id=?, post_track_number=?, transaction_id=?, include_report=?, report_string =? WHERE (mail_id = ?)";

            command.AddParameterWithoutValue("mail_number", DbType.String, 50, "mail_number");
            command.AddParameterWithoutValue("sender", DbType.String, 255, "sender");
            command.AddParameterWithoutValue("document_name", DbType.String, 255, "document_name");
            command.AddParameterWithoutValue("send_date", DbType.DateTime, 0, "send_date");
            command.AddParameterWithoutValue("receipt_date", DbType.DateTime, 0, "receipt_date");
            command.AddParameterWithoutValue("sender_address", DbType.String, 255, "sender_address");
            command.AddParameterWithoutValue("original_document_id", DbType.Guid, 0, "original_document_id");
            command.AddParameterWithoutValue("is_list", DbType.Boolean, 1, "is_list");
            command.AddParameterWithoutValue("parent_id", DbType.Guid, 0, "parent_id");
            command.AddParameterWithoutValue("author", DbType.Guid, 0, "author");
            command.AddParameterWithoutValue("is_return", DbType.Boolean, 1, "is_return");
            command.AddParameterWithoutValue("notes", DbType.String, 0, "notes");
            command.AddParameterWithoutValue("type_request", DbType.Int32, 0, "type_request");
            command.AddParameterWithoutValue("reply_id", DbType.Guid, 0, "reply_id");
            command.AddParameterWithoutValue("contact_id", DbType.Guid, 0, "contact_id");
            command.AddParameterWithoutValue("contact_data", DbType.String, 0, "contact_data");
            command.AddParameterWithoutValue("document_info", DbType.String, 0, "document_info");

            //v3.1.57
            command.AddParameterWithoutValue("delivery_date", DbType.DateTime, 0, "delivery_date");

            //v3.1.60
            command.AddParameterWithoutValue("reply_date", DbType.DateTime, 0, "reply_date");

            //v3.1.76
            command.AddParameterWithoutValue("remember_date", DbType.DateTime, 0, "remember_date");
            command.AddParameterWithoutValue("mail_registry_id", DbType.Guid, 0, "mail_registry_id");

            //v391 Универсальный почтовый модуль
            //   post_track_number - Почтовый штриход-код - string
            //   transaction_id - ИД транзакции МКС - UniqueIdentifier
            //   include_report - вкл в отчет - boolean
            //   report_string - строка отчета - string
            command.AddParameterWithoutValue("post_track_number", DbType.String, 50, "post_track_number");
            command.AddParameterWithoutValue("transaction_id", DbType.Guid, 0, "transaction_id");
            command.AddParameterWithoutValue("include_report", DbType.Boolean, 1, "include_report");
            command.AddParameterWithoutValue("report_string", DbType.String, 0, "report_string");

            // Must stay last to line up with the final placeholder in the WHERE clause.
            command.AddParameterWithoutValue("mail_id", DbType.Guid, 0, "mail_id");
            return command;
        }

        /// <summary>
        /// Обновление для всех входящих процедуры
        /// </summary>
        /// <param name="manProc">запись процедуры</param>
        /// <param name="debtorFioMrOrMsu">информация о должнике: ФИО для физ, Сокр или Наим для юр, Наименование МФО для гражд</param>
        private void UpdateMailInForManagerProcedure(ManagerProcedureDS.ManagerProcedureRow manProc,
                                                     object debtorFioMrOrMsu)
        {
            // Unlike the outgoing path, this method has no try/catch, so lookup or text-building
            // errors reach Update unwrapped.
            var mailDs = MailInBO.GetByManProcId(manProc.manproc_id);
            if (mailDs.MailIn.Count == 0)
            {
                log.DebugFormat("Нет исходящих для процедуры ID: {0}, нечего обновлять", manProc.manproc_id);
                return;
            }

            foreach (var mail in mailDs.MailIn)
            {
                // Every incoming row gets its text recomputed. Rows with no linked outgoing letter
                // get an empty string.
                mail.report_string = GetMailInReportString(manProc, mail, debtorFioMrOrMsu);
            }

            // Null means no row changed, so nothing is saved.
            var mailChanges = (MailDS)mailDs.GetChanges(DataRowState.Modified);
            if (mailChanges == null || mailChanges.Tables[0].Rows.Count == 0)
            {
                log.DebugFormat("Для текущей процедуры c ID {0} не удалось создать хотя бы одно входящее для отчета... ",
                                manProc.manproc_id);
                return;
            }

            MailInBO.Update396(mailDs);
        }

        /// <summary>
        /// Получение строки для отчета из исходящего v3.96
        /// </summary>
        /// <param name="manProc">запись процедуры</param>
        /// <param name="mail">исходящее</param>
        /// <returns>строка для отчета</returns>
        private string GetMailOutReportString(ManagerProcedureDS.ManagerProcedureRow manProc, MailOutDS.MailOutRow mail)
        {
            // The procedure's own type and its parent's type are both checked, so a child
            // procedure qualifies through its parent. A missing parent becomes Guid.Empty.
            Guid type = manProc.procedure_id;
            Guid parentTupe = manProc.Isp_parent_idNull() ? Guid.Empty : manProc.p_parent_id;

            var includeReport = String.Empty;

            // Without a request type no text is produced, and the caller then leaves
            // include_report unchanged.
            if (mail.Istype_requestNull())
                return includeReport;

            // Code "13" gives this fixed text only for the procedure type checked here. With any
            // other type it falls through to the general branch at the end.
            if (mail.type_request == "13"
                && (type.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
                    || parentTupe.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))))
            {
                // When send_date is null the format leaves a leading space, which Trim removes.
                // The first letter is capitalised after all branches.
                includeReport = string.Format("{0} направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.",
                                              !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty)
                                              .Trim();
            }
            else if (!mail.Istype_requestNull() && mail.type_request == "11")
            {
                // Code "11" has four outcomes: two fixed texts chosen by procedure type, then a
                // text built from the document name when there is no sender, or one that names the
                // sender.
                if (type.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew))
                    || parentTupe.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)))
                {
                    includeReport = string.Format("{0} направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.",
                                                  !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty)
                                                  .Trim();
                }
                else if (type.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))
                         || parentTupe.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)))
                {
                    includeReport = string.Format("{0} направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.",
                        !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty)
                                                  .Trim();
                }
                else if (mail.IssenderNull())
                {
                    // With no sender, document_name fills the slot after "направлен".
                    includeReport = string.Format("{0} направлен {1} об имеющемся имуществе должника",
                                                  !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty,
                                                  mail.document_name)
                                                  .Trim();
                }
                else
                {
                    // This branch names the head of the debtor from the sender.
                    includeReport =
                        string.Format(
                            "{0} направлен запрос об имеющемся имуществе должника руководителю должника {1}",
                            !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty,
                            DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.Nominative)).Trim();
                }
            }
            else
            {
                // Example with a sender: "<date> направлен запрос об имеющемся имуществе должника
                // в <sender in prepositional form>". Without a sender the document name replaces
                // "запрос" and the last two slots are empty, and Trim drops the trailing spaces
                // that leaves.
                includeReport = string.Format("{0} направлен {1} об имеющемся имуществе должника {2} {3}",
                                              !mail.Issend_dateNull() ? mail.send_date.ToShortDateString() : String.Empty,
                                              mail.IssenderNull() ? mail.document_name : "запрос",
                                              mail.IssenderNull() ? String.Empty : "в",
                                              mail.IssenderNull()
                                                  ? String.Empty
                                                  : DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.PrepositionalNoPreposition))
                                              .Trim();
            }

            // Example: with no send date, " направлен запрос ..." trims to "направлен запрос ..."
            // and becomes "Направлен запрос ...". Only the first character changes.
            if (mail.Issend_dateNull())
            {
                if (!string.IsNullOrEmpty(includeReport))
                    includeReport = includeReport.First().ToString().ToUpper() + (includeReport.Substring(1));
            }

            return includeReport;
        }

        /// <summary>
        /// Получение строки для отчета из исходящего v3.99.1
        /// </summary>
        /// <param name="manProc">запись процедуры</param>
        /// <param name="mail">исходящее</param>
        /// <returns>строка для отчета</returns>
        private string GetMailOutReportString3991(ManagerProcedureDS.ManagerProcedureRow manProc, MailOutDS.MailOutRow mail)
        {
            // This builder puts no date in its sentences, so it has no capitalisation step.
            Guid type = manProc.procedure_id;
            Guid parentTupe = manProc.Isp_parent_idNull() ? Guid.Empty : manProc.p_parent_id;

            string reportString = string.Empty;

            if (mail.Istype_requestNull())
                return reportString;
            // Int32.Parse throws on text that is not an integer, and the caller's catch wraps the
            // error. The number is cast through DBCommon's enum into the domain enum, so the
            // switch effectively works on the integer value, and both enums must give the cases
            // below the same numbers.
            int typeReq = Int32.Parse(mail.type_request);
            DBCommon.RequestTypeEnum typeRequest = (DBCommon.RequestTypeEnum)typeReq;
            switch ((OBVEVO.Domain.PacketRequest.RequestTypeEnum)typeRequest)
            {
                // The sender is put in the prepositional form without a preposition, because "в"
                // is already part of the template.
                case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Rospatent:
                    reportString = string.Format("Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {0}", DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.PrepositionalNoPreposition));
                    break;
                case OBVEVO.Domain.PacketRequest.RequestTypeEnum.BankRequest:
                    reportString = string.Format("Направлен запрос в {0} о наличии денежных средств на счете", DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.PrepositionalNoPreposition));
                    break;
                // The same two fixed texts as in the 3.96 builder, chosen by own or parent
                // procedure type. Otherwise the sender is named in the nominative.
                case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Director:
                    if (type == DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)
                     || parentTupe == DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew))
                    {
                        reportString = "Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.";
                    }
                    else if (type == DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                          || parentTupe == DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))
                    {
                        reportString = "Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.";
                    }
                    else
                    {
                        reportString = string.Format("Направлен запрос об имеющемся имуществе должника руководителю должника {0}", DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.Nominative));
                    }
                    break;
                // For Debtor requests outside the checked procedure type the text stays empty, so
                // include_report is not set for that row.
                case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor:
                    if (type == DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) || parentTupe == DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
                    {
                        reportString = "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.";
                    }
                    break;
                case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Other:
                    reportString = "Направлен";
                    // The verb ending follows the document name. "заявка" is checked first, giving
                    // "Направлена Заявка ..." for a name such as "Заявка ...". A name containing
                    // neither word gives "Направлено ...", and one containing "запрос" keeps
                    // "Направлен Запрос ...". Matching is case-insensitive through ToLower.
                    if (mail.document_name.ToLower().Contains("заявка"))
                    {
                        reportString += "а";
                    }
                    else if (!mail.document_name.ToLower().Contains("запрос"))
                    {
                        reportString += "о";
                    }
                    reportString += " " + mail.document_name;
                    // The "в ..." part is added only when the sender is present and not blank.
                    if (!mail.IssenderNull() && !string.IsNullOrEmpty(mail.sender.Trim()))
                    {
                        reportString += string.Format(" в {0}", DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.PrepositionalNoPreposition));
                    }
                    break;
                // Every value not listed above lands here, including numbers with no named enum
                // member.
                default:
                    reportString = "Направлен запрос об имеющемся имуществе должника";
                    if (!mail.IssenderNull() && !string.IsNullOrEmpty(mail.sender.Trim()))
                    {
                        reportString += string.Format(" в {0}", DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.PrepositionalNoPreposition));
                    }
                    break;
            }
            return reportString;
        }

        /// <summary>
        /// Получение строки для отчета из входящего v3.96
        /// </summary>
        /// <param name="manProc">запись процедуры</param>
        /// <param name="mail">входящее</param>
        /// <param name="debtorFioMrOrMsu">информация о должнике: ФИО для физ, Сокр или Наим для юр, Наименование МФО для гражд</param>
        /// <returns>строка для отчета</returns>
        private string GetMailInReportString(ManagerProcedureDS.ManagerProcedureRow manProc, MailDS.MailInRow mail,
                                             object debtorFioMrOrMsu)
        {
            // Incoming rows not linked to an outgoing letter get an empty text.
            if (mail.Isreply_idNull())
                return string.Empty;

            var reportString = string.Empty;

            // Each linked incoming row costs one database lookup for its outgoing letter. A
            // missing letter is logged and yields an empty text.
            var reply = MailOutBO.GetById(mail.reply_id);
            if (reply == null || reply.MailOut.Count == 0)
            {
                log.ErrorFormat("Для входящего с ID: {0} есть связь с исходящим запросом ID: {1}, но самой записи нет...",
                    mail.mail_id,
                    mail.reply_id);
                return string.Empty;
            }

            var replyRow = reply.MailOut[0];

            // For request codes "13" and "11" the answer is attributed to the debtor. The name
            // comes by reflection from the property полноеИмяРодПадеж of the debtor object, which
            // must exist and hold a string, or GetProperty returns null and the call throws. Other
            // answers name the incoming letter's sender in the genitive.
            if (!replyRow.Istype_requestNull()
                && (replyRow.type_request == "13" || replyRow.type_request == "11"))
            {
                Type type = debtorFioMrOrMsu.GetType();
                var stringDprrOrMsuRN = (string)type.GetProperty("полноеИмяРодПадеж").GetValue(debtorFioMrOrMsu, null);

                // Example: "<receipt date> получен ответ от <name>, который содержит следующие
                // сведения: <notes>". The notes clause appears only when notes is not null.
                reportString = string.Format("{0} получен ответ от {1}{2}",
                    !mail.Isreceipt_dateNull() ? mail.receipt_date.ToShortDateString() : String.Empty,
                    stringDprrOrMsuRN,
                    !mail.IsnotesNull() ? ", который содержит следующие сведения: " + mail.notes : String.Empty)
                                           .Trim();
            }
            else
            {
                reportString = string.Format("{0} получен ответ от {1}{2}",
                    !mail.Isreceipt_dateNull() ? mail.receipt_date.ToShortDateString() : String.Empty,
                    DeclensionUtils.GetTextToPadezh(mail.sender, Padezh.Genitive),
                    !mail.IsnotesNull() ? ", который содержит следующие сведения: " + mail.notes : String.Empty)
                                           .Trim();
            }

            // As for outgoing letters, a missing receipt date leaves the text starting in lower
            // case after Trim, so its first letter is upper-cased here.
            if (mail.Isreceipt_dateNull())
            {
                if (!string.IsNullOrEmpty(reportString))
                    reportString = reportString.First().ToString().ToUpper() + (reportString.Substring(1));
            }

            return reportString;
        }
    }
}
