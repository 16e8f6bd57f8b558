/*
 * Loads short manager names for a set of ids from the Manager table in one query, returning
 * ManagerInfo items. The id list and the name expression are both written in the dialect of the
 * configured connection type. A name becomes last name plus initials, e.g. "Lastname F.M.", with
 * missing parts left out.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using OBVEVO.Domain.BackgroundTasks.Operation;
using GARTARO.DBHelpers;

namespace GARTARO.BackgroundTasks.DAO
{
    class ManagerDAO
    {
        private const string TABLE_NAME = "Manager";

        /// <summary>
        /// Opens its own connection and returns the parsed rows; ids with no row are simply absent
        /// from the result.
        /// </summary>
        public static List<ManagerInfo> GetManagerInfos(IEnumerable<Guid> managerIds)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = GetManagerFiosCommantText(managerIds);

                        using (IDataReader reader = cmd.ExecuteReader())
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

        private static string GetManagerFiosCommantText(IEnumerable<Guid> managerIds)
        {
            return string.Format(@"
SELECT manager_id, {0} AS shortname
FROM Manager
WHERE {1}
",
            GetSelectManagerFio(), // {0}
            GetManagerIdWhere(managerIds) // {1}
            );
        }

        /// <summary>
        /// Ids are written into the SQL as literals: "{id}" in braces for "MA" and 'id' in quotes
        /// for every other type.
        /// </summary>
        private static string GetManagerIdWhere(IEnumerable<Guid> managerIds)
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
            {
                return string.Format(@"manager_id IN ({0})", string.Join(", ", managerIds.Select(id => string.Format("{{{0}}}", id))));
            }

            return string.Format(@"manager_id IN ({0})", string.Join(", ", managerIds.Select(id => string.Format("'{0}'", id))));
        }

        /// <summary>
        /// Joins last name, a space and each present initial with a dot, then trims, so a lone last
        /// name has no trailing space.
        /// </summary>
        private static string GetSelectManagerFio()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
            {
                return string.Format(@"Trim(
        IIf(lastname Is Null, """", lastname) & "" "" & 
        IIf(firstname Is Null, """", Left(firstname, 1) & ""."") & 
        IIf(middlename Is Null, """", Left(middlename, 1) & ""."")
    )");
            }

            return @"TRIM(
        COALESCE(lastname, '') || ' ' || 
        CASE WHEN firstname IS NOT NULL THEN LEFT(firstname, 1) || '.' ELSE '' END ||
        CASE WHEN middlename IS NOT NULL THEN LEFT(middlename, 1) || '.' ELSE '' END
    )";
        }

    }
}
