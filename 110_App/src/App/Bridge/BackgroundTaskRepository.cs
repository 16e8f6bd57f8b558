/*
 * Reads and writes background task rows through ADO.NET commands whose SQL text comes from
 * StringTable fragments. Most methods open and dispose their own configured connection. The
 * "WithConnection" methods and HasTasksInStatuses instead run on a connection the caller supplies,
 * with an optional transaction. Paging, counting and by-type queries pick one of several SQL
 * templates depending on the configured connection type. They share helpers that build filter and
 * order clauses and add the matching command parameters as they go. Callers are expected to count
 * first: GetPagedBackgroundTasks reads ItemsTotalCount from the query it is given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using App.Resources;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Tabs;

namespace App.Bridge
{
    public class BackgroundTaskRepository
    {
        private const string TableName = "BackgroundTasks";
        private const string SortColumn = "task_date_start";
        private const string DefaultSort = "task_date_start DESC";
        /// <summary>
        /// Order matters: this list produces both the column list and the value placeholders of the
        /// INSERT, so it must stay in step with the 11 parameters added by AddTaskParameters.
        /// </summary>
        private static readonly IEnumerable<string> ColumnNames = new[] { StringTable.BEB(), StringTable.vu(), StringTable.bfM(), StringTable.bfg(), StringTable.bfm(), StringTable.bfN(), StringTable.bfn(), StringTable.bfO(), StringTable.bfo(), StringTable.bfP(), StringTable.bfp() };

        /// <summary>
        /// Adds one parameter per inserted column, so a column added to ColumnNames needs a
        /// parameter here too. Enum values are cast to short to match the Int16 parameter type.
        /// </summary>
        private static void AddTaskParameters(IDbCommand command, BackgroundTasksInfo task)
        {
            command.AddParameterWithValue(StringTable.LocalText644(), DbType.Guid, task.Id);
            command.AddParameterWithValue(StringTable.bFT(), DbType.Guid, task.AuthorId);
            command.AddParameterWithValue(StringTable.bFt(), DbType.Int32, task.TaskNumber);
            command.AddParameterWithValue(StringTable.bFU(), DbType.DateTime, task.TaskDateStart);
            // An unfinished task has no finish date, so DBNull is bound instead and the column is
            // stored as NULL.
            if (task.TaskDateFinish != null)
            {
                command.AddParameterWithValue(StringTable.bFu(), DbType.DateTime, task.TaskDateFinish);
            }
            else
            {
                command.AddParameterWithValue(StringTable.bFu(), DbType.DateTime, DBNull.Value);
            }
            command.AddParameterWithValue(StringTable.bFV(), DbType.DateTime, task.TaskDateLastUpdate);
            command.AddParameterWithValue(StringTable.bFv(), DbType.Int32, task.TaskPlannedCompletionTime);
            command.AddParameterWithValue(StringTable.bFW(), DbType.Int16, (short)task.TaskCurrentStatus);
            command.AddParameterWithValue(StringTable.bFw(), DbType.Int16, (short)task.TaskOperationType);
            command.AddParameterWithValue(StringTable.bFX(), DbType.String, task.TaskOperationJson);
            // A null details log is stored as an empty string rather than NULL.
            command.AddParameterWithValue(StringTable.bFx(), DbType.String, task.TaskDetailsLogJson ?? string.Empty);
        }

        /// <summary>
        /// Opens its own connection without a transaction and disposes it once the insert is done.
        /// </summary>
        public static void InsertBackgroundTask(BackgroundTasksInfo task)
        {
            using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                InsertBackgroundTaskWithConnection(connection, task, null);
            }
        }

        /// <summary>
        /// Uses the caller's connection and leaves opening and closing it to the caller. The
        /// command joins the transaction only when one is passed.
        /// </summary>
        public static void InsertBackgroundTaskWithConnection(IDbConnection connection, BackgroundTasksInfo task, IDbTransaction transaction = null)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    if (transaction != null) command.Transaction = transaction;
                    // The values list reuses ColumnNames, prefixing each column with
                    // StringTable.MX(), so each placeholder must match a parameter name added by
                    // AddTaskParameters.
                    command.CommandText = StringTable.bFY() + string.Join(StringTable.LocalText487(), ColumnNames) + StringTable.bFy() + string.Join(StringTable.LocalText487(), ColumnNames.Select(column => StringTable.MX() + column)) + StringTable.aB();
                    AddTaskParameters(command, task);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the first row parsed into a task, or null when no row matches the id.
        /// </summary>
        public static BackgroundTasksInfo GetBackgroundTaskById(Guid id)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = StringTable.bFZ();
                        command.AddParameterWithValue(StringTable.LocalText644(), DbType.Guid, id);
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Returning inside the loop means only the first row is ever read.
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
        /// Runs one statement that binds both the Started and the Waiting status codes and the
        /// current local time. Their roles are fixed by the statement text.
        /// </summary>
        public static void UpdateStaleTaskStatuses()
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = StringTable.bFz();
                        command.AddParameterWithValue(StringTable.bFW(), DbType.Int16, (short)TaskCurrentStatusType.Started);
                        command.AddParameterWithValue(StringTable.bFV(), DbType.DateTime, DateTime.Now);
                        command.AddParameterWithValue(StringTable.bfA(), DbType.Int16, (short)TaskCurrentStatusType.Waiting);
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Updates status, last-update time and details log, plus the finish date only when the
        /// task has one.
        /// </summary>
        public static void UpdateBackgroundTask(BackgroundTasksInfo task)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        // The finish-date fragment is added only when TaskDateFinish is set, and
                        // its parameter is added under the same condition below. The SQL text and
                        // the parameters therefore always agree.
                        command.CommandText = StringTable.bfa() + (task.TaskDateFinish != null ? StringTable.bfB() : string.Empty) + StringTable.bfb();
                        command.AddParameterWithValue(StringTable.bFW(), DbType.Int16, (short)task.TaskCurrentStatus);
                        command.AddParameterWithValue(StringTable.bFV(), DbType.DateTime, task.TaskDateLastUpdate);
                        // Unlike the insert, a null log is passed on as-is here.
                        command.AddParameterWithValue(StringTable.bFx(), DbType.String, task.TaskDetailsLogJson);
                        if (task.TaskDateFinish.HasValue)
                        {
                            command.AddParameterWithValue(StringTable.bFu(), DbType.DateTime, task.TaskDateFinish);
                        }

                        command.AddParameterWithValue(StringTable.LocalText644(), DbType.Guid, task.Id);
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Writes only the operation JSON, last-update time and details log for the task's id, and
        /// leaves status and finish date unchanged.
        /// </summary>
        public static void UpdateTaskOperation(BackgroundTasksInfo task)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = StringTable.bfC();
                        command.AddParameterWithValue(StringTable.bFX(), DbType.String, task.TaskOperationJson);
                        command.AddParameterWithValue(StringTable.bFV(), DbType.DateTime, task.TaskDateLastUpdate);
                        command.AddParameterWithValue(StringTable.bFx(), DbType.String, task.TaskDetailsLogJson);
                        command.AddParameterWithValue(StringTable.LocalText644(), DbType.Guid, task.Id);
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Like UpdateBackgroundTask, but it also writes the operation JSON and stamps the current
        /// local time instead of task.TaskDateLastUpdate. It runs on the caller's connection and
        /// optional transaction.
        /// </summary>
        public static void UpdateBackgroundTaskWithConnection(BackgroundTasksInfo task, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                using (var command = connection.CreateCommand())
                {
                    if (transaction != null) command.Transaction = transaction;
                    command.CommandText = StringTable.bfc() + (task.TaskDateFinish != null ? StringTable.bfB() : string.Empty) + StringTable.bfb();
                    command.AddParameterWithValue(StringTable.bFX(), DbType.String, task.TaskOperationJson);
                    command.AddParameterWithValue(StringTable.bFW(), DbType.Int16, (short)task.TaskCurrentStatus);
                    command.AddParameterWithValue(StringTable.bFV(), DbType.DateTime, DateTime.Now);
                    command.AddParameterWithValue(StringTable.bFx(), DbType.String, task.TaskDetailsLogJson);
                    if (task.TaskDateFinish.HasValue)
                    {
                        command.AddParameterWithValue(StringTable.bFu(), DbType.DateTime, task.TaskDateFinish);
                    }

                    command.AddParameterWithValue(StringTable.LocalText644(), DbType.Guid, task.Id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Counts the tasks of one author that match the query's filter. The total is meant to feed
        /// the paging query.
        /// </summary>
        public static long CountFilteredBackgroundTasks(QueryInfo<AllTasksInfo, AllTasksFilterModel> query, Guid authorId)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        // BuildFilterClause adds its own parameter while building the text, so the
                        // author parameter is added after it.
                        command.CommandText = StringTable.bfD() + BuildFilterClause(command, query) + StringTable.bfd();
                        command.AddParameterWithValue(StringTable.bFT(), DbType.Guid, authorId);
                        // A null scalar is treated as zero.
                        return Convert.ToInt64(command.ExecuteScalar() ?? 0);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is rethrown wrapped in an ApplicationException, with the original
                // exception kept as the inner exception.
                throw new ApplicationException(StringTable.bfE(), ex);
            }
        }

        /// <summary>
        /// The only filter is the task operation type. TaskOperationType.None means no filter,
        /// which leaves the builder empty.
        /// </summary>
        private static StringBuilder BuildFilterConditions(IDbCommand command, QueryInfo<AllTasksInfo, AllTasksFilterModel> query)
        {
            var conditions = new StringBuilder();
            if (query.FilterModel.TaskNameFilter != TaskOperationType.None)
            {
                StringBuilderExtensions.AppendWithSeparator(conditions, StringTable.bfe());
                command.AddParameterWithValue(StringTable.bFw(), DbType.Int16, (short)query.FilterModel.TaskNameFilter);
            }

            return conditions;
        }

        /// <summary>
        /// Returns false without touching the database when no statuses are given. Otherwise it
        /// returns true when the count returned is above zero.
        /// </summary>
        public static bool HasTasksInStatuses(IDbConnection connection, params TaskCurrentStatusType[] statuses)
        {
            if (statuses == null || statuses.Length == 0)
            {
                return false;
            }

            try
            {
                using (var command = connection.CreateCommand())
                {
                    // Status codes are written into the SQL as integers joined by the separator,
                    // not bound as parameters. For example, two statuses become their two numeric
                    // codes separated by StringTable.LocalText487().
                    command.CommandText = StringTable.bfF() + string.Join(StringTable.LocalText487(), statuses.Select(status => (int)status)) + StringTable.aB();
                    return Convert.ToInt64(command.ExecuteScalar() ?? 0) > 0;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// The byte task type is formatted straight into the text. The two templates take it at
        /// different positions: first argument in one, last in the other.
        /// </summary>
        private static string BuildTasksByTypeQuery(byte taskType)
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.H())
            {
                return string.Format(StringTable.bff(), taskType, StringTable.bfG(), 1, 2, BuildTypeOrderBy(), StringTable.bfg());
            }

            return string.Format(StringTable.bfH(), StringTable.bfG(), 1, 2, BuildTypeOrderBy(), StringTable.bfg(), taskType);
        }

        /// <summary>
        /// Only the author is a bound parameter; the type is already part of the SQL text from
        /// BuildTasksByTypeQuery.
        /// </summary>
        public static List<BackgroundTasksInfo> GetTasksByTypeAndAuthor(byte taskType, Guid authorId)
        {
            try
            {
                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = BuildTasksByTypeQuery(taskType);
                        command.AddParameterWithValue(StringTable.bFT(), DbType.Guid, authorId);
                        using (var reader = command.ExecuteReader())
                        {
                            // The items are read into the result before the reader and connection
                            // are disposed.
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

        public static IEnumerable<BackgroundTasksInfo> GetPagedBackgroundTasks(QueryInfo<AllTasksInfo, AllTasksFilterModel> query, Guid authorId)
        {
            try
            {
                // A zero total skips the database and returns an empty list.
                if (query.ItemsTotalCount == 0)
                {
                    return new List<BackgroundTasksInfo>();
                }

                // An offset beyond the total is reset to 0, and the caller's FilterModel is
                // changed with it. For example, total 15 with offset 20 becomes offset 0, while
                // offset 15 stays as it is.
                if (query.ItemsTotalCount < query.FilterModel.Offset)
                {
                    query.FilterModel.Offset = 0;
                }

                using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = BuildPagedQuery(command, query, authorId);
                        using (var reader = command.ExecuteReader())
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
        /// Picks one of three templates. One is used when the connection type equals
        /// StringTable.h(), with limit and offset passed last. Of the others, the offset-0 template
        /// takes only the limit. The remaining template repeats the filter and author condition,
        /// with the offset between them.
        /// </summary>
        private static string BuildPagedQuery(IDbCommand command, QueryInfo<AllTasksInfo, AllTasksFilterModel> query, Guid authorId)
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.h())
            {
                // Limit and offset are formatted into the SQL text, not bound as parameters.
                return string.Format(StringTable.bfh(), StringTable.bfG(), BuildFilterClause(command, query), AddParameterCondition(command, StringTable.vu(), DbType.Guid, authorId), BuildPagedOrderBy(), StringTable.bfI(), query.FilterModel.Limit, query.FilterModel.Offset);
            }

            if (query.FilterModel.Offset == 0)
            {
                return string.Format(StringTable.bfi(), query.FilterModel.Limit, StringTable.bfG(), BuildFilterClause(command, query), AddParameterCondition(command, StringTable.vu(), DbType.Guid, authorId), BuildPagedOrderBy(), StringTable.bfI());
            }

            return string.Format(StringTable.bfJ(), query.FilterModel.Limit, StringTable.bfG(), BuildFilterClause(command, query), AddParameterCondition(command, StringTable.vu(), DbType.Guid, authorId), query.FilterModel.Offset, StringTable.bfG(), BuildFilterClause(command, query), AddParameterCondition(command, StringTable.vu(), DbType.Guid, authorId), BuildPagedOrderBy(), StringTable.bfI(), BuildPagedOrderBy(), StringTable.bfI());
        }

        /// <summary>
        /// Adds a parameter and returns the matching condition text. Without an explicit name, the
        /// parameter is named StringTable.MX() followed by the column, so the condition reads
        /// column, operator fragment, then that name.
        /// </summary>
        private static string AddParameterCondition(IDbCommand command, string column, DbType type, object value, string parameterName = null)
        {
            var name = parameterName ?? StringTable.MX() + column;
            command.AddParameterWithValue(name, type, value);
            return column + StringTable.aUB() + name;
        }

        /// <summary>
        /// An empty condition set yields an empty string, so no filter text is inserted into the
        /// query templates.
        /// </summary>
        private static string BuildFilterClause(IDbCommand command, QueryInfo<AllTasksInfo, AllTasksFilterModel> query)
        {
            var conditions = BuildFilterConditions(command, query);
            if (conditions.Length <= 0)
            {
                return string.Empty;
            }

            return string.Format(StringTable.bfj(), conditions);
        }

        /// <summary>
        /// Chooses the order-by template by connection type and fills it with the numbers 1 to 6 as
        /// format arguments.
        /// </summary>
        private static string BuildPagedOrderBy()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.H())
            {
                return string.Format(StringTable.bfK(), 1, 2, 3, 4, 5, 6);
            }

            return string.Format(StringTable.bfk(), 1, 2, 3, 4, 5, 6);
        }

        /// <summary>
        /// Same approach as BuildPagedOrderBy, with two format arguments for the by-type query.
        /// </summary>
        private static string BuildTypeOrderBy()
        {
            if (DbConnectionUtils.GetConnectionTypeByConfig() == StringTable.H())
            {
                return string.Format(StringTable.bfL(), 1, 2);
            }

            return string.Format(StringTable.bfl(), 1, 2);
        }
    }
}
