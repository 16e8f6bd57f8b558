/*
 * Turns outgoing-mail rows that act as lists (is_list true) into separate mail registry records
 * and links their child rows to them. Update loads all MailOut rows through MailOutBO and builds
 * one MailRegistryDS row for each list row. It copies that row's fields into the registry, counts
 * and tags the rows whose parent_id points at it, and saves the registry through
 * MailRegistryBO.Create396. Only after every registry is created are the tagged MailOut rows
 * written back, in one transaction, by a hand-built UPDATE command that takes its values from the
 * row columns. A failure there rolls the transaction back and is rethrown as BOException.
 */
using System;
using System.Data;
using System.Linq;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using OBVEVO.Data.DAO.Mail;
using log4net;

namespace OBVEVO.DBUpdate.MailUpdate
{
    public class MailRegistryUpdate
    {
        private readonly ILog log = LogManager.GetLogger(typeof(MailRegistryUpdate));

        /// <summary>
        /// Обновление почтовых реестров.
        /// </summary>
        /// <param name="connection"></param>
        public void Update(IDbConnection connection)
        {
            log.InfoFormat("Обновляем таблицу 'Почтовые реестры': {0} -- {1}", "3.95.1", "3.96");

            var mailOutDs = MailOutBO.GetAll();
            // With no MailOut rows at all there is nothing to convert, so only a message is logged
            // and no registry is created.
            if (mailOutDs.MailOut.Count == 0)
            {
                log.Info("Нет записей об исходящих, нечего обновлять:");
            }
            else
            {
                // This query is deferred and runs when the foreach below enumerates it; it yields
                // the mail_id of each row whose is_list column is true, and each such id becomes
                // one registry.
                var mailRegIDs = from mail in mailOutDs.MailOut
                                 where (bool)mail["is_list"]
                                 select mail.mail_id;
                foreach (var regID in mailRegIDs)
                {
                    log.DebugFormat("Обрабатываем запись MailOut.mail_id: {0}", regID);
                    var mailRegDs = new MailRegistryDS();
                    var mailRegistryRow = mailRegDs.MailRegistry.NewMailRegistryRow();
                    // The registry gets a new key instead of reusing the list row's mail_id; the
                    // child rows are linked to this new key below.
                    mailRegistryRow.registry_id = Guid.NewGuid();

                    var mailRegMailOutRow = mailOutDs.MailOut.First(m => m.mail_id == regID);

                    log.DebugFormat("Заполняем необходимые данные из почтового реестра MailOut.mail_id: {0}", regID);
                    mailRegistryRow.notes = mailRegMailOutRow.notes;
                    mailRegistryRow.manproc_id = mailRegMailOutRow.manproc_id;

                    // send_date and author are copied only when set, because reading a null column
                    // of a typed row throws; a null therefore stays unassigned on the new registry
                    // row.
                    if (!mailRegMailOutRow.Issend_dateNull())
                    {
                        mailRegistryRow.send_date = mailRegMailOutRow.send_date;
                    }
                    // Example: if three MailOut rows have parent_id equal to this list row's
                    // mail_id, mail_count is 3; rows with a null parent_id are filtered out before
                    // the comparison.
                    mailRegistryRow.mail_count = mailOutDs.MailOut.Count(m => (!m.Isparent_idNull() && m.parent_id == regID));
                    mailRegistryRow.registry_name = mailRegMailOutRow.document_name;
                    mailRegistryRow.registry_number = mailRegMailOutRow.mail_number;

                    if (!mailRegMailOutRow.IsauthorNull())
                    {
                        mailRegistryRow.author = mailRegMailOutRow.author;
                    }
                    mailRegDs.MailRegistry.AddMailRegistryRow(mailRegistryRow);

                    //  Указываем ID реестра для всех распоряжений из реестра
                    Guid refID = regID;
                    // Setting mail_registry_id marks these child rows as Modified in mailOutDs;
                    // nothing is saved here, and the edits are collected for the single write
                    // after the loop.
                    foreach (var m in mailOutDs.MailOut.Where(m => !m.Isparent_idNull() && m.parent_id == refID))
                    {
                        m.mail_registry_id = mailRegistryRow.registry_id;
                    }

                    // Each registry is saved as soon as it is built, so all registry ids exist
                    // before any MailOut row that refers to them is written.
                    MailRegistryBO.Create396(mailRegDs);
                }

                //  Сохраняем MailOutDS, чтобы проставить корректные ссылки на реестры
                var mailOutChanges = mailOutDs.GetChanges(DataRowState.Modified);

                // GetChanges returns null when no row was modified, which happens when no list row
                // had children; then there is nothing to write back.
                if (mailOutChanges == null || mailOutChanges.Tables[0].Rows.Count == 0)
                {
                    log.Info("В текущей базе нет ни одного почтового реестра...");
                }
                else
                {
                    UpdateMailOutTable(connection, mailOutDs);
                }

                log.Info("Таблица 'Почтовые реестры' обновлена");
            }
        }

