/*
 * Adds one DataExchange row holding a procedure id, using the connection given to the constructor
 * and the caller's transaction. Any failure is rethrown as ApplicationException with the cause
 * inside.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class DataExchangeDAO
    {
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к бд</param>
        public DataExchangeDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Добавление строки в таблицу для выгрузки данных
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        public void InsertRow(Guid manprocId, IDbTransaction tr)
        {
            // Only manproc_id is supplied, so any other columns get the table's defaults. Calling
            // this twice for one id issues two inserts, and whether the second succeeds depends on
            // the table's constraints.
            string sqlText = "INSERT INTO DataExchange (manproc_id) VALUES (@manproc_id)";

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText;
                    // The command joins the caller's transaction, so the row is kept or rolled
                    // back together with the rest of that transaction.
                    command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при добавлении процедуры в список процедур на обмен данных.", ex);
            }
        }
    } 
}
