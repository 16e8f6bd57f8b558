/*
 * Builds and runs the SQL behind a filtered, sorted and paged list of manager procedures, a count
 * of all matches, and the list of project groups a user holds a given role in. Each public method
 * opens its own connection from the stored connection string, reads everything into memory before
 * closing it, and rethrows any failure as ApplicationException. The list, offset-list and count
 * builders all call the same WHERE builder, so every query filters identically, and the list
 * builders share one ORDER BY builder. Paging uses TOP for the page size; skipping rows uses a
 * LEFT JOIN against the first Offset ids instead of an OFFSET clause.
 */
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.Seed.Enums;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GARTARO.MonitoringProcedures.ProcedureList.DAO
{
    /// <summary>
    /// DAO для работы со списком процедур менеджера активов.
    /// </summary>
    public class MAProcedureListDAO : IProceduresListDAO
    {
        /// <summary>
        /// Строка подключения.
        /// </summary>
        private string _connStr;

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        public MAProcedureListDAO()
        {
            // The connection string is read once here; every later call opens a fresh connection
            // with it.
            _connStr = DbConnectionUtils.GetMAConnectionStringByConfig();
        }

        /// <summary>
        /// Конструктор класса для работы по строке подключения.
        /// </summary>
        /// <param name="connStr"></param>
        public MAProcedureListDAO(string connStr)
        {
            // The string is stored as given and used by every later call that opens a connection.
            _connStr = connStr;
        }

        /// <summary>
        /// Метод для получения количества процедур МА.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public int GetProcedureListCount(ProcedureListQuery query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();

                    // The command is disposed after its scalar is read; the connection is disposed
                    // by the outer using.
                    using (var cmd = GetCountCommand(conn, query))
                    {
                        var result = cmd.ExecuteScalar();
                        // ExecuteScalar gives null when no row comes back and DBNull for a NULL
                        // value; both become 0. Any other value is unboxed straight to int, so the
                        // provider must return COUNT(*) as a 32-bit integer or the cast throws and
                        // is wrapped below.
                        if (result == null || DBNull.Value.Equals(result))
                            return 0;
                        return (int)result;
                    }
                }
            }
            catch (Exception ex)
            {
                // Connection, SQL and cast errors all surface as this one exception type, with the
                // original kept as the inner exception.
                throw new ApplicationException(
                    "Произошла ошибка при получении количества процедур.", ex
                );
            }
        }

        /// <summary>
        /// Метод для получения списка процедур менеджера активов.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public IEnumerable<DataProcedureInfo> GetProcedureList(ProcedureListQuery query)
        {
            IDbTransaction trans = null;
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();

                    IDbCommand cmd = null;

                    // Offset 0 or below uses the plain TOP query; any positive offset switches to
                    // the anti-join query, which skips the first Offset rows in sort order.
                    if (query.Offset > 0)
                    {
                        // При наличии смещения используется отдельный запрос.
                        cmd = GetOffsetListCommand(conn, query);
                    }
                    else
                    {
                        cmd = GetListCommand(conn, query);
                    }

                    // All rows are read while the connection is open, so the caller receives a
                    // finished list rather than a live reader; no matches gives an empty list.
                    var list = new List<DataProcedureInfo>();

                    using (cmd)
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                DataProcedureInfo item = GetDataProcedureInfo(reader);
                                list.Add(item);
                            }
                        }
                    }

                    return list;
                }
            }
            catch (Exception ex)
            {
                if (trans != null) trans.Rollback();

                throw new ApplicationException(
                    "Произошла ошибка при получении списка процедур.", ex
                );
            }
        }

        /// <summary>
        /// Метод для получения списка рабочих групп, с которых у текущего пользователя есть роль "нет доступа".
        /// </summary>
        /// <param name="userId"></param>
        /// <returns></returns>
        public IEnumerable<int> GetProjectGroupsWithNoAccess(Guid userId)
        {
            // Both the user id and the fixed role id 5 are sent as parameters; only the first
            // column, project_group_id, is read back.
            var sb = new StringBuilder();
            sb.Append("SELECT project_group_id FROM ProjectGroupUserRole ");
            sb.Append("WHERE user_id = @user_id AND role_id = @role_id");
            int role_id = 5;

            // The connection is created before the try, so an exception while creating it reaches
            // the caller unwrapped; errors from opening and querying are wrapped.
            var conn = DbConnectionUtils.GetMAConnection(_connStr);
            var list = new List<int>();

            try
            {
                using (conn)
                {
                    conn.Open();

                    var cmd = conn.CreateCommand();
                    cmd.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, "@user_id", DbType.Guid, userId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@role_id", DbType.Int32, role_id);

                    // Выполнить запрос
                    using (cmd)
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Each value is read as Int32 from column 0; one list entry per
                                // matching row, duplicates included.
                                list.Add(reader.GetInt32(0));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    "Произошла ошибка при получении списка рабочих групп, " + 
                    "в которых у пользователя нет доступа.", ex
                );
            }

            // The list is returned after the connection has been disposed; it is empty when the
            // user has no rows with that role.
            return list;
        }

        /// <summary>
        /// Метод для создания объекта с информацией о процедуре.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private DataProcedureInfo GetDataProcedureInfo(IDataReader reader)
        {
            // Columns are matched by name, not position, so the select list order does not matter.
            // A NULL column is skipped and leaves its property at the default, and a column with
            // any other name is ignored. Example: a row whose next_session_date is NULL yields an
            // object whose NextSessionDate was never set.
            var proc = new DataProcedureInfo();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                    continue;

                switch (reader.GetName(i))
                {
                    case "manproc_id":
                        proc.ManprocId = reader.GetGuid(i);
                        break;
                    case "name":
                        proc.DebtorName = reader.GetString(i);
                        break;
                    case "procedure_id":
                        proc.ProcedureTypeId = reader.GetGuid(i);
                        break;
                    case "shortname":
                        proc.ProcedureTypeName = reader.GetString(i);
                        break;
                    case "verdict_id":
                        // The verdict_id column is what fills CaseNumber.
                        proc.CaseNumber = reader.GetString(i);
                        break;
                    case "procedure_start":
                        proc.ProcedureStart = reader.GetDateTime(i);
                        break;
                    case "next_session_date":
                        proc.NextSessionDate = reader.GetDateTime(i);
                        break;
                    case "region1":
                        proc.Region1 = reader.GetString(i);
                        break;
                    case "closed":
                        proc.IsClosed = reader.GetBoolean(i);
                        break;
                }
            }

            return proc;
        }

        /// <summary>
        /// Получение запроса для получения списка процедур.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="query"></param>
        /// <returns></returns>
        private IDbCommand GetListCommand(IDbConnection conn, ProcedureListQuery query)
        {
            var cmd = conn.CreateCommand();
            var sb = new StringBuilder();

            // Limit is written into the text as TOP n, not sent as a parameter.
            sb.AppendFormat("SELECT TOP {0} ", query.Limit).AppendLine();
            sb.AppendLine("MP.manproc_id, D.[name], MP.procedure_id, P.shortname, ");
            sb.AppendLine("MP.verdict_id, MP.procedure_start, MP.next_session_date, ");
            sb.AppendLine("D.region1, MP.closed ");
            // Each extra join wraps the earlier ones in parentheses; the count and offset queries
            // use the same nesting.
            sb.AppendLine("FROM (ManagerProcedure MP ");
            sb.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sb.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // Passing true makes the builder add the filter parameters to this same command, so
            // the names in the text and the parameters come from one call.
            string whereText = GetProcedureListWhereClause(cmd, query, true);
            if(!string.IsNullOrEmpty(whereText))
            {
                sb.AppendFormat("WHERE {0} ", whereText).AppendLine();
            }

            string orderText = GetProcedureListOrderByClause(query);
            // The order clause is never empty, so ORDER BY is always written.
            sb.AppendFormat("ORDER BY {0} ", orderText).AppendLine();

            cmd.CommandText = sb.ToString();

            return cmd;
        }

        /// <summary>
        /// Получение запроса для получения списка процедур со смещением OFFSET.
        /// Записи, которые нужно пропустить, отбираются подзапросом (TOP OFFSET) 
        /// и исключаются из основного набора с помощью LEFT JOIN.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="query"></param>
        /// <returns></returns>
        private IDbCommand GetOffsetListCommand(IDbConnection conn, ProcedureListQuery query)
        {
            var cmd = conn.CreateCommand();
            var sb = new StringBuilder();

            sb.AppendFormat("SELECT TOP {0} ", query.Limit).AppendLine();
            sb.AppendLine("MP.manproc_id, D.[name], MP.procedure_id, P.shortname, ");
            sb.AppendLine("MP.verdict_id, MP.procedure_start, MP.next_session_date, ");
            sb.AppendLine("D.region1, MP.closed ");
            sb.AppendLine("FROM ((ManagerProcedure MP ");
            sb.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sb.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id) ");
            sb.AppendLine("LEFT JOIN ( ");
            // The inner query picks the ids of the rows to skip. Example: with Offset 20 and Limit
            // 10 it selects the first 20 manproc_id values under the same filters and order; the
            // outer query LEFT JOINs them, keeps only rows without a match and takes TOP 10, which
            // gives rows 21 to 30.
            sb.AppendFormat("  SELECT TOP {0} MP.manproc_id ", query.Offset).AppendLine();
            sb.AppendLine("  FROM (ManagerProcedure MP ");
            sb.AppendLine("  INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sb.AppendLine("  INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // This call adds the parameters to cmd; both the inner and the outer filter refer to
            // them by the same names.
            string whereText = GetProcedureListWhereClause(cmd, query, true);
            if (!string.IsNullOrEmpty(whereText))
            {
                sb.AppendFormat("  WHERE {0} ", whereText).AppendLine();
            }

            // The inner and outer queries use the same ORDER BY, and its final manproc_id key
            // fixes the order of ties, so the skipped rows are exactly the ones that come first in
            // the outer order.
            string orderText = GetProcedureListOrderByClause(query);
            sb.AppendFormat("  ORDER BY {0} ", orderText).AppendLine();

            sb.AppendLine(") AS MP2 ");
            sb.AppendLine("ON MP2.manproc_id = MP.manproc_id ");

            // Built again with false: the text is the same but nothing is added to cmd, which
            // already holds these parameters from the call above; adding them a second time would
            // duplicate the names.
            string whereText2 = GetProcedureListWhereClause(cmd, query, false);
            if (!string.IsNullOrEmpty(whereText2))
            {
                // A row without a partner in MP2 is not among the skipped rows; this condition is
                // added after the outer filters, or used alone when there are none.
                whereText2 += " AND MP2.manproc_id IS NULL";
            }
            else
            {
                whereText2 += "MP2.manproc_id IS NULL";
            }

            sb.AppendFormat("WHERE {0} ", whereText2).AppendLine();

            sb.AppendFormat("ORDER BY {0} ", orderText).AppendLine();

            cmd.CommandText = sb.ToString();

            return cmd;
        }

        /// <summary>
        /// Получение запроса для получения количества процедур.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="query"></param>
        /// <returns></returns>
        private IDbCommand GetCountCommand(IDbConnection conn, ProcedureListQuery query)
        {
            var cmd = conn.CreateCommand();
            var sb = new StringBuilder();

            // The count uses the same joins and filters as the list but no TOP or ORDER BY, so it
            // counts every match regardless of the page.
            sb.Append("SELECT COUNT(*) ");
            sb.Append("FROM (ManagerProcedure MP ");
            sb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            string whereText = GetProcedureListWhereClause(cmd, query, true);
            if (!string.IsNullOrEmpty(whereText))
                sb.AppendFormat("WHERE {0} ", whereText);

            cmd.CommandText = sb.ToString();

            return cmd;
        }

        /// <summary>
        /// Получить текст для части WHERE запроса на получение листа процедур.
        /// </summary>
        /// <param name="cmd"></param>
        /// <param name="query"></param>
        /// <param name="addCmdParameters"></param>
        /// <returns></returns>
        private string GetProcedureListWhereClause(IDbCommand cmd, ProcedureListQuery query, bool addCmdParameters)
        {
            // Each active filter adds one condition ending in a space, joined to the earlier ones
            // with AND. The procedure type branch always adds a condition, so the result is never
            // empty. The parameter names are fixed per filter, so only one call per command may
            // pass addCmdParameters true.
            StringBuilder sb = new StringBuilder();

            if (query.ManagerId != null)
            {
                sb.Append("MP.manager_id = @manager_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manager_id", DbType.Guid,
                        query.ManagerId.Value
                    );
                }
            }

            if (query.ProcedureTypeId != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id = @procedure_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_id", DbType.Guid,
                        query.ProcedureTypeId.Value
                    );
                }
            }
            else
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id NOT IN (");
                // With no type filter, four fixed procedure ids are excluded, each bound as its
                // own parameter.
                var ids = new Guid[4]
                {
                    new Guid("00000001-0000-0000-0000-000000000000"),
                    new Guid("00000002-0000-0000-0000-000000000000"),
                    new Guid("00000003-0000-0000-0000-000000000000"),
                    new Guid("00000004-0000-0000-0000-000000000000")
                };
                for (int i = 0; i < ids.Length; i++)
                {
                    // The finished text reads "MP.procedure_id NOT IN (@procedure_id0,
                    // @procedure_id1, @procedure_id2, @procedure_id3) ".
                    var paramName = string.Format("@procedure_id{0}", i);
                    sb.Append(paramName);
                    if (i + 1 < ids.Length)
                    {
                        sb.Append(", ");
                    }

                    if (addCmdParameters)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, paramName, DbType.Guid, ids[i]);
                    }
                }
                sb.Append(") ");
            }

            if (query.ShowProcedures != ProceduresCloseTypes.All)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.closed = @closed ");
                // OnlyClosed gives @closed = true; any value other than All and OnlyClosed gives
                // false.
                var closed = query.ShowProcedures == ProceduresCloseTypes.OnlyClosed;
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@closed", DbType.Boolean, closed);
                }
            }

            if (!string.IsNullOrEmpty(query.ProcedureNameSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                // The match runs against debtor name and type short name joined by a comma and a
                // space, so one search can cover both: "abc, xy" finds debtor "abc" with short
                // name "xyz". The term is escaped and wrapped in % on both sides, making it a
                // contains search.
                sb.Append("D.[name] & \", \" & P.shortname LIKE @procedure_name ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_name", DbType.String,
                        string.Format("%{0}%", FixLikeString(query.ProcedureNameSearch))
                    );
                }
            }

            if (!string.IsNullOrEmpty(query.CaseNumberSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                // Contains search on the case number, escaped the same way.
                sb.Append("MP.verdict_id LIKE @verdict_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@verdict_id", DbType.String,
                        string.Format("%{0}%", FixLikeString(query.CaseNumberSearch))
                    );
                }
            }

            if (query.ProcedureStartSearch != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                // Exact equality: only rows whose procedure_start equals the given date match.
                sb.Append("MP.procedure_start = @procedure_start ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_start", DbType.Date,
                        query.ProcedureStartSearch.Value
                    );
                }
            }

            if (query.NextSessionDateSearch != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.next_session_date >= @next_session_date0 AND MP.next_session_date < @next_session_date1 ");
                if (addCmdParameters)
                {
                    // Only the date part is used. The range runs from midnight to the next
                    // midnight, for example 05.03 00:00 to 06.03 00:00; the start is included
                    // and the end is excluded.
                    var date0 = query.NextSessionDateSearch.Value.Date;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@next_session_date0", 
                        DbType.Date, date0
                    );
                    DBCommandsHelper.AddParameterWithValue(cmd, "@next_session_date1",
                        DbType.Date, date0.AddDays(1)
                    );
                }
            }

            if (!string.IsNullOrEmpty(query.RegionSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("D.region1 LIKE @region ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@region", DbType.String,
                        string.Format("%{0}%", FixLikeString(query.RegionSearch))
                    );
                }
            }

            // ExcludeProjectGroups must not be null, because Any() throws on a null source. Each
            // group id becomes its own Int32 parameter; ids 7 and 9 give "MP.project_group_id NOT
            // IN (@project_group_id0, @project_group_id1) ".
            if (query.ExcludeProjectGroups.Any())
            {
                var groups = query.ExcludeProjectGroups.ToArray();
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.project_group_id NOT IN (");
                for (int i = 0; i < groups.Length; i++)
                {
                    var paramName = string.Format("@project_group_id{0}", i);
                    sb.Append(paramName);
                    if(addCmdParameters)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, paramName, DbType.Int32, groups[i]);
                    }
                    if (i + 1 < groups.Length)
                        sb.Append(", ");
                }
                sb.Append(") ");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Each special character is bracketed once. Example: "a_b" becomes "a[_]b".
        /// </summary>
        private string FixLikeString(string likeString)
        {
            // Every caller already skips null and empty search text, so this branch only matters
            // to other callers. The brackets turn each special character into a literal in LIKE;
            // "[" is bracketed too, so it is matched literally. Example: "50%" becomes "50[%]",
            // which the caller turns into "%50[%]%".
            if (null == likeString)
                return "";

            // Заменить здесь символы, которые используются в выражениях LIKE.
            likeString = Regex.Replace(likeString, @"[\[\]%_]", "[$0]");

            return likeString;
        }

        /// <summary>
        /// Получить текст для части ORDER BY запроса на получение листа процедур.
        /// </summary>
        /// <param name="query"></param>
        private string GetProcedureListOrderByClause(ProcedureListQuery query)
        {
            StringBuilder sb = new StringBuilder();

            // closed always comes first, so every Length check below is true and each later key is
            // preceded by a comma.
            sb.Append("MP.closed DESC ");

            if (query.SortByProcedureName != SortOrder.None)
            {
                if (sb.Length > 0) sb.Append(", ");
                // Name sorting uses two keys in the same direction. Example: descending name sort
                // alone gives "MP.closed DESC , D.[name] DESC , P.shortname DESC , MP.manproc_id
                // ASC ".
                sb.AppendFormat("D.[name] {0} ", query.SortByProcedureName == SortOrder.Ascending ? "ASC" : "DESC");
                sb.AppendFormat(", P.shortname {0} ", query.SortByProcedureName == SortOrder.Ascending ? "ASC" : "DESC");
            }

            if (query.SortByProcedureStart != SortOrder.None)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("MP.procedure_start {0} ", query.SortByProcedureStart == SortOrder.Ascending ? "ASC" : "DESC");
            }

            if (query.SortByNextSessionDate != SortOrder.None)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("MP.next_session_date {0} ", query.SortByNextSessionDate == SortOrder.Ascending ? "ASC" : "DESC");
            }

            if (sb.Length > 0) sb.Append(", ");
            // manproc_id is always the last key, so rows equal on every chosen key still come in a
            // fixed order; the offset query depends on this to skip the same rows in both its
            // parts.
            sb.Append("MP.manproc_id ASC ");

            return sb.ToString();
        }
    }
}