        /// <summary>
        /// Обновление таблицы MailOut.
        /// </summary>
        /// <param name="connection">IDbConnection.</param>
        /// <param name="mailOutDs">MailOutDS.</param>
        private void UpdateMailOutTable(IDbConnection connection, MailOutDS mailOutDs)
        {
            var mailOutDAO = new MailOutDAO(ref connection);
            try
            {
                // The transaction is started on the DAO's connection and attached to the update
                // command, so all row updates commit together or are rolled back together.
                mailOutDAO.trans = mailOutDAO.conn.BeginTransaction(IsolationLevel.ReadCommitted);

                mailOutDAO.oleDBDA.UpdateCommand = GetMailOutUpdateCommand(connection);
                mailOutDAO.oleDBDA.UpdateCommand.Transaction = mailOutDAO.trans;

                // Only modified rows are passed; the adapter runs UpdateCommand once per row and
                // fills each parameter from the column named as its SourceColumn.
                mailOutDAO.oleDBDA.Update(mailOutDs.GetChanges(DataRowState.Modified));

                mailOutDAO.trans.Commit();
            }
            catch (Exception ex)
            {
                // The null check covers a failure that happens before a transaction exists.
                if (mailOutDAO.trans != null)
                    mailOutDAO.trans.Rollback();
                throw new BOException("Ошибка при обновлении записи о дебиторской задолженности", ex);
            }
        }

        /// <summary>
        /// IDbCommand для обновления таблицы MailOut.
        /// </summary>
        /// <param name="connection">IDbConnection </param>
        /// <returns>IDbCommand</returns>
        private IDbCommand GetMailOutUpdateCommand(IDbConnection connection)
        {
            IDbCommand cmd = connection.CreateCommand();
            cmd.Connection = connection;
            // Every MailOut column is rewritten from the current row values, not only
            // mail_registry_id; the row is matched by mail_id.
            cmd.CommandText = "UPDATE MailOut SET " +
                              "mail_number = @mail_number, sender = @sender, document_name = @document_name, send_date = " +
                              "@send_date, receipt_date = @receipt_date, sender_address = @sender_address, original_document_id =" +
                              " @original_document_id, is_list = @is_list, parent_id = @parent_id, author = @author, is_return = " +
                              "@is_return, notes = @notes, type_request = @type_request, reply_id = @reply_id, contact_id = " +
                              "@contact_id, contact_data = @contact_data, document_info = @document_info, delivery_date = @delivery_date, " +
                              "reply_date = @reply_date, remember_date = @remember_date, mail_registry_id = @mail_registry_id, " +
                              "post_track_number = @post_track_number, transaction_id = @transaction_id, include_report = @include_report, " +
                              "report_string = @report_string WHERE (mail_id = ?)";

            // Parameters are added in the order their placeholders appear in the text, with
            // mail_id last for the WHERE condition; a provider that binds by position depends on
            // this order, so keep the text and this list in step.
            AddParameter(cmd, "mail_number", DbType.String, 50, "mail_number");
            AddParameter(cmd, "sender", DbType.String, 255, "sender");
            AddParameter(cmd, "document_name", DbType.String, 255, "document_name");
            AddParameter(cmd, "send_date", DbType.Date, 0, "send_date");
            AddParameter(cmd, "receipt_date", DbType.Date, 0, "receipt_date");
            AddParameter(cmd, "sender_address", DbType.String, 255, "sender_address");
            AddParameter(cmd, "original_document_id", DbType.Guid, 0, "original_document_id");
            AddParameter(cmd, "is_list", DbType.Boolean, 1, "is_list");
            AddParameter(cmd, "parent_id", DbType.Guid, 0, "parent_id");
            AddParameter(cmd, "author", DbType.Guid, 0, "author");
            AddParameter(cmd, "is_return", DbType.Boolean, 1, "is_return");
            AddParameter(cmd, "notes", DbType.String, 0, "notes");
            AddParameter(cmd, "type_request", DbType.Int32, 0, "type_request");
            AddParameter(cmd, "reply_id", DbType.Guid, 0, "reply_id");
            AddParameter(cmd, "contact_id", DbType.Guid, 0, "contact_id");
            AddParameter(cmd, "contact_data", DbType.String, 0, "contact_data");
            AddParameter(cmd, "document_info", DbType.String, 0, "document_info");
            AddParameter(cmd, "delivery_date", DbType.Date, 0, "delivery_date");
            AddParameter(cmd, "reply_date", DbType.Date, 0, "reply_date");
            AddParameter(cmd, "remember_date", DbType.Date, 0, "remember_date");
            AddParameter(cmd, "mail_registry_id", DbType.Guid, 0, "mail_registry_id");
            AddParameter(cmd, "post_track_number", DbType.String, 50, "post_track_number");
            AddParameter(cmd, "transaction_id", DbType.Guid, 0, "transaction_id");
            AddParameter(cmd, "include_report", DbType.Boolean, 1, "include_report");
            AddParameter(cmd, "report_string", DbType.String, 0, "report_string");

            AddParameter(cmd, "mail_id", DbType.Guid, 0, "mail_id");

            return cmd;
        }

        /// <summary>
        /// Добавление параметра в запрос.
        /// </summary>
        /// <param name="cmd">IDbCommand</param>
        /// <param name="parameter">Имя параметра.</param>
        /// <param name="type">Тип входного параметра запроса.</param>
        /// <param name="size">Размер входного параметра запроса.</param>
        /// <param name="value">Значение параметра.</param>
        private void AddParameter(IDbCommand cmd, string parameter, DbType type, int size, string value)
        {
            // No value is set here: SourceColumn tells the data adapter which column supplies the
            // value for each row it updates, and a size of 0 is passed for non-string types.
            IDbDataParameter dp = cmd.CreateParameter();
            dp.ParameterName = parameter;
            dp.DbType = type;
            dp.Size = size;
            dp.SourceColumn = value;
            cmd.Parameters.Add(dp);
        }
    }
}
