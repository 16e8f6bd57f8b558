/*
 * Reads and writes rows of the BackgroundTasks table through ADO.NET commands, building SQL text
 * that changes with the configured connection type ("MA", "PG" or another). Most public methods
 * open and dispose their own connection from DbConnectionUtils.GetAndOpenConnectionByConfig. The
 * connection overload of DoInsert, UpdateTaskInfo and HaveBackgroundTasks use a connection the
 * caller supplies, so they can take part in a caller's transaction. Row values go through named
 * parameters added with DBCommandsHelper, while status codes, limits and offsets are formatted
 * into the SQL text. Listing pairs a count query with a page query that share the same filter
 * builder, and GetBackgroundTasksInfo relies on query.ItemsTotalCount already being set.
 */
using OBVEVO.Domain.BackgroundTasks;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.BackgroundTasks.Exntensions;
using OBVEVO.Domain.BackgroundTasks.Tabs;

namespace GARTARO.BackgroundTasks.DAO
{
    /// <summary>
    /// Stateless data access for background task rows; every member is static and nothing is cached
    /// between calls.
    /// </summary>
    public class BackgroundTasksDAO
    {
        private const string TABLE_NAME = "BackgroundTasks";

        /// <summary>
        /// Column list used by DoInsert both as column names and, prefixed with "@", as parameter
        /// names, so each entry needs a matching parameter in AddAllParams.
        /// </summary>
        private static readonly IEnumerable<string> fileds = new string[] {
            "id", "author_id", "task_number", "task_date_start", "task_date_finish", "task_date_last_update",
            "task_planned_completion_time", "task_current_status", "task_operation_type", "task_operation_json",
            "task_details_log_json"
        };

        /// <summary>
        /// Binds one parameter for every column in fileds, converting the enum fields to short and
        /// replacing a missing finish date with a database NULL and a missing log with an empty
        /// string.
        /// </summary>
        private static void AddAllParams(IDbCommand cmd, BackgroundTasksInfo info)
        {
            DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, info.Id);
            DBCommandsHelper.AddParameterWithValue(cmd, "@author_id", DbType.Guid, info.AuthorId);
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_number", DbType.Int32, info.TaskNumber);
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_start", DbType.DateTime, info.TaskDateStart);
            // An unfinished task has no finish date, so DBNull is bound and the column is stored
            // as NULL.
            if (info.TaskDateFinish.HasValue)
            {
                DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_finish", DbType.DateTime, info.TaskDateFinish);
            }
            else
            {
                DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_finish", DbType.DateTime, DBNull.Value);
            }
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_last_update", DbType.DateTime, info.TaskDateLastUpdate);
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_planned_completion_time", DbType.Int32, info.TaskPlannedCompletionTime);
            // Status and operation type are stored as Int16, so their enum values must fit in a
            // short.
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_current_status", DbType.Int16, (short)info.TaskCurrentStatus);
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_operation_type", DbType.Int16, (short)info.TaskOperationType);
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_operation_json", DbType.String, info.TaskOperationJson);
            // Only the insert turns a null log into an empty string; the update methods bind
            // TaskDetailsLogJson as it is.
            DBCommandsHelper.AddParameterWithValue(cmd, "@task_details_log_json", DbType.String, info.TaskDetailsLogJson ?? string.Empty);
        }

