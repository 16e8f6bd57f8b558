/*
 * Reads and copies the ItemList rows of a procedure in two separate streams, split by the
 * is_personal flag. GetKMItemListForCopy lists the non-personal rows with their group and claim.
 * CopyKMItem then duplicates each one under a new item_id and places it in the group and claim
 * passed in, so it can point at groups and claims already copied. GetIGItemListForCopy lists the
 * personal rows with claim and json. CopyIGItem duplicates each one, keeping the source group_id
 * but replacing claim, author and json. Both copy methods generate the new key locally, build the
 * same column lists and wrap failures in ApplicationException.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// DAO для работы с <see cref="ItemList">объектами конкурсной массы.</see>
    /// </summary>
    internal class ItemListDAO
    {
        /// <summary>
        /// Connection supplied by the caller and shared by all four methods. It is never opened or
        /// closed here.
        /// </summary>
        private IDbConnection _conn;

        public ItemListDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение <see cref="ItemList.ItemId">идентификаторов объектов КМ</see> для копирования в новую процедуру.
        /// </summary>
        /// <returns>Список <see cref="ItemList.ItemId">идентификаторов объектов КМ</see> для копирования.</returns>
        public IEnumerable<ItemListIds> GetKMItemListForCopy(Guid oldManprocId, IDbTransaction tr = null)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT item_id, group_id, claim_id FROM ItemList ");
            // is_personal is compared with the literal FALSE here and with TRUE in
            // GetIGItemListForCopy. Between them the two queries cover every row of the procedure
            // whose is_personal is not NULL.
            sb.Append("WHERE manproc_id = @manproc_id AND is_personal = FALSE");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, oldManprocId);

                    List<ItemListIds> result = new List<ItemListIds>();

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ItemListIds il = new ItemListIds();
                            il.ItemId = reader.GetGuid(0);
                            // group_id is read without an IsDBNull check. A non-personal row with
                            // a NULL group makes GetGuid throw, and the whole read then fails with
                            // the ApplicationException below.
                            il.GroupId = reader.GetGuid(1);

                            // claim_id is optional. When the column is NULL, ClaimId keeps its
                            // default value.
                            if (!reader.IsDBNull(2))
                            {
                                il.ClaimId = reader.GetGuid(2);
                            }

                            result.Add(il);
                        }
                    }

                    // The result is fully built before the reader and command are disposed, so it
                    // stays usable after the method returns.
                    return result;
                }
            }
            catch (Exception ex)
            {
                // The original error is kept as InnerException.
                throw new ApplicationException("Произошла ошибка при получении списка объектов КМ для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование <see cref="ItemList">объекта КМ</see> в новую процедуру.
        /// </summary>
        /// <param name="oldItemId">Идентификатор копируемого <see cref="ItemList.ItemId">объекта КМ</see>.</param>
        /// <param name="newManprocId">Идентификатор <see cref="ItemList.ManprocId">процедуры, в которую копируется объект КМ.</see></param>
        /// <param name="groupId">Идентификатор <see cref="ItemList.GroupId">группы объекта КМ.</see></param>
        /// <param name="claimId">Идентификатор <see cref="ItemList.ClaimId">текущего требования КМ.</see></param>
        /// <param name="authorUserId">Идентификатор <see cref="ItemList.AuthorId">автора.</see></param>
        /// <returns><see cref="ItemList.ItemId">Новый идентификатор объекта КМ</see>, который был вставлен в БД</returns>
        public Guid CopyKMItem(Guid oldItemId, Guid newManprocId, Guid groupId, Guid? claimId, Guid? authorUserId, IDbTransaction tr = null)
        {
            // The new item id is created before the insert so it can be returned without a
            // follow-up query.
            Guid newItemId = Guid.NewGuid();
            StringBuilder sb = new StringBuilder();
            // The provider check is done once. The quoted or bare names for name and comment are
            // then inserted with AppendFormat into both the column list and the SELECT list, which
            // keeps the two identical.
            bool isMSA = _conn.IsMSAccess();
            string name = isMSA ? "[name]" : "name";
            string comment = isMSA ? "[comment]" : "comment";
            sb.Append("INSERT INTO ItemList (");
            // The INSERT columns and the SELECT expressions are matched by position. Any column
            // added or removed must change at the same place in both lists.
            sb.AppendFormat("item_id, manproc_id, group_id, item_number, {0}, inventory_number, made_year, ", name);
            sb.Append("quantity, price_balance, price_permanent, price_estimation, price_sold, item_exclude, ");
            sb.AppendFormat("item_deposit, item_sold, {0}, claim_id, date_sold, is_canceled, sold_contract_number, ", comment);
            sb.Append("item_sum, valuta, bank, type6, is_write_off, write_off_reason, write_off_date, is_available, ");
            sb.Append("at_balance, author, tag, json, has_pinned_file, is_personal, report_string, inventory_report, ");
            sb.Append("price_manager, category_id, bidding_stage_id, region_code, recepient_all, recepient_pro, ");
            sb.Append("recepient_pro_json, fedresurs_class_json, at_dm_for_bidding, owned_by_mortgagee, owned_by_reason, ");
            sb.Append("owned_by_price, reason_for_exclusion) ");
            sb.Append("SELECT ");
            // item_id, manproc_id, group_id, claim_id and author come from the arguments rather
            // than the source row. is_personal, prices, sale fields, json and every other column
            // are copied as they are.
            sb.AppendFormat("@new_item_id AS item_id, @new_manproc_id AS manproc_id, @group_id AS group_id, item_number, {0}, inventory_number, made_year, ", name);
            sb.Append("quantity, price_balance, price_permanent, price_estimation, price_sold, item_exclude, ");
            sb.AppendFormat("item_deposit, item_sold, {0}, @claim_id AS claim_id, date_sold, is_canceled, sold_contract_number, ", comment);
            sb.Append("item_sum, valuta, bank, type6, is_write_off, write_off_reason, write_off_date, is_available, ");
            sb.Append("at_balance, @author AS author, tag, json, has_pinned_file, is_personal, report_string, inventory_report, ");
            sb.Append("price_manager, category_id, bidding_stage_id, region_code, recepient_all, recepient_pro, ");
            sb.Append("recepient_pro_json, fedresurs_class_json, at_dm_for_bidding, owned_by_mortgagee, owned_by_reason, ");
            sb.Append("owned_by_price, reason_for_exclusion ");
            sb.Append("FROM ItemList ");
            sb.Append("WHERE item_id = @old_item_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_item_id", DbType.Guid, newItemId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@group_id", DbType.Guid, groupId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@claim_id", DbType.Guid, DBCommandsHelper.DbValue(claimId));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@author", DbType.Guid, DBCommandsHelper.DbValue(authorUserId));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_item_id", DbType.Guid, oldItemId);
                    // The affected-row count is ignored. An oldItemId with no matching row inserts
                    // nothing, and newItemId is still returned.
                    cmd.ExecuteNonQuery();
                }

                return newItemId;
            }
            catch (Exception ex)
            {
                // Any failure in building or running the insert is wrapped here.
                throw new ApplicationException("Произошла ошибка при копировании объектов КМ в новую процедуру.", ex);
            }
        }

        /// <summary>
        /// Получение <see cref="ItemList.ItemId">идентификаторов объектов ИГ</see> для копирования в новую процедуру.
        /// </summary>
        /// <returns>Список <see cref="ItemList.ItemId">идентификаторов объектов ИГ</see> для копирования.</returns>
        public IEnumerable<PersonalItemListIds> GetIGItemListForCopy(Guid oldManprocId, IDbTransaction tr = null)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT item_id, claim_id, json FROM ItemList ");
            // Selects personal rows only. json is returned with item_id and claim_id, matching the
            // newJson argument that CopyIGItem later writes.
            sb.Append("WHERE manproc_id = @manproc_id AND is_personal = TRUE");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, oldManprocId);

                    return DBCommandsHelper.GetAllRowsToObjectList<PersonalItemListIds>(cmd);
                }
            }
            catch (Exception ex)
            {
                // The original error is kept as InnerException.
                throw new ApplicationException("Произошла ошибка при получении списка объектов ИГ для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование <see cref="ItemList">объекта ИГ</see> в новую процедуру.
        /// </summary>
        /// <param name="oldItemId">Идентификатор копируемого <see cref="ItemList.ItemId">объекта ИГ</see>.</param>
        /// <param name="newManprocId">Идентификатор <see cref="ItemList.ManprocId">процедуры, в которую копируется объект ИГ.</see></param>
        /// <param name="newJson">Новый json для копируемого объекта ИГ.</param>
        /// <param name="claimId">Идентификатор <see cref="ItemList.ClaimId">текущего требования объекта ИГ.</see></param>
        /// <param name="authorUserId">Идентификатор <see cref="ItemList.AuthorId">автора.</see></param>
        /// <returns><see cref="ItemList.ItemId">Новый идентификатор объекта ИГ</see>, который был вставлен в БД</returns>
        public Guid CopyIGItem(Guid oldItemId, Guid newManprocId, string newJson, Guid? claimId, Guid? authorUserId, IDbTransaction tr = null)
        {
            // The key is generated before the insert so the method can return it directly.
            Guid newItemId = Guid.NewGuid();
            StringBuilder sb = new StringBuilder();
            // Uses the same provider check and identifier quoting as CopyKMItem, applied to both
            // the column list and the SELECT list.
            bool isMSA = _conn.IsMSAccess();
            string name = isMSA ? "[name]" : "name";
            string comment = isMSA ? "[comment]" : "comment";
            sb.Append("INSERT INTO ItemList (");
            sb.AppendFormat("item_id, manproc_id, group_id, item_number, {0}, inventory_number, made_year, ", name);
            sb.Append("quantity, price_balance, price_permanent, price_estimation, price_sold, item_exclude, ");
            sb.AppendFormat("item_deposit, item_sold, {0}, claim_id, date_sold, is_canceled, sold_contract_number, ", comment);
            sb.Append("item_sum, valuta, bank, type6, is_write_off, write_off_reason, write_off_date, is_available, ");
            sb.Append("at_balance, author, tag, json, has_pinned_file, is_personal, report_string, inventory_report, ");
            sb.Append("price_manager, category_id, bidding_stage_id, region_code, recepient_all, recepient_pro, ");
            sb.Append("recepient_pro_json, fedresurs_class_json, at_dm_for_bidding, owned_by_mortgagee, owned_by_reason, ");
            sb.Append("owned_by_price, reason_for_exclusion) ");
            sb.Append("SELECT ");
            // Unlike CopyKMItem, group_id is copied from the source row, so the copied personal
            // item keeps its original group. Only item_id, manproc_id, claim_id, author and json
            // are taken from parameters.
            sb.AppendFormat("@new_item_id AS item_id, @new_manproc_id AS manproc_id, group_id, item_number, {0}, inventory_number, made_year, ", name);
            sb.Append("quantity, price_balance, price_permanent, price_estimation, price_sold, item_exclude, ");
            sb.AppendFormat("item_deposit, item_sold, {0}, @claim_id AS claim_id, date_sold, is_canceled, sold_contract_number, ", comment);
            sb.Append("item_sum, valuta, bank, type6, is_write_off, write_off_reason, write_off_date, is_available, ");
            sb.Append("at_balance, @author AS author, tag, @json AS json, has_pinned_file, is_personal, report_string, inventory_report, ");
            sb.Append("price_manager, category_id, bidding_stage_id, region_code, recepient_all, recepient_pro, ");
            sb.Append("recepient_pro_json, fedresurs_class_json, at_dm_for_bidding, owned_by_mortgagee, owned_by_reason, ");
            sb.Append("owned_by_price, reason_for_exclusion ");
            sb.Append("FROM ItemList ");
            sb.Append("WHERE item_id = @old_item_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_item_id", DbType.Guid, newItemId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@claim_id", DbType.Guid, DBCommandsHelper.DbValue(claimId));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@author", DbType.Guid, DBCommandsHelper.DbValue(authorUserId));
                    // newJson replaces the source json outright rather than being merged into it,
                    // and it is bound as a string.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@json", DbType.String, DBCommandsHelper.DbValue(newJson));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_item_id", DbType.Guid, oldItemId);
                    // The row count is not checked. If oldItemId matches no row, nothing is
                    // inserted and newItemId is still returned.
                    cmd.ExecuteNonQuery();
                }

                return newItemId;
            }
            catch (Exception ex)
            {
                // Wraps any failure, keeping the original as InnerException.
                throw new ApplicationException("Произошла ошибка при копировании объектов ИГ в новую процедуру.", ex);
            }
        }
    }
}
