using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Предоставляет базовые методы для DAO, выполняющие вставку, изменение, удаление и выборку.
    /// </summary>
    /// <typeparam name="T">Тип entity.
    /// </typeparam>
    public abstract class BaseDAOCommandExecuter<T>
    {
        #region Perform Q

        /// <summary> Выполняет запрос. </summary>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Количество обработанных строк. </returns>
        protected int ExecuteNonQuery(string sqlExpression, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            // Connection ownership is the same as in the adapter base: a caller's transaction
            // supplies the connection, which stays open; otherwise a new one is opened and
            // disposed here.
            IDbConnection conn = null;
            int result = 0;

            try
            {
                conn = transaction?.Connection ?? GetConnection();

                if (transaction == null)
                    conn.Open();

                using (IDbCommand cm = CreateCommand(sqlExpression, conn, parameters, transaction))
                    result = cm.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new DAOCommandExecuterException(sqlExpression, parameters, ex);
            }
            finally
            {
                if (transaction == null)
                    conn?.Dispose();
            }

            return result;
        }

        /// <summary> Выполняет запрос. </summary>
        /// <param name="sqlExpressionParamsPairs"> Выражения запросов и параметры, нужные для запросов. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Количество обработанных строк. </returns>
        protected int ExecuteNonQuery(IEnumerable<KeyValuePair<string, IEnumerable<ParameterInfo>>> sqlExpressionParamsPairs, IDbTransaction transaction = null)
        {
            // All statements run in one transaction: the caller's if one is given, otherwise one
            // begun here.
            IDbConnection conn = null;
            IDbTransaction trans = null;
            int result = 0;

            try
            {
                conn = transaction?.Connection ?? GetConnection();

                if (transaction == null)
                    conn.Open();

                trans = transaction ?? conn.BeginTransaction();

                // Each statement's failure is already wrapped by the single-statement overload.
                // The result is the sum of the affected-row counts.
                foreach (var pair in sqlExpressionParamsPairs)
                    result += ExecuteNonQuery(pair.Key, pair.Value, trans);

                // Commit is done only for a transaction begun here; a caller's transaction is
                // left to the caller.
                if (transaction == null)
                    trans.Commit();
            }
            catch (Exception ex)
            {
                // Rollback is done only for a transaction begun here; a caller's transaction is
                // left to the caller.
                if (transaction == null)
                    trans?.Rollback();

                throw ex;
            }
            finally
            {
                if (transaction == null)
                    conn?.Dispose();
            }

            return result;
        }

        /// <summary>
        /// Чтение данных с параметрами и создание экземпляра объекта на каждый полученный объект.
        /// </summary>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="fillModelFunc"> Функция, заполняющая модель полученными данными. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Коллекция экземпляров объектов. </returns>
        protected IEnumerable<T> ExecuteReader(string sqlExpression, Func<IDataReader, T> fillModelFunc, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            // The delegate is checked before any connection is opened.
            if (fillModelFunc == null)
                throw new ArgumentNullException(nameof(fillModelFunc));

            IDbConnection conn = null;
            IList<T> result = new List<T>();

            try
            {
                conn = transaction?.Connection ?? GetConnection();

                if (transaction == null)
                    conn.Open();

                using (IDbCommand cm = CreateCommand(sqlExpression, conn, parameters, transaction))
                using (IDataReader reader = cm.ExecuteReader())
                {
                    // All rows are read into the list before the connection is disposed, so the
                    // returned collection stays usable afterwards.
                    while (reader.Read())
                        result.Add(fillModelFunc(reader));
                }
            }
            catch (Exception ex)
            {
                throw new DAOCommandExecuterException(sqlExpression, parameters, ex);
            }
            finally
            {
                if (transaction == null)
                    conn?.Dispose();
            }

            return result;
        }

        /// <summary> Выполнить запрос с одним выходным параметром. </summary>
        /// <typeparam name="TResult"> Тип возвращаемого значения. </typeparam>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Объект результата заполненный данными. </returns>
        protected TResult ExecuteScalar<TResult>(string sqlExpression, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            IDbConnection conn = null;
            TResult result = default;

            try
            {
                conn = transaction?.Connection ?? GetConnection();

                if (transaction == null)
                    conn.Open();

                // The raw result is cast directly. A DBNull result or a type mismatch makes the
                // cast fail, and that failure surfaces as DAOCommandExecuterException.
                using (IDbCommand cm = CreateCommand(sqlExpression, conn, parameters, transaction))
                    result = (TResult)cm.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw new DAOCommandExecuterException(sqlExpression, parameters, ex);
            }
            finally
            {
                if (transaction == null)
                    conn?.Dispose();
            }

            return result;
        }

        /// <summary> Создать подготовленную команду. </summary>
        /// <param name="sqlExpression"> Выражение запроса. </param>
        /// <param name="connection"> Подключение к БД. </param>
        /// <param name="parameters"> Параметры, нужные для запроса. </param>
        /// <param name="transaction"> Объект транзакции. </param>
        /// <returns> Подготовленная команда. </returns>
        protected IDbCommand CreateCommand(string sqlExpression, IDbConnection connection, IEnumerable<ParameterInfo> parameters = null, IDbTransaction transaction = null)
        {
            if (connection == null)
                throw new ArgumentNullException(nameof(connection));

            IDbCommand con = connection.CreateCommand();
            if (transaction != null)
                con.Transaction = transaction;

            con.CommandText = sqlExpression;

            //Добавление входных параметров
            if (parameters != null)
            {
                // Unlike the adapter variant, every parameter is added with its value, null
                // included. None is bound to a source column.
                foreach (var parameter in parameters)
                    DBCommandsHelper.AddParameterWithValue(con, parameter.Name, parameter.DbType, parameter.Value);
            }

            return con;
        }
        #endregion

        #region abstractions

        /// <summary>
        /// Получить подключение к базе данных с параметрами текущей сессии.
        /// </summary>
        /// <returns> Подключение к базе данных. </returns>
        protected abstract IDbConnection GetConnection();

        #endregion abstractions
    }

    internal class DAOCommandExecuterException : Exception
    {
        public DAOCommandExecuterException(string sqlExpression, IEnumerable<ParameterInfo> parameters) : base(GenerateMessage(sqlExpression, parameters))
        { }

        public DAOCommandExecuterException(string sqlExpression, IEnumerable<ParameterInfo> parameters, Exception innerException) : base(GenerateMessage(sqlExpression, parameters), innerException)
        { }

        private static string GenerateMessage(string sqlExpression, IEnumerable<ParameterInfo> parameters)
        {
            var message = $"При выполнении запроса \"{sqlExpression}\" произошла ошибка!";

            if (parameters != null)
            {
                message += Environment.NewLine + "Запрос выполнялся со следующими параметрами:";

                foreach (var parameter in parameters)
                    message += $"{Environment.NewLine}   {parameter.Name} имел значение '{FormatValueForMessage(parameter.Value)}'";
            }

            return message;
        }

        private static string FormatValueForMessage(object value)
        {
            switch (value)
            {
                // Same rule as the adapter exception: strings are cut after 55 characters and byte
                // arrays are shown as a marker.
                case string strValue: return strValue.Length > 55 ? strValue.Substring(0, 55) + "..." : strValue;
                case byte[] byteValue: return "[byteArray]";
                default: return value?.ToString();
            }
        }
    }
}
