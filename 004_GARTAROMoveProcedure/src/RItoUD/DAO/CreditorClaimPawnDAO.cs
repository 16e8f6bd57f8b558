/*
 * Copies a procedure's pledge rows (CreditorClaimPawn) onto copied claims within the caller's
 * transaction. GetClaimPawnsForCopy reads the key, claim and chain ids of every pledge whose claim
 * belongs to a registry row of the old procedure. CopyClaimPawn duplicates one pledge under a
 * fresh GUID for a new claim id. UpdateClaimPawnIds then re-links the chain using new ids, which
 * must already exist, so it runs after the copies. The constructor's connection is shared by all
 * three methods, and every failure surfaces as ApplicationException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class CreditorClaimPawnDAO
    {
        /// <summary>
        /// Shared by every method. The class neither opens nor disposes it.
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключении к бд</param>
        public CreditorClaimPawnDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получить список залоговых обязательств для копирования
        /// </summary>
        /// <param name="oldManprocId">Идентификатор существующей процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Список идентификторов залоговых обязательств</returns>
        public IEnumerable<CreditorClaimPawnIds> GetClaimPawnsForCopy(Guid oldManprocId, IDbTransaction tr)
        {
            StringBuilder sqlText = new StringBuilder();
            // Reaches the procedure through claim and registry. The parentheses around the first
            // join are the nesting Access requires for more than one join.
            sqlText.Append("SELECT CCP.pawn_id, CCP.claim_id, CCP.root_id, CCP.prev_id, CCP.next_id ");
            sqlText.Append("FROM (CreditorClaimPawn CCP ");
            sqlText.Append("INNER JOIN CreditorClaim CC ON CC.claim_id = CCP.claim_id) ");
            sqlText.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
            sqlText.Append("WHERE CR.manproc_id = @manproc_id");

            try
            {
                List<CreditorClaimPawnIds> claimPawns = new List<CreditorClaimPawnIds>();
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, oldManprocId);
                    // Fields are read by position, so the indexes below must follow the SELECT
                    // order: pawn, claim, root, prev, next.
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            CreditorClaimPawnIds pawn = new CreditorClaimPawnIds();
                            pawn.PawnId = reader.GetGuid(0);
                            pawn.ClaimId = reader.GetGuid(1);
                            // root_id is read without a null check. A row with NULL root_id makes
                            // GetGuid throw, and the whole load fails with the
                            // ApplicationException below.
                            pawn.RootId = reader.GetGuid(2);
                            // prev_id and next_id may be NULL, as at the ends of a chain. In that
                            // case the property is left unset instead of being read.
                            if (!reader.IsDBNull(3))
                                pawn.PrevId = reader.GetGuid(3);
                            if (!reader.IsDBNull(4))
                                pawn.NextId = reader.GetGuid(4);
                            claimPawns.Add(pawn);
                        }
                    }
                }
                // An empty list means the old procedure has no pledges.
                return claimPawns;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при загрузке списка залоговых обязательств для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование залогового обязательства в новую процедуру
        /// </summary>
        /// <param name="oldPawnId">Старый идентификатор залогового обязательства</param>
        /// <param name="newClaimId">Новый идентификатора требования залогового обязательства</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Новый идентификатор залогового обязательства</returns>
        public Guid CopyClaimPawn(Guid oldPawnId, Guid newClaimId, IDbTransaction tr)
        {
            // The new id is generated on the client so it can be returned straight away.
            Guid newPawnId = Guid.NewGuid();

            // Only note needs brackets for Access in this statement.
            var noteField = DBCommandsHelper.IsMSAccess(_conn) ? "[note]" : "note";

            StringBuilder sqlText = new StringBuilder();
            sqlText.Append("INSERT INTO CreditorClaimPawn (");
            // root_id, prev_id and next_id are not copied and keep whatever the table supplies
            // until UpdateClaimPawnIds sets them. claim_id is replaced by the caller's new claim
            // id.
            sqlText.AppendFormat("pawn_id, claim_id, number_line, date_in, contract, pawn_sum, {0}) ", noteField);
            sqlText.Append("SELECT ");
            sqlText.AppendFormat("@new_pawn_id AS pawn_id, @claim_id AS claim_id, number_line, date_in, contract, pawn_sum, {0} ", noteField);
            sqlText.Append("FROM CreditorClaimPawn ");
            sqlText.Append("WHERE pawn_id = @old_pawn_id");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = tr;
                    // Added in placeholder order, which positional providers such as OleDb rely
                    // on.
                    DBCommandsHelper.AddParameterWithValue(command, "@new_pawn_id", DbType.Guid, newPawnId);
                    DBCommandsHelper.AddParameterWithValue(command, "@claim_id", DbType.Guid, newClaimId);
                    DBCommandsHelper.AddParameterWithValue(command, "@old_pawn_id", DbType.Guid, oldPawnId);
                    // If @old_pawn_id matches nothing, no row is inserted, yet the new id is still
                    // returned.
                    command.ExecuteNonQuery();
                }
                return newPawnId;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании залогового обязательства в новую процедуру.", ex);
            }
        }

        /// <summary>
        /// Обновление внутренних идентификаторов залогового обязательства
        /// </summary>
        /// <param name="rootId">Новый идентификатор корневой записи</param>
        /// <param name="prevId">Новый идентификатор предыдущей записи</param>
        /// <param name="nextId">Новый идентификатор следующей записи</param>
        /// <param name="pawnId">Идентификатор изменяемого залогового обязательства</param>
        /// <param name="tr">Текущая транзакция</param>
        public void UpdateClaimPawnIds(Guid rootId, Guid? prevId, Guid? nextId, Guid pawnId, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.Transaction = tr;
                    StringBuilder sqlText = new StringBuilder();
                    // root_id is always written. prev_id and next_id are appended only when
                    // supplied, so a null argument leaves that column unchanged.
                    sqlText.Append("UPDATE CreditorClaimPawn SET ");
                    sqlText.Append("root_id = @root_id ");
                    DBCommandsHelper.AddParameterWithValue(command, "@root_id", DbType.Guid, rootId);
                    // Example: with prevId set and nextId null, the text becomes "UPDATE
                    // CreditorClaimPawn SET root_id = @root_id , prev_id = @prev_id WHERE pawn_id
                    // = @pawn_id".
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
                    sqlText.Append("WHERE pawn_id = @pawn_id");

                    // Added last, matching its position at the end of the text.
                    DBCommandsHelper.AddParameterWithValue(command, "@pawn_id", DbType.Guid, pawnId);
                    command.CommandText = sqlText.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при редактировании цепочки залоговых обязательств, при переводе РИ в УД.", ex);
            }
        }
    } 
}
