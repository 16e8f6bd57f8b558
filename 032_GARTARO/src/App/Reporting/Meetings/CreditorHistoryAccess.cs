/*
 * Writes repayment history rows and reads a building's highest repayment line number, both on the
 * connection passed at construction. InsertClaimHistories sends every added CreditorClaimHistory
 * row of a dataset through an adapter insert inside one transaction. GetMaxLineNumber lets a
 * caller continue line numbering from what is already stored. The note and percent column names
 * are quoted according to the provider, so the same INSERT text works on Npgsql and on
 * bracket-quoting connections.
 */
using System;
using GARTARO.Data.CS;
using OBVEVO.Data;
using System.Data;
using System.Text;

namespace App.Reporting.Meetings
{
    class CreditorHistoryAccess
    {
        readonly IDbConnection _conn;

        public CreditorHistoryAccess(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Yields note in double quotes on an Npgsql connection and in square brackets otherwise,
        /// matching that provider's identifier quoting.
        /// </summary>
        string _noteFieldName
        {
            get
            {
                return Common.IsNpgsqlConnection(_conn)
                    ? "\"note\""
                    : "[note]";
            }
        }

        /// <summary>
        /// Uses the same provider-dependent quoting as _noteFieldName, here for the percent column.
        /// </summary>
        string _percentFieldName
        {
            get
            {
                return Common.IsNpgsqlConnection(_conn)
                    ? "\"percent\""
                    : "[percent]";
            }
        }

        public void InsertClaimHistories(CreditorRegistryDS creditorClaimHistoryDS)
        {
            var sbSql = new StringBuilder();
            sbSql.Append("INSERT INTO CreditorClaimHistory ");
            // Only the column names are quoted; the parameter names @note and @percent stay plain.
            sbSql.Append("(hist_id, claim_id, number_line, comment, date_in, date_paid, " + _noteFieldName + ", " + _percentFieldName + ", sum_rest, link_to_next, sum_paid, root_id, prev_id, next_id,outcome_id) ");
            sbSql.Append("VALUES ");
            sbSql.Append("(@hist_id, @claim_id, @number_line, @comment, @date_in, @date_paid, @note, @percent, @sum_rest, @link_to_next, @sum_paid, @root_id, @prev_id, @next_id, @outcome_id)");

            IDbTransaction transaction = null;

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();

                    // The transaction is attached to the command, so every insert that Update
                    // performs runs inside it.
                    transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = transaction;

                    // Each parameter is paired with the dataset column of the same name, so the
                    // adapter fills it from each row in turn.
                    Common.AddParameterWithSize(command, "@hist_id", DbType.Guid, 0, "hist_id");
                    Common.AddParameterWithSize(command, "@claim_id", DbType.Guid, 0, "claim_id");
                    Common.AddParameterWithSize(command, "@number_line", DbType.Int64, 0, "number_line");
                    Common.AddParameterWithSize(command, "@comment", DbType.String, 0, "comment");
                    Common.AddParameterWithSize(command, "@date_in", DbType.Date, 0, "date_in");
                    Common.AddParameterWithSize(command, "@date_paid", DbType.Date, 0, "date_paid");
                    Common.AddParameterWithSize(command, "@note", DbType.String, 0, "note");
                    Common.AddParameterWithSize(command, "@percent", DbType.Currency, 0, "percent");
                    Common.AddParameterWithSize(command, "@sum_rest", DbType.Currency, 0, "sum_rest");
                    Common.AddParameterWithSize(command, "@link_to_next", DbType.String, 0, "link_to_next");
                    Common.AddParameterWithSize(command, "@sum_paid", DbType.Currency, 0, "sum_paid");
                    Common.AddParameterWithSize(command, "@root_id", DbType.Guid, 0, "root_id");
                    Common.AddParameterWithSize(command, "@prev_id", DbType.Guid, 0, "prev_id");
                    Common.AddParameterWithSize(command, "@next_id", DbType.Guid, 0, "next_id");
                    Common.AddParameterWithSize(command, "@outcome_id", DbType.Guid, 0, "outcome_id");
                    
                    var adapter = Common.CreateDataAdapter(_conn);

                    adapter.TableMappings.Add("Table", "CreditorClaimHistory");

                    adapter.InsertCommand = command;

                    // Update runs InsertCommand once for every row in Added state in the
                    // CreditorClaimHistory table, which the mapping above selects.
                    adapter.Update(creditorClaimHistoryDS);

                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // Rolling back on any failure means the dataset's rows are either all stored or
                // none of them are.
                if (transaction != null)
                    transaction.Rollback();
                throw new DAOException("Произошла ошибка при создании массовых погашений", ex);
            }
        }

        public long GetMaxLineNumber(Guid buildingId)
        {
            var sbSql = new StringBuilder();
            sbSql.Append("SELECT MAX(CCH.number_line) FROM " );
            sbSql.Append("(((SELECT * FROM Building WHERE building_id = @building_id) as B INNER JOIN CreditorRegistry as CR ON B.building_id = CR.building_id) ");
            sbSql.Append("INNER JOIN CreditorClaim as CC ON CR.registry_id = CC.registry_id) ");
            sbSql.Append("INNER JOIN CreditorClaimHistory As CCH ON CC.claim_id = CCH.claim_id  ");
            // Only history of root claims is counted, across every claim of the given building
            // through its registries.
            sbSql.Append("WHERE CC.claim_id = CC.root_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();
                    Common.AddParameter(command, "@building_id", buildingId);

                    var result = command.ExecuteScalar();

                    return Common.IsDBNull(result) ? 0 : Convert.ToInt64(result);
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при последнего номера п/п погашения объекта строительства по идентификатору", ex);
            }
        }
    }
}
