/*
 * Reads and duplicates item groups (ItemGroup) when a procedure is copied. GetKMGroups returns the
 * id, parent id and owning procedure of each group not flagged as a personal-property group that
 * either belongs to the old procedure or has no procedure at all. InsertItemGroup copies one group
 * per call under a fresh group_id and the new procedure. It takes parent_group_id and the other
 * columns unchanged from the source row. Both methods share the constructor's connection and the
 * optional transaction.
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
    /// DAO для работы с <see cref="ItemGroup">группами конкурсной массы.</see>
    /// </summary>
    internal class ItemGroupDAO
    {
        /// <summary>
        /// Caller-owned connection, never opened or closed by this DAO.
        /// </summary>
        private IDbConnection _conn;

        public ItemGroupDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получение <see cref="ItemGroup">групп КМ</see> для копирования в новую процедуру.
        /// </summary>
        /// <returns>Список <see cref="ItemGroup">групп КМ</see> для копирования.</returns>
        public IEnumerable<ItemGroupIds> GetKMGroups(Guid oldManprocId, IDbTransaction tr = null)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT group_id, parent_group_id, manproc_id FROM ItemGroup ");
            // Personal-property groups are excluded through a bound false value. Groups with a
            // NULL manproc_id are returned along with the procedure's own groups, so the result
            // can include groups that belong to no procedure.
            sb.Append("WHERE is_personal_property_group = @is_personal_property_group ");
            sb.Append("AND (manproc_id IS NULL OR manproc_id = @manproc_id)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@is_personal_property_group", DbType.Boolean, false);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, oldManprocId);

                    List<ItemGroupIds> result = new List<ItemGroupIds>();
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ItemGroupIds g = new ItemGroupIds();
                            g.GroupId = reader.GetGuid(0);
                            // parent_group_id and manproc_id may be NULL. The matching properties
                            // are assigned only when a value is present; otherwise they keep their
                            // ItemGroupIds defaults.
                            if (!reader.IsDBNull(1))
                            {
                                g.ParentGroupId = reader.GetGuid(1);
                            }

                            if (!reader.IsDBNull(2))
                            {
                                // A NULL here is a row matched by the "manproc_id IS NULL" branch
                                // of the query.
                                g.ManprocId = reader.GetGuid(2);
                            }

                            result.Add(g);
                        }
                    }

                    // The list is filled completely before the reader and command are disposed, so
                    // the caller can enumerate it after this method returns.
                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении списка групп КМ для копирования.", ex);
            }
        }

        /// <summary>
        /// Копирование <see cref="ItemGroup">группы КМ в новую процедуру.</see>
        /// </summary>
        /// <param name="oldItemGroupId">Идентификатор <see cref="ItemGroup">группы,</see> копирование которой нужно выполнить.</param>
        /// <param name="newManprocId">Идентификатор новой <see cref="GARTARO.Domain.Modules.MP.ManagerProcedure">процедуры,</see> куда нужно перенести <see cref="ItemGroup">группу.</see></param>
        /// <returns>Новый идентификатор <see cref="ItemGroup">группы KM</see> вставленной записи.</returns>
        public Guid InsertItemGroup(Guid oldItemGroupId, Guid newManprocId, IDbTransaction tr = null)
        {
            // The new group id is generated before the insert so it can be returned to the caller.
            Guid newItemGroupId = Guid.NewGuid();
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO ItemGroup (");
            // Only group_id and manproc_id are replaced. author, kind, parent_group_id and
            // is_personal_property_group come from the source row, so the copy points to the same
            // parent id as the source group. The INSERT and SELECT lists must stay in the same
            // column order.
            sb.Append("group_id, name, showall, iscustom, group_type, manproc_id, ");
            sb.Append("author, kind, parent_group_id, report_order_by, is_personal_property_group) ");
            sb.Append("SELECT ");
            sb.Append("@new_group_id AS group_id, name, showall, iscustom, group_type, @new_manproc_id AS manproc_id, ");
            sb.Append("author, kind, parent_group_id, report_order_by, is_personal_property_group ");
            sb.Append("FROM ItemGroup ");
            sb.Append("WHERE group_id = @old_group_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_group_id", DbType.Guid, newItemGroupId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@old_group_id", DbType.Guid, oldItemGroupId);
                    // The row count is not checked. If oldItemGroupId matches no row, nothing is
                    // inserted and newItemGroupId is still returned.
                    cmd.ExecuteNonQuery();
                }

                return newItemGroupId;
            }
            catch (Exception ex)
            {
                // Any failure is wrapped, with the original error as InnerException.
                throw new ApplicationException("Произошла ошибка при копировании группы конкурсной массы в новую процедуру.", ex);
            }
        }
    }
}
