namespace App.Mail.Tracking
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Data;
    using global::App.DocumentScanning;
    using global::App.Resources;

    /// <summary>
    /// Удаляет запись вместе со связанными с ней данными.
    /// </summary>
    internal class EntityDeleter
    {
        /// <summary>
        /// Данные для работы с базой данных Системы.
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Инициализирует экземпляр <see cref="EntityDeleter"/>.
        /// </summary>
        public EntityDeleter(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Удаляет указанную запись и связанные с ней данные в одной транзакции.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        public void DeleteEntity(Guid id)
        {
            IDbTransaction transaction = null;

            try
            {
                // All deletions share one transaction, so any failure rolls back every step
                // already done.
                transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // Dependent references are cleared in code only for OLE DB connections; other
                // providers are expected to handle them in the database itself.
                if (DatabaseHelpers.IsOleDb(this.connection))
                {
                    // Referencing rows are cleared and outgoing rows deleted before the record
                    // itself, otherwise the record delete would still be referenced.
                    this.ClearIssuedReferences(id, transaction);
                    this.ClearUsedReferences(id, transaction);

                    this.ClearIncomingReferences(id, transaction);
                    this.DeleteOutgoingRecords(id, transaction);
                }

                // Account links are removed first, and the account id is read after that; the
                // order matters because GetAccountId must still find the account after the links
                // are gone.
                this.DeleteAccountLinks(id, transaction);
                Guid? accountId = this.GetAccountId(id, transaction);

                // Record is deleted before counting the account's remaining references, so it is
                // no longer counted among them.
                this.DeleteRecord(id, transaction);

                // Связанный счёт больше ни на что не ссылается - удаляем его
                if (accountId.HasValue)
                {
                    var branches = this.GetLinkedIds(accountId.Value, transaction);

                    // Account is removed only when nothing refers to it anymore; a shared account
                    // is kept.
                    if (branches.Any() == false)
                    {
                        this.DeleteAccount(accountId.Value, transaction);
                    }
                }

                // Not cleared after commit, so a Commit failure reaches the catch and Rollback is
                // called on a completed transaction.
                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction?.Rollback();

                throw new ApplicationException(string.Format(StringTable.CRa(), id), ex);
            }
        }

        #region Первая группа связанных записей

        /// <summary>
        /// Очищает ссылки на указанную запись в записях, полученных первым запросом.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearIssuedReferences(Guid id, IDbTransaction transaction = null)
        {
            // Ids are fully read into a list before any update, because the reader must be closed
            // before other commands run on the same connection.
            IEnumerable<Guid> guids = this.GetIssuedIds(id, transaction);
            this.ClearIssued(guids, transaction);
        }

        /// <summary>
        /// Очищает ссылки на указанную запись в записях, полученных вторым запросом.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearUsedReferences(Guid id, IDbTransaction transaction = null)
        {
            IEnumerable<Guid> guids = this.GetUsedIds(id, transaction);
            this.ClearUsed(guids, transaction);
        }

        /// <summary>
        /// Возвращает идентификаторы записей первого запроса, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификаторы связанных записей.
        /// </returns>
        private IEnumerable<Guid> GetIssuedIds(Guid id, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRB());
            sql.Append(StringTable.bIR());
            sql.Append(StringTable.CRb());
            sql.Append(StringTable.CRC());

            try
            {
                List<Guid> guids = new List<Guid>();

                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid guid = reader.GetGuid(0);
                            guids.Add(guid);
                        }
                    }
                }

                return guids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.CRc(), id), ex);
            }
        }

        /// <summary>
        /// Очищает ссылки в указанных записях первого запроса.
        /// </summary>
        /// <param name="guids">
        /// Идентификаторы записей.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearIssued(IEnumerable<Guid> guids, IDbTransaction transaction = null)
        {
            try
            {
                // Each referencing row is updated by its own command; one failure stops the loop,
                // and the transaction rolls back all earlier updates.
                foreach (Guid guid in guids)
                {
                    this.ClearReference(StringTable.aSx(), StringTable.aHu(), guid, transaction);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRD(), ex);
            }
        }

        /// <summary>
        /// Возвращает идентификаторы записей второго запроса, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификаторы связанных записей.
        /// </returns>
        private IEnumerable<Guid> GetUsedIds(Guid id, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRd());
            sql.Append(StringTable.CRE());
            sql.Append(StringTable.CRb());
            sql.Append(StringTable.CRe());

            try
            {
                List<Guid> guids = new List<Guid>();

                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid guid = reader.GetGuid(0);
                            guids.Add(guid);
                        }
                    }
                }

                return guids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.CRF(), id), ex);
            }
        }

        /// <summary>
        /// Очищает ссылки в указанных записях второго запроса.
        /// </summary>
        /// <param name="guids">
        /// Идентификаторы записей.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearUsed(IEnumerable<Guid> guids, IDbTransaction transaction = null)
        {
            try
            {
                foreach (Guid guid in guids)
                {
                    this.ClearReference(StringTable.aSY(), StringTable.ahe(), guid, transaction);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRf(), ex);
            }
        }

        #endregion

        #region Вторая группа связанных записей

        /// <summary>
        /// Очищает ссылки на указанную запись во входящих записях.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearIncomingReferences(Guid id, IDbTransaction transaction = null)
        {
            IEnumerable<Guid> guids = this.GetIncomingIds(id, transaction);
            this.ClearIncoming(guids, transaction);
        }

        /// <summary>
        /// Удаляет исходящие записи, связанные с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void DeleteOutgoingRecords(Guid id, IDbTransaction transaction = null)
        {
            IEnumerable<Guid> guids = this.GetOutgoingIds(id, transaction);
            this.DeleteOutgoing(guids, transaction);
        }

        /// <summary>
        /// Возвращает идентификаторы входящих записей, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификаторы входящих записей.
        /// </returns>
        private IEnumerable<Guid> GetIncomingIds(Guid id, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRG());
            sql.Append(StringTable.CRb());
            sql.Append(StringTable.CRg());

            try
            {
                List<Guid> guids = new List<Guid>();

                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid guid = reader.GetGuid(0);
                            guids.Add(guid);
                        }
                    }
                }

                return guids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.CRH(), id), ex);
            }
        }

        /// <summary>
        /// Очищает ссылки в указанных входящих записях.
        /// </summary>
        /// <param name="guids">
        /// Идентификаторы входящих записей.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearIncoming(IEnumerable<Guid> guids, IDbTransaction transaction = null)
        {
            try
            {
                foreach (Guid guid in guids)
                {
                    this.ClearReference(StringTable.tL(), StringTable.LocalText696(), guid, transaction);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRh(), ex);
            }
        }

        /// <summary>
        /// Возвращает идентификаторы исходящих записей, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификаторы исходящих записей.
        /// </returns>
        private IEnumerable<Guid> GetOutgoingIds(Guid id, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRI());
            sql.Append(StringTable.CRi());

            try
            {
                List<Guid> guids = new List<Guid>();

                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            guids.Add(reader.GetGuid(0));
                        }
                    }
                }

                return guids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.CRJ(), id), ex);
            }
        }

        /// <summary>
        /// Удаляет указанные исходящие записи.
        /// </summary>
        /// <param name="guids">
        /// Идентификаторы исходящих записей.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void DeleteOutgoing(IEnumerable<Guid> guids, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRj());
            sql.Append(StringTable.CRK());
            sql.Append(StringTable.CRk());
            sql.Append(StringTable.CRL());
            sql.Append(StringTable.CRl());
            // AppendFormat with no arguments still parses the format, so braces in this fragment
            // must be escaped.
            sql.AppendFormat(StringTable.CRM());

            try
            {
                // Command text is rebuilt from the same builder for each id; an empty list runs no
                // command.
                foreach (Guid guid in guids)
                {
                    using (IDbCommand command = this.CreateCommand(sql, transaction))
                    {
                        this.AddParameter(command, StringTable.LocalText644(), DbType.Guid, guid);

                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRm(), ex);
            }
        }

        #endregion

        #region Общее

        /// <summary>
        /// Очищает ссылку и связанное с ней поле даты в указанной записи.
        /// </summary>
        /// <param name="idColumnName">
        /// Название поля ссылки.
        /// </param>
        /// <param name="effectiveDateColumnName">
        /// Название поля даты.
        /// </param>
        /// <param name="id">
        /// Идентификатор записи, в которой очищается ссылка.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void ClearReference(string idColumnName, string effectiveDateColumnName, Guid id, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            // Column names are inserted into the SQL text, not passed as parameters, so only the
            // fixed names from the string table go here.
            sql.AppendFormat(StringTable.CRN(), idColumnName);
            sql.Append(StringTable.CRK());
            sql.Append(StringTable.CRk());
            sql.Append(StringTable.CRn());
            sql.AppendFormat(StringTable.CRO(), effectiveDateColumnName);

            // Errors are not wrapped here; each caller wraps them with its own message.
            using (IDbCommand command = this.CreateCommand(sql.ToString(), transaction))
            {
                this.AddParameter(command, StringTable.LocalText644(), DbType.Guid, id);

                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Возвращает идентификатор счёта, связанного с указанной записью.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификатор связанного счёта или `null`, если его нет.
        /// </returns>
        private Guid? GetAccountId(Guid id, IDbTransaction transaction = null)
        {
            string sql = StringTable.CRo();

            try
            {
                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    var result = command.ExecuteScalar();

                    if (DatabaseHelpers.IsNull(result))
                    {
                        return null;
                    }

                    // Direct unbox: the provider must return the value as a Guid, or this throws
                    // and is wrapped below.
                    return (Guid)result;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRP(), ex);
            }
        }

        /// <summary>
        /// Возвращает идентификаторы записей, ссылающихся на указанный счёт.
        /// </summary>
        /// <param name="accountId">
        /// Идентификатор счёта.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Идентификаторы записей, ссылающихся на счёт.
        /// </returns>
        private List<Guid> GetLinkedIds(Guid accountId, IDbTransaction transaction = null)
        {
            // SQL
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CRp());
            sql.Append(StringTable.bdo());

            try
            {
                List<Guid> guids = new List<Guid>();

                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.vf(), DbType.Guid, accountId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Full id list is read, though the caller only checks whether it is
                            // empty.
                            guids.Add(reader.GetGuid(0));
                        }
                    }
                }

                return guids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRQ(), ex);
            }
        }

        /// <summary>
        /// Удаляет указанный счет.
        /// </summary>
        /// <param name="accountId">
        /// Идентификатор удаляемого счёта.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void DeleteAccount(Guid accountId, IDbTransaction transaction = null)
        {
            string sql = StringTable.CRq();

            try
            {
                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.vf(), DbType.Guid, accountId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRR(), ex);
            }
        }

        /// <summary>
        /// Удаляет связи указанной записи со счетами.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void DeleteAccountLinks(Guid id, IDbTransaction transaction = null)
        {
            string sql = StringTable.aRi();

            try
            {
                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRr(), ex);
            }
        }

        /// <summary>
        /// Удаляет указанную запись.
        /// </summary>
        /// <param name="id">
        /// Идентификатор удаляемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        private void DeleteRecord(Guid id, IDbTransaction transaction = null)
        {
            string sql = StringTable.CRS();

            try
            {
                using (IDbCommand command = this.CreateCommand(sql, transaction))
                {
                    this.AddParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CRs(), ex);
            }
        }

        /// <summary>
        /// Добавляет команде параметр.
        /// </summary>
        /// <param name="command">
        /// Команда, для которой необходимо добавить параметр.
        /// </param>
        /// <param name="parameterName">
        /// Имя параметра.
        /// </param>
        /// <param name="type">
        /// Тип добавляемого параметра.
        /// </param>
        /// <param name="value">
        /// Значение параметра.
        /// </param>
        private void AddParameter(IDbCommand command, string parameterName, DbType type, object value)
        {
            DatabaseHelpers.AddTypedParameter(command, parameterName, type, value);
        }

        /// <summary>
        /// Возвращает команду.
        /// </summary>
        /// <param name="sql">
        /// SQL-выражение команды.
        /// </param>
        /// <param name="transaction">
        /// Транзакция, которая будут в команде.
        /// </param>
        /// <returns>
        /// Команда.
        /// </returns>
        private IDbCommand CreateCommand(StringBuilder sql, IDbTransaction transaction = null)
        {
            return this.CreateCommand(sql.ToString(), transaction);
        }

        /// <summary>
        /// Возвращает команду.
        /// </summary>
        /// <param name="sql">
        /// SQL-выражение команды.
        /// </param>
        /// <param name="transaction">
        /// Транзакция, которая будут в команде.
        /// </param>
        /// <returns>
        /// Команда.
        /// </returns>
        private IDbCommand CreateCommand(string sql, IDbTransaction transaction = null)
        {
            // Commands are not tied to the transaction unless it is passed; callers that omit it
            // get a command outside the transaction, which most providers reject while one is
            // open.
            var command = this.connection.CreateCommand();
            command.CommandText = sql;
            command.Transaction = transaction;

            return command;
        }

        #endregion
    }
}
