/*
 * Reads, inserts and updates personal property groups in the ItemGroup table through the data
 * adapter and connection inherited from BaseDAO. Every query filters on
 * is_personal_property_group, so other rows of the same table are neither returned nor changed.
 * Create fills a typed dataset row through the mapper and pushes it with the adapter; the reads
 * fill the dataset and map each row back; Update runs its command directly. Create and Update join
 * the caller's transaction, while the reads set none. Failures are rethrown wrapped in a new
 * exception with a fixed message.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.PersonalProperty.Data.DataSet;
using GARTARO.PersonalProperty.Data.Interfaces;
using log4net;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Data
{
    public class PersonalPropertyItemGroupDAO : BaseDAO, IPersonalPropertyItemGroupDAO
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalPropertyItemGroupDAO));

        public PersonalPropertyItemGroupDAO(IDbConnection conn) : base(conn)
        {
            // Maps the adapter's default source table name "Table" to the dataset's ItemGroup
            // table, so Fill puts rows into ds.ItemGroup and da.Update(ds) in Create reads the
            // added row from it.
            da.TableMappings.Add("Table", "ItemGroup");
        }

        public bool Create(PersonalPropertyGroup group, IDbTransaction tr)
        {
            // Values never enter the SQL text; each column is bound through a named parameter
            // below.
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO ItemGroup (");
            sb.Append("group_id, ");
            sb.Append("name, ");
            sb.Append("iscustom, ");
            sb.Append("group_type, ");
            sb.Append("kind, ");
            sb.Append("report_order_by, ");
            sb.Append("showall, ");
            sb.Append("is_personal_property_group");
            sb.Append(") VALUES (");
            sb.Append("@group_id, ");
            sb.Append("@name, ");
            sb.Append("@iscustom, ");
            sb.Append("@group_type, ");
            sb.Append("@kind, ");
            sb.Append("@report_order_by, ");
            sb.Append("@showall, ");
            sb.Append("@is_personal_property_group)");

            PersonalPropertyDS ds = new PersonalPropertyDS();
            PersonalPropertyDS.ItemGroupRow row = ds.ItemGroup.NewItemGroupRow();
            // The mapper also sets group_type and kind to 0, showall to false and the personal
            // property flag to true, which the INSERT then writes.
            row.Map(group);

            // The row must belong to the table so its state is Added; that is what makes the
            // adapter run InsertCommand for it.
            ds.ItemGroup.AddItemGroupRow(row);

            try
            {
                using (da.InsertCommand = _conn.CreateCommand())
                {
                    da.InsertCommand.CommandText = sb.ToString();
                    da.InsertCommand.Transaction = tr;
                    // These parameters carry no value, only a source column; during Update the
                    // adapter copies each value from the same column of the added row, so names
                    // here must match the dataset columns.
                    da.InsertCommand.AddParameterWithoutValue("@group_id", DbType.Guid, 0, "group_id", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@name", DbType.String, 0, "name", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@iscustom", DbType.Boolean, 0, "iscustom", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@group_type", DbType.Int32, 0, "group_type", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@kind", DbType.Int32, 0, "kind", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@report_order_by", DbType.Int32, 0, "report_order_by", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@showall", DbType.Boolean, 0, "showall", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@is_personal_property_group", DbType.Boolean, 0, "is_personal_property_group", _dbParamExtension);

                    // The adapter runs the insert once for each added row, which here is exactly
                    // one.
                    da.Update(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при создании новой группы объектов имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при создании новой группы объектов имущества гражданина", ex);
            }

            // Returns true whenever no exception was thrown; a failed insert surfaces as an
            // exception, not as false.
            return true;
        }

        public IList<PersonalPropertyGroup> GetAll()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT ");
            sb.Append("group_id, ");
            sb.Append("name, ");
            sb.Append("report_order_by, ");
            sb.Append("iscustom ");
            sb.Append("FROM ItemGroup ");
            // The flag filter limits the list to personal property groups, so groups created
            // without it never appear here.
            sb.Append("WHERE is_personal_property_group = True");

            PersonalPropertyDS ds = new PersonalPropertyDS();
            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {
                    da.SelectCommand.CommandText = sb.ToString();
                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении списка групп имущества гражданина", ex);
            }

            List<PersonalPropertyGroup> list = new List<PersonalPropertyGroup>();
            // An empty result gives an empty list, not null.
            foreach (PersonalPropertyDS.ItemGroupRow row in ds.ItemGroup)
            {
                list.Add(row.Map());
            }

            return list;
        }

        public PersonalPropertyGroup GetById(Guid groupId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT ");
            sb.Append("group_id, ");
            sb.Append("name, ");
            sb.Append("report_order_by, ");
            sb.Append("iscustom ");
            sb.Append("FROM ItemGroup ");
            sb.Append("WHERE is_personal_property_group = True ");
            sb.Append("AND group_id = @group_id");

            PersonalPropertyDS ds = new PersonalPropertyDS();
            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {
                    da.SelectCommand.CommandText = sb.ToString();
                    // Unlike Create, the value is bound directly because no dataset row supplies
                    // it.
                    da.SelectCommand.AddParameterWithValue("@group_id", DbType.Guid, groupId, _dbParamExtension);
                    da.Fill(ds);
                }

                // If several rows matched, only the first is returned; no match returns null
                // rather than throwing.
                PersonalPropertyDS.ItemGroupRow row = ds.ItemGroup.FirstOrDefault();
                if (row == null)
                {
                    return null;
                }
                return row.Map();
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении группы имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при получении группы имущества гражданина", ex);
            }
        }

        public bool Update(PersonalPropertyGroup itemGroup, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE ItemGroup SET ");
            sb.Append("name = @name, ");
            sb.Append("report_order_by = @report_order_by, ");
            sb.Append("iscustom = @iscustom ");
            // The flag in the WHERE clause keeps this from changing an ItemGroup row that is not a
            // personal property group, even when its group_id matches.
            sb.Append("WHERE is_personal_property_group = True ");
            sb.Append("AND group_id = @group_id");

            try
            {
                // The adapter's UpdateCommand only holds the command here; it is executed
                // directly, not through da.Update, and group_type, kind and showall are left as
                // stored.
                using (da.UpdateCommand = _conn.CreateCommand())
                {
                    da.UpdateCommand.CommandText = sb.ToString();
                    da.UpdateCommand.Transaction = tr;
                    da.UpdateCommand.AddParameterWithValue("@name", DbType.String, itemGroup.Title, _dbParamExtension);
                    da.UpdateCommand.AddParameterWithValue("@report_order_by", DbType.Int32, itemGroup.ReportOrderBy, _dbParamExtension);
                    da.UpdateCommand.AddParameterWithValue("@iscustom", DbType.Boolean, itemGroup.IsCustom, _dbParamExtension);
                    da.UpdateCommand.AddParameterWithValue("@group_id", DbType.Guid, itemGroup.GroupId, _dbParamExtension);

                    // False means no row matched, for example an unknown id or one that belongs to
                    // a group without the personal property flag.
                    return da.UpdateCommand.ExecuteNonQuery() > 0;
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при обновлении данных группы имущества гражданина: {0}", ex);
                throw new Exception("Ошибка при обновлении данных группы имущества гражданина", ex);
            }
        }
    }
}
