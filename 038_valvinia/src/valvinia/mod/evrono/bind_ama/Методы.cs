/*
 * Stores and updates correspondence records for a manager procedure in the mailout and mailin
 * tables, finds procedures by manager and debtor INN values, builds a bank list, shows received
 * account data in a message box and forwards statistics marks. Each write method reads what it
 * needs first, then begins a transaction on the shared global connection, runs one statement and
 * commits. On any exception it calls Rollback, logs, and rethrows a new Exception with a fixed
 * message. Mail numbers come from MailNumber, which counts the procedure's existing rows before
 * the transaction begins. The base class holds the connection and m_current_manproc_id, and the
 * owner form is kept only to parent the message box.
 */
using valvinia.db;
using valvinia.mod.evrono.Models;
using GARTARO.Data.CS.MajorBank.BO;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace valvinia.mod.evrono.bind_ama
{
    public class Методы : valvinia.mod.evrono.Tested_over_gartaro
    {
        /// <summary>
        /// Window passed to the constructor; its only use is as the owner of the message box in
        /// Сохранение_полученых_данных.
        /// </summary>
        protected Form m_owner;

        /// <summary>
        /// The settings go to the base as a delegate that returns the application settings
        /// collection each time it is invoked, not as a value read here.
        /// </summary>
        public Методы(Form owner, IConnection connection, Guid current_manproc_id)
            : base(connection, current_manproc_id, ()=>
            {
                return gartaro.ConfigurationManager.AppSettings;
            })
        {
            m_owner = owner;
        }


        public override void ДобавитьИсходящуюПочту(string guid, string name)
        {
            // Guid.Parse runs outside the try, so a malformed id throws FormatException straight
            // to the caller, without logging or the wrapping message.
            Guid id = Guid.Parse(guid);
            IDbTransaction tr = null;
            // The document name is "Запрос в ", the recipient name, " от " and the current day as
            // dd.MM.yyyy.
            string ДокументНазвание = "Запрос в " + name + " от " + DateTime.Now.ToString("dd.MM.yyyy");
            try
            {
                // Taken before the transaction begins. If the procedure already has 4 outgoing
                // rows, this mail gets number "5".
                string mail_number = MailNumber("mailout", m_current_manproc_id);
                using (IDbCommand insert_command = OBVEVO.Data.DB.g_Connection.CreateCommand())
                {
                    // The transaction starts only after the number is read, and assigning it to
                    // the command is what makes the insert part of it.
                    tr = OBVEVO.Data.DB.g_Connection.BeginTransaction();
                    insert_command.Transaction = tr;

                    insert_command.CommandText = @"
                        INSERT INTO mailout
                               (mail_id,  mail_number,  manproc_id,  sender,  document_name,  send_date,  type_request,  has_pinned_file,  notes,  evrono)
                       VALUES (@mail_id, @mail_number, @manproc_id, @sender, @document_name, @send_date, @type_request, @has_pinned_file, @notes, @evrono)
                    ";
                    insert_command.AddParameterWithValue("@mail_id", id, DbType.Guid);
                    insert_command.AddParameterWithValue("@mail_number", mail_number, DbType.String);
                    insert_command.AddParameterWithValue("@manproc_id", m_current_manproc_id, DbType.Guid);
                    insert_command.AddParameterWithValue("@sender", name, DbType.String);
                    insert_command.AddParameterWithValue("@document_name", ДокументНазвание, DbType.String);
                    insert_command.AddParameterWithValue("@send_date", DateTime.Today, DbType.Date);
                    insert_command.AddParameterWithValue("@type_request", (short)3, DbType.Int16);
                    insert_command.AddParameterWithValue("@has_pinned_file", true, DbType.Boolean);
                    insert_command.AddParameterWithValue("@notes", "Отправление через АБЭДО", DbType.String);
                    insert_command.AddParameterWithValue("@evrono", true, DbType.Boolean);
                    insert_command.ExecuteNonQuery();

                    // Reached only if the insert did not throw. Otherwise control goes to the
                    // catch and the insert is rolled back.
                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                // tr is still null if the failure happened before BeginTransaction, for example
                // inside MailNumber. Rollback then does nothing.
                Rollback(tr);
                string m = "АБЭДО Произошла ошибка при добавлении почты";
                log.Error(m, ex);
                // Only the fixed message reaches the caller. The original exception is kept only
                // in the log, unlike the update methods below, which append ex.Message.
                throw new Exception(m);
            }
        }

        private static ILog log = LogManager.GetLogger(typeof(Методы));

        /// <summary>
        /// Обновить данные о состоянии отправки уведомления в исходящем письме
        /// </summary>
        /// <param name="guid">идентификатор исходящего письма</param>
        /// <param name="error">Текст ошибки отправки (если есть)</param>
        public override  void ОбновитьИсходящуюПочту(string guid, string error)
        {
            // Runs outside the try, so a bad id is logged inside ParseOutMailId and its exception
            // reaches the caller unwrapped.
            Guid id = ParseOutMailId(guid);
            IDbTransaction tr = null;
            try
            {
                // The current notes are read outside the transaction. null means no such row, and
                // an empty string means the row exists with NULL notes.
                string текущиеДетали = GetOutMailNotes(id);
                if (текущиеДетали == null)
                {
                    throw new Exception("АБЭДО Исходящая почта не найдена: '" + guid + "'");
                }
                if (!string.IsNullOrEmpty(error))
                {
                    // A non-empty error is appended on a new line, or becomes the whole text when
                    // the notes are empty. With no error the notes stay as they were, but
                    // is_return is still set to true below.
                    текущиеДетали = string.IsNullOrEmpty(текущиеДетали) ? error : текущиеДетали + Environment.NewLine + error;
                }
                using (IDbCommand update_command = OBVEVO.Data.DB.g_Connection.CreateCommand())
                {
                    tr = OBVEVO.Data.DB.g_Connection.BeginTransaction();
                    update_command.Transaction = tr;

                    update_command.CommandText = @"
                        UPDATE mailout
                           set is_return = @is_return, notes = @notes
                         WHERE mail_id = @mail_id
                    ";
                    update_command.AddParameterWithValue("@is_return", true, DbType.Boolean);
                    update_command.AddParameterWithValue("@notes", текущиеДетали, DbType.String);
                    update_command.AddParameterWithValue("@mail_id", id, DbType.Guid);
                    // Throws if no row matched, for example if the mail was deleted after its
                    // notes were read. The catch then rolls the transaction back.
                    UpdateOutMailRow(update_command, guid);

                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                Rollback(tr);
                string m = "АБЭДО Произошла ошибка при обновлении исходящей почты '" + guid + "'";
                log.Error(m, ex);
                // Unlike the insert methods, the caller gets the inner message appended after a
                // colon.
                throw new Exception(m + ": " + ex.Message);
            }
        }

        /// <summary>
        /// Дополнить исходящее письмо указанным текстом (отметка об уведомлении), при наличии - 
        /// сдвинуть крайний срок получения по почте
        /// </summary>
        public override void ОтметитьУведомление(string guid, string text, int responseWaitingDays)
        {
            // Same pattern as ОбновитьИсходящуюПочту: validate the id, read the notes outside the
            // transaction, then update inside one. It differs in the duplicate check and the
            // optional deadline.
            Guid id = ParseOutMailId(guid);
            IDbTransaction tr = null;
            try
            {
                string текущиеДетали = GetOutMailNotes(id);
                if (текущиеДетали == null)
                {
                    throw new Exception("АБЭДО Исходящая почта не найдена: '" + guid + "'");
                }
                // Makes repeated calls harmless: if the text already appears anywhere in the
                // notes, nothing is written, and the deadline is not moved either. An empty text
                // is contained in every string, so it always returns here.
                if (текущиеДетали.Contains(text))
                {
                    return;
                }
                // The stored line carries a "dd.MM.yyyy HH:mm " prefix, but the check above looks
                // only for the bare text. A second call with the same text is therefore skipped
                // whatever its time.
                string строка = DateTime.Now.ToString("dd.MM.yyyy HH:mm") + " " + text;
                текущиеДетали = string.IsNullOrEmpty(текущиеДетали) ? строка : текущиеДетали + Environment.NewLine + строка;
                using (IDbCommand update_command = OBVEVO.Data.DB.g_Connection.CreateCommand())
                {
                    tr = OBVEVO.Data.DB.g_Connection.BeginTransaction();
                    update_command.Transaction = tr;

                    // The deadline column is part of the statement only for a positive day count.
                    // Zero or negative values leave the existing response_waiting_date untouched.
                    update_command.CommandText = responseWaitingDays > 0 ? @"
                        UPDATE mailout
                           set notes = @notes, response_waiting_date = @response_waiting_date
                         WHERE mail_id = @mail_id
                    " : @"
                        UPDATE mailout
                           set notes = @notes
                         WHERE mail_id = @mail_id
                    ";
                    update_command.AddParameterWithValue("@notes", текущиеДетали, DbType.String);
                    if (responseWaitingDays > 0)
                    {
                        // Counted from today's date. With responseWaitingDays = 10 the deadline
                        // becomes today plus 10 days.
                        update_command.AddParameterWithValue("@response_waiting_date", DateTime.Today.AddDays(responseWaitingDays), DbType.Date);
                    }
                    update_command.AddParameterWithValue("@mail_id", id, DbType.Guid);
                    UpdateOutMailRow(update_command, guid);

                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                Rollback(tr);
                string m = "АБЭДО Произошла ошибка при отметке уведомления в исходящей почте '" + guid + "'";
                log.Error(m, ex);
                throw new Exception(m + ": " + ex.Message);
            }
        }

        /// <summary>
        /// Shared by the two update methods. It logs and throws for any string Guid.TryParse
        /// rejects, including null and empty.
        /// </summary>
        private static Guid ParseOutMailId(string guid)
        {
            Guid id;
            if (Guid.TryParse(guid, out id))
            {
                return id;
            }
            string m = "АБЭДО Неверный идентификатор исходящей почты: '" + guid + "'";
            log.Error(m);
            throw new Exception(m);
        }

        /// <summary>
        /// Executes the prepared update and treats zero affected rows as a missing mail, so callers
        /// never commit an update that changed nothing.
        /// </summary>
        private static void UpdateOutMailRow(IDbCommand cmd, string guid)
        {
            if (cmd.ExecuteNonQuery() == 0)
            {
                throw new Exception("АБЭДО Исходящая почта не обновлена: '" + guid + "'");
            }
        }

        /// <summary>
        /// Only displays data and writes nothing to the database. The JSON must be an object, or
        /// JObject.Parse throws. The accounts are read from "содержимое"."Счета", and the
        /// null-conditional lookups turn missing fields into empty values instead of exceptions.
        /// </summary>
        public override void Сохранение_полученых_данных(string data)
        {
            string res = "";
            var сontent = (JObject.Parse(data))["содержимое"]?["Счета"] as JArray;
            // A missing "Счета", or one that is not an array, shows "Нет данных!". An empty array
            // leaves res empty, so the box appears blank.
            if (сontent != null)
            {
                foreach (var item in сontent)
                {
                    string номер = item["Номер_счёта"]?.ToString();
                    string статус = item["Статус"]?["Состояние"]?.ToString();
                    string датаЗакрытия = item["Статус"]?["Дата_закрытия"]?.ToString();
                    string датаБлокировки = item["Статус"]?["Дата_блокировки"]?.ToString();
                    string остаток = item["Остаток"]?["сумма"]?.ToString();
                    string датаОстатка = item["Остаток"]?["на_дату"]?.ToString();
                    // Each account adds six labelled lines followed by a blank line.
                    res = res + "Номер счёта: " + номер + "\r\n";
                    res = res + "Состояние: " + статус + "\r\n";
                    res = res + "Дата закрытия: " + датаЗакрытия + "\r\n";
                    res = res + "Дата блокировки: " + датаБлокировки + "\r\n";
                    res = res + "Остаток: " + остаток + "\r\n";
                    res = res + "На дату: " + датаОстатка + "\r\n";
                    res = res + "\r\n";
                }
            }
            else
            {
                res = "Нет данных!";
            }

            // Modal, so this method returns only after the user closes the box.
            MessageBox.Show(m_owner, res, "Данные из модуля");
        }

        public override string GetFileStorage()
        {
            return Settings.Instance.AConnectedFMRoot;
        }

        /// <summary>
        /// Path.Combine with an empty subfolder returns the current procedure's correspondence
        /// folder itself.
        /// </summary>
        public override string ИсходящаяПочтаКаталог()
        {
            return КаталогКорреспонденции(m_current_manproc_id, "");
        }

        /// <summary>
        /// Matches the manager INN, the debtor INN and mp.verdict_id against the given strings. The
        /// inner joins drop any procedure whose manager, debtor or procedure list entry is missing.
        /// No match gives an empty list.
        /// </summary>
        public override List<EVRONOManagerProcedure> ПоискПроцедуры(string ManagerINN, string DebtorINN, string Procedure)
        {
            List<EVRONOManagerProcedure> procList = new List<EVRONOManagerProcedure>();
            try
            {
                using (IDbCommand cmd = OBVEVO.Data.DB.g_Connection.CreateCommand())
                {
                    cmd.CommandText = @"SELECT
                                     m.manager_id,
                                     d.deptor_id,
                                     mp.procedure_id,
                                     mp.manproc_id,
                                     d.name,
                                     p.shortname
                                   FROM ((( managerprocedure mp
                                           inner JOIN manager m ON mp.manager_id = m.manager_id )
                                           inner JOIN deptor d  ON mp.deptor_id = d.deptor_id )
                                           inner JOIN procedurelist p ON mp.procedure_id = p.procedure_id )
                                   WHERE m.inn=@manager_inn and d.inn=@deptor_inn and mp.verdict_id=@procedure";
                    cmd.AddParameterWithValue("@manager_inn", ManagerINN, DbType.String);
                    cmd.AddParameterWithValue("@deptor_inn", DebtorINN, DbType.String);
                    cmd.AddParameterWithValue("@procedure", Procedure, DbType.String);

                    using (IDataReader rdr = cmd.ExecuteReader())
                    {
                        // A null reader makes the method return null instead of a list, so callers
                        // have to handle both null and empty.
                        if (rdr == null)
                            return null;
                        while (rdr.Read())
                        {
                            EVRONOManagerProcedure proc = new EVRONOManagerProcedure();
                            proc.manager_id = rdr.GetGuid(0);
                            proc.deptor_id = rdr.GetGuid(1);
                            proc.procedure_id = rdr.GetGuid(2);
                            proc.manproc_id = rdr.GetGuid(3);
                            // NULL debtor names and procedure short names become empty strings,
                            // while the four id columns are read as non-null Guids.
                            proc.Name = rdr.IsDBNull(4) ? "" : rdr.GetString(4);
                            proc.ProcedureShortName = rdr.IsDBNull(5) ? "" : rdr.GetString(5);
                            procList.Add(proc);
                        }
                    }
                }
                //проставим пути хранилищам
                foreach (var item in procList)
                {
                    // Runs after the reader is disposed. Each result gets the "Входящие" subfolder
                    // of its own procedure's correspondence folder.
                    item.FileStorageInBox = КаталогКорреспонденции(item.manproc_id, "Входящие");
                }
            }
            catch (Exception ex)
            {
                log.Error("АБЭДО ошибка поиска процедуры", ex);
                // The caller sees only a generic read error. The details are in the log.
                throw new Exception("Ошибка чтения из базы");
            }
            return procList;
        }

        /// <summary>
        /// Добавить сведения о входящей почте, полученной от АБЭДО
        /// </summary>
        public override Guid ДобавитьВходящуюПочту(Guid mailId, Guid manproc_id, string Sender, string SenderDate, string Notes, string ReplyId)
        {
            IDbTransaction tr = null;
            // replyMailId is the id parsed from ReplyId. replyMailGuid is set only when that id
            // matches an outgoing mail of the same procedure, and it is the value that gets
            // stored.
            Guid replyMailId = Guid.Empty;
            Guid replyMailGuid = Guid.Empty;
            string replyDetails = "";
            string Название = "Ответ на запрос";
            try
            {
                if (!string.IsNullOrEmpty(ReplyId))
                {
                    // An unparsable ReplyId is silently treated as no reply, and the mail is still
                    // inserted.
                    try { replyMailId = Guid.Parse(ReplyId); }
                    catch { replyMailId = Guid.Empty; }
                    if (replyMailId != Guid.Empty)
                    {
                        OutMail outm = GetOutMail(replyMailId, manproc_id);
                        if (outm != null)
                        {
                            var дата = outm.date.HasValue ? " от " + outm.date.Value.ToString("dd.MM.yyyy") : "";
                            replyDetails = "№ " + outm.mail_number + ". " + outm.document_name + дата;
                            replyMailGuid = outm.mail_id;
                            Название += " исх. №" + outm.mail_number + дата;
                        }
                    }
                }

                // Numbered within the manproc_id passed in, not the current procedure. It counts
                // mailin rows, so it is separate from the outgoing numbering.
                string mail_number = MailNumber("mailin", manproc_id);
                using (IDbCommand command = OBVEVO.Data.DB.g_Connection.CreateCommand())
                {
                    tr = OBVEVO.Data.DB.g_Connection.BeginTransaction();
                    command.Transaction = tr;

                    command.CommandText = @"
                        INSERT INTO mailin
                               (mail_id,  mail_number,  manproc_id,  sender,  document_name,  send_date,  receipt_date,  notes,  type_reply,  number_reply,  has_pinned_file,   evrono,  reply_id)
                       VALUES (@mail_id, @mail_number, @manproc_id, @sender, @document_name, @send_date, @receipt_date, @notes, @type_reply, @number_reply, @has_pinned_file,  @evrono, @reply_id)
                    ";
                    command.AddParameterWithValue("@mail_id", mailId, DbType.Guid);
                    command.AddParameterWithValue("@mail_number", mail_number, DbType.String);
                    command.AddParameterWithValue("@manproc_id", manproc_id, DbType.Guid);
                    command.AddParameterWithValue("@sender", Sender, DbType.String);
                    command.AddParameterWithValue("@document_name", Название, DbType.String);
                    // ParseDate falls back to today, so a missing or unreadable sender date never
                    // stops the insert.
                    command.AddParameterWithValue("@send_date", ParseDate(SenderDate), DbType.Date);
                    command.AddParameterWithValue("@receipt_date", DateTime.Today, DbType.Date);
                    command.AddParameterWithValue("@notes", "Данные из системы АБЭДО", DbType.String);
                    command.AddParameterWithValue("@type_reply", (short)3, DbType.Int16);
                    command.AddParameterWithValue("@number_reply", replyDetails, DbType.String);
                    command.AddParameterWithValue("@has_pinned_file", true, DbType.Boolean);
                    command.AddParameterWithValue("@evrono", true, DbType.Boolean);
                    // reply_id is NULL unless a matching outgoing mail was found above, even when
                    // ReplyId was given.
                    if (replyMailGuid != Guid.Empty)
                    {
                        command.AddParameterWithValue("@reply_id", replyMailGuid, DbType.Guid);
                    }
                    else
                    {
                        command.AddParameterWithValue("@reply_id", DBNull.Value, DbType.Guid);
                    }

                    command.ExecuteNonQuery();

                    tr.Commit();
                }

            }
            catch (Exception ex)
            {
                Rollback(tr);
                string m = "Произошла ошибка при добавлении почты";
                log.Error(m, ex);
                throw new Exception(m);
            }
            // Returns the caller's own mailId; no new id is generated.
            return mailId;
        }

        /// <summary>
        /// Проверить наличие входящей почты с указанным идентификатором
        /// </summary>
        public override bool ЕстьВходящаяПочта(Guid mailId)
        {
            // Any database error is logged and rethrown with a fixed message. A null or DBNull
            // count counts as absent.
            try
            {
                using (IDbCommand cmd = DB.g_Connection.CreateCommand())
                {
                    cmd.CommandText = @"SELECT COUNT(*)
                                FROM mailin
                                WHERE mail_id = @mail_id";
                    cmd.AddParameterWithValue("@mail_id", mailId, DbType.Guid);
                    object res = cmd.ExecuteScalar();
                    return res != null && res != DBNull.Value && Convert.ToInt32(res) > 0;
                }
            }
            catch (Exception ex)
            {
                string m = "АБЭДО ошибка проверки входящей почты";
                log.Error(m, ex);
                throw new Exception(m);
            }
        }

        /// <summary>
        /// Проверить наличие исходящего письма с указанным идентификатором
        /// </summary>
        public override bool ЕстьИсходящаяПочта(string guid)
        {
            Guid mailId;
            // Unlike ParseOutMailId, an unparsable id simply means the mail does not exist, with
            // no logging and no exception.
            if (!Guid.TryParse(guid, out mailId))
            {
                return false;
            }
            try
            {
                using (IDbCommand cmd = DB.g_Connection.CreateCommand())
                {
                    cmd.CommandText = @"SELECT COUNT(*)
                                FROM mailout
                                WHERE mail_id = @mail_id";
                    cmd.AddParameterWithValue("@mail_id", mailId, DbType.Guid);
                    object res = cmd.ExecuteScalar();
                    return res != null && res != DBNull.Value && Convert.ToInt32(res) > 0;
                }
            }
            catch (Exception ex)
            {
                string m = "АБЭДО ошибка проверки исходящей почты";
                log.Error(m, ex);
                throw new Exception(m);
            }
        }

        /// <summary>
        ///  Отправка статистики на витрину данных
        /// </summary>
        ///  <param name="markName">Имя метки для регистрации в витрине данных </param>
        public override void ОтправитьСтатистику(string debtorInn, string debtorOgrn, string debtorSnils, string markName)
        {
            DMStatisticSections section;
            // Exact, case-sensitive matching on the mark name. Unknown names are logged and
            // ignored, so no statistics are sent and the caller gets no error.
            switch (markName)
            {
                case "CLICK_SIGN_AND_SEND":
                    section = DMStatisticSections.SignAndSendEVRONO;
                    break;
                case "SIGN_BY_DSM_UTIL":
                    section = DMStatisticSections.SignByDigitalSignatureManagerFromEVRONO;
                    break;
                default:
                    log.ErrorFormat("Неизвестная метка для отправки статистики на витрину данных {0}", markName);
                    return;
            }

            DMStatisticSender.Instance.SendStatistic(debtorInn, debtorOgrn, debtorSnils, section);
        }

        private static string КаталогКорреспонденции(Guid manprocId, string подкаталог)
        {
            // The folder comes from FileStorageBO.CreateCorespondenceFolder for the procedure,
            // with null as its second argument, and the subfolder name is appended.
            return Path.Combine(FileStorageBO.CreateCorespondenceFolder(manprocId, null), подкаталог);
        }

        private static DateTime ParseDate(string value)
        {
            DateTimeOffset dt;
            // Parsed with the ru-RU culture. AssumeLocal treats a string without an offset as
            // local time, a string with an offset is converted to local time, and only the date
            // part is kept.
            if (!string.IsNullOrEmpty(value) && DateTimeOffset.TryParse(value, CultureInfo.GetCultureInfo("ru-RU"), DateTimeStyles.AssumeLocal, out dt))
            {
                return dt.LocalDateTime.Date;
            }
            // Null or empty input falls back to today silently. Any other unreadable text is
            // logged as a warning first.
            if (!string.IsNullOrEmpty(value))
            {
                log.Warn("АБЭДО не разобрана дата отправки '" + value + "', взята текущая");
            }
            return DateTime.Today;
        }

        // Формирование следующего номера входящего/исходящего письма
        private static string MailNumber(string table, Guid manprocId)
        {
            // The table name is joined into the SQL text. Both callers pass the literal names
            // "mailout" or "mailin". The result is the row count for the procedure plus one, so an
            // empty table gives "1".
            using (IDbCommand cmd = DB.g_Connection.CreateCommand())
            {
                cmd.CommandText = @"SELECT COUNT(*)
                            FROM " + table + @"
                            WHERE manproc_id = @manproc_id";
                cmd.AddParameterWithValue("@manproc_id", manprocId, DbType.Guid);
                object res = cmd.ExecuteScalar();
                int count = (res == null || res == DBNull.Value ? 0 : Convert.ToInt32(res)) + 1;
                return count.ToString();
            }
        }

        /// <summary>
        /// Also filters by procedure, so a reply to mail belonging to another procedure finds
        /// nothing. Returns null when there is no row, and date is null when send_date is NULL.
        /// </summary>
        private static OutMail GetOutMail(Guid guid, Guid proc)
        {
            using (IDbCommand cmd = DB.g_Connection.CreateCommand())
            {
                cmd.CommandText = @"SELECT mail_id, mail_number, document_name, send_date
                            FROM mailout
                            WHERE mail_id = @mail and manproc_id=@proc";
                cmd.AddParameterWithValue("@mail", guid, DbType.Guid);
                cmd.AddParameterWithValue("@proc", proc, DbType.Guid);
                using (IDataReader r= cmd.ExecuteReader())
                {
                    if (r == null || !r.Read())
                    {
                        return null;
                    }
                    OutMail m = new OutMail
                    {
                        mail_id = r.GetGuid(0),
                        mail_number = r.IsDBNull(1) ? "" : r.GetString(1),
                        document_name = r.IsDBNull(2) ? "" : r.GetString(2),
                        date = r.IsDBNull(3) ? (DateTime?)null : r.GetDateTime(3)
                    };
                    return m;
                }
            }
        }

        /// <summary>
        /// Has three outcomes the update methods rely on: null for no row, an empty string for NULL
        /// notes, otherwise the stored text.
        /// </summary>
        private static string GetOutMailNotes(Guid mailId)
        {
            using (IDbCommand cmd = DB.g_Connection.CreateCommand())
            {
                cmd.CommandText = @"SELECT notes
                            FROM mailout
                            WHERE mail_id = @mail_id";
                cmd.AddParameterWithValue("@mail_id", mailId, DbType.Guid);
                using (IDataReader r = cmd.ExecuteReader())
                {
                    if (r == null || !r.Read())
                    {
                        return null;
                    }
                    return r.IsDBNull(0) ? "" : r.GetString(0);
                }
            }
        }

        // Установка кросс-ссылки между входящей и исходящей почтой
        private static void UpdateOutMail(Guid outMail, Guid inMail, IDbTransaction tr)
        {
            using (IDbCommand cmd = DB.g_Connection.CreateCommand())
            {
                // Runs inside the transaction the caller passes in, so the link is committed or
                // rolled back together with the caller's other statements.
                cmd.Transaction = tr;
                cmd.CommandText = @"UPDATE mailout
                            set reply_id = @inmail
                            WHERE mail_id = @outmail";
                cmd.AddParameterWithValue("@inmail", inMail, DbType.Guid);
                cmd.AddParameterWithValue("@outmail", outMail, DbType.Guid);
                cmd.ExecuteNonQuery();
            }
        }

        public override List<EVRONOBank> ПолучитьБанки()
        {
            try
            {
                MajorBankBO bnkBO = new MajorBankBO(DB.g_Connection);
                // Drops null entries and banks without an INN. The full name is used when present,
                // otherwise the short name, and entries left with an empty name are dropped. The
                // list is ordered by short name, or by full name when there is no short name.
                return bnkBO.GetBankInfoForRequest()
                    .Where(b => b != null && !string.IsNullOrWhiteSpace(b.INN))
                    .Select(b =>
                    {
                        string название = string.IsNullOrWhiteSpace(b.FullName) ? b.ShortName : b.FullName;
                        return new EVRONOBank
                        {
                            ИНН = b.INN.Trim(),
                            наименование = (название ?? "").Trim(),
                            наименование_краткое = string.IsNullOrWhiteSpace(b.ShortName) ? null : b.ShortName.Trim(),
                            тест = false
                        };
                    })
                    .Where(b => !string.IsNullOrEmpty(b.наименование))
                    .OrderBy(b => b.наименование_краткое ?? b.наименование)
                    .ToList();
            }
            catch (Exception ex)
            {
                // Failure returns an empty list instead of throwing, so callers cannot tell an
                // error from an empty list.
                log.Error("АБЭДО ошибка получения списка банков из LORDATEC", ex);
                return new List<EVRONOBank>();
            }
        }

        /// <summary>
        /// A null transaction is skipped. A failing rollback is only logged as a warning, so the
        /// caller goes on to rethrow the original error instead of the rollback failure.
        /// </summary>
        private static void Rollback(IDbTransaction tr)
        {
            if (tr == null)
                return;
            try
            {
                tr.Rollback();
            }
            catch (Exception ex)
            {
                log.Warn("АБЭДО не удалось откатить транзакцию", ex);
            }
        }
    }
}