        /// <summary>
        /// Opens a connection for this single insert and disposes it afterwards, with no
        /// transaction.
        /// </summary>
        public static void DoInsert(BackgroundTasksInfo info)
        {
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                DoInsert(conn, info);
            }
        }

        /// <summary>
        /// Uses the caller's connection without opening or closing it, and attaches the transaction
        /// only when one is passed.
        /// </summary>
        public static void DoInsert(IDbConnection conn, BackgroundTasksInfo info, IDbTransaction tr = null)
        {
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    // Produces "INSERT INTO BackgroundTasks (id, author_id, …) VALUES (@id,
                    // @author_id, …)" with the same column order on both sides.
                    cmd.CommandText = string.Format("INSERT INTO {0} ({1}) VALUES ({2})", TABLE_NAME, string.Join(", ", fileds), string.Join(", ", fileds.Select(x => "@" + x)));
                    AddAllParams(cmd, info);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the task with the given id, or null when no row matches.
        /// </summary>
        public static BackgroundTasksInfo GetById(Guid id)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = string.Format("SELECT * FROM {0} WHERE id=@id", TABLE_NAME);

                        DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, id);

                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            // Returns from inside the loop, so only the first row is parsed.
                            while (reader.Read())
                            {
                                return BackgroundTasksInfo.ParseItem(reader);
                            }
                        }
                    }
                }
                return null;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Resets every task in the Executing state to Waiting for all authors, stamping the last
        /// update with the current local time.
        /// </summary>
        public static void SetWaitingOnAllRunningTasks()
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = string.Format(@"
UPDATE {0} 
SET task_current_status = @task_current_status, task_date_last_update = @task_date_last_update 
WHERE task_current_status = @where_current_status", TABLE_NAME);

                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_current_status", DbType.Int16, (short)TaskCurrentStatusType.Waiting);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_last_update", DbType.DateTime, DateTime.Now);
                        // The WHERE clause needs its own parameter name because
                        // @task_current_status is already bound to the new Waiting value.
                        DBCommandsHelper.AddParameterWithValue(cmd, "@where_current_status", DbType.Int16, (short)TaskCurrentStatusType.Executing);

                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Writes status, last update time and log; the finish date is written only when info has
        /// one, so an existing finish date is never cleared here.
        /// </summary>
        public static void UpdateTaskStatusAndUpdateDate(BackgroundTasksInfo info)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        // {1} adds the finish date assignment only when the value is present, and
                        // the parameter is added under the same condition below; the two checks
                        // must stay in step.
                        cmd.CommandText = string.Format(@"
UPDATE {0} 
SET task_current_status = @task_current_status, task_date_last_update = @task_date_last_update, task_details_log_json = @task_details_log_json
{1}
WHERE id = @id", TABLE_NAME, info.TaskDateFinish.HasValue ? ", task_date_finish = @task_date_finish" : string.Empty);

                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_current_status", DbType.Int16, (short)info.TaskCurrentStatus);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_last_update", DbType.DateTime, info.TaskDateLastUpdate);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_details_log_json", DbType.String, info.TaskDetailsLogJson);

                        if (info.TaskDateFinish.HasValue)
                        {
                            DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_finish", DbType.DateTime, info.TaskDateFinish);
                        }

                        DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, info.Id);

                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Writes the operation JSON, last update time and log and leaves the status and finish
        /// date unchanged.
        /// </summary>
        public static void UpdateTaskOperationJsonAndUpdateDate(BackgroundTasksInfo info)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = string.Format(@"
UPDATE {0} 
SET task_operation_json = @task_operation_json, task_date_last_update = @task_date_last_update, task_details_log_json = @task_details_log_json
WHERE id = @id", TABLE_NAME);

                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_operation_json", DbType.String, info.TaskOperationJson);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_last_update", DbType.DateTime, info.TaskDateLastUpdate);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_details_log_json", DbType.String, info.TaskDetailsLogJson);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, info.Id);

                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Updates the operation JSON, status and log on the caller's connection and optional
        /// transaction. The finish date is set only when present, and the last update time comes
        /// from the clock rather than from info.
        /// </summary>
        public static void UpdateTaskInfo(BackgroundTasksInfo info, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    cmd.CommandText = string.Format(@"
UPDATE {0} 
SET task_operation_json = @task_operation_json, task_current_status = @task_current_status, task_date_last_update = @task_date_last_update , task_details_log_json = @task_details_log_json
{1}
WHERE id = @id", TABLE_NAME, info.TaskDateFinish.HasValue ? ", task_date_finish = @task_date_finish" : string.Empty);

                    DBCommandsHelper.AddParameterWithValue(cmd, "@task_operation_json", DbType.String, info.TaskOperationJson);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@task_current_status", DbType.Int16, (short)info.TaskCurrentStatus);
                    // Takes DateTime.Now, so info.TaskDateLastUpdate is ignored by this update.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_last_update", DbType.DateTime, DateTime.Now);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@task_details_log_json", DbType.String, info.TaskDetailsLogJson);
                    if (info.TaskDateFinish.HasValue)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@task_date_finish", DbType.DateTime, info.TaskDateFinish);
                    }

                    DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, info.Id);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Counts the author's tasks that pass the query's filter, wrapping any failure in an
        /// ApplicationException.
        /// </summary>
        public static long GetGetBackgroundTasksCount(
            QueryInfo<AllTasksInfo, AllTasksFilterModel> query,
            Guid authorId
        )
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        // GetFilterWhereText adds its parameters to cmd and returns text ending in
                        // "AND" or an empty string, giving either "WHERE task_operation_type =
                        // @task_operation_type AND author_id = @author_id" or "WHERE  author_id =
                        // @author_id".
                        cmd.CommandText = string.Format(@"
SELECT COUNT(*)
FROM {0}
WHERE {1} author_id = @author_id
", TABLE_NAME, GetFilterWhereText(cmd, query));

                        DBCommandsHelper.AddParameterWithValue(cmd, "@author_id", DbType.Guid, authorId);

                        // A null scalar is treated as a count of 0.
                        return Convert.ToInt64(cmd.ExecuteScalar() ?? 0);
                    }
                }

            }
            catch (Exception innerException)
            {
                throw new ApplicationException("Произошла ошибка", innerException);
            }
        }

        /// <summary>
        /// Builds the filter conditions and adds their parameters to the same command, so the
        /// returned text is only valid on that command.
        /// </summary>
        private static StringBuilder GetFilterWhere(
            IDbCommand cmd, 
            QueryInfo<AllTasksInfo, AllTasksFilterModel> query
        )
        {
            var sb = new StringBuilder();

            // None means no filter on the operation type.
            if (query.FilterModel.TaskNameFilter != TaskOperationType.None)
            {
                sb.AppendWithAnd("task_operation_type = @task_operation_type");
                DBCommandsHelper.AddParameterWithValue(cmd, "@task_operation_type", DbType.Int16, (short)query.FilterModel.TaskNameFilter);
            }

            return sb;
        }

        /// <summary>
        /// Tells whether any task, of any author, has one of the given statuses; a null or empty
        /// list returns false without querying.
        /// </summary>
        public static bool HaveBackgroundTasks(
            IDbConnection conn,
            params TaskCurrentStatusType[] statuses
        )
        {
            if (statuses == null || statuses.Length == 0)
            {
                return false;
            }
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    // Status codes are formatted as integers, so two statuses give
                    // "task_current_status IN (a, b)" with no parameters.
                    cmd.CommandText = string.Format(@"SELECT COUNT(*) FROM {0} WHERE task_current_status IN ({1})",
                        TABLE_NAME, string.Join(", ", statuses.Select(s => (int)s)));

                    return Convert.ToInt64(cmd.ExecuteScalar() ?? 0) > 0;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Builds the query for tasks to run: the author's Executing or Waiting tasks, with
        /// Executing ranked first and then the oldest start first, capped at limit rows (0 to 255
        /// as a byte). "MA" caps with TOP over a subquery; every other type uses LIMIT.
        /// </summary>
        private static string GetGetBackgroundTasksInfoCommandText(byte limit)
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
            {
                return string.Format(@"
SELECT TOP {0} * 
FROM (SELECT *
    FROM {1}
    WHERE task_current_status IN ({2}, {3}) 
    AND author_id = @author_id
    ORDER BY {4}, {5}
)",
                limit, // {0}
                TABLE_NAME, // {1}
                (int)TaskCurrentStatusType.Executing, // {2}
                (int)TaskCurrentStatusType.Waiting, // {3}
                GetOrderByTaskCurrentStatusForRunText(), // {4}
                ORDER_BY_TASK_DATE_START // {5}
                );
            }

            return string.Format(@"
SELECT *
FROM {0}
WHERE task_current_status IN ({1}, {2}) 
    AND author_id = @author_id
ORDER BY {3}, {4}
LIMIT {5}
",
                TABLE_NAME, // {0}
                (int)TaskCurrentStatusType.Executing, // {1}
                (int)TaskCurrentStatusType.Waiting, // {2}
                GetOrderByTaskCurrentStatusForRunText(), // {3}
                ORDER_BY_TASK_DATE_START, // {4}
                limit //{5}
                );
        }

        /// <summary>
        /// Opens its own connection and returns the selected tasks as a list in query order.
        /// </summary>
        public static List<BackgroundTasksInfo> GetBackgroundTasksInfoForRun(byte limit, Guid authorId)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = GetGetBackgroundTasksInfoCommandText(limit);

                        DBCommandsHelper.AddParameterWithValue(cmd, "@author_id", DbType.Guid, authorId);

                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            return BackgroundTasksInfo.GetItems(reader);
                        }
                    }
                }

            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns one page of the author's filtered tasks. A total of 0 returns an empty list
        /// without querying, and an offset beyond the total is reset to 0 on the caller's filter
        /// model.
        /// </summary>
        public static IEnumerable<BackgroundTasksInfo> GetBackgroundTasksInfo(
            QueryInfo<AllTasksInfo, AllTasksFilterModel> query,
            Guid authorId
        )
        {
            try
            {
                if (query.ItemsTotalCount == 0)
                {
                    return new List<BackgroundTasksInfo>();
                }

                // Example: total 15 and offset 20 resets to offset 0, so the first page is
                // returned; an offset equal to the total is kept and yields an empty page.
                if (query.ItemsTotalCount < query.FilterModel.Offset)
                {
                    query.FilterModel.Offset = 0;
                }


                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (IDbCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = GetBackgroundTasksInfoCommandText(cmd, query, authorId);

                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            return BackgroundTasksInfo.GetItems(reader);
                        }
                    }
                }

            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Builds the page query in three forms: LIMIT/OFFSET for "PG", a plain TOP when the offset
        /// is 0, and otherwise a TOP that skips the first Offset ids. All three sort by status
        /// rank, then newest start first.
        /// </summary>
        private static string GetBackgroundTasksInfoCommandText(
            IDbCommand cmd,
            QueryInfo<AllTasksInfo, AllTasksFilterModel> query,
            Guid authorId
        )
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "PG")
            {
                return string.Format(@"
SELECT *
FROM {0}
WHERE {1} {2}
ORDER BY {3}, {4}
LIMIT {5}
OFFSET {6}
",
                TABLE_NAME, // {0}
                GetFilterWhereText(cmd, query), // {1}
                AddParamInSQL(cmd, "author_id", DbType.Guid, authorId), // {2}
                GetOrderByTaskCurrentStatusText(), // {3}
                ORDER_BY_TASK_DATE_START_DESC, // {4}
                query.FilterModel.Limit, // {5}
                query.FilterModel.Offset // {6}
                );
            }

            // With no rows to skip, TOP alone gives the first page.
            if (query.FilterModel.Offset == 0)
            {
                return string.Format(@"
SELECT TOP {0} *
FROM (SELECT *
    FROM {1}
    WHERE {2} {3}
    ORDER BY {4}, {5}
)",
                query.FilterModel.Limit, // {0}
                TABLE_NAME, // {1}
                GetFilterWhereText(cmd, query), // {2}
                AddParamInSQL(cmd, "author_id", DbType.Guid, authorId), // {3}
                GetOrderByTaskCurrentStatusText(), // {4}
                ORDER_BY_TASK_DATE_START_DESC
                );
            }

            // Example: limit 10 and offset 20 gives an inner TOP 20 ids in the same order and an
            // outer TOP 10 of the remaining rows, which are rows 21–30. The inner query repeats
            // the filter, author condition and ordering so it excludes exactly the earlier pages.
            return string.Format(@"
SELECT TOP {0} *
FROM (SELECT *
    FROM {1}
    WHERE {2} {3}
    AND id NOT IN (
        SELECT TOP {4} id
        FROM {5}
        WHERE {6} {7}
        ORDER BY {8}, {9}
        )
    ORDER BY {10}, {11}
)",
                query.FilterModel.Limit, // {0}
                TABLE_NAME, // {1}
                GetFilterWhereText(cmd, query), // {2}
                AddParamInSQL(cmd, "author_id", DbType.Guid, authorId), // {3}
                query.FilterModel.Offset, // {4}
                TABLE_NAME, // {5}
                GetFilterWhereText(cmd, query), // {6}
                AddParamInSQL(cmd, "author_id", DbType.Guid, authorId), // {7}
                GetOrderByTaskCurrentStatusText(), // {8}
                ORDER_BY_TASK_DATE_START_DESC, // {9}
                GetOrderByTaskCurrentStatusText(), // {10}
                ORDER_BY_TASK_DATE_START_DESC // {11}
                );
        }

        private static string AddParamInSQL(IDbCommand cmd, string paramName, DbType dbType, object val, string aParamName = null)
        {
            string resultParamName = aParamName ?? "@" + paramName;

            DBCommandsHelper.AddParameterWithValue(cmd, resultParamName, dbType, val);

            return paramName + " = " + resultParamName;
        }

        /// <summary>
        /// Returns an empty string when there is no filter, or the conditions followed by " AND" so
        /// callers can place the result straight before the author condition.
        /// </summary>
        private static string GetFilterWhereText(
            IDbCommand cmd,
            QueryInfo<AllTasksInfo, AllTasksFilterModel> query
        )
        {
            var filterWhereText = GetFilterWhere(cmd, query);
            if (filterWhereText.Length <= 0) 
            {
                return string.Empty;
            }

            return string.Format("{0} AND", filterWhereText);
        }

        /// <summary>
        /// Ascending start order makes the run query take the oldest tasks first; descending start
        /// order makes listings show the newest first.
        /// </summary>
        private const string ORDER_BY_TASK_DATE_START = "task_date_start";
        private const string ORDER_BY_TASK_DATE_START_DESC = "task_date_start DESC";

        /// <summary>
        /// Ranks statuses for listing order: Executing 1, Waiting 2, Completed 3, Error 4, Pause 5,
        /// Canceled 6 and any other value 7. "MA" uses Switch with True as the catch-all; other
        /// types use CASE.
        /// </summary>
        private static string GetOrderByTaskCurrentStatusText()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
            {
                return string.Format(@"Switch(
task_current_status = {0}, 1,
task_current_status = {1}, 2,
task_current_status = {2}, 3,
task_current_status = {3}, 4,
task_current_status = {4}, 5,
task_current_status = {5}, 6,
True, 7)",
(int)TaskCurrentStatusType.Executing, // {0}
(int)TaskCurrentStatusType.Waiting, // {1}
(int)TaskCurrentStatusType.Completed, // {2}
(int)TaskCurrentStatusType.Error, // {3}
(int)TaskCurrentStatusType.Pause, // {4}
(int)TaskCurrentStatusType.Canceled // {5}
);
            }

            return string.Format(@"CASE task_current_status
    WHEN {0} THEN 1
    WHEN {1} THEN 2
    WHEN {2} THEN 3
    WHEN {3} THEN 4
    WHEN {4} THEN 5
    WHEN {5} THEN 6
    ELSE 7
END",
                (int)TaskCurrentStatusType.Executing, // {0}
                (int)TaskCurrentStatusType.Waiting, // {1}
                (int)TaskCurrentStatusType.Completed, // {2}
                (int)TaskCurrentStatusType.Error, // {3}
                (int)TaskCurrentStatusType.Pause, // {4}
                (int)TaskCurrentStatusType.Canceled // {5}
                );
        }

        /// <summary>
        /// Ranks Executing as 1, Waiting as 2 and any other status as 3, using Switch for "MA" and
        /// CASE otherwise.
        /// </summary>
        private static string GetOrderByTaskCurrentStatusForRunText()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
            {
                return string.Format(@"Switch(
task_current_status = {0}, 1,
task_current_status = {1}, 2,
True, 3)",
                (int)TaskCurrentStatusType.Executing, // {0}
                (int)TaskCurrentStatusType.Waiting // {1}
                );
            }

            return string.Format(@"CASE task_current_status
    WHEN {0} THEN 1
    WHEN {1} THEN 2
    ELSE 3
END",
                (int)TaskCurrentStatusType.Executing, // {0}
                (int)TaskCurrentStatusType.Waiting // {1}
                );
        }
    }

}
