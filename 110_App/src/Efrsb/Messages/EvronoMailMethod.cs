/*
 * Overrides the base class's EVRONO mail operations on top of the application database. It inserts
 * outgoing and incoming mail rows, appends file names and notice stamps to an outgoing mail's
 * processing comment, checks whether mails exist, searches procedures, lists banks, reports
 * statistics and shows received data in a message box. Each write opens a transaction on the
 * shared DbConnectionManager connection and commits after the command succeeds. On failure it
 * rolls back through Rollback, logs, and throws a new Exception whose text comes from StringTable.
 * Mail numbers come from a separate query run before the insert's transaction begins.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using valvinia.db;
using valvinia.mod.evrono;
using valvinia.mod.evrono.Models;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Mail.Tracking;
using App.Resources;
using DataAccess;
using log4net;
using Newtonsoft.Json.Linq;

namespace Efrsb.Messages
{
    /// <summary>
    /// Методы EVRONO.
    /// </summary>
    public class EvronoMailMethod : Tested_over_gartaro
    {
        /// <summary>
        /// Window used as the owner of the message box in Сохранение_полученых_данных;
        /// EvronoModuleHost.ProcessEvronoData passes null here.
        /// </summary>
        protected Form Owner;

        /// <summary>
        /// Passes the connection and host id to the base class, together with a delegate that
        /// supplies the application settings when asked; the form is only kept for later dialogs.
        /// </summary>
        public EvronoMailMethod(Form owner, IConnection connection, Guid hostId) : base(connection, hostId, () => gartaro.ConfigurationManager.AppSettings)
        {
            Owner = owner;
        }

        /// <summary>
        /// Records an outgoing mail for the current procedure (m_current_manproc_id) under the id
        /// given as a string. Guid.Parse throws on a malformed id before any database work, so in
        /// that case nothing is written or rolled back.
        /// </summary>
        public override void ДобавитьИсходящуюПочту(string p_HostProcedure_Id, string p_DocName)
        {
            // ИД письма.
            var p_document_id = Guid.Parse(p_HostProcedure_Id);

            // Stays null until BeginTransaction runs, so a failure in the number lookup reaches
            // Rollback with null, which returns at once; the error is then logged and rethrown.
            IDbTransaction dbt = null;

            // Built from the outgoing prefix, the document type name, a separator and the current
            // local time in the StringTable format, so two calls for the same type differ only in
            // their timestamp.
            var document_name = StringTable.OutgoingDocumentPrefix() + p_DocName + StringTable.DocumentDateSeparator() +
                DateTime.Now.ToString(StringTable.DocumentDateFormat());

            try
            {
                // The next number is read outside the transaction opened below, from the
                // outgoing-number column for the current procedure; see ПолучитьНомерПочты.
                var mail_number = ПолучитьНомерПочты(StringTable.OutgoingMailNumberColumn(), m_current_manproc_id);

                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    // The transaction is begun on the shared connection and attached to the
                    // command before execution, so the insert and the commit both happen inside
                    // it.
                    dbt = DbConnectionManager.Connection.BeginTransaction();
                    command.Transaction = dbt;

                    command.CommandText = StringTable.InsertOutgoingMailSql();

                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), p_document_id, DbType.Guid);
                    DbAdapterHelper.AddParameter(command, StringTable.MailNumberParameter(), mail_number, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), m_current_manproc_id, DbType.Guid);
                    DbAdapterHelper.AddParameter(command, StringTable.MailTypeCodeParameter(), p_DocName, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.DocumentNameParameter(), document_name, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.DateParameter(), DateTime.Today, DbType.Date);
                    // The status and both flags are fixed values for every row this method
                    // inserts.
                    DbAdapterHelper.AddParameter(command, StringTable.SendStatusParameter(), (short)3, DbType.Int16);
                    DbAdapterHelper.AddParameter(command, StringTable.ArchiveFlagParameter(), true, DbType.Boolean);
                    DbAdapterHelper.AddParameter(command, StringTable.ProcessingCommentParameter(), StringTable.OutgoingMailProcessingComment(), DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.ManualFlagParameter(), true, DbType.Boolean);

                    command.ExecuteNonQuery();
                    dbt.Commit();
                }
            }
            catch (Exception ex)
            {
                Rollback(dbt);
                var text = StringTable.OutgoingMailNotSavedError();
                Log.Error(text, ex);
                // The original exception is only logged; the caller receives a new Exception
                // carrying just the StringTable text.
                throw new Exception(text);
            }
        }

        /// <summary>
        /// Обновляет комментарий исходящего письма по добавлению файла.
        /// </summary>
        public override void ОбновитьИсходящуюПочту(string p_HostProcedure_Id, string p_FileName)
        {
            // Parsed before the try block, so a malformed id throws the error from ПолучитьИДПочты
            // directly, without the wrapping message used below.
            var mail_id = ПолучитьИДПочты(p_HostProcedure_Id);
            IDbTransaction dbt = null;

            try
            {
                var comment = ПолучитьКомментарийИсходящейПочты(mail_id);
                // null means no mail row with this id was found. An existing row with a NULL
                // comment comes back as StringTable.EmptyText(), so only a missing row aborts
                // here.
                if (comment == null)
                {
                    throw new Exception(StringTable.MailCommentNotFoundError() + p_HostProcedure_Id + StringTable.IdMessageSuffix());
                }
                // An empty file name leaves the comment unchanged, but the update below still runs
                // and sets the success flag. Example: comment "a.pdf" plus file "b.pdf" becomes
                // "a.pdf", a newline, then "b.pdf".
                if (!string.IsNullOrEmpty(p_FileName))
                {
                    comment = string.IsNullOrEmpty(comment)
                            ? p_FileName
                            : comment + Environment.NewLine + p_FileName;
                }
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    dbt = DbConnectionManager.Connection.BeginTransaction();
                    command.Transaction = dbt;

                    command.CommandText = StringTable.UpdateOutgoingMailSql();

                    DbAdapterHelper.AddParameter(command, StringTable.SuccessFlagParameter(), true, DbType.Boolean);
                    DbAdapterHelper.AddParameter(command, StringTable.ProcessingCommentParameter(), comment, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), mail_id, DbType.Guid);

                    // Throws when no row was affected; that lands in the catch below, which rolls
                    // the transaction back.
                    ВыполнитьКомандуОбновления(command, p_HostProcedure_Id);

                    dbt.Commit();
                }
            }
            catch (Exception e)
            {
                Rollback(dbt);

                var text = StringTable.OutgoingMailUpdateError() + p_HostProcedure_Id + StringTable.IdMessageSuffix();
                Log.Error(text, e);
                // Unlike the insert methods, this rethrown message includes the mail id and the
                // inner exception's message.
                throw new Exception(text + StringTable.ExceptionDetailsPrefix() + e.Message);
            }
        }

        /// <summary>
        /// Отметить добавление уведомления для исходящего письма.
        /// </summary>
        public override void ОтметитьУведомление(string p_HostProcedure_Id, string p_euit_letter_notice_guid, int p_DaysToExpire)
        {
            // As in ОбновитьИсходящуюPochту, the id is validated outside the try, so a bad id is
            // reported by ПолучитьИДПочты itself.
            var mail_id = ПолучитьИДПочты(p_HostProcedure_Id);
            IDbTransaction dbt = null;

            try
            {
                var comment = ПолучитьКомментарийИсходящейПочты(mail_id);
                if (comment == null)
                {
                    throw new Exception(StringTable.MailCommentNotFoundError() + p_HostProcedure_Id + StringTable.IdMessageSuffix());
                }

                // Because the whole method returns here, a repeat call with the same notice guid
                // touches neither the comment nor the archive date.
                if (comment.Contains(p_euit_letter_notice_guid))
                {
                    //Если уже есть уведомление не обновляем его.
                    return;
                }

                var time = DateTime.Now;
                // Each notice becomes one line: the current local time in the notice format, the
                // separator, then the guid. It is appended after any existing lines, in the same
                // way as a file name.
                var notice_comment = time.ToString(StringTable.NoticeTimeFormat()) + StringTable.NoticeSeparator() + p_euit_letter_notice_guid;

                comment = string.IsNullOrEmpty(comment)
                    ? notice_comment
                    : comment + Environment.NewLine + notice_comment;

                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    dbt = DbConnectionManager.Connection.BeginTransaction();
                    command.Transaction = dbt;

                    // A positive p_DaysToExpire selects the SQL variant that also sets an archive
                    // date; zero or negative uses the comment-only SQL. The same condition guards
                    // the archive-date parameter below, so both checks must change together.
                    if (p_DaysToExpire > 0)
                    {
                        command.CommandText = StringTable.UpdateCommentWithArchiveDateSql();
                    }
                    else
                    {
                        command.CommandText = StringTable.UpdateCommentSql();
                    }

                    DbAdapterHelper.AddParameter(command, StringTable.ProcessingCommentParameter(), comment, DbType.String);

                    if (p_DaysToExpire > 0)
                    {
                        // Example: p_DaysToExpire = 30 stores the date 30 days after today. The
                        // value has no time part because it is based on DateTime.Today.
                        DbAdapterHelper.AddParameter(command, StringTable.ArchiveDateParameter(), DateTime.Today.AddDays(p_DaysToExpire), DbType.Date);
                    }

                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), mail_id, DbType.Guid);

                    ВыполнитьКомандуОбновления(command, p_HostProcedure_Id);

                    dbt.Commit();
                }
            }
            catch (Exception e)
            {
                Rollback(dbt);

                var text = StringTable.NoticeMarkError() + p_HostProcedure_Id + StringTable.IdMessageSuffix();
                Log.Error(text, e);
                throw new Exception(text + StringTable.ExceptionDetailsPrefix() + e.Message);
            }
        }

        /// <summary>
        /// Uses TryParse so that a malformed value is logged and turned into an Exception with the
        /// StringTable text, rather than surfacing as a FormatException.
        /// </summary>
        private static Guid ПолучитьИДПочты(string p_HostProcedure_Id)
        {
            Guid comment_id;
            if (!Guid.TryParse(p_HostProcedure_Id, out comment_id))
            {
                var text = StringTable.InvalidMailIdError() + p_HostProcedure_Id + StringTable.IdMessageSuffix();
                Log.Error(text);
                throw new Exception(text);
            }

            return comment_id;
        }

        /// <summary>
        /// Treats zero affected rows as a failure, so an update aimed at a missing mail throws
        /// instead of committing nothing.
        /// </summary>
        private static void ВыполнитьКомандуОбновления(IDbCommand p_command, string p_HostProcedure_Id)
        {
            if (p_command.ExecuteNonQuery() == 0)
            {
                throw new Exception(StringTable.MailNotUpdatedError() + p_HostProcedure_Id + StringTable.IdMessageSuffix());
            }
        }

        /// <summary>
        /// Показать сведения о полученных данных.
        /// </summary>
        public override void Сохранение_полученых_данных(string JMessageReceived)
        {
            // Takes the array found under JsonMessagesKey inside JsonResultKey. A missing outer
            // key, a missing array or a value that is not an array all give null through ?. and
            // the as cast. JObject.Parse throws on text that is not a JSON object, and that
            // exception is not caught here.
            var imessages = (JObject.Parse(JMessageReceived)[StringTable.JsonResultKey()]?[StringTable.JsonMessagesKey()] as JArray);

            var message = StringTable.EmptyText();
            // If the array is present but empty, the loop never runs and the initial text is
            // shown; only a missing array shows the no-messages text.
            if (imessages != null)
            {

                foreach (var token in imessages)
                {
                    // Every lookup uses ?., so a message lacking any part produces an empty value
                    // after its label instead of an error, because concatenating null adds
                    // nothing.
                    var id = token[StringTable.JsonIdKey()]?.ToString();
                    var number = token[StringTable.JsonMessageKey()]?[StringTable.JsonNumberKey()]?.ToString();
                    var type = token[StringTable.JsonMessageKey()]?[StringTable.JsonTypeKey()]?.ToString();
                    var date_str = token[StringTable.JsonMessageKey()]?[StringTable.JsonDateKey()]?.ToString();
                    var caseNumber = token[StringTable.JsonProcedureKey()]?[StringTable.JsonCaseNumberKey()]?.ToString();
                    var procedureTypeShortName =
                        token[StringTable.JsonProcedureKey()]?[StringTable.JsonProcedureTypeKey()]?.ToString();

                    message = message + StringTable.IdLabel() + id + StringTable.CachedString745();
                    message = message + StringTable.NumberLabel() + number + StringTable.CachedString745();
                    message = message + StringTable.TypeLabel() + type + StringTable.CachedString745();
                    message = message + StringTable.DateLabel() + date_str + StringTable.CachedString745();
                    message = message + StringTable.CaseNumberLabel() + caseNumber + StringTable.CachedString745();
                    message = message + StringTable.ProcedureTypeLabel() + procedureTypeShortName + StringTable.CachedString745();
                    // The separator string is appended once more after the six labelled lines,
                    // closing each message's block.
                    message += StringTable.CachedString745();
                }
            }
            else
            {
                message = StringTable.NoReceivedMessagesText();
            }

            // The message box is modal and blocks until the user closes it.
            MessageBox.Show(Owner, message, StringTable.ReceivedDataCaption());
        }

        /// <summary>
        /// Получить каталог файлового хранилища.
        /// </summary>
        public override string GetFileStorage()
        {
            return AppConfig.Instance().ActiveFolder();
        }

        /// <summary>
        /// Исходящая почта каталог.
        /// </summary>
        public override string ИсходящаяПочтаКаталог()
        {
            // Returns the outgoing subfolder of the current procedure's correspondence folder;
            // ПолучитьКаталогПочты builds the path.
            return ПолучитьКаталогПочты(m_current_manproc_id, StringTable.OutgoingFolderName());
        }

        /// <summary>
        /// Returns the procedures matching the three name parameters, each with its incoming-mail
        /// folder filled in. Any failure is logged and rethrown with a generic StringTable message.
        /// </summary>
        public override List<EVRONOManagerProcedure> ПоискПроцедуры(string p_SurnameName, string p_DeptorLastName, string p_DeptorFirstName)
        {
            var result = new List<EVRONOManagerProcedure>();
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = StringTable.SearchProcedureSql();

                    DbAdapterHelper.AddParameter(command, StringTable.SurnameNameParameter(), p_SurnameName, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.DebtorLastNameParameter(), p_DeptorLastName, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.DebtorFirstNameParameter(), p_DeptorFirstName, DbType.String);

                    using (var reader = command.ExecuteReader())
                    {
                        if (reader == null)
                        {
                            // A null reader yields null rather than an empty list, so callers see
                            // two different shapes for "nothing".
                            return null;
                        }

                        while (reader.Read())
                        {
                            var manager = new EVRONOManagerProcedure();
                            // Columns are read by position. Columns 0 to 3 must be non-null GUIDs,
                            // because GetGuid throws on DBNull; columns 4 and 5 are optional
                            // strings that map to empty text.
                            manager.manager_id = reader.GetGuid(0);
                            manager.deptor_id = reader.GetGuid(1);
                            manager.procedure_id = reader.GetGuid(2);
                            manager.manproc_id = reader.GetGuid(3);
                            manager.Name = reader.IsDBNull(4) ? StringTable.EmptyText() : reader.GetString(4);
                            manager.ProcedureShortName = reader.IsDBNull(5) ? StringTable.EmptyText() : reader.GetString(5);
                            result.Add(manager);
                        }
                    }
                }

                // The folders are resolved only after the reader has been disposed, so the folder
                // lookups never run while it is open on the shared connection.
                foreach (var procedure in result)
                {
                    procedure.FileStorageInBox = ПолучитьКаталогПочты(procedure.manproc_id, StringTable.IncomingFolderName());
                }
            }
            catch (Exception e)
            {
                Log.Error(StringTable.ProcedureSearchLogError(), e);
                throw new Exception(StringTable.ProcedureSearchError());
            }

            return result;
        }

        /// <summary>
        /// Inserts an incoming mail under the given id for procedure p_HostProcedure_Id and returns
        /// that same id. When p_parent_mail_id names an outgoing mail found for this procedure, the
        /// row is linked to it, and its comment and content mention the parent's number and date.
        /// </summary>
        public override Guid ДобавитьВходящуюПочту(Guid p_mail_id, Guid p_HostProcedure_Id, string p_doc_name,
            string p_comment_mail_date, string p_comment, string p_parent_mail_id)
        {
            IDbTransaction dbt = null;
            var parent_mail = Guid.Empty;
            var parent_mail_id = Guid.Empty;
            var collectionName = StringTable.EmptyText();
            var content = StringTable.IncomingMailContent();
            try
            {
                if (!string.IsNullOrEmpty(p_parent_mail_id))
                {
                    try
                    {
                        // An unparseable parent id is swallowed and treated as having no parent,
                        // so the mail is still saved, just without a link.
                        parent_mail = Guid.Parse(p_parent_mail_id);
                    }
                    catch
                    {
                        parent_mail = Guid.Empty;
                    }

                    if (parent_mail != Guid.Empty)
                    {
                        // попробуем получить "родителя" по идентификатору
                        var parent_outmail = ПолучитьИсходящуюПочтуПоИД(parent_mail, p_HostProcedure_Id);
                        if (parent_outmail != null)
                        {
                            // Example: parent number "5", document name "N" and a date give
                            // collectionName = ReplyFolderPrefix + "5" + ReplyFolderSeparator +
                            // "N" + DocumentDateSeparator + the formatted date. Without a date,
                            // the last two parts are left out of both the comment and the content.
                            var date = parent_outmail.date != null ? StringTable.DocumentDateSeparator() + parent_outmail.date.Value.ToString(StringTable.DocumentDateFormat()) : StringTable.EmptyText();
                            collectionName = StringTable.ReplyFolderPrefix() + parent_outmail.mail_number + StringTable.ReplyFolderSeparator() + parent_outmail.document_name + date;
                            parent_mail_id = parent_outmail.mail_id;
                            content = content + StringTable.ReplyContentPrefix() + parent_outmail.mail_number + date;
                        }
                    }
                }

                // Incoming mails are numbered from their own column, counted per procedure,
                // separately from outgoing numbers.
                var mail_number = ПолучитьНомерПочты(StringTable.IncomingMailNumberColumn(), p_HostProcedure_Id);

                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    dbt = DbConnectionManager.Connection.BeginTransaction();
                    command.Transaction = dbt;

                    command.CommandText = StringTable.InsertIncomingMailSql();

                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), p_mail_id, DbType.Guid);
                    DbAdapterHelper.AddParameter(command, StringTable.MailNumberParameter(), mail_number, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), p_HostProcedure_Id, DbType.Guid);
                    DbAdapterHelper.AddParameter(command, StringTable.MailTypeCodeParameter(), p_doc_name, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.DocumentNameParameter(), content, DbType.String);
                    // The mail's own date is parsed from the text and falls back to today, while
                    // the received date is always today.
                    DbAdapterHelper.AddParameter(command, StringTable.DateParameter(), ПреобразоватьВДату(p_comment_mail_date), DbType.Date);
                    DbAdapterHelper.AddParameter(command, StringTable.ReceivedDateParameter(), DateTime.Today, DbType.Date);
                    DbAdapterHelper.AddParameter(command, StringTable.ProcessingCommentParameter(), StringTable.IncomingMailProcessingComment(), DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.IncomingStatusParameter(), (short)3, DbType.Int16);
                    DbAdapterHelper.AddParameter(command, StringTable.CommentParameter(), collectionName, DbType.String);
                    DbAdapterHelper.AddParameter(command, StringTable.ArchiveFlagParameter(), true, DbType.Boolean);
                    DbAdapterHelper.AddParameter(command, StringTable.ManualFlagParameter(), true, DbType.Boolean);
                    // When no parent was found, the column is set to DBNull rather than
                    // Guid.Empty.
                    if (parent_mail_id != Guid.Empty)
                    {
                        DbAdapterHelper.AddParameter(command, StringTable.ParentMailIdParameter(), parent_mail_id, DbType.Guid);
                    }
                    else
                    {
                        DbAdapterHelper.AddParameter(command, StringTable.ParentMailIdParameter(), DBNull.Value, DbType.Guid);
                    }

                    command.ExecuteNonQuery();
                    dbt.Commit();
                }
            }
            catch (Exception e)
            {
                Rollback(dbt);

                var text = StringTable.IncomingMailNotSavedError();
                Log.Error(text, e);
                throw new Exception(text);
            }

            // The id returned is the one passed in; nothing is generated here.
            return p_mail_id;
        }

        public override bool ЕстьВходящаяПочта(Guid p_mail_id)
        {
            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = StringTable.IncomingMailExistsSql();

                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), p_mail_id, DbType.Guid);

                    var count = command.ExecuteScalar();

                    // A null or DBNull scalar counts as absent; otherwise any count above zero
                    // means the mail exists.
                    return !(count == null || count == DBNull.Value) && Convert.ToInt32(count) > 0;
                }
            }
            catch (Exception e)
            {
                var text = StringTable.IncomingMailCheckError();
                Log.Error(text, e);
                throw new Exception(text);
            }
        }

        public override bool ЕстьИсходящаяПочта(string p_mail_id)
        {
            Guid p_mail_guid;
            // A malformed id returns false without touching the database, unlike the incoming
            // check, which already receives a Guid.
            if (!Guid.TryParse(p_mail_id, out p_mail_guid))
            {
                return false;
            }

            try
            {
                using (var command = DbConnectionManager.Connection.CreateCommand())
                {
                    command.CommandText = StringTable.OutgoingMailExistsSql();

                    DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), p_mail_guid, DbType.Guid);

                    var count = command.ExecuteScalar();

                    return !(count == null || count == DBNull.Value) && Convert.ToInt32(count) > 0;
                }
            }
            catch (Exception e)
            {
                var text = StringTable.OutgoingMailCheckError();
                Log.Error(text, e);
                throw new Exception(text);
            }
        }

        public override void ОтправитьСтатистику(string p_publication_time, string p_FileName, string p_FilePath, string mode)
        {
            // Picks the datamart section by an exact, case-sensitive comparison of mode with the
            // two StringTable values. Any other mode is only logged, and no statistic is sent.
            if (mode == StringTable.StatisticsModePrimary())
            {
                Interop.Datamart.DMStatisticSender.Instance.SendStatistic(p_publication_time, p_FileName, p_FilePath, Interop.Datamart.DMStatisticSections.SignAndSendEVRONO);
            }
            else if (mode == StringTable.StatisticsModeSecondary())
            {
                Interop.Datamart.DMStatisticSender.Instance.SendStatistic(p_publication_time, p_FileName, p_FilePath, Interop.Datamart.DMStatisticSections.SignByDigitalSignatureManagerFromEVRONO);
            }
            else
            {
                Log.ErrorFormat(StringTable.UnknownStatisticsModeFormat(), mode);
            }
        }

        /// <summary>
        /// Каталог почты процедуры с указанной подпапкой.
        /// </summary>
        private static string ПолучитьКаталогПочты(Guid host_procedure_id, string Postfix)
        {
            // Path.Combine appends Postfix to the folder that
            // FileStorageBO.CreateCorespondenceFolder returns for the procedure; the second
            // argument is passed as null.
            return Path.Combine(OBVEVO.Data.BO.FileStorageBO.CreateCorespondenceFolder(host_procedure_id, null), Postfix);
        }

        /// <summary>
        /// Превратить строку в дату. Если строка пустая или не распознана, то вернуть сегодняшнюю дату.
        /// </summary>
        private static DateTime ПреобразоватьВДату(string aa)
        {
            // Parses with the StringTable culture, treating text without an offset as local time,
            // then converts to local time and drops the time part. Example: "23:30 +00:00" on a
            // machine at UTC+3 becomes the following day.
            if (!string.IsNullOrEmpty(aa) && DateTimeOffset.TryParse(aa, CultureInfo.GetCultureInfo(StringTable.DateCultureName()), DateTimeStyles.AssumeLocal, out var time))
            {
                return time.LocalDateTime.Date;
            }

            if (!string.IsNullOrEmpty(aa))
            {
                // Non-empty text that fails to parse is logged as a warning, while empty text
                // falls back to today without a log entry.
                Log.Warn(StringTable.UnrecognizedDatePrefix() + aa + StringTable.UnrecognizedDateSuffix());
            }

            return DateTime.Today;
        }

        /// <summary>
        /// Получить следующий номер письма процедуры по указанному столбцу.
        /// </summary>
        private static string ПолучитьНомерПочты(string drm, Guid p_manproc_id)
        {
            using (var command = DbConnectionManager.Connection.CreateCommand())
            {
                // The column name drm is spliced into the SQL text between the two fixed parts,
                // while the procedure id is bound as a parameter, so drm must be a column name
                // taken from StringTable, as both callers pass.
                command.CommandText = StringTable.MaxMailNumberSqlStart() + drm + StringTable.MaxMailNumberSqlEnd();
                DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), p_manproc_id, DbType.Guid);

                var result = command.ExecuteScalar();

                // A null or DBNull scalar counts as 0. Example: a scalar of 7 returns "8", and a
                // null result returns "1".
                var count = (result == null || result == DBNull.Value) ? 0 : Convert.ToInt32(result);
                count = count + 1;

                return count.ToString();
            }
        }

        /// <summary>
        /// Получить исходящее письмо по ид.
        /// </summary>
        private static OutMail ПолучитьИсходящуюПочтуПоИД(Guid p_mail_id, Guid p_host_procedure_id)
        {
            using (var command = DbConnectionManager.Connection.CreateCommand())
            {
                command.CommandText = StringTable.SelectOutMailSql();
                DbAdapterHelper.AddParameter(command, StringTable.MailIdParameter(), p_mail_id, DbType.Guid);
                DbAdapterHelper.AddParameter(command, StringTable.ProcedureIdParameter(), p_host_procedure_id, DbType.Guid);

                using (var reader = command.ExecuteReader())
                {
                    // Only the first row is read; when there is no row, the method returns null
                    // and ДобавитьВходящуюПочту saves the mail without a parent.
                    if (reader == null || !reader.Read())
                    {
                        return null;
                    }

                    var result = new OutMail();
                    result.mail_id = reader.GetGuid(0);
                    result.mail_number = reader.IsDBNull(1) ? StringTable.EmptyText() : reader.GetString(1);
                    result.document_name = reader.IsDBNull(2) ? StringTable.EmptyText() : reader.GetString(2);
                    // A NULL date stays null, so ДобавитьВходящуюПочту can leave out the date
                    // suffix.
                    result.date = reader.IsDBNull(3) ? null : (DateTime?)reader.GetDateTime(3);

                    return result;
                }
            }
        }

        /// <summary>
        /// Получить комментарий к письму по ид письма.
        /// </summary>
        private static string ПолучитьКомментарийИсходящейПочты(Guid p_mail_id)
        {
            using (var command = DbConnectionManager.Connection.CreateCommand())
            {
                command.CommandText = StringTable.SelectMailCommentSql();
                DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), p_mail_id, DbType.Guid);

                using (var reader = command.ExecuteReader())
                {
                    if (reader == null || !reader.Read())
                    {
                        // null is kept for a missing row; the update methods rely on that to tell
                        // a missing mail from one whose comment is empty.
                        return null;
                    }
                    return reader.IsDBNull(0) ? StringTable.EmptyText() : reader.GetString(0);
                }
            }
        }

        /// <summary>
        /// Получить список банков.
        /// </summary>
        public override List<EVRONOBank> ПолучитьБанки()
        {
            try
            {
                var t = new Repository(DbConnectionManager.Connection);
                // Skips null entries and those with a blank INN, and takes FullName as the display
                // name, or ShortName when FullName is blank. It trims all values, drops banks
                // whose name is still empty, and sorts by short name, falling back to the full
                // name. Example: FullName "  " and ShortName " X " give наименование "X" and
                // наименование_краткое "X".
                return t.GetAll()
                    .Where(i => i != null && !string.IsNullOrWhiteSpace(i.Inn))
                    .Select(i => new
                    {
                        t = i,
                        outval = string.IsNullOrWhiteSpace(i.FullName) ? i.ShortName : i.FullName
                    })
                    .Select(p => new EVRONOBank
                    {
                        ИНН = p.t.Inn.Trim(),
                        наименование = (p.outval ?? StringTable.EmptyText()).Trim(),
                        наименование_краткое = string.IsNullOrWhiteSpace(p.t.ShortName) ? null : p.t.ShortName.Trim(),
                        тест = false
                    })
                    .Where(bank => !string.IsNullOrEmpty(bank.наименование))
                    .OrderBy(bank => bank.наименование_краткое ?? bank.наименование)
                    .ToList();
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.BankListError(), ex);
                // Failures are logged and turned into an empty list instead of being rethrown, so
                // an error looks the same to callers as having no banks.
                return new List<EVRONOBank>();
            }
        }

        /// <summary>
        /// Returns at once on null and only logs a warning if the rollback itself fails, so the
        /// caller's original error is the one that gets reported.
        /// </summary>
        private static void Rollback(IDbTransaction transaction)
        {
            if (transaction == null) { return; }

            try
            {
                transaction.Rollback();
            }
            catch (Exception ex)
            {
                Log.Warn(StringTable.RollbackError(), ex);
            }
        }

        /// <summary>
        /// Static logger shared by all instances and used by the static helpers above.
        /// </summary>
        private static ILog Log = LogManager.GetLogger(typeof(EvronoMailMethod));
    }
}
