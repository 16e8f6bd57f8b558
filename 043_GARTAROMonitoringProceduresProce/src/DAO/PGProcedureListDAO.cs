/*
 * Runs the procedure list, match count and no-access group queries against a PostgreSQL database.
 * It uses ILIKE for case-insensitive search, || for concatenation, ::int4 for the count, and
 * LIMIT/OFFSET for paging. Each public method opens its own connection from the stored string,
 * reads all rows into memory and rethrows failures as ApplicationException. The list and count
 * builders share FillProcedureListWhereClause, which writes the WHERE text and adds its parameters
 * in one pass, so each command gets every filter exactly once. Rows are mapped into
 * DataProcedureInfo by column name.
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

namespace GARTARO.MonitoringProcedures.ProcedureList.DAO
{
    /// <summary>
    /// DAO для работы с списком процедур взыскателя.
    /// </summary>
    public class PGProcedureListDAO : IProceduresListDAO
    {
        /// <summary>
        /// Строка подключения.
        /// </summary>
        private string _connStr = null;

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        public PGProcedureListDAO()
        {
            // The connection string is read once here and reused by every call.
            _connStr = DbConnectionUtils.GetPGConnectionStringByConfig();
        }

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        /// <param name="connStr"></param>
        public PGProcedureListDAO(string connStr)
        {
            // The string is stored as given and used by every later call that opens a connection.
            _connStr = connStr;
        }

        /// <summary>
        /// Метод для получения количества процедур ВЗ.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public int GetProcedureListCount(ProcedureListQuery query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetPGConnection(_connStr))
                {
                    conn.Open();

                    var cmd = GetCountCommand(conn, query);
                    // ExecuteScalar gives null when no row comes back and DBNull for a NULL value;
                    // both become 0.
                    var result = cmd.ExecuteScalar();
                    if (result == null || DBNull.Value.Equals(result))
                        return 0;
                    // The unbox to int works because the count query casts COUNT(*) to int4.
                    return (int)result;
                }
            }
            catch (Exception ex)
            {
                // All failures surface as this one exception type, with the original as the inner
                // exception.
                throw new ApplicationException(
                    "Произошла ошибка при получении количества процедур.", ex
                );
            }
        }

        /// <summary>
        /// Метод для получения списка процедур ВЗ.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public IEnumerable<DataProcedureInfo> GetProcedureList(ProcedureListQuery query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetPGConnection(_connStr))
                {
                    conn.Open();

                    var list = new List<DataProcedureInfo>();

                    // Paging is part of this one command through LIMIT and OFFSET, so there is no
                    // separate offset query.
                    var cmd = GetListCommand(conn, query);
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

                    // The list is complete before the connection closes; no matches gives an empty
                    // list.
                    return list;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    "Произошла ошибка при получении списка процедур.", ex
                );
            }
        }

        /// <summary>
        /// Метод для создания объекта с информацией о процедуре.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private DataProcedureInfo GetDataProcedureInfo(IDataReader reader)
        {
            // Columns are matched by name: NULL columns leave their property at the default and
            // unknown names are ignored. The column "name" comes from D.name.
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
        /// Метод для получения списка рабочих групп, с которых у текущего пользователя есть роль "нет доступа".
        /// </summary>
        /// <param name="userId"></param>
        /// <returns></returns>
        public IEnumerable<int> GetProjectGroupsWithNoAccess(Guid userId)
        {
            var sb = new StringBuilder();
            sb.Append("SELECT project_group_id FROM ProjectGroupUserRole ");
            sb.Append("WHERE user_id = @user_id AND role_id = @role_id");
            // The fixed role id 5 is sent as a parameter together with the user id.
            int role_id = 5;

            // The connection is created outside the try, so an exception from creating it is not
            // wrapped; opening and query errors are.
            var conn = DbConnectionUtils.GetPGConnection(_connStr);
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
                                // One Int32 from column 0 per matching row, duplicates included.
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

            return list;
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

            // COUNT(*) yields bigint in PostgreSQL; the cast to int4 lets the (int) unbox in
            // GetProcedureListCount succeed.
            sb.Append("SELECT COUNT(*)::int4 ");
            sb.Append("FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // The helper writes WHERE itself, and only when it has at least one condition.
            FillProcedureListWhereClause(sb, cmd, query);

            cmd.CommandText = sb.ToString();

            return cmd;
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

            sb.Append("SELECT ");
            sb.Append("MP.manproc_id, D.name, MP.procedure_id, P.shortname, ");
            sb.Append("MP.verdict_id, MP.procedure_start, MP.next_session_date, ");
            sb.Append("D.region1, MP.closed ");
            sb.Append("FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // The clauses are appended in the order SQL requires: WHERE, then ORDER BY, then LIMIT
            // and OFFSET.
            FillProcedureListWhereClause(sb, cmd, query);

            FillProcedureListOrderByClause(sb, query);

            // A Limit of 0 or below leaves out LIMIT and returns every match after the offset.
            // Example: Limit 10 and Offset 20 give "LIMIT 10 OFFSET 20", which means rows 21 to 30
            // in ORDER BY order. Both values are written into the text, not sent as parameters.
            if (query.Limit > 0)
                sb.AppendFormat("LIMIT {0} ", query.Limit);
            if (query.Offset > 0)
                sb.AppendFormat("OFFSET {0}", query.Offset);

            cmd.CommandText = sb.ToString();

            return cmd;
        }

        /// <summary>
        /// Дополнить запрос условиями для получения списка процедур.
        /// </summary>
        /// <param name="cmdText"></param>
        /// <param name="cmd"></param>
        /// <param name="query"></param>
        private void FillProcedureListWhereClause(StringBuilder cmdText, IDbCommand cmd, ProcedureListQuery query)
        {
            // Parameters are added to cmd as each condition is written, so the method must run
            // only once per command or the parameter names repeat.
            StringBuilder sb = new StringBuilder();

            if (query.ManagerId != null)
            {
                sb.Append("MP.manager_id = @manager_id ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@manager_id", DbType.Guid, query.ManagerId.Value);
            }

            if (query.ProcedureTypeId != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id = @procedure_id ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_id", DbType.Guid, query.ProcedureTypeId.Value);
            }
            else
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id NOT IN (");
                // With no type filter, four fixed procedure ids are excluded, each bound as
                // @procedure_id0 to @procedure_id3.
                var ids = new Guid[4]
                {
                    new Guid("00000001-0000-0000-0000-000000000000"),
                    new Guid("00000002-0000-0000-0000-000000000000"),
                    new Guid("00000003-0000-0000-0000-000000000000"),
                    new Guid("00000004-0000-0000-0000-000000000000")
                };
                for (int i = 0; i < ids.Length; i++)
                {
                    var paramName = string.Format("@procedure_id{0}", i);
                    sb.Append(paramName);
                    if (i + 1 < ids.Length)
                    {
                        sb.Append(", ");
                    }
                    DBCommandsHelper.AddParameterWithValue(cmd, paramName, DbType.Guid, ids[i]);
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
                DBCommandsHelper.AddParameterWithValue(cmd, "@closed", DbType.Boolean, closed);
            }

            if (!string.IsNullOrEmpty(query.ProcedureNameSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                // Debtor name and short name are joined by ", " and matched case-insensitively, so
                // "abc, xy" finds debtor "ABC" with short name "xyz".
                sb.Append("D.name || ', ' || P.shortname ILIKE @procedure_name ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_name", DbType.String,
                    string.Format("%{0}%", FixLikeString(query.ProcedureNameSearch))
                );
            }

            if (!string.IsNullOrEmpty(query.CaseNumberSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                // Case-insensitive contains search on the case number; the term is escaped and
                // wrapped in %.
                sb.Append("MP.verdict_id ILIKE @verdict_id ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@verdict_id", DbType.String,
                    string.Format("%{0}%", FixLikeString(query.CaseNumberSearch))
                );
            }

            if (query.ProcedureStartSearch != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                // Exact equality on the start date.
                sb.Append("MP.procedure_start = @procedure_start ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_start",
                    DbType.Date, query.ProcedureStartSearch.Value
                );
            }

            if (query.NextSessionDateSearch != null)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.next_session_date >= @next_session_date0 AND MP.next_session_date < @next_session_date1 ");
                // Each bound is sent as DbType.DateTime; the upper bound is exclusive, so the
                // range excludes midnight of the next day.
                var date0 = query.NextSessionDateSearch.Value.Date;
                DBCommandsHelper.AddParameterWithValue(cmd, "@next_session_date0",
                    DbType.DateTime, date0
                );
                DBCommandsHelper.AddParameterWithValue(cmd, "@next_session_date1",
                    DbType.DateTime, date0.AddDays(1)
                );
            }

            if (!string.IsNullOrEmpty(query.RegionSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("D.region1 ILIKE @region ");
                DBCommandsHelper.AddParameterWithValue(cmd, "@region", DbType.String,
                    string.Format("%{0}%", FixLikeString(query.RegionSearch))
                );
            }

            // ExcludeProjectGroups must not be null, because Any() throws on a null source. Unlike
            // the other filters, the ids are written straight into the text: ids 7 and 9 give
            // "MP.project_group_id NOT IN (7, 9) ".
            if (query.ExcludeProjectGroups.Any())
            {
                var groups = query.ExcludeProjectGroups.ToArray();
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.project_group_id NOT IN (");
                for (int i = 0; i < groups.Length; i++)
                {
                    sb.Append(groups[i]);
                    if (i + 1 < groups.Length)
                        sb.Append(", ");
                }
                sb.Append(") ");
            }

            // Because the procedure type branch always adds a condition, this always writes the
            // WHERE clause.
            if (sb.Length > 0)
            {
                cmdText.Append("WHERE ").Append(sb.ToString()).Append(" ");
            }
        }

        /// <summary>
        /// The escape is a backslash, which PostgreSQL uses as the default escape character for
        /// LIKE and ILIKE. Example: "10_%" becomes "10\_\%", and the caller wraps it as "%10\_\%%".
        /// A null value returns an empty string; the callers skip null and empty terms before
        /// calling.
        /// </summary>
        private string FixLikeString(string likeString)
        {
            if (null == likeString)
                return "";

            // Заменить здесь символы, которые используются в выражениях LIKE.
            likeString = likeString.Replace("%", "\\%")
                      .Replace("_", "\\_");

            return likeString;
        }

        /// <summary>
        /// Получить текст для части ORDER BY запроса на получение листа процедур.
        /// </summary>
        /// <param name="builder"></param>
        /// <param name="query"></param>
        private void FillProcedureListOrderByClause(StringBuilder builder, ProcedureListQuery query)
        {
            StringBuilder sb = new StringBuilder();

            // closed ascending always comes first, so every Length check below is true and each
            // later key gets a comma.
            sb.Append("MP.closed ASC ");

            if (query.SortByProcedureName != SortOrder.None)
            {
                if (sb.Length > 0) sb.Append(", ");
                // Name sorting uses two keys in the same direction. Example: ascending start-date
                // sort alone gives "ORDER BY MP.closed ASC , MP.procedure_start ASC ".
                sb.AppendFormat("D.name {0} ", query.SortByProcedureName == SortOrder.Ascending ? "ASC" : "DESC");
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

            // The buffer always holds at least the closed key, so ORDER BY is always written.
            if (sb.Length > 0)
            {
                builder.Append("ORDER BY ").Append(sb.ToString()).Append(" ");
            }
        }
    }
}
