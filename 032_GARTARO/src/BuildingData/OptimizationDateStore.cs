/*
 * Keeps the date of the last database optimization as one text row in SystemTable under the key
 * OPTIMIZATIONDATE, and also answers two lookups on the same connection. Every query is written in
 * two dialects: unquoted identifiers when Common.IsNpgsqlConnection recognizes the connection, and
 * bracket-quoted ones otherwise. SaveOptimizationDate opens a transaction, asks ParameterExists
 * whether the row exists, and then calls UpdateOptimizationDate or InsertOptimizationDate with
 * that transaction, so those private methods need a live transaction.
 */
using System;
using System.Data;
using System.Globalization;
using System.Text;
using GARTARO.Data.CS;

namespace BuildingData
{
    /// <summary>
    /// Класс работы с информацией о системной дате
    /// </summary>
    internal class OptimizationDateStore
    {
        #region Поля и свойства

        /// <summary>
        /// Подключение к базе данных
        /// </summary>
        private IDbConnection cnn;

        #endregion

        #region Конструкторы

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="OptimizationDateStore" />
        /// </summary>
        /// <param name="conn"></param>
        public OptimizationDateStore(IDbConnection conn)
        {
            // The connection belongs to the caller: nothing here opens, closes or disposes it, so
            // queries need it already open.
            this.cnn = conn;
        }

        #endregion

        #region Методы

        /// <summary>
        /// Получить дату и время последней оптимизации БД
        /// </summary>
        /// <returns>Дата и время последней оптимизации БД</returns>
        public System.DateTime? GetOptimizationDate()
        {
            var sCmd = new StringBuilder();

            if (Common.IsNpgsqlConnection(this.cnn))
            {
                sCmd.Append("SELECT Value FROM SystemTable ");
                sCmd.Append("WHERE Key = @key");
            }
            else
            {
                sCmd.Append("SELECT [Value] FROM SystemTable ");
                sCmd.Append("WHERE [Key] = @key");
            }

            try
            {
                using (var cmd = this.cnn.CreateCommand())
                {
                    cmd.CommandText = sCmd.ToString();

                    Common.AddTypedParameter(cmd, "@key", DbType.String, "OPTIMIZATIONDATE");

                    var value = cmd.ExecuteScalar();
                    // An empty scalar, as judged by Common.IsDBNull, yields null, which reads as
                    // no optimization recorded.
                    if (Common.IsDBNull(value))
                        return null;

                    DateTime result = DateTime.MinValue;
                    // Exact invariant-culture parsing first tries the full dd.MM.yyyy HH:mm:ss
                    // pattern that the save methods write, then a date-only pattern that gives
                    // midnight of that day.
                    if (DateTime.TryParseExact(value.ToString(), "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture,
                            DateTimeStyles.None, out result))
                        return result;

                    if (DateTime.TryParseExact(value.ToString(), "dd.MM.yyyy", CultureInfo.InvariantCulture,
                            DateTimeStyles.None, out result))
                        return result;

                    // Any other text yields null instead of throwing, so an unreadable value looks
                    // like a missing one.
                    return null;
                }
            }
            catch (Exception ex)
            {
                // TryParseExact never throws, so only query failures are wrapped here, with the
                // original kept as the inner exception.
                throw new DAOException("Произошла ошибка при получении даты последней оптимизации базы данных.", ex);
            }
        }

        /// <summary>
        /// Сохранить дату и время последней оптимизации БД
        /// </summary>
        /// <param name="optimizationDate">Дата и время последней оптимизации БД</param>
        public void SaveOptimizationDate(System.DateTime optimizationDate)
        {
            IDbTransaction tran = null;

            try
            {
                // The existence check and the write share this transaction, so a failure in either
                // is rolled back as one unit.
                tran = this.cnn.BeginTransaction(IsolationLevel.ReadCommitted);

                // UPDATE changes every row with this key, so duplicates would all get the new
                // value; INSERT runs only when ParameterExists reports no row.
                if (ParameterExists(tran))
                    UpdateOptimizationDate(optimizationDate, tran);
                else
                    InsertOptimizationDate(optimizationDate, tran);

                tran.Commit();
            }
            catch (Exception ex)
            {
                // tran is null only when BeginTransaction itself failed, which leaves nothing to
                // roll back.
                if (tran != null)
                    tran.Rollback();

                // The helpers throw DAOException themselves, so this wrapper usually holds another
                // DAOException as its inner exception.
                throw new DAOException(
                    "Произошла ошибка при сохранении даты последней оптимизации базы данных.", ex);
            }
        }

