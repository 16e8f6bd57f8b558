/*
 * Reads, for one procedure, the money transactions tied to a claim into TransactionRecord objects,
 * building the SQL in a helper and binding the procedure id as a parameter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using OBVEVO.Data;

namespace App.Reports.Income
{
    class AccountTransactionLoader
    {
        /// <summary>
        /// Возвращает денежные операции из БД, связанные с требованиями
        /// </summary>
        /// <param name="conn">Соединение</param>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <returns></returns>
        public static List<TransactionRecord> LoadAccountTransactions(IDbConnection conn, Guid manProcId)
        {
            // Any failure, including one from opening the reader or building a record, is rethrown
            // as a BOException with the original as inner exception.
            try
            {
                var result = new List<TransactionRecord>();
                // The connection is supplied and owned by the caller and is neither opened nor
                // closed here; only the command and reader are disposed.
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = AccountTransactionSql();

                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);

                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read()) result.Add(new TransactionRecord(rdr));
                    }

                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении денежных операций связанных с требованием", ex);
            }
        }

        /// <summary>
        /// Возвращает SQL запрос для получения денежных операций
        /// </summary>
        private static string AccountTransactionSql()
        {
            var sb = new StringBuilder();
            sb.AppendLine("SELECT act.* ");
            sb.AppendLine("FROM AccountTransaction AS act ");
            sb.AppendLine("LEFT JOIN Account AS acc ON acc.account_id = act.account_id ");
            // Rows of transaction_type 5 and rows without cur_claim_id are left out. Because the
            // WHERE filters on acc.manproc_id, transactions with no matching account drop out and
            // the left join behaves as an inner join.
            sb.AppendLine("WHERE act.transaction_type <> 5 AND cur_claim_id IS NOT NULL AND acc.manproc_id=@manproc_id");
            return sb.ToString();
        }
    }
}
