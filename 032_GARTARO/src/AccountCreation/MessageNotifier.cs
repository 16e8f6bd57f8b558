/*
 * Builds reminder rows for the Messages table when a procedure is registered and writes them
 * through a data adapter inside the caller's transaction. RegisterProcedure starts from an empty
 * MessagesDS and passes it to CreateMessageForBKI. That method adds at most one row, and only for
 * a physical-person debtor whose resolution or order date parses and is recent. InsertMessages
 * then runs only if a row was actually added. Every command uses the one stored connection, so the
 * transaction passed in has to belong to that connection.
 */
using System;
using System.Data;
using System.Text;

using GARTARO.Data.CS;
using Common = GARTARO.Data.CS.Common;
using OBVEVO.Common;
using OBVEVO.Domain.Procedures;
using OBVEVO.SharpUtils.Actions;

namespace AccountCreation
{
    using OBVEVO.Data;

    /// <summary>
    /// Класс для работы с таблицей "Messages"
    /// </summary>
    class MessageNotifier
    {
        #region Поля
        /// <summary>
        /// ADO.NET подключение
        /// </summary>
        private IDbConnection _connection;
        #endregion // Поля

        #region Конструкторы
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к функциональному архиву</param>
        public MessageNotifier(IDbConnection conn)
        {
            // The connection is kept as given and is never opened, closed or disposed here.
            // Commands built on it run under the transaction each call receives, and ADO.NET
            // requires that transaction to belong to this same connection.
            _connection = conn;
        }
        #endregion // Конструкторы

        #region Методы
        /// <summary>
        /// Вставка сообщений
        /// </summary>
        /// <param name="procedureInfo">Основная информация по процедуре</param>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Произошла ошибка при создании сообщений</exception>
        public void RegisterProcedure(CourtProcedureInfo procedureInfo, Guid userId, IDbTransaction trans)
        {
            // A new typed dataset is made per call, so rows from an earlier registration are never
            // sent again.
            MessagesDS messagesDs = new MessagesDS();

            CreateMessageForBKI(messagesDs, procedureInfo, userId);

            // An empty table means CreateMessageForBKI returned early; skipping InsertMessages
            // then avoids building a command and an adapter with nothing to insert.
            if (messagesDs.Messages.Count > 0)
                InsertMessages(messagesDs, trans);
        }

        /// <summary>
        /// Создает сообщение для передачи информации в БКИ
        /// </summary>
        /// <param name="cds">Набор данных сообщений</param>
        /// <param name="procedureInfo">Сведения о процедуре</param>
        /// <param name="userId">Идентификатор пользователя</param>
        private void CreateMessageForBKI(MessagesDS cds, CourtProcedureInfo procedureInfo, Guid userId)
        {
            // только для банкротства физических лиц
            if (!procedureInfo.Debtor.IsPhysical)
            {
                // Returning here adds no row, so RegisterProcedure sees an empty table and inserts
                // nothing.
                return;
            }

            // тип объекта "процедура"
            MessagesDS.MessagesRow row = cds.Messages.NewMessagesRow();
            // The row is only created here and is not yet part of the table. Each early return
            // below discards it, and it is added only at the end, once every field is set.
            row.message_id = Guid.NewGuid();
            row.object_type = 9;
            row.object_id = procedureInfo.ManProcId;

            // определяем дату уведомления (дату информирования БКИ)
            DateTime oddate = new DateTime();
            bool hasDate = false;

            // DateResolution is tried before OrderDate. A DateResolution that is empty or fails to
            // parse with the current culture falls through to OrderDate, and if both fail, hasDate
            // stays false.
            if (!String.IsNullOrEmpty(procedureInfo.DateResolution)
                && DateTime.TryParse(procedureInfo.DateResolution, out oddate))
            {
                hasDate = true;
            }
            else if (!String.IsNullOrEmpty(procedureInfo.OrderDate)
                && DateTime.TryParse(procedureInfo.OrderDate, out oddate))
            {
                hasDate = true;
            }

            // No message is made when no date was found or the date is more than five days before
            // today: with today as day D, a date of D-5 is kept and D-6 is dropped, while any
            // future date passes.
            if (!hasDate || oddate < DateTime.Now.Date.AddDays(-5))
            {
                return;
            }

            // 5 рабочих дней
            DateTime dueDate = new WorkCalendarManager(Settings.Instance.AConnectedFMRoot).GetLastWorkDateForPeriod(oddate, 5);
            // The work calendar gives the last work date of a five-day period starting at the
            // found date. When it returns DateTime.MinValue, plain calendar days are used instead,
            // so a date of day D gives D+5. The result replaces oddate, so object_date and the
            // title both show this deadline rather than the source date.
            oddate = (dueDate == DateTime.MinValue) ? oddate.AddDays(5) : dueDate;

            row.object_date = oddate;
            row.user_id = userId; // для ответственного исполнителя
            row.is_readed = false;
            row.is_deleted = false;
            row.type = 1; // TYPE_MESSAGE
            row.date_created = DateTime.Now;

            // followAttorney only picks the abbreviation at the end of the title: the single
            // procedure type compared here gives "РИ", and every other type gives "РД".
            bool followAttorney = (procedureInfo.ProcedureType == new Guid("0000000A-0000-0000-0000-000000000000"));
            row.title = String.Format(
                "Не позднее {0} направить в БКИ сведения о введении процедуры ({1}, {2})",
                new object[]
				{
					oddate.ToShortDateString(),
					procedureInfo.Debtor.ShortName,
					(followAttorney ? "РИ" : "РД")
				});
            // Adding the row puts it in the Added state, which is what the adapter's InsertCommand
            // acts on in InsertMessages.
            cds.Messages.AddMessagesRow(row);
        }

