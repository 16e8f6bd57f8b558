/*
 * Reads procedure rows joined with their debtor and procedure-type names, counts them, reads or
 * writes a procedure's submit message and date, and counts its MailOut rows. Each database-calling
 * public method opens its own connection from the stored connection string, has a private builder
 * make the command, runs it, and wraps any failure in an ApplicationException that keeps the
 * original as the inner exception. The list, offset-list and count builders share one where-clause
 * builder and one order-by builder, so a page of rows and the total count use the same filter. Row
 * readers map columns by name into ProcedureInfo or SubmitionInfo and leave NULL columns at their
 * defaults.
 */
namespace GARTARO.MonitoringProcedures.KommersantMessages.DAO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using System.Text.RegularExpressions;
    using GARTARO.DBHelpers;
    using GARTARO.MonitoringProcedures.KommersantMessages.Models;
    using GARTARO.MonitoringProcedures.Seed;
    using GARTARO.MonitoringProcedures.Seed.Enums;

    internal class MAKommersantMessagesDAO : IKommersantMessagesDAO
    {
        /// <summary>
        /// Connection string that every database-calling method opens a fresh connection with; a
        /// constructor sets it and nothing changes it afterwards.
        /// </summary>
        private string _connStr;

        /// <summary>
        /// Takes the connection string from configuration through DbConnectionUtils.
        /// </summary>
        public MAKommersantMessagesDAO()
        {
            _connStr = DbConnectionUtils.GetMAConnectionStringByConfig();
        }

        public MAKommersantMessagesDAO(string connStr)
        {
            _connStr = connStr;
        }

        /// <summary>
        /// Returns one page of matching rows. An Offset above zero switches to the skip-then-take
        /// command; an Offset of zero or below uses the plain TOP command, so the first page needs
        /// no subquery. Example: Limit 10 and Offset 0 give rows 1 to 10 in sort order.
        /// </summary>
        public List<ProcedureInfo> GetContent(KommersantMessagesQuery query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();
                    using (var cmd = (query.Offset > 0) ? GetOffsetListCommand(conn, query) : GetListCommand(conn, query))
                    {
                        var procedures = new List<ProcedureInfo>();
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var procedure = GetProcedureInfo(reader);
                                procedures.Add(procedure);
                            }
                        }

                        return procedures;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении списка процедур.", ex);
            }
        }

        /// <summary>
        /// Counts every row that matches the same filter as GetContent, with no TOP or ORDER BY, so
        /// the caller can size its paging. A missing or NULL scalar gives 0.
        /// </summary>
        public int GetProceduresCount(KommersantMessagesQuery query)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();
                    using (var cmd = GetProcedureCountCommand(conn, query))
                    {
                        var count = cmd.ExecuteScalar();
                        if (count == null || System.DBNull.Value.Equals(count))
                        {
                            return 0;
                        }

                        return (int)count;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при подсчете количества процедур.", ex);
            }
        }

        /// <summary>
        /// Reads one procedure's submit message and flag. If no row matches, the freshly built
        /// SubmitionInfo comes back with an empty Guid, a null message and a false flag. If several
        /// rows come back, each overwrites the last, so the final one wins.
        /// </summary>
        public SubmitionInfo GetSubmitionByManProcId(Guid manProcId)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();
                    using (var cmd = GetSubmitionCommand(conn, manProcId))
                    {
                        var submition = new SubmitionInfo();
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                submition = GetSubmitionInfo(reader);
                            }
                        }

                        return submition;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException($"Произошла ошибка при получении объявления по процедуре {manProcId}", ex);
            }
        }

        /// <summary>
        /// Writes the message and sets or clears the submit date for submition.ManProcId; an id
        /// that matches nothing updates no rows and raises no error.
        /// </summary>
        public void UpdateSubmition(SubmitionInfo submition)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();
                    using (var cmd = UpdateSubmitionCommand(conn, submition))
                    {
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException($"Произошла ошибка при обновлении объявления по процедуре {submition.ManProcId}", ex);
            }
        }

        /// <summary>
        /// Counts the MailOut rows tied to the procedure. Convert.ToInt32 accepts whatever integer
        /// type the provider returns for COUNT(*), and NULL becomes 0.
        /// </summary>
        public int GetMailOutCount(Guid manProcId)
        {
            try
            {
                using (var conn = DbConnectionUtils.GetMAConnection(_connStr))
                {
                    conn.Open();
                    using (var cmd = GetMailOutCountCommand(conn, manProcId))
                    {
                        var count = cmd.ExecuteScalar();
                        if (count == null || count == DBNull.Value) return 0;
                        return Convert.ToInt32(count);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException($"Произошла ошибка при получении количества исходящей корреспонденции по процедуре {manProcId}", ex);
            }
        }

        /// <summary>
        /// Builds the first-page query: TOP Limit over procedures joined to debtor and procedure
        /// type, filtered and ordered by the shared builders. The where builder adds its parameters
        /// to cmd as it goes, so it must receive the same command that will run.
        /// </summary>
        private IDbCommand GetListCommand(IDbConnection conn, KommersantMessagesQuery query)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();
            sqlQuery.AppendLine($"SELECT TOP {query.Limit}");
            sqlQuery.AppendLine("MP.manproc_id, D.[name], MP.procedure_id, P.shortname, MP.verdict_id, MP.submit_date, MP.closed");
            // In this nesting style each extra join needs its own level of parentheses; a third
            // join must wrap the first two, as GetOffsetListCommand does.
            sqlQuery.AppendLine("FROM (ManagerProcedure MP ");
            sqlQuery.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sqlQuery.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // Passing true makes the builder add the filter parameters to cmd while it writes the
            // clause.
            string whereClause = GetKommersantMessagesWhereClause(cmd, query, true);
            if (!string.IsNullOrEmpty(whereClause))
                sqlQuery.AppendLine("WHERE " + whereClause);

            string orderClause = GetKommersantMessagesOrderByClause(query);
            sqlQuery.AppendLine("ORDER BY " + orderClause);

            cmd.CommandText = sqlQuery.ToString();
            return cmd;
        }

        /// <summary>
        /// Builds a page after the first without a native OFFSET. The inner TOP Offset subquery
        /// picks the ids to skip, using the same filter and order, and the LEFT JOIN with
        /// MP2.manproc_id IS NULL keeps only rows outside that set, of which TOP Limit are taken.
        /// Example: Offset 20 and Limit 10 skip the first 20 ids and return rows 21 to 30. Both
        /// queries use the same ordering, so the skipped set is exactly the rows that come before
        /// the page.
        /// </summary>
        private IDbCommand GetOffsetListCommand(IDbConnection conn, KommersantMessagesQuery query)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();

            sqlQuery.AppendFormat("SELECT TOP {0} ", query.Limit).AppendLine();
            sqlQuery.AppendLine("MP.manproc_id, D.[name], MP.procedure_id, P.shortname, MP.verdict_id, MP.submit_date, MP.closed");
            sqlQuery.AppendLine("FROM ((ManagerProcedure MP ");
            sqlQuery.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sqlQuery.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id) ");
            sqlQuery.AppendLine("LEFT JOIN ( ");
            sqlQuery.AppendFormat("  SELECT TOP {0} MP.manproc_id ", query.Offset).AppendLine();
            sqlQuery.AppendLine("  FROM (ManagerProcedure MP ");
            sqlQuery.AppendLine("  INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sqlQuery.AppendLine("  INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            // This call adds the filter parameters to cmd. The outer clause below uses the same
            // parameter names, so it is built with false to keep them from being added twice.
            string offsetWhereClause = GetKommersantMessagesWhereClause(cmd, query, true);
            if (!string.IsNullOrEmpty(offsetWhereClause))
            {
                sqlQuery.AppendFormat("  WHERE {0} ", offsetWhereClause).AppendLine();
            }

            string offsetOrderClause = GetKommersantMessagesOrderByClause(query);
            sqlQuery.AppendFormat("  ORDER BY {0} ", offsetOrderClause).AppendLine();

            sqlQuery.AppendLine(") AS MP2 ");
            sqlQuery.AppendLine("ON MP2.manproc_id = MP.manproc_id ");

            string whereClause = GetKommersantMessagesWhereClause(cmd, query, false);
            if (!string.IsNullOrEmpty(whereClause))
            {
                // Because the join matches on manproc_id, MP2.manproc_id is NULL exactly for the
                // rows that are not in the skipped set.
                whereClause += " AND MP2.manproc_id IS NULL";
            }
            else
            {
                whereClause += "MP2.manproc_id IS NULL";
            }
            sqlQuery.AppendFormat("WHERE {0} ", whereClause).AppendLine();
            sqlQuery.AppendFormat("ORDER BY {0} ", offsetOrderClause).AppendLine();

            cmd.CommandText = sqlQuery.ToString();

            return cmd;
        }

        /// <summary>
        /// Counts with the same joins as the list commands because the name search refers to D and
        /// P columns.
        /// </summary>
        private IDbCommand GetProcedureCountCommand(IDbConnection conn, KommersantMessagesQuery query)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();
            sqlQuery.AppendLine("SELECT COUNT(*)");
            sqlQuery.AppendLine("FROM (ManagerProcedure MP ");
            sqlQuery.AppendLine("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
            sqlQuery.AppendLine("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");

            string whereClause = GetKommersantMessagesWhereClause(cmd, query, true);
            if (!string.IsNullOrEmpty(whereClause))
                sqlQuery.AppendLine("WHERE " + whereClause);

            cmd.CommandText = sqlQuery.ToString();
            return cmd;
        }

        private IDbCommand GetSubmitionCommand(IDbConnection conn, Guid manProcId)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();
            sqlQuery.AppendLine("SELECT manproc_id, submit_date, submit_message FROM ManagerProcedure");
            sqlQuery.AppendLine("WHERE manproc_id = @manproc_id");

            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);

            cmd.CommandText = sqlQuery.ToString();
            return cmd;
        }

        /// <summary>
        /// A set flag stamps submit_date with the local time of this save, and a cleared flag
        /// stores NULL. The message is written in both cases.
        /// </summary>
        private IDbCommand UpdateSubmitionCommand(IDbConnection conn, SubmitionInfo submition)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();
            sqlQuery.AppendLine("UPDATE ManagerProcedure");
            sqlQuery.AppendLine("SET submit_message = @message, submit_date = @date");
            sqlQuery.AppendLine("WHERE manproc_id = @id");

            DBCommandsHelper.AddParameterWithValue(cmd, "@message", DbType.String, submition.Message);
            // A procedure that is already submitted and is saved again gets a new submit_date in
            // place of its earlier one.
            if (submition.IsSubmited)
                DBCommandsHelper.AddParameterWithValue(cmd, "@date", DbType.DateTime, DateTime.Now);
            else
                DBCommandsHelper.AddParameterWithValue(cmd, "@date", DbType.DateTime, DBNull.Value);
            DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, submition.ManProcId);

            cmd.CommandText = sqlQuery.ToString();
            return cmd;
        }

        private IDbCommand GetMailOutCountCommand(IDbConnection conn, Guid manProcId)
        {
            var cmd = conn.CreateCommand();
            var sqlQuery = new StringBuilder();
            sqlQuery.AppendLine("SELECT COUNT(*)");
            sqlQuery.AppendLine("FROM MailOut");
            sqlQuery.AppendLine("WHERE manproc_id = @id");

            DBCommandsHelper.AddParameterWithValue(cmd, "@id", DbType.Guid, manProcId);

            cmd.CommandText = sqlQuery.ToString();
            return cmd;
        }

        /// <summary>
        /// Builds the shared WHERE text from the query's filters joined by AND, and when
        /// addCmdParameters is true adds a parameter for each placeholder it writes. Every filter
        /// is optional except the closing submit_date test, so the result is never empty. An AND is
        /// written only when sb already holds a condition.
        /// </summary>
        private string GetKommersantMessagesWhereClause(IDbCommand cmd, KommersantMessagesQuery query, bool addCmdParameters)
        {
            var sb = new StringBuilder();

            if (query.ManagerId.HasValue)
            {
                sb.Append("MP.manager_id = @manager_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manager_id", DbType.Guid, query.ManagerId.Value);
                }
            }

            // When no procedure type is chosen, four fixed type ids are excluded instead, each
            // through its own numbered parameter.
            if (query.ProcedureTypeId.HasValue)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id = @procedure_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_id", DbType.Guid, query.ProcedureTypeId.Value);
                }
            }
            else
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.procedure_id NOT IN (");
                var ignoredTypes = new Guid[] { Guid.Parse("00000001-0000-0000-0000-000000000000"), Guid.Parse("00000002-0000-0000-0000-000000000000"), Guid.Parse("00000003-0000-0000-0000-000000000000"), Guid.Parse("00000004-0000-0000-0000-000000000000") };
                // The loop writes @procedure_id0, @procedure_id1, @procedure_id2, @procedure_id3,
                // with a comma only between neighbours, before the list is closed.
                for (int i = 0; i < ignoredTypes.Length; i++)
                {
                    var paramName = string.Format(@"@procedure_id{0}", i);
                    sb.Append(paramName);
                    if (i + 1 < ignoredTypes.Length)
                    {
                        sb.Append(", ");
                    }

                    if (addCmdParameters)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, paramName, DbType.Guid, ignoredTypes[i]);
                    }
                }

                sb.Append(") ");
            }

            // Matches against debtor name and type short name joined as name, comma, space,
            // shortname, so one search text can hit either part or span both. A whitespace-only
            // search is ignored here, while the case-number filter below applies to any non-empty
            // text.
            if (!string.IsNullOrWhiteSpace(query.ProcedureNameSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("D.[name] & \", \" & P.shortname LIKE @procedure_name ");
                if (addCmdParameters)
                {
                    // FixLikeString escapes wildcards the user typed before the surrounding %
                    // signs are added, so only those outer % act as wildcards.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@procedure_name", DbType.String, string.Format(@"%{0}%", FixLikeString(query.ProcedureNameSearch)));
                }
            }

            if (!string.IsNullOrEmpty(query.CaseNumberSearch))
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.verdict_id LIKE @verdict_id ");
                if (addCmdParameters)
                {
                    DBCommandsHelper.AddParameterWithValue(cmd, "@verdict_id", DbType.String, string.Format(@"%{0}%", FixLikeString(query.CaseNumberSearch)));
                }
            }

            if (query.SubmitDateSearch.HasValue)
            {
                if (sb.Length > 0) sb.Append("AND ");
                // The upper bound is the next midnight, excluded, so the whole chosen day and
                // nothing of the next is covered.
                sb.Append("MP.submit_date >= @submit_date0 AND MP.submit_date < @submit_date1 ");
                if (addCmdParameters)
                {
                    // The time part is dropped so that the range starts at midnight of the chosen
                    // day.
                    DateTime date = query.SubmitDateSearch.Value.Date;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@submit_date0", DbType.Date, date);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@submit_date1", DbType.Date, date.AddDays(1));
                }
            }

            if (query.ShowProcedures != ProceduresCloseTypes.All)
            {
                if (sb.Length > 0) sb.Append("AND ");
                sb.Append("MP.closed = @closed ");
                // Closed filter: OnlyClosed gives true, any other value except
                // All gives false.
                bool closedValue = query.ShowProcedures == ProceduresCloseTypes.OnlyClosed;
                if (addCmdParameters) DBCommandsHelper.AddParameterWithValue(cmd, "@closed", DbType.Boolean, closedValue);
            }

            // ShowSubmitted chooses either the procedures with a submit date or those without one;
            // no setting shows both.
            if (sb.Length > 0) sb.Append("AND ");
            if (query.ShowSubmitted)
                sb.Append("MP.submit_date IS NOT NULL");
            else
                sb.Append("MP.submit_date IS NULL");
            return sb.ToString();
        }

        /// <summary>
        /// Sorts by the closed flag first, then by submit date when a direction is set, then by
        /// debtor name; SortOrder.None leaves the date out. Example: Descending gives "MP.closed
        /// DESC , MP.submit_date DESC, D.name ASC ".
        /// </summary>
        private string GetKommersantMessagesOrderByClause(KommersantMessagesQuery query)
        {
            var sb = new StringBuilder();

            sb.Append("MP.closed DESC ");
            if (query.SortBySubmitDate != SortOrder.None)
            {
                // Any value other than Ascending, with None already excluded above, gives DESC.
                var dir = query.SortBySubmitDate == SortOrder.Ascending ? "ASC" : "DESC";
                sb.Append(", MP.submit_date " + dir);
            }

            sb.Append(", D.name ASC ");

            return sb.ToString();
        }

        /// <summary>
        /// Escapes LIKE wildcards by putting them in brackets, e.g. "50%_a" becomes "50[%][_]a".
        /// Each special character is bracketed once. Null gives an empty string.
        /// </summary>
        private string FixLikeString(string likeString)
        {
            if (likeString is null) return "";
            // Brackets are escaped as well, because a bare [ would otherwise open a character
            // class in the LIKE pattern.
            likeString = Regex.Replace(likeString, @"[\[\]%_]", "[$0]");
            return likeString;
        }

        /// <summary>
        /// Maps each non-NULL column by its name, so column order in the SELECT does not matter and
        /// unknown columns are ignored; a NULL leaves the property at its default. D.[name] arrives
        /// as the column "name".
        /// </summary>
        private ProcedureInfo GetProcedureInfo(IDataReader reader)
        {
            var info = new ProcedureInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) continue;
                switch (reader.GetName(i))
                {
                    case "manproc_id":
                        info.ManprocId = reader.GetGuid(i);
                        break;
                    case "name":
                        info.DebtorName = reader.GetString(i);
                        break;
                    case "procedure_id":
                        info.ProcedureTypeId = reader.GetGuid(i);
                        break;
                    case "shortname":
                        info.ProcedureTypeName = reader.GetString(i);
                        break;
                    case "verdict_id":
                        info.CaseNumber = reader.GetString(i);
                        break;
                    case "submit_date":
                        info.SubmitDate = reader.GetDateTime(i);
                        break;
                    case "closed":
                        info.IsClosed = reader.GetBoolean(i);
                        break;
                }
            }
            return info;
        }

        /// <summary>
        /// Uses the same name-based mapping for the submission query. The date itself is not kept:
        /// a non-NULL submit_date sets IsSubmited unless it equals DateTime's default, and a NULL
        /// one leaves the flag false.
        /// </summary>
        public SubmitionInfo GetSubmitionInfo(IDataReader reader)
        {
            var submition = new SubmitionInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) continue;
                switch (reader.GetName(i))
                {
                    case "manproc_id":
                        submition.ManProcId = reader.GetGuid(i);
                        break;
                    case "submit_message":
                        submition.Message = reader.GetString(i);
                        break;
                    case "submit_date":
                        var date = reader.GetDateTime(i);
                        submition.IsSubmited = date != default(DateTime);
                        break;
                }
            }
            return submition;
        }
    }
}
