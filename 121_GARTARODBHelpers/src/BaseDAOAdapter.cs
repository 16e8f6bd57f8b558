/*
 * Runs an SQL text through an IDbDataAdapter, either filling a DataSet or sending its pending
 * changes, chosen by the first word of the SQL. Derived classes supply the connection and the
 * adapter. When a transaction is passed, its connection is used and is neither opened nor disposed
 * here. Otherwise a connection from GetConnection is opened and disposed in finally. Failures
 * inside the run are wrapped in DAOAdapterException, whose message carries the SQL and the
 * parameter values.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Предоставляет базовые методы для DAO, использующих IDbDataAdapter для CRUD операций.
    /// </summary>
    /// <typeparam name="TypeDS">Тип DataSet.</typeparam>
    public abstract class BaseDAOAdapter<TypeDS> where TypeDS : DataSet, new()
    {
        #region Perform Q

        /// <summary>
        /// Выполняет запрос и заполняет dataset.
        /// </summary>
        /// <param name="ds">Dataset.</param>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Заполненный dataset </returns>
        protected TypeDS ExecuteSqlForDS(TypeDS ds, string sqlExpression, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            // This check runs outside the try, so the ArgumentNullException is thrown as is, not
            // wrapped.
            if (string.IsNullOrEmpty(sqlExpression))
                throw new ArgumentNullException(nameof(sqlExpression));

            IDbConnection conn = null;
            // A null dataset is replaced by a new one, so callers must use the returned instance.
            if (ds == null)
                ds = new TypeDS();

            try
            {
                // A transaction's connection must already be open, since it is not opened below.
                conn = transaction?.Connection ?? GetConnection();
                var adapter = GetAdapter(conn);

                if (transaction == null)
                    conn.Open();

                using (IDbCommand cmd = CreateAdapterCommand(sqlExpression, conn, parameters, transaction))
                {
                    // Detection splits only on spaces, so "SELECT\nid FROM t" has the first word
                    // "SELECT\nid" and runs nothing. Unknown statements only reach AcceptChanges.
                    CommandType op = AnalyseCRUDOperation(sqlExpression);
                    switch (op)
                    {
                        case CommandType.Select:
                            {
                                adapter.SelectCommand = cmd;
                                // Fill adds the query's rows into ds's tables.
                                adapter.Fill(ds);
                                break;
                            }

                        case CommandType.Update:
                            {
                                // For each table, only Modified rows are copied out by GetChanges
                                // and sent. Tables with no such rows are skipped, and nothing is
                                // sent unless the adapter derives from DbDataAdapter.
                                adapter.UpdateCommand = cmd;

                                foreach (object table in ds.Tables)
                                {
                                    if (table is DataTable dataTable)
                                    {
                                        DataTable changesTable = dataTable.GetChanges(DataRowState.Modified);
                                        if (changesTable != null)
                                            (adapter as DbDataAdapter)?.Update(changesTable);
                                    }
                                }

                                break;
                            }

                        case CommandType.Insert:
                            {
                                adapter.InsertCommand = cmd;

                                foreach (object table in ds.Tables)
                                {
                                    if (table is DataTable dataTable)
                                    {
                                        // Only Added rows are sent, through the insert command.
                                        DataTable changesTable = dataTable.GetChanges(DataRowState.Added);
                                        if (changesTable != null)
                                            (adapter as DbDataAdapter)?.Update(changesTable);
                                    }
                                }

                                break;
                            }

                        case CommandType.Delete:
                            {
                                adapter.DeleteCommand = cmd;

                                foreach (object table in ds.Tables)
                                {
                                    if (table is DataTable dataTable)
                                    {
                                        // Only Deleted rows are sent, through the delete command.
                                        DataTable changesTable = dataTable.GetChanges(DataRowState.Deleted);
                                        if (changesTable != null)
                                            (adapter as DbDataAdapter)?.Update(changesTable);
                                    }
                                }

                                break;
                            }
                    }

                    // Updates run on copies from GetChanges, so the original rows keep their state
                    // until this call. It marks every row Unchanged, including rows of states this
                    // command did not send, such as Added rows after an UPDATE run.
                    if (ds.HasChanges())
                        ds.AcceptChanges();
                }
            }
            catch (Exception ex)
            {
                // Every failure is wrapped here, including those from GetConnection and Open.
                throw new DAOAdapterException(sqlExpression, parameters, ex);
            }
            finally
            {
                // Only a connection opened here is disposed; conn is null when GetConnection
                // itself threw.
                if (transaction == null)
                    conn?.Dispose();
            }

            return ds;
        }

        private enum CommandType
        {
            Unknown,
            Select,
            Insert,
            Update,
            Delete,
        }

        /// <summary>
        /// The first space-separated word is upper-cased and matched. Text made only of spaces
        /// gives no words and returns Unknown.
        /// </summary>
        private CommandType AnalyseCRUDOperation(string sqlExpression)
        {
            if (string.IsNullOrEmpty(sqlExpression))
                throw new ArgumentNullException(nameof(sqlExpression));

            string[] words = sqlExpression.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (words.Length < 1)
                return CommandType.Unknown;

            switch (words[0].ToUpper())
            {
                case "SELECT":
                    return CommandType.Select;
                case "INSERT":
                    return CommandType.Insert;
                case "UPDATE":
                    return CommandType.Update;
                case "DELETE":
                    return CommandType.Delete;
                default:
                    return CommandType.Unknown;
            }
        }

        /// <summary>
        /// Создать подготовленную команду для адаптера.
        /// </summary>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="connection"> Подключение к БД. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Подготовленная команда. </returns>
        protected IDbCommand CreateAdapterCommand(string sqlExpression, IDbConnection connection, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            if (connection == null)
                throw new ArgumentNullException(nameof(connection));

            IDbCommand command = connection.CreateCommand();
            if (transaction != null)
                command.Transaction = transaction;

            command.CommandText = sqlExpression;

            //Добавление параметров, которые были переданы пользователем
            if (parameters != null)
            {
                foreach (var parameter in parameters)
                {
                    // A null Value adds a parameter with size and source column but no value, so
                    // during Update the adapter takes each row's value from that column. A
                    // non-null Value is fixed for every row.
                    if (parameter.Value == null)
                        DBCommandsHelper.AddParameterWithoutValue(command, parameter.Name, parameter.DbType, parameter.Size, parameter.SourceColumn);
                    else
                        DBCommandsHelper.AddParameterWithValue(command, parameter.Name, parameter.DbType, parameter.Value);
                }
            }
            // The caller owns the command and must dispose it; ExecuteSqlForDS does so with using.
            return command;
        }
        #endregion

        #region abstractions

        /// <summary> Получить подключение к базе данных с параметрами текущей сессии. </summary>
        /// <returns> Подключение к базе данных. </returns>
        protected abstract IDbConnection GetConnection();

        /// <summary> Получить адаптер с параметрами текущей сессии. </summary>
        /// <param name="connection"> Подключение к БД. </param>
        /// <returns> Адаптер. </returns>
        protected abstract IDbDataAdapter GetAdapter(IDbConnection connection);

        #endregion abstractions
    }

    internal class DAOAdapterException : Exception
    {
        public DAOAdapterException(string sqlExpression, IEnumerable<ParameterInfo> parameters) : base(GenerateMessage(sqlExpression, parameters))
        { }

        public DAOAdapterException(string sqlExpression, IEnumerable<ParameterInfo> parameters, Exception innerException) : base(GenerateMessage(sqlExpression, parameters), innerException)
        { }

        /// <summary>
        /// The message quotes the SQL, then lists each parameter on its own line, when parameters
        /// are given.
        /// </summary>
        private static string GenerateMessage(string sqlExpression, IEnumerable<ParameterInfo> parameters)
        {
            var message = $"При выполнении запроса \"{sqlExpression}\" произошла ошибка!";

            if (parameters != null)
            {
                message += Environment.NewLine + "Запрос выполнялся со следующими параметрами:";

                foreach (var parameter in parameters)
                {
                    message += $"{Environment.NewLine} {parameter.Name} имел значение '{FormatValueForMessage(parameter.Value)}'";
                }
            }

            return message;
        }

        private static string FormatValueForMessage(object value)
        {
            switch (value)
            {
                // A string over 55 characters keeps its first 55 and gains "...". Byte arrays show
                // as a placeholder, and null shows as empty text.
                case string strValue: return strValue.Length > 55 ? strValue.Substring(0, 55) + "..." : strValue;
                case byte[] byteValue: return "[byteArray]";
                default: return value?.ToString();
            }
        }
    }
}
