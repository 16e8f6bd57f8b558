/*
 * Copies the creditor claims of one procedure into another inside a transaction supplied by the
 * caller. GetClaimByManprocId reads the key and link columns of every claim whose registry row
 * belongs to the old procedure. CopyClaim duplicates one claim row under a fresh GUID, points it
 * at a new registry row and blanks the columns that link it to other claims. UpdateClaimIds then
 * writes the new link ids back. Those links refer to the new ids of other claims, so the updates
 * can only run after the claims they point to have been copied. Every method works on the one
 * connection given to the constructor and rethrows any failure as ApplicationException, with the
 * cause kept as the inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class CreditorClaimDAO
    {
        /// <summary>
        /// Shared by all three methods. The class never opens, closes or disposes it, so the code
        /// that creates the DAO owns its lifetime and must have it open before calling.
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к бд</param>
        public CreditorClaimDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение списка идентификторов требований процедуры, по идентификатору процедуры
        /// </summary>
        /// <param name="oldManprocId">Идентификатор процедуры, для которой необходимо получить список</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Список идентификаторов требований</returns>
        public IEnumerable<CreditorClaimIds> GetClaimByManprocId(Guid oldManprocId, IDbTransaction tr)
        {
            StringBuilder sqlText = new StringBuilder();
            // Reads only the key and the link columns, which are the ones CopyClaim blanks or
            // replaces. The join reaches the procedure through the registry row, so a procedure
            // with no registry rows yields an empty list.
            sqlText.Append("SELECT CC.claim_id, CC.claim_ref_id, CC.registry_id, CC.root_id, ");
            sqlText.Append("CC.prev_id, CC.next_id, CC.claim_group_id, CC.prev_group_id, CC.transaction_id, CC.man_proc_team_id ");
            sqlText.Append("FROM CreditorClaim CC ");
            sqlText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
            sqlText.Append("WHERE CR.manproc_id = @manproc_id");

            try
            {
                List<CreditorClaimIds> creditorClaims = new List<CreditorClaimIds>();
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // Enlists the command in the caller's transaction. Providers such as SqlClient
                    // and OleDb reject a command on a connection with a pending transaction unless
                    // this property is set. It also keeps the reads and the copies in one unit
                    // that can be rolled back.
                    command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, oldManprocId);
                    creditorClaims = DBCommandsHelper.GetAllRowsToObjectList<CreditorClaimIds>(command);
                }
                return creditorClaims;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении требований по процедуре для копирования.", ex);
            }
        }

        /// <summary>
        /// Копировать требования кредиторов в новую процедуру
        /// </summary>
        /// <param name="oldClaimId">Старый идентификатор требования</param>
        /// <param name="newRegistryId">Новый идентификатор записи о кредиторе реестра</param>
        /// <param name="newManprocId">Идентификатор новой процедуры</param>
        /// <param name="authorId">Идентификатор автора</param>
        /// <param name="newTransactionid">Идентфикатор нового реквизита платежа</param>
        /// <param name="newManprocTeamId">Идентификатор новой группы процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Новый идентификатор требования</returns>
        public Guid CopyClaim(Guid oldClaimId, Guid newRegistryId, Guid newManprocId, Guid? authorId, Guid? newTransactionid, Guid? newManprocTeamId, IDbTransaction tr)
        {
            // The id is generated on the client, so it can be returned without reading the row
            // back.
            Guid newClaimId = Guid.NewGuid();

            bool isMsAccess = DBCommandsHelper.IsMSAccess(_conn);

            // Access SQL needs the note and comment column names in brackets, while other engines
            // get the bare names. The same variables feed both the INSERT list and the SELECT
            // list, so the two stay identical.
            var noteField = isMsAccess ? "[note]" : "note";
            var commentField = isMsAccess ? "[comment]" : "comment";

            StringBuilder sqlText = new StringBuilder();
            // INSERT ... SELECT copies the row inside the database. The INSERT column list and the
            // SELECT list must match one to one in the same order, or values land in the wrong
            // columns.
            sqlText.Append("INSERT INTO CreditorClaim (");
            sqlText.Append("claim_id, date_in, include, claim_date, claim_no, claim_ref_id, claim_sum, number_line, perc_rate, ");
            sqlText.AppendFormat("perc_period, commitment, claim,reason, {0}, exclude_date, exclude_reason, canvote, registry_id, ", noteField);
            sqlText.Append("building_info, building_sum, building_rest, root_id, prev_id, next_id, author, status, datetime_added, ");
            sqlText.AppendFormat("commitment_id, claim_group_id, is_archive, prev_group_id, {0}, receipt_date, casebook_doc_id, ", commentField);
            sqlText.Append("transaction_id, man_proc_team_id, claim_is_note_vote, save_changed_date, is_mortgaged_property, ");
            sqlText.Append("building_premise_info, review_sent, date_review_sent, is_denied, stated_claim_amount) ");
            sqlText.Append("SELECT ");
            // claim_ref_id, root_id, prev_id, next_id, claim_group_id and prev_group_id are
            // written as NULL because the old values point at claims of the old procedure;
            // UpdateClaimIds restores them. casebook_doc_id is cleared too, and UpdateClaimIds
            // never sets it.
            sqlText.Append("@new_claim_id AS claim_id, date_in, include, claim_date, claim_no, NULL AS claim_ref_id, claim_sum, number_line, perc_rate, ");
            sqlText.AppendFormat("perc_period, commitment, claim,reason, {0}, exclude_date, exclude_reason, canvote, @new_registry_id AS registry_id, ", noteField);
            // author is taken from the caller instead of the source row. The other non-link data
            // columns are copied unchanged.
            sqlText.Append("building_info, building_sum, building_rest, NULL AS root_id, NULL AS prev_id, NULL AS next_id, @author AS author, status, datetime_added, ");
            sqlText.AppendFormat("commitment_id, NULL AS claim_group_id, is_archive, NULL AS prev_group_id, {0}, receipt_date, NULL AS casebook_doc_id, ", commentField);
            // transaction_id and man_proc_team_id take the caller's new ids instead of the old
            // row's values.
            sqlText.Append("@new_transaction_id AS transaction_id, @new_man_proc_team_id AS man_proc_team_id, claim_is_note_vote, save_changed_date, is_mortgaged_property, ");
            sqlText.Append("building_premise_info, review_sent, date_review_sent, is_denied, stated_claim_amount ");
            sqlText.Append("FROM CreditorClaim ");
            sqlText.Append("WHERE claim_id = @old_claim_id");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = tr;
                    // Parameters are added in the order their placeholders appear in the text.
                    // Keep that order when editing, because positional providers such as OleDb
                    // bind by position, not by name.
                    DBCommandsHelper.AddParameterWithValue(command, "@new_claim_id", DbType.Guid, newClaimId);
                    DBCommandsHelper.AddParameterWithValue(command, "@new_registry_id", DbType.Guid, newRegistryId);
                    DBCommandsHelper.AddParameterWithValue(command, "@author", DbType.Guid, DBCommandsHelper.DbValue(authorId));
                    DBCommandsHelper.AddParameterWithValue(command, "@new_transaction_id", DbType.Guid, DBCommandsHelper.DbValue(newTransactionid));
                    DBCommandsHelper.AddParameterWithValue(command, "@new_man_proc_team_id", DbType.Guid, DBCommandsHelper.DbValue(newManprocTeamId));
                    DBCommandsHelper.AddParameterWithValue(command, "@old_claim_id", DbType.Guid, oldClaimId);
                    // If @old_claim_id matches no row, nothing is inserted, yet the fresh id is
                    // still returned.
                    command.ExecuteNonQuery();
                    return newClaimId;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании требования в новую процедуру.", ex);
            }
        }

        /// <summary>
        /// Обновление внутренних идентификаторов требования
        /// </summary>
        /// <param name="newRootId">Новый идентификатор корневого требования</param>
        /// <param name="newPrevId">Новый идентификатор предыдущего требования</param>
        /// <param name="newNextId">Новый идентификатор следующего требовани</param>
        /// <param name="newClaimRefId">Новый идентификатор ссылающегося требования</param>
        /// <param name="newClaimGroupId">Новый идентификатор группового требования</param>
        /// <param name="newPrevGroupId">Новый идентификатор предыдущего группового требования</param>
        /// <param name="claimId">Идентификатор изменяемого требования</param>
        /// <param name="tr">Текущая транзакция</param>
        public void UpdateClaimIds(Guid newRootId, Guid? newPrevId, Guid? newNextId, Guid? newClaimRefId, Guid? newClaimGroupId, Guid? newPrevGroupId, Guid claimId, IDbTransaction tr)
        {
            // Builds the SET clause piece by piece. root_id is always written. Each other link is
            // written only when its argument has a value, so a null argument leaves that column as
            // it was, which is NULL right after CopyClaim.
            StringBuilder sqlText = new StringBuilder();
            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.Transaction = tr;
                    sqlText.Append("UPDATE CreditorClaim SET ");
                    sqlText.Append("root_id = @root_id ");
                    DBCommandsHelper.AddParameterWithValue(command, "@root_id", DbType.Guid, newRootId);
                    // Example: with newPrevId set and the other optional arguments null, the text
                    // is "UPDATE CreditorClaim SET root_id = @root_id , prev_id = @prev_id WHERE
                    // claim_id = @claim_id". The trailing space on each piece keeps WHERE apart
                    // from the last assignment.
                    if (newPrevId.HasValue)
                    {
                        sqlText.Append(", prev_id = @prev_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@prev_id", DbType.Guid, newPrevId);
                    }
                    if (newNextId.HasValue)
                    {
                        sqlText.Append(", next_id = @next_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@next_id", DbType.Guid, newNextId);
                    }
                    if (newClaimRefId.HasValue)
                    {
                        sqlText.Append(", claim_ref_id = @claim_ref_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@claim_ref_id", DbType.Guid, newClaimRefId);
                    }
                    if (newClaimGroupId.HasValue)
                    {
                        sqlText.Append(", claim_group_id = @claim_group_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@claim_group_id", DbType.Guid, newClaimGroupId);
                    }
                    if (newPrevGroupId.HasValue)
                    {
                        sqlText.Append(", prev_group_id = @prev_group_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@prev_group_id", DbType.Guid, newPrevGroupId);
                    }
                    sqlText.Append("WHERE claim_id = @claim_id");

                    // @claim_id is added last, matching its place at the end of the text, so
                    // positional binding holds for any mix of optional links.
                    DBCommandsHelper.AddParameterWithValue(command, "@claim_id", DbType.Guid, claimId);
                    command.CommandText = sqlText.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при обнолении внутренних связующих идентификаторов требования, при переводе РИ в УД.", ex);
            }
        }
    } 
}
