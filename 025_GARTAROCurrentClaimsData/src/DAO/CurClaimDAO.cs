/*
 * Reads current creditor claims for one procedure from CreditorClaim joined to CreditorRegistry.
 * Only rows whose registry queue is one of five database codes are kept, and only claims whose
 * root_id equals their own claim_id. Both public queries build SQL text and run it on the
 * connection given to the constructor, inside the caller's transaction when one is passed. Each
 * row becomes a CurClaim through ReadCurClaim. Caller-facing queue numbers 1 to 5 are turned into
 * database codes 11 to 15 by MapToDBQueue before binding, and any failure reaches the caller as a
 * DAOException wrapping the original error.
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
    /// ДАО для требований кредиторов.
    /// </summary>
    public class CurClaimDAO
    {
        /// <summary>
        /// Database codes stored in CreditorRegistry.queue for the five current-claim queues.
        /// MapToDBQueue turns public numbers 1 to 5 into these, and GetCurClaimsByManprocId writes
        /// all five into its IN list as literal numbers.
        /// </summary>
        private const int DB_QUEUE_1 = 11;
        private const int DB_QUEUE_2 = 12;
        private const int DB_QUEUE_3 = 13;
        private const int DB_QUEUE_4 = 14;
        private const int DB_QUEUE_5 = 15;

        /// <summary>
        /// Connection supplied by the caller and used for every command. This class never opens,
        /// closes or disposes it, so the caller must keep it open and usable for each call.
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор. Создает новый экземпляр ДАО для работы с текущими требованиями на заданном подключении к БД.
        /// </summary>
        /// <param name="conn">Подключение к БД.</param>
        public CurClaimDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получает список текущих требований  по процедуре.
        /// </summary>
        /// <param name="manprocId">ID процедуры.</param>
        /// <param name="tr">Текущая транзакция. Необязательный параметр.</param>
        /// <returns>Список текущих требований базы конкурсного производства.</returns>
        public IEnumerable<CurClaim> GetCurClaimsByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            // The query selects claim columns only, not manproc_id, so ReadCurClaim cannot fill
            // ManprocId and the loop below copies it from the argument.
            var commandText = new StringBuilder();
            commandText.Append("SELECT CC.claim_id, CC.date_in, CC.claim_date, CC.claim_no, ");
            commandText.Append("CC.number_line, CC.commitment, CC.claim, CC.registry_id, ");
            commandText.Append("CC.author, CC.transaction_id, CC.datetime_added, ");
            commandText.Append("CC.man_proc_team_id, CC.save_changed_date, CC.is_mortgaged_property, ");
            commandText.Append("CC.claim_sum ");
            commandText.Append("FROM CreditorClaim CC ");
            commandText.Append("INNER JOIN CreditorRegistry CR ");
            commandText.Append("ON CR.registry_id = CC.registry_id ");
            commandText.Append("WHERE CR.manproc_id = @manproc_id ");
            // The parentheses group both conditions. root_id = claim_id keeps only claims that are
            // their own root and drops rows whose root_id points at another claim.
            commandText.Append("AND (CR.queue IN (" + DB_QUEUE_1 + "," + DB_QUEUE_2 + "," + DB_QUEUE_3 + "," + DB_QUEUE_4 + "," + DB_QUEUE_5 + ") AND CC.root_id = CC.claim_id)");

            // Rows are collected into a list before returning, so the reader and command are
            // disposed before the caller enumerates. No matching rows gives an empty list, not
            // null.
            var claims = new List<CurClaim>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = commandText.ToString();
                    // When tr is null the command gets no transaction. Pass the transaction open
                    // on this connection so the command takes part in it.
                    if (tr != null) cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var claim = ReadCurClaim(reader);
                            claim.ManprocId = manprocId;
                            claims.Add(claim);
                        }
                    }
                }
                return claims;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка текущих требований по процедуре.", ex);
            }
        }

        /// <summary>
        /// Получает список текущих требований по заданной процедуре и заданной очереди кредиторов.
        /// </summary>
        /// <param name="manprocId">ID процедуры.</param>
        /// <param name="queue">Очередь кредиторов.</param>
        /// <param name="tr">Текущая транзакция. Необязательный параметр.</param>
        /// <returns>Список текущих требований базы конкурсного производства.</returns>
        public IEnumerable<CurClaim> GetCurClaimsByManprocIdAndQueue(Guid manprocId, int queue, IDbTransaction tr = null)
        {
            // Same SELECT and joins as GetCurClaimsByManprocId, but the queue condition compares
            // against one bound parameter instead of the list of five codes.
            var commandText = new StringBuilder();
            commandText.Append("SELECT CC.claim_id, CC.date_in, CC.claim_date, CC.claim_no, ");
            commandText.Append("CC.number_line, CC.commitment, CC.claim, CC.registry_id, ");
            commandText.Append("CC.author, CC.transaction_id, CC.datetime_added, ");
            commandText.Append("CC.man_proc_team_id, CC.save_changed_date, CC.is_mortgaged_property, ");
            commandText.Append("CC.claim_sum ");
            commandText.Append("FROM CreditorClaim CC ");
            commandText.Append("INNER JOIN CreditorRegistry CR ");
            commandText.Append("ON CR.registry_id = CC.registry_id ");
            commandText.Append("WHERE CR.manproc_id = @manproc_id ");
            commandText.Append("AND (CR.queue = @queue AND CC.root_id = CC.claim_id)");

            var claims = new List<CurClaim>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = commandText.ToString();
                    if (tr != null) cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    // MapToDBQueue runs inside the try. Queue 3 is bound as Int16 value 13, while
                    // an invalid queue such as 6 throws ArgumentException, which reaches the
                    // caller wrapped in DAOException.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@queue", DbType.Int16, MapToDBQueue(queue));
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var claim = ReadCurClaim(reader);
                            claim.ManprocId = manprocId;
                            claims.Add(claim);
                        }
                    }
                }
                return claims;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка текущих требований по процедуре и номеру очереди.", ex);
            }
        }

        /// <summary>
        /// Narrows the int to short and delegates to the short overload, which holds the actual
        /// mapping.
        /// </summary>
        private short MapToDBQueue(int queue)
        {
            short queueDb = (short)queue;
            return MapToDBQueue(queueDb);
        }

        /// <summary>
        /// Each case returns its constant, so 1 gives 11 and 5 gives 15. Any other value, including
        /// 0 and negatives, throws ArgumentException with the value in the message.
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

        /// <summary>
        /// Fills a CurClaim by column name rather than position, so the SELECT's column order can
        /// change freely and columns not named in the switch are ignored.
        /// </summary>
        private CurClaim ReadCurClaim(IDataReader reader)
        {
            var claim = new CurClaim();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // NULL columns are skipped and keep the property's default: null for Author,
                // TransactionId and ManProcTeamId, and Guid.Empty, DateTime.MinValue, 0, false or
                // a null string for the others.
                if (reader.IsDBNull(i))
                {
                    continue;
                }
                var colName = reader.GetName(i);

                switch (colName)
                {
                    case "claim_id":
                        // Each typed getter must match the column's database type. A mismatch
                        // throws from the reader, and the calling method wraps that in
                        // DAOException.
                        claim.ClaimId = reader.GetGuid(i);
                        break;
                    case "date_in":
                        claim.DateIn = reader.GetDateTime(i);
                        break;
                    case "claim_no":
                        claim.ClaimNo = reader.GetInt32(i);
                        break;
                    case "claim_date":
                        claim.ClaimDate = reader.GetDateTime(i);
                        break;
                    case "number_line":
                        claim.NumberLine = reader.GetInt32(i);
                        break;
                    case "commitment":
                        claim.Commitment = reader.GetString(i);
                        break;
                    case "claim":
                        claim.Claim = reader.GetString(i);
                        break;
                    case "registry_id":
                        claim.RegistryId = reader.GetGuid(i);
                        break;
                    case "author":
                        claim.Author = reader.GetGuid(i);
                        break;
                    case "transaction_id":
                        claim.TransactionId = reader.GetGuid(i);
                        break;
                    case "datetime_added":
                        claim.DateTimeAdded = reader.GetDateTime(i);
                        break;
                    case "man_proc_team_id":
                        claim.ManProcTeamId = reader.GetGuid(i);
                        break;
                    case "save_changed_date":
                        claim.SaveChangedDate = reader.GetDateTime(i);
                        break;
                    case "is_mortgaged_property":
                        claim.IsMortgagedProperty = reader.GetBoolean(i);
                        break;
                    case "manproc_id":
                        claim.ManprocId = reader.GetGuid(i);
                        break;
                    case "claim_sum":
                        claim.ClaimSum = reader.GetDecimal(i);
                        break;
                    default:
                        continue;
                }
            }
            return claim;
        }
    }
}
