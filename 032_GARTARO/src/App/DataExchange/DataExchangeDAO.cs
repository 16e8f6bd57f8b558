using System;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Data.CS;
using GARTARO.Data.CS.ProcedureRegister.DAO;

namespace App.DataExchange
{
    /// <summary>
    /// Класс, представляющий доступ к данным по обмену данных по процедурам
    /// </summary>
    internal class DataExchangeDao : RegisterDAO
    {
        /// <summary>
        /// Инициализирует новый экземпляр класса, представляющего доступ к данным по обмену данных по процедурам
        /// </summary>
        /// <param name="conn">Подключение к функциональному архиву</param>
        public DataExchangeDao(IDbConnection conn)
            : base(conn)
        {
        }

        /// <summary>
        /// Определяет наличие процедуры в таблице DataExchange
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="trans">Транзакция</param>
        public Boolean HasExchangeSettings(Guid manProcId, IDbTransaction trans)
        {
            StringBuilder sql = new StringBuilder();

            // On PostgreSQL COUNT(*) returns bigint; the ::int cast makes the scalar an Int32 so
            // the (int) unboxing below works on every provider.
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("SELECT COUNT(*)::int FROM DataExchange ");
            else
                sql.Append("SELECT COUNT(*) FROM DataExchange ");

            sql.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand selCmd = _connection.CreateCommand())
                {
                    selCmd.CommandText = sql.ToString();
                    selCmd.Transaction = trans;
                    Common.AddTypedParameter(selCmd, "@manproc_id", DbType.Guid, manProcId);
                    // The count comes back from ExecuteScalar boxed; the null check guards against
                    // a provider returning DBNull.
                    Object value = selCmd.ExecuteScalar();
                    if (!Common.IsDBNull(value))
                        return (int)value > 0;
                    else
                        return false;
                }
            }
            catch (Exception ex)
            {
                // A failed check throws instead of returning false, so a connection error is never
                // mistaken for "no settings".
                throw new Exception("Произошла ошибка при проверке наличия процедуры в списке процедур для обмена данных", ex);
            }
        }

        /// <summary>
        /// Вставляет сведения о настройках для обмена данных по процедуре
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывается, если возникла ошибка при создании записи с настройками обмена данных для процедуры</exception>
        public void CreateExchangeSettings(Guid manProcId, IDbTransaction trans)
        {
            // Nothing here prevents a second row for the same procedure; callers are expected to
            // call HasExchangeSettings first.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO DataExchange (");
            sql.Append("manproc_id, outcome_source_type");
            sql.Append(") VALUES (");
            sql.Append("@manproc_id, @outcome_source_type");
            sql.Append(")");

            try
            {
                using (IDbCommand insertCommand = _connection.CreateCommand())
                {
                    insertCommand.CommandText = sql.ToString();
                    insertCommand.Transaction = trans;
                    Common.AddTypedParameter(insertCommand, "@manproc_id", DbType.Guid, manProcId);
                    // The outcome source type always starts at 0 for a new procedure.
                    Common.AddTypedParameter(insertCommand, "@outcome_source_type", DbType.Int32, 0);
                    insertCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при создании записи с настройками обмена данных для процедуры", ex);
            }
        }
    }
}
