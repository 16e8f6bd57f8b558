using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// DAO для работы с <see cref="ItemListCreditorClaim">связями объектов КМ и текущих требований.</see>
    /// </summary>
    internal class ItemListCreditorClaimDAO
    {
        /// <summary>
        /// The connection comes from the caller and is not disposed here.
        /// </summary>
        private IDbConnection _conn;

        public ItemListCreditorClaimDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение списка идентификаторов <see cref="ItemListCreditorClaim">связей объектов КМ и текущих требований.</see>
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры, по которой нужно произвести выборку</param>
        /// <returns>Список идентификаторов <see cref="ItemListCreditorClaim">связей объектов КМ и текущих требований.</see></returns>
        public List<ItemListCreditorClaimIds> GetItemListCreditorClaims(Guid manprocId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            // The links table has no case column of its own, so the case is reached through the
            // item each link points to.
            sb.Append("SELECT IC.item_id, IC.claim_id FROM ItemListCreditorClaim IC ");
            sb.Append("INNER JOIN ItemList IL ON IL.item_id = IC.item_id ");
            // Only links whose item belongs to the given case are returned; links of items in
            // other cases are left out.
            sb.Append("WHERE IL.manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    // Rows are mapped to ItemListCreditorClaimIds by GetAllRowsToObjectList; the
                    // selected columns item_id and claim_id are what it receives.
                    return DBCommandsHelper.GetAllRowsToObjectList<ItemListCreditorClaimIds>(cmd);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении связей объектов КМ и текущих требований, при переводе процедуры РИ в УД.", ex);
            }
        }

        /// <summary>
        /// Добавление записи <see cref="ItemListCreditorClaim">связи объекта КМ и текущего требования.</see>
        /// </summary>
        /// <param name="itemListCreditorClaim">Запись <see cref="ItemListCreditorClaim">связи объекта КМ и текущего требования,</see> которую необходимо добавить в процедуру.</param>
        public void AddItemListCreditorClaim(ItemListCreditorClaimIds itemListCreditorClaim, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            // A plain insert with no existence check; adding the same pair twice depends on the
            // table's own constraints.
            sb.Append("INSERT INTO ItemListCreditorClaim (item_id, claim_id) VALUES (@item_id, @claim_id)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    // Both values are written as given, so the caller must pass the new item
                    // identifier for the link to point into the new case.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@item_id", DbType.Guid, itemListCreditorClaim.ItemId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@claim_id", DbType.Guid, itemListCreditorClaim.ClaimId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при добавлении связи объекта КМ и текущего требования, при переводе процедуры РИ в УД", ex);
            }
        }
    }
}
