/*
 * Copies the history rows of a procedure's claims onto copied claims within the caller's
 * transaction. GetClaimHistoryForCopy lists every history row whose claim sits under a registry
 * row of the old procedure, including its chain ids and outcome_id. CopyClaimHistory duplicates
 * one row under a fresh GUID and attaches it to a new claim id and outcome id.
 * UpdateClaimHistoryIds then sets root_id, prev_id and next_id on the copy, and it can only point
 * at rows that already exist under their new ids. All three methods share the constructor's
 * connection and rethrow failures as ApplicationException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class CreditorClaimHistoryDAO
    {
        /// <summary>
        /// Used by every method and never opened, closed or disposed here.
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к бд</param>
        public CreditorClaimHistoryDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получить список погашений требований для копирования в новую процедуру
        /// </summary>
        /// <param name="oldManprocId">Идентификатор существующей процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Список погашений требований</returns>
        public IEnumerable<CreditorClaimHistoryIds> GetClaimHistoryForCopy(Guid oldManprocId, IDbTransaction tr)
        {
            StringBuilder sqlText = new StringBuilder();
            // Reaches the procedure through the claim and then the registry. Access requires
            // parentheses around the first join when a FROM clause holds more than one join, and
            // other common engines accept that form as well.
            sqlText.Append("SELECT CCH.hist_id, CCH.claim_id, CCH.root_id, CCH.prev_id, CCH.next_id, CCH.outcome_id ");
            sqlText.Append("FROM (CreditorClaimHistory CCH ");
            sqlText.Append("INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id) ");
            sqlText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
            sqlText.Append("WHERE CR.manproc_id = @manproc_id");

            try
            {
                List<CreditorClaimHistoryIds> claimHistoryList = new List<CreditorClaimHistoryIds>();
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // Each command joins the caller's transaction, so these reads see rows written
                    // earlier in the same transaction.
                    command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, oldManprocId);
                    // Returns an empty list when the old procedure has no claim history.
                    claimHistoryList = DBCommandsHelper.GetAllRowsToObjectList<CreditorClaimHistoryIds>(command);
                }
                return claimHistoryList;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при загрузке списка погашений для копирования.", ex);
            }
        }

        /// <summary>
        /// Скопировать погашение в новую процедуру
        /// </summary>
        /// <param name="oldHistId">Идентификатор старого погашения</param>
        /// <param name="newClaimId">Идентификатор требования</param>
        /// <param name="outcomeId">Новый Идентификатор реквизита оплаты</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Новый идентификатор погашения</returns>
        public Guid CopyClaimHistory(Guid oldHistId, Guid newClaimId, Guid? outcomeId, IDbTransaction tr)
        {
            // The new id is generated on the client and returned to the caller, who can use it for
            // later chain updates.
            Guid newHistId = Guid.NewGuid();
            bool isMsAccess = DBCommandsHelper.IsMSAccess(_conn);

            // note, percent and comment are bracketed for Access. The same strings go into both
            // lists, so the INSERT and SELECT columns stay aligned.
            var noteField = isMsAccess ? "[note]" : "note";
            var percentField = isMsAccess ? "[percent]" : "percent";
            var commentField = isMsAccess ? "[comment]" : "comment";

            StringBuilder sqlText = new StringBuilder();
            // root_id, prev_id and next_id are missing from the column list, so the copy holds
            // whatever the table supplies for them until UpdateClaimHistoryIds runs. claim_id and
            // outcome_id come from the caller, and all other listed columns are copied as they
            // are.
            sqlText.Append("INSERT INTO CreditorClaimHistory (");
            sqlText.AppendFormat("hist_id, claim_id, number_line, date_in, date_paid, {0}, sum_paid, {1}, ", commentField, noteField);
            sqlText.AppendFormat("{0}, sum_rest, link_to_next, outcome_id) ", percentField);
            sqlText.Append("SELECT ");
            sqlText.AppendFormat("@new_hist_id AS hist_id, @claim_id AS claim_id, number_line, date_in, date_paid, {0}, sum_paid, {1}, ", commentField, noteField);
            sqlText.AppendFormat("{0}, sum_rest, link_to_next, @new_outcome_id AS outcome_id ", percentField);
            sqlText.Append("FROM CreditorClaimHistory ");
            sqlText.Append("WHERE hist_id = @old_hist_id");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = tr;
                    // Parameters follow their placeholder order in the text, which positional
                    // providers such as OleDb depend on.
                    DBCommandsHelper.AddParameterWithValue(command, "@new_hist_id", DbType.Guid, newHistId);
                    DBCommandsHelper.AddParameterWithValue(command, "@claim_id", DbType.Guid, newClaimId);
                    DBCommandsHelper.AddParameterWithValue(command, "@new_outcome_id", DbType.Guid, DBCommandsHelper.DbValue(outcomeId));
                    DBCommandsHelper.AddParameterWithValue(command, "@old_hist_id", DbType.Guid, oldHistId);
                    // An @old_hist_id that matches no row inserts nothing, but the new id is still
                    // returned.
                    command.ExecuteNonQuery();
                }
                return newHistId;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании погашения.", ex);
            }
        }

        /// <summary>
        /// Обновление внутренних идентификаторов погашения
        /// </summary>
        /// <param name="rootId">Новый идентификатор корневого погашения</param>
        /// <param name="prevId">Новый идентификатор предыдущего погашения</param>
        /// <param name="nextId">Новый идентификатор следующего погашения</param>
        /// <param name="histId">Идентификатор изменяемого погашения</param>
        /// <param name="tr">Текущая транзакция</param>
        public void UpdateClaimHistoryIds(Guid rootId, Guid? prevId, Guid? nextId, Guid histId, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.Transaction = tr;
                    StringBuilder sqlText = new StringBuilder();
                    // root_id is always set. prev_id and next_id are added only when they have
                    // values, so a null argument leaves that column untouched.
                    sqlText.Append("UPDATE CreditorClaimHistory SET ");
                    sqlText.Append("root_id = @root_id ");
                    DBCommandsHelper.AddParameterWithValue(command, "@root_id", DbType.Guid, rootId);
                    // Example: for the first row of a chain, with prevId null and nextId set, the
                    // text is "UPDATE CreditorClaimHistory SET root_id = @root_id , next_id =
                    // @next_id WHERE hist_id = @hist_id".
                    if (prevId.HasValue)
                    {
                        sqlText.Append(", prev_id = @prev_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@prev_id", DbType.Guid, prevId.Value);
                    }
                    if (nextId.HasValue)
                    {
                        sqlText.Append(", next_id = @next_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@next_id", DbType.Guid, nextId.Value);
                    }
                    sqlText.Append("WHERE hist_id = @hist_id");

                    // Added last to match its position at the end of the text, whatever optional
                    // pieces came before it.
                    DBCommandsHelper.AddParameterWithValue(command, "@hist_id", DbType.Guid, histId);
                    command.CommandText = sqlText.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при редактировании цепочки погашений, при переводе РИ в УД.", ex);
            }
        }
    } 
}
