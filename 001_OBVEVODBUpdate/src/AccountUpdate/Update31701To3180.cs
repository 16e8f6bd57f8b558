/*
 * Clears the is_outcome_on_procedure flag on account transactions of type 1 or 3 that have it set,
 * working inside the caller's transaction. StartUpdate first collects the ids of flagged rows into
 * a dictionary, and only after the reader is closed does it write the new flag for each id.
 * Failures are rethrown as a plain Exception with the cause attached.
 */
using log4net;
using System;
using System.Data;
using System.Collections.Generic;

namespace OBVEVO.DBUpdate.AccountUpdate
{
    public class Update31701To3180
    {
        #region Log
        private readonly ILog log = LogManager.GetLogger(typeof(Update31701To3180));

        #endregion
        /// <summary>
        /// Public entry point. Nothing here commits or rolls back updateTrans; the caller decides
        /// that.
        /// </summary>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update AccountTransaction verson {0}", "3.170.1 -- 3.180");

            StartUpdate(conn, updateTrans);
        }

        #region Methods

        private void StartUpdate(IDbConnection dbConnection, IDbTransaction updateTrans)
        {
			try
			{
                // All ids are read and the reader is disposed before any update runs, so no reader
                // is still open on the connection while the UPDATE commands execute.
                Dictionary<Guid, bool> trans = getIncomesAndTransfers(dbConnection, updateTrans);

				// Each id is updated with the stored flag inverted, which is always false here; the loop
				// makes one round trip per record.
				foreach(Guid transId in trans.Keys)
				{
                    updateTransactions(!trans[transId], transId, dbConnection, updateTrans);
				}
            }
            catch(Exception ex)
            {
                // A read failure has already been wrapped once in getIncomesAndTransfers, so here
                // it gains a second wrapper.
                throw new Exception("Ошибка при обновлении записей о доходах и переносах денежных средств", ex);
            }
		}
        /// <summary>
        /// Возвращает идентификаторы операций доходов и переносов, отнесённых на расходы по процедуре
        /// </summary>
        /// <param name="dbConnection"></param>
        /// <param name="updateTrans"></param>
        /// <returns></returns>
        private Dictionary<Guid, bool> getIncomesAndTransfers(IDbConnection dbConnection, IDbTransaction updateTrans)
        {
            Dictionary<Guid, bool> trans = new Dictionary<Guid, bool>();
            using (IDbCommand command = dbConnection.CreateCommand())
			{
                try
                {
                    // Type filtering happens in SQL. Rows whose flag is false are dropped in code
                    // below.
                    command.CommandText = "SELECT is_outcome_on_procedure, transaction_id FROM AccountTransaction WHERE transaction_type=1 OR transaction_type=3";
					command.Transaction = updateTrans;
					using (IDataReader dr = command.ExecuteReader())
					{
						while (dr.Read())
						{
							// A NULL flag cannot be cast to bool. It throws and aborts the whole
							// update.
							bool isOutcomeOnProcedure = (bool)dr[0];
                            // The id is rebuilt by parsing the column's text form, so the value
                            // must print as a valid Guid string.
                            Guid transId = new Guid(dr[1].ToString());
                            if (isOutcomeOnProcedure)
                            {
                                // A repeated transaction_id would make Add throw.
                                trans.Add(transId, isOutcomeOnProcedure);
                            }
						}
					}
				}
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении записей о доходах и переносах денежных средств", ex);
                }
            }
            return trans;
        }
        /// <summary>
        /// Обновляет признак отнесения операции на расходы по процедуре
        /// </summary>
        /// <param name="IsOutcomeOnProcedure"></param>
        /// <param name="TransactionId"></param>
        /// <param name="dbConnection"></param>
        /// <param name="updateTrans"></param>
        private void updateTransactions(bool IsOutcomeOnProcedure, Guid TransactionId, IDbConnection dbConnection, IDbTransaction updateTrans)
        {
            string initCommand = "UPDATE AccountTransaction SET is_outcome_on_procedure = @is_outcome_on_procedure WHERE transaction_id = @transaction_id";
            try
            {
				IDbCommand command = dbConnection.CreateCommand();
                command.CommandText = initCommand;
                command.Transaction = updateTrans;
                OBVEVO.Data.DbCommandExtension.AddParameterWithValue(command, "@is_outcome_on_procedure", IsOutcomeOnProcedure, DbType.Boolean);
                OBVEVO.Data.DbCommandExtension.AddParameterWithValue(command, "@transaction_id", TransactionId, DbType.Guid);
                // The affected-row count is not checked, so an id that no longer matches a row
                // passes silently.
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении записей о доходах и переносах денежных средств", ex);
            }
		}

        #endregion
    }
}