        /// <summary>
        /// Проверка наличия параметра в системной таблице
        /// </summary>
        /// <returns>Наличие значения</returns>
        private bool ParameterExists(IDbTransaction tran)
        {
            var sCmd = new StringBuilder();

            if (Common.IsNpgsqlConnection(this.cnn))
            {
                // PostgreSQL's COUNT(*) is bigint, and the unboxing cast (int)value below only
                // accepts a boxed Int32, hence the ::int cast.
                sCmd.Append("SELECT COUNT(*)::int FROM SystemTable ");
                sCmd.Append("WHERE Key = @key");
            }
            else
            {
                sCmd.Append("SELECT COUNT(*) FROM SystemTable ");
                sCmd.Append("WHERE [Key] = @key");
            }

            try
            {
                using (var cmd = this.cnn.CreateCommand())
                {
                    cmd.CommandText = sCmd.ToString();
                    // Providers such as OleDb reject a command on a connection with a pending
                    // local transaction unless the command carries that transaction.
                    cmd.Transaction = tran;

                    Common.AddTypedParameter(cmd, "@key", DbType.String, "OPTIMIZATIONDATE");

                    var value = cmd.ExecuteScalar();

                    if (Common.IsDBNull(value))
                        return false;

                    return (int)value > 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException(
                    "Произошла ошибка при проверке наличия ключа даты последней оптимизации базы данных.", ex);
            }
        }

        /// <summary>
        /// Вставка даты последней оптимизации БД
        /// </summary>
        /// <param name="optimizationDate">Дата и время последней оптимизации БД</param>
        private void InsertOptimizationDate(System.DateTime optimizationDate, IDbTransaction tran)
        {
            var sCmd = new StringBuilder();

            if (Common.IsNpgsqlConnection(this.cnn))
            {
                sCmd.Append("INSERT INTO SystemTable (Key, Value) ");
            }
            else
            {
                sCmd.Append("INSERT INTO SystemTable ([Key], [Value]) ");
            }

            sCmd.Append("VALUES (@key, @value)");

            try
            {
                using (var cmd = this.cnn.CreateCommand())
                {
                    cmd.CommandText = sCmd.ToString();
                    cmd.Transaction = tran;

                    // Parameters are added in placeholder order (key, then value) because OleDb
                    // binds them by position, not by name.
                    Common.AddTypedParameter(cmd, "@key", DbType.String, "OPTIMIZATIONDATE");
                    Common.AddTypedParameter(cmd, "@value", DbType.String, optimizationDate.ToString("dd.MM.yyyy HH:mm:ss"));

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException(
                    "Произошла ошибка при добавлении даты последней оптимизации базы данных.", ex);
            }
        }

        /// <summary>
        /// Обновление даты последней оптимизации БД
        /// </summary>
        /// <param name="optimizationDate">Дата и время последней оптимизации БД</param>
        private void UpdateOptimizationDate(System.DateTime optimizationDate, IDbTransaction tran)
        {
            var sCmd = new StringBuilder();

            sCmd.Append("UPDATE SystemTable ");

            if (Common.IsNpgsqlConnection(this.cnn))
            {
                sCmd.Append("SET Value = @value ");
                sCmd.Append("WHERE Key = @key");
            }
            else
            {
                sCmd.Append("SET [Value] = @value ");
                sCmd.Append("WHERE [Key] = @key");
            }

            try
            {
                using (var cmd = this.cnn.CreateCommand())
                {
                    cmd.CommandText = sCmd.ToString();
                    cmd.Transaction = tran;

                    // Here @value precedes @key to match the UPDATE text; swapping these lines
                    // would mis-bind both values under positional binding.
                    Common.AddTypedParameter(cmd, "@value", DbType.String, optimizationDate.ToString("dd.MM.yyyy HH:mm:ss"));
                    Common.AddTypedParameter(cmd, "@key", DbType.String, "OPTIMIZATIONDATE");

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException(
                    "Произошла ошибка при обновлении даты последней оптимизации БД.", ex);
            }
        }

        /// <summary>
        /// Проверить наличие таблиц автономной базы данных
        /// </summary>
        /// <returns>True, если в базе есть таблицы с префиксом SYNC_, в противном случае - False.</returns>
        internal bool HasOfflineTables()
        {
            // PostgreSQL is never treated as having offline tables.
            if (Common.IsNpgsqlConnection(this.cnn))
                return false;

            try
            {
                var access = this.cnn as System.Data.OleDb.OleDbConnection;

                // Only an open OleDb connection is inspected; any other connection type, or a
                // closed one, gives false.
                if (access != null && access.State == ConnectionState.Open)
                {
                    // The restriction slots are catalog, schema, table name and table type; fixing
                    // only the type to TABLE skips views and system tables.
                    var restrictions = new object[] { null, null, null, "TABLE" };

                    // Ищем таблицы автономной базы, начинающиеся на SYNC_
                    foreach (DataRow tableRow in access.GetOleDbSchemaTable(
                        System.Data.OleDb.OleDbSchemaGuid.Tables, restrictions).Rows)
                    {
                        // The case-sensitive prefix check returns on the first match; a DBNull
                        // name becomes an empty string and never matches.
                        if (tableRow["TABLE_NAME"] != null && tableRow["TABLE_NAME"].ToString().StartsWith("SYNC_"))
                            return true;
                    }
                }

                return false;
            }
            catch (Exception ex)
            {
                throw new DAOException(
                    "Произошла ошибка при проверке наличия таблиц автономной базы данных.", ex);
            }
        }

        /// <summary>
        /// Получить данные для формы подтверждения закрытия процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Данные для формы подтверждения закрытия процедуры</returns>
        public App.Procedures.DebtorProcedureItem GetProcedureInfo(Guid manprocId)
        {
            // Access needs this parenthesised nesting when a query has more than one JOIN; the
            // same text is sent to every provider.
            string cmdText = @"SELECT D.name, P.shortname FROM (ManagerProcedure MP 
                                INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) 
                                INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id 
                                WHERE MP.manproc_id = @manproc_id ";

            // There is no try/catch here, so provider errors reach the caller unwrapped, unlike in
            // the other methods.
            using (var cmd = this.cnn.CreateCommand())
            {
                cmd.CommandText = cmdText;

                Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

                using (IDataReader dr = cmd.ExecuteReader())
                {
                    // Only the first row is used; an unknown id falls through to return null.
                    if (dr.Read())
                    {
                        return new App.Procedures.DebtorProcedureItem
                        {
                            DebtorName = Common.ReadOrDefault<string>(dr, "name", string.Empty),
                            ProcedureTypeName = Common.ReadOrDefault<string>(dr, "shortname", string.Empty)
                        };
                    }
                }
            }

            return null;
        }

        #endregion
    }
}
