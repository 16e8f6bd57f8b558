/*
 * Loads manager records for a set of ids in one query. The query is assembled from StringTable
 * fragments. The column list and the id filter both change with the configured connection type.
 * The ids are formatted straight into the SQL text, not bound as parameters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.DBHelpers;
using App.Resources;
using OBVEVO.Domain.BackgroundTasks.Operation;

namespace App.Bridge
{
    internal class ManagerRepository
    {
        private const string ManagerTableName = "Manager";

        /// <summary>
        /// Opens its own connection and returns the parsed items before the reader and connection
        /// are disposed.
        /// </summary>
        public static List<ManagerInfo> GetManagersByIds(IEnumerable<Guid> ids)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = BuildManagersQuery(ids);
                        using (var reader = command.ExecuteReader())
                        {
                            return ManagerInfo.GetItems(reader);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        private static string BuildManagersQuery(IEnumerable<Guid> ids)
        {
            return StringTable.bfQ() + GetSelectColumns() + StringTable.bfq() + BuildIdFilter(ids) + StringTable.CachedString745();
        }

        /// <summary>
        /// Each id is formatted with a per-connection-type template and joined with the separator
        /// between the opening and closing fragments. An empty id sequence leaves nothing between
        /// them.
        /// </summary>
        private static string BuildIdFilter(IEnumerable<Guid> ids)
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.H())
            {
                return StringTable.bfR() + string.Join(StringTable.LocalText487(), ids.Select(id => string.Format(StringTable.CachedString740(), id))) + StringTable.aB();
            }

            return StringTable.bfR() + string.Join(StringTable.LocalText487(), ids.Select(id => string.Format(StringTable.CachedString739(), id))) + StringTable.aB();
        }

        private static string GetSelectColumns()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.H())
            {
                return StringTable.bfr();
            }

            return StringTable.bfS();
        }
    }
}