        /// <summary>
        /// Вставляет список сообщений в базу данных
        /// </summary>
        /// <param name="cds">Набор данных</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывает исключение, если произошла ошибка при вставке уведомлений</exception>
        private void InsertMessages(MessagesDS cds, IDbTransaction trans)
        {
            // The column list and the parameter list are in the same order. A column added to one
            // needs a matching entry in the other and a parameter below.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO Messages (");
            sql.Append("message_id, type, object_type, date_created,");
            sql.Append("object_id, object_date, title, reference_id,");
            sql.Append("is_readed, is_deleted, user_id");
            sql.Append(") VALUES (");
            sql.Append("@message_id, @type, @object_type, @date_created,");
            sql.Append("@object_id, @object_date, @title, @reference_id,");
            sql.Append("@is_readed, @is_deleted, @user_id");
            sql.Append(")");

            try
            {
                using (IDbCommand insertCommand = _connection.CreateCommand())
                {
                    insertCommand.CommandText = sql.ToString();
                    insertCommand.Transaction = trans;
                    // Each parameter is bound to the row column of the same name, so the adapter
                    // reads its value from every row it inserts.
                    Common.AddParameterWithSize(insertCommand, "@message_id", DbType.Guid, 0, "message_id");
                    Common.AddParameterWithSize(insertCommand, "@type", DbType.Int16, 0, "type");
                    Common.AddParameterWithSize(insertCommand, "@object_type", DbType.Int16, 0, "object_type");
                    Common.AddParameterWithSize(insertCommand, "@date_created", DbType.DateTime, 0, "date_created");
                    Common.AddParameterWithSize(insertCommand, "@object_id", DbType.Guid, 0, "object_id");
                    Common.AddParameterWithSize(insertCommand, "@object_date", DbType.DateTime, 0, "object_date");
                    Common.AddParameterWithSize(insertCommand, "@title", DbType.String, 0, "title");
                    Common.AddParameterWithSize(insertCommand, "@reference_id", DbType.String, 0, "reference_id");
                    Common.AddParameterWithSize(insertCommand, "@is_readed", DbType.Boolean, 0, "is_readed");
                    Common.AddParameterWithSize(insertCommand, "@is_deleted", DbType.Boolean, 0, "is_deleted");
                    Common.AddParameterWithSize(insertCommand, "@user_id", DbType.Guid, 0, "user_id");

                    IDbDataAdapter da = Common.CreateDataAdapter(_connection);
                    da.InsertCommand = insertCommand;
                    // Update(DataSet) works on the source table named "Table"; this mapping points
                    // it at the dataset's Messages table, and without it the update would fail to
                    // find a table.
                    da.TableMappings.Add("Table", "Messages");
                    da.Update(cds);
                }
            }
            catch (Exception ex)
            {
                // Any failure, including one from the provider or the adapter, is rethrown as a
                // general Exception with the original as its inner exception. Nothing is rolled
                // back here, so the caller decides the fate of the transaction.
                throw new Exception("Произошла ошибка при добавлении уведомлений, при регистрации процедуры", ex);
            }
        }
        #endregion // Методы
    }
}
