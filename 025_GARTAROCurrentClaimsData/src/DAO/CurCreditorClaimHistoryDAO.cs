/*
 * Reads payment history for current creditor claims of one procedure. It takes
 * CreditorClaimHistory rows joined through CreditorClaim to CreditorRegistry, filtered by
 * procedure and by the current-claim queue codes, plus an optional AccountTransaction row matched
 * on outcome_id. Both public queries share this SQL, bind parameters on the constructor's
 * connection, use the caller's transaction when given, and map each row through
 * ReadCurCreditorClaimHistory. Public queue numbers 1 to 5 become database codes 11 to 15 via
 * MapToDBQueue, and failures come back as DAOException.
 */
using GARTARO.CurrentClaims.Data.Models;
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.CurrentClaims.Data.DAO
{
    /// <summary>
    /// Класс для работы с историей погашений в базе конкурсного производства.
    /// </summary>
    public class CurCreditorClaimHistoryDAO
    {
        /// <summary>
        /// Connection supplied by the caller. It is never opened, closed or disposed here, so the
        /// caller keeps it usable.
        /// </summary>
        private IDbConnection _conn;
        /// <summary>
        /// The same five codes as in CurClaimDAO. Changing them in one class without the other
        /// would make claims and their payments disagree about which queues count as current.
        /// </summary>
        private const int DB_QUEUE_1 = 11;
        private const int DB_QUEUE_2 = 12;
        private const int DB_QUEUE_3 = 13;
        private const int DB_QUEUE_4 = 14;
        private const int DB_QUEUE_5 = 15;
        /// <summary>
        /// Конструктор. Создает новый экземпляр ДАО для работы с историей погашений в базе данных.
        /// </summary>
        /// <param name="conn">Подключение к базе данных.</param>
        public CurCreditorClaimHistoryDAO(IDbConnection conn)
        {
            _conn = conn;
        }
        /// <summary>
        /// Получает список погашений по процедуре. 
        /// </summary>
        /// <param name="manprocId">ID процедуры.</param>
        /// <param name="tr">Текущая транзакция. Необязательный параметр.</param>
        /// <returns>Список погашений.</returns>
        public IEnumerable<CurCreditorClaimHistory> GetCreditorClaimHistoriesByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            // The parenthesised INNER JOINs require a matching claim and registry row for a
            // history row to appear. The LEFT JOIN keeps history rows with no matching
            // transaction, whose transaction_id and outcome_is_confirmed then come back NULL.
            var commandText = new StringBuilder();
            commandText.Append("SELECT CCH.hist_id, CCH.claim_id, CCH.number_line, CCH.date_in, ");
            commandText.Append("CCH.date_paid, CCH.comment, CCH.sum_paid, CCH.link_to_next, ");
            // T.transaction_id, not CCH.outcome_id, is read into OutcomeId, so OutcomeId stays
            // null when no AccountTransaction row matches even if outcome_id is set.
            commandText.Append("T.transaction_id, T.outcome_is_confirmed ");
            commandText.Append("FROM ((CreditorClaimHistory CCH ");
            commandText.Append("INNER JOIN CreditorClaim CC ");
            commandText.Append("ON CC.claim_id = CCH.claim_id) ");
            commandText.Append("INNER JOIN CreditorRegistry CR ");
            commandText.Append("ON CR.registry_id = CC.registry_id) ");
            commandText.Append("LEFT JOIN AccountTransaction T ");
            commandText.Append("ON T.transaction_id = CCH.outcome_id ");
            // Unlike the claim query, there is no root_id condition, so history rows of every
            // claim under these registries are returned.
            commandText.Append("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (" + DB_QUEUE_1 + "," + DB_QUEUE_2 + "," + DB_QUEUE_3 + "," + DB_QUEUE_4 + "," + DB_QUEUE_5 + ")");
            // Rows are collected eagerly, so the reader is closed before the caller enumerates. No
            // rows gives an empty list.
            var histories = new List<CurCreditorClaimHistory>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = commandText.ToString();
                    // When tr is null the command gets no transaction. Pass the one open on this
                    // connection so the query takes part in it.
                    if (tr != null) cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var hist = ReadCurCreditorClaimHistory(reader);
                            histories.Add(hist);
                        }
                    }
                }
                return histories;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка погашений по процедуре.", ex);
            }
        }
        /// <summary>
        /// Получает список погашений по процедуре и очереди кредиторов. 
        /// </summary>
        /// <param name="manprocId">ID процедуры.</param>
        /// <param name="queue">Очередь кредиторов.</param>
        /// <param name="tr">Текущая транзакция. Необязательный параметр.</param>
        /// <returns>Список погашений.</returns>
        public IEnumerable<CurCreditorClaimHistory> GetCreditorClaimHistoriesByManprocIdAndQueue(Guid manprocId, int queue, IDbTransaction tr = null)
        {
            var commandText = new StringBuilder();
            commandText.Append("SELECT CCH.hist_id, CCH.claim_id, CCH.number_line, CCH.date_in, ");
            commandText.Append("CCH.date_paid, CCH.comment, CCH.sum_paid, CCH.link_to_next, ");
            commandText.Append("T.transaction_id, T.outcome_is_confirmed ");
            commandText.Append("FROM ((CreditorClaimHistory CCH ");
            commandText.Append("INNER JOIN CreditorClaim CC ");
            commandText.Append("ON CC.claim_id = CCH.claim_id) ");
            commandText.Append("INNER JOIN CreditorRegistry CR ");
            commandText.Append("ON CR.registry_id = CC.registry_id) ");
            commandText.Append("LEFT JOIN AccountTransaction T ");
            commandText.Append("ON T.transaction_id = CCH.outcome_id ");
            // Same query as the method above, with the five-code list replaced by one bound queue
            // code.
            commandText.Append("WHERE CR.manproc_id = @manproc_id AND CR.queue = @queue");
            var histories = new List<CurCreditorClaimHistory>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = commandText.ToString();
                    if (tr != null) cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    // Mapping happens inside the try. Queue 2 binds as Int16 12, while queue 0 or
                    // 6 throws ArgumentException, which is rethrown wrapped in DAOException.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@queue", DbType.Int16, MapToDBQueue(queue));
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var hist = ReadCurCreditorClaimHistory(reader);
                            histories.Add(hist);
                        }
                    }
                }
                return histories;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка погашений по процедуре.", ex);
            }
        }

        /// <summary>
        /// Читает погашение из текущей строки результата запроса.
        /// </summary>
        /// <param name="reader">Читатель базы данных.</param>
        /// <returns>История погашений.</returns>
        public CurCreditorClaimHistory ReadCurCreditorClaimHistory(IDataReader reader)
        {
            // The method is public and depends only on column names, so it works on any reader row
            // using these names in any order, and unknown columns are ignored.
            var hist = new CurCreditorClaimHistory();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // IsConfirmed starts as true in the constructor. A NULL outcome_is_confirmed,
                // including from a row with no matching transaction, therefore reads as confirmed,
                // while OutcomeId stays null.
                if (reader.IsDBNull(i))
                {
                    continue;
                }
                var colName = reader.GetName(i);

                switch (colName)
                {
                    case "hist_id":
                        hist.HistId = reader.GetGuid(i);
                        break;
                    case "claim_id":
                        hist.ClaimId = reader.GetGuid(i);
                        break;
                    case "number_line":
                        hist.NumberLine = reader.GetInt32(i);
                        break;
                    case "date_in":
                        hist.DateIn = reader.GetDateTime(i);
                        break;
                    case "date_paid":
                        hist.DatePaid = reader.GetDateTime(i);
                        break;
                    case "comment":
                        hist.Comment = reader.GetString(i);
                        break;
                    case "sum_paid":
                        hist.SumPaid = reader.GetDecimal(i);
                        break;
                    case "link_to_next":
                        hist.LinkToNext = reader.GetString(i);
                        break;
                    case "transaction_id":
                        hist.OutcomeId = reader.GetGuid(i);
                        break;
                    case "outcome_is_confirmed":
                        hist.IsConfirmed = reader.GetBoolean(i);
                        break;
                    default:
                        continue;
                }
            }
            return hist;
        }

        /// <summary>
        /// Narrows the int to short and delegates to the short overload, which holds the mapping.
        /// </summary>
        private short MapToDBQueue(int queue)
        {
            short queueDb = (short)queue;
            return MapToDBQueue(queueDb);
        }

        /// <summary>
        /// Each case returns its constant, for example 4 gives 14. Every other value throws
        /// ArgumentException carrying the rejected number.
        /// </summary>
        private short MapToDBQueue(short queue)
        {
            switch (queue)
            {
                case 1:
                    return DB_QUEUE_1;
                case 2:
                    return DB_QUEUE_2;
                case 3:
                    return DB_QUEUE_3;
                case 4:
                    return DB_QUEUE_4;
                case 5:
                    return DB_QUEUE_5;
                default:
                    {
                        throw new ArgumentException(String.Format("Неверный номер очереди реестра текущих требований (очередь: {0}).", queue));
                    }
            }
        }
    }
}
