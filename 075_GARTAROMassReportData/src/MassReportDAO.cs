/*
 * Reads and writes rows of the Report table for a quarterly mass report page. Most reads join each
 * manager procedure to its debtor, its ProcedureList entry, the Report row for a period and the
 * author's login, and map every row through GetReportFromReader, which also derives the debtor
 * short name and the last change date. Each caller then sets IsTooEarly from the period end.
 * Writes go through CreateOrUpdate, which checks for a row keyed by manproc id and period end
 * before choosing Update or Create. Any transaction passed in is attached to every command of that
 * call. SQL dialects are switched by isPG (quoting, LIMIT/TOP, LOWER/LCASE, NULLS ordering), or by
 * the configured connection type for inlined id lists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using log4net;
using OBVEVO.Common;
using OBVEVO.Domain.MassReport;
using OBVEVO.SharpUtils;

namespace GARTARO.MassReport.Data
{
    using MassReport = OBVEVO.Domain.MassReport;

    /// <summary>
    /// Uses _conn, _dbParamExtension and isPG, none of which are declared here, so they come from
    /// BaseDAO. Instance methods build every command on _conn. The static methods take a connection
    /// from the caller and bind their parameters without _dbParamExtension.
    /// </summary>
    public class MassReportDAO : BaseDAO
    {
        #region Fields

        public const string TABLE_NAME = "Report";
        public IDbCommand SelectDefault;

        /// <summary>
        /// Base of GetReportsByFilters. It has no WHERE or ORDER BY; PrepareWhereCondition and
        /// PrepareOrderCondition supply those. Report rows are joined through a subquery limited to
        /// periods inside the quarter, and the join is a LEFT JOIN. As a result, a procedure with
        /// no report in that quarter still yields one row, with every R column null. Unlike the
        /// other selects, this one also returns D.name, which the search filter matches against.
        /// </summary>
        private const string SELECT_WITHOUT_CONDITIONS = @"SELECT MP.manager_id,  MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id,D.name, D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name, R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN (SELECT * FROM Report WHERE period_start_date >= @quarterStart AND period_end_date <= @quarterEnd) R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id ";

        /// <summary>
        /// Запрос для одной процедуры за квартал
        /// (В запросе {} обязательно для МА, постгрес же это право трактует как строку, нужно убрать)
        /// </summary>
        private const string SELECT_SINGLE_REPORT_PG = @"SELECT MP.manager_id,  MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id,D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name, R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN (SELECT * FROM Report WHERE period_start_date >= @quarterStart AND period_end_date <= @quarterEnd) R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id WHERE MP.procedure_id IN ('00000009-0000-0000-0000-000000000000', '0000000A-0000-0000-0000-000000000000', '0000000B-0000-0000-0000-000000000000') AND Not MP.closed AND D.category is not null AND D.category <> '' AND MP.manproc_id = @manprocId ORDER BY D.last_name";

        /// <summary>
        /// Запрос для одной процедуры за квартал
        /// (В запросе {} обязательно для МА, постгрес же это право трактует как строку, нужно убрать)
        /// </summary>
        private const string SELECT_SINGLE_REPORT_MA = @"SELECT MP.manager_id,  MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id,D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name, R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN (SELECT * FROM Report WHERE period_start_date >= @quarterStart AND period_end_date <= @quarterEnd) R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id WHERE MP.procedure_id IN ({00000009-0000-0000-0000-000000000000}, {0000000A-0000-0000-0000-000000000000}, {0000000B-0000-0000-0000-000000000000}) AND Not MP.closed AND D.category is not null AND D.category <> '' AND MP.manproc_id = @manprocId ORDER BY D.last_name";

        /// <summary>
        /// Used by GetReportsByQuarter when no manager is given. It keeps only open procedures of
        /// the three listed procedure ids whose debtor category is neither null nor empty, and
        /// sorts them by debtor last name. The GUIDs are written as quoted literals, and this text
        /// is used whatever the value of isPG.
        /// </summary>
        private const string SELECT_DEFAULT_ENT = @"SELECT MP.manager_id,  MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id,D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name, R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN (SELECT * FROM Report WHERE period_start_date >= @quarterStart AND period_end_date <= @quarterEnd) R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id WHERE MP.procedure_id IN ('00000009-0000-0000-0000-000000000000', '0000000A-0000-0000-0000-000000000000', '0000000B-0000-0000-0000-000000000000') AND Not MP.closed AND D.category is not null AND D.category <> ''ORDER BY D.last_name";

        private const string SELECT_DEFAULT_PRO = @"SELECT MP.manager_id,  MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id, D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name, R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN (SELECT * FROM Report WHERE period_start_date >= @quarterStart AND period_end_date <= @quarterEnd) R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id WHERE MP.procedure_id IN ('00000009-0000-0000-0000-000000000000', '0000000A-0000-0000-0000-000000000000', '0000000B-0000-0000-0000-000000000000') AND Not MP.closed AND D.category is not null AND D.category <> '' AND MP.manager_id = @managerId ORDER BY D.last_name";

        /// <summary>
        /// Reads every manager with no filter. GetManagerFromReader maps the rows by column name.
        /// </summary>
        private const string SELECT_ALL_MANAGERS = @"SELECT manager_id, firstname, lastname, middlename FROM Manager";

        /// <summary>
        /// Joins Report directly, not through a quarter subquery. The WHERE clause tests
        /// R.manproc_id and R.period_end_date, so a procedure with no Report row for that exact
        /// period end yields no row at all, rather than a row with null report columns.
        /// </summary>
        private const string SELECT_BY_CUSTOM_KEY = @"SELECT MP.manager_id, MP.manproc_id as main_manproc_id, PL.shortname, PL.procedure_id,D.inn, D.first_name, D.last_name, D.middle_name, UL.login as author_name,  R.* FROM (((ManagerProcedure as MP LEFT JOIN Deptor as D on D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList as PL on PL.procedure_id = MP.procedure_id) LEFT JOIN Report R ON R.manproc_id = MP.manproc_id) LEFT JOIN UserList as UL on UL.user_id = R.user_id WHERE MP.procedure_id IN ('00000009-0000-0000-0000-000000000000', '0000000A-0000-0000-0000-000000000000', '0000000B-0000-0000-0000-000000000000') AND Not MP.closed AND D.category is not null AND D.category <> '' AND (R.manproc_id = @manProcId AND R.period_end_date = @periodEnd)";

        /// <summary>
        /// Returns the manproc id of every Report row with that period end, whatever its status.
        /// GetGuidsWithRecordInReportTable reads column 0 of each row as a Guid.
        /// </summary>
        private const string SELECT_ALL_MANAGER_PROCEDURE_IDS = "SELECT manproc_id FROM report WHERE period_end_date = @period_end";

        /// <summary>
        /// Existence check used by IsExist when isPG is false. TOP 1 stops after the first match,
        /// because IsExist only needs to know that some row exists.
        /// </summary>
        private const string CHECK_FOR_EXISTENCE_MA = "SELECT TOP 1 * FROM Report WHERE manproc_id=@manproc_id AND period_end_date = @period_end";

        /// <summary>
        /// PostgreSQL form of the same existence check, with LIMIT 1 in place of TOP 1.
        /// </summary>
        private const string CHECK_FOR_EXISTENCE_PG = "SELECT * FROM Report WHERE manproc_id=@manproc_id AND period_end_date = @period_end LIMIT 1";

        /// <summary>
        /// Lists fifteen columns, and Create binds a parameter of the same name for each one.
        /// report_id is not in the list. GetReportFromReader reads it back as an Int32 when a row
        /// is selected.
        /// </summary>
        private const string INSERT =
            "INSERT INTO Report(manproc_id, user_id, period_start_date, period_end_date, status, stored_date,"
          + " ready_date, approve_date, sent_date, creditor_sent_date, "
          + " file_name, has_manager_sign, attachments, report_date, is_added_in_background_task)"
          + " VALUES (@manproc_id, @user_id, @period_start_date, @period_end_date, @status, @stored_date,"
          + " @ready_date, @approve_date, @sent_date, @creditor_sent_date, @file_name, @has_manager_sign, @attachments, @report_date, @is_added_in_background_task)";

        private const string UPDATE =
            "UPDATE Report SET user_id=@userId, status = @status, stored_date=@storedDate, ready_date=@readyDate,"
          + " approve_date= @approveDate, sent_date = @sentDate, creditor_sent_date = @creditorSentDate, "
          + "file_name = @fileName, has_manager_sign = @hasManagerSign, "
          + " attachments = @attachments, report_date = @report_date, is_added_in_background_task = @is_added_in_background_task"
          + " WHERE manproc_id=@manProcId AND period_end_date = @periodEnd";

        /// <summary>
        /// Deletes the row for the manproc id and period end pair whatever its status. Delete binds
        /// both values from the report.
        /// </summary>
        private const string DELETE = "DELETE FROM Report WHERE manproc_id = @manProcId AND period_end_date = @periodEnd";

        /// <summary>
        /// Deletes the pair only when its status also matches. The DeleteByStatus overload that
        /// takes one id passes the status as a decimal string.
        /// </summary>
        private const string DELETE_BY_STATUS = "DELETE FROM Report WHERE manproc_id = @manProcId AND period_end_date = @periodEnd AND status = @status";

        /// <summary>
        /// Resets only the background task flag on one row and leaves every other column as it is.
        /// </summary>
        private const string CLEAR_BACKGROUND_TASKS_MARK = "UPDATE Report SET is_added_in_background_task = FALSE WHERE manproc_id = @manProcId AND period_end_date = @periodEnd";

        private readonly ILog _log = LogManager.GetLogger(typeof(MassReportDAO));

        #endregion

        /// <summary>
        /// Passes the connection on to BaseDAO. No command is run here.
        /// </summary>
        public MassReportDAO(IDbConnection conn) : base(conn)
        {
        }

        /// <summary>
        /// Returns null when no row matches. If several rows match, the loop keeps overwriting, so
        /// the last row read wins. IsTooEarly comes from endDate through the IsDeadline extension.
        /// Any failure is logged, then rethrown unchanged by throw;, not wrapped.
        /// </summary>
        public MassReport.Report GetByCustomKey(Guid manProcId, DateTime endDate)
        {
            try
            {
                MassReport.Report report = null;
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = SELECT_BY_CUSTOM_KEY;
                    cmd.AddParameterWithValue("@manProcId", DbType.Guid, manProcId, _dbParamExtension);
                    cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, endDate, _dbParamExtension);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            report = GetReportFromReader(reader);
                            report.IsTooEarly = endDate.IsDeadline();
                        }
                    }
                }
                return report;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при попытке получить данных очтета по manProcId", ex);
                throw;
            }
        }

        /// <summary>
        /// Same query and mapping as the instance overload, but on the caller's connection, without
        /// _dbParamExtension, logging or a catch. Errors reach the caller as raised by the
        /// provider.
        /// </summary>
        public static MassReport.Report GetByCustomKey(IDbConnection conn, Guid manProcId, DateTime endDate)
        {
            MassReport.Report report = null;
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = SELECT_BY_CUSTOM_KEY;
                cmd.AddParameterWithValue("@manProcId", DbType.Guid, manProcId);
                cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, endDate);
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        report = GetReportFromReader(reader);
                        report.IsTooEarly = endDate.IsDeadline();
                    }
                }
            }
            return report;
        }

        /// <summary>
        /// Метод для получения отчета без статуса
        /// </summary>
        public MassReport.Report GetReportWithoutStatus(Guid manProcId, MassReport.Quarter quarter)
        {
            // Returns null if the procedure is closed, is not one of the three listed procedure
            // ids, or has a debtor with no category. If the procedure passes these filters but has
            // no report inside the quarter, the LEFT JOIN still returns a row. That row becomes a
            // Report with only procedure and debtor fields set.
            try
            {
                MassReport.Report report = null;
                using (var cmd = this._conn.CreateCommand())
                {
                    // The MA text writes the GUID literals in braces and the PG text writes them
                    // in quotes. Sending one dialect's literals to the other database would fail
                    // or not match.
                    cmd.CommandText = this.isPG ? SELECT_SINGLE_REPORT_PG : SELECT_SINGLE_REPORT_MA;
                    cmd.AddParameterWithValue("@quarterStart", DbType.DateTime, quarter.StartDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@quarterEnd", DbType.DateTime, quarter.EndDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@manprocId", DbType.Guid, manProcId, _dbParamExtension);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            report = GetReportFromReader(reader);
                            // IsTooEarly depends only on the end of the requested quarter, not on
                            // any date stored in the row.
                            report.IsTooEarly = quarter.EndDate.IsDeadline();
                        }
                    }
                }
                return report;
            }
            catch (Exception ex)
            {
                this._log.Error("Произошла ошибка при попытке получить данные по отчету без статуса", ex);
                throw;
            }
        }

        /// <summary>
        ///  Метод для получения списка кварталов, с которыми будет работать страница массовой генерации.
        ///  Берем прошедшие кварталы текущего года и кварталы двух предыдущих лет.
        /// </summary>
        public List<MassReport.Quarter> GetQuartersList()
        {
            // Puts together three blocks: past quarters of the current year, all quarters of the
            // previous year, then all quarters of the year before that. Reverse is called on each
            // block before it is appended. If the helpers return quarters oldest first, the list
            // therefore runs newest to oldest. In the third quarter of year Y that gives Q2 Y, Q1
            // Y, Q4 to Q1 of Y-1, then Q4 to Q1 of Y-2.
            var currentDate = DateTime.Now;
            var list = new List<MassReport.Quarter>();
            var previousQuarters = currentDate.GetPastQuartersForCurrentDate();
            var yearQuarters = QuarterHelper.GetQuartersForYear(currentDate.Year - 1);
            var previousYearQuarters = QuarterHelper.GetQuartersForYear(currentDate.Year - 2);
            previousQuarters.Reverse();
            yearQuarters.Reverse();
            previousYearQuarters.Reverse();
            list.AddRange(previousQuarters);
            list.AddRange(yearQuarters);
            list.AddRange(previousYearQuarters);
            return list;
        }

        /// <summary>
        /// Метод для получения списка отчетов, при условии, что <paramref name="managerId"/> не задан (дефолтный, Empty)
        /// Метод для получения списка отчетов фильтрованных по менеджеру и по выбранному кварталу
        /// </summary>
        /// <param name="quarter">Квартал за который ищем отчеты</param>
        /// <param name="managerId">Выбранный менеджер по кторому фильтруем</param>
        /// <returns>Возвращает список отчетов</returns>
        public List<MassReport.Report> GetReportsByQuarter(MassReport.Quarter quarter, Guid managerId = default)
        {
            // managerId equal to Guid.Empty (the default) selects the query for all managers. Any
            // other value selects the query filtered by manager. Failures are logged and wrapped
            // in MassReportDAOException.
            try
            {
                var reports = new List<MassReport.Report>();
                var defaultSearch = managerId == default;
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = defaultSearch ? SELECT_DEFAULT_ENT : SELECT_DEFAULT_PRO;
                    cmd.AddParameterWithValue("@quarterStart", DbType.DateTime, quarter.StartDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@quarterEnd", DbType.DateTime, quarter.EndDate, _dbParamExtension);
                    // @managerId is added only for the filtered query, so the parameters on the
                    // command match the placeholders in its text.
                    if (!defaultSearch)
                    {
                        cmd.AddParameterWithValue("@managerId", DbType.Guid, managerId, _dbParamExtension);
                    }
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var report = GetReportFromReader(reader);
                            // Every report in the list gets the same IsTooEarly value, because it
                            // depends only on quarter.EndDate.
                            report.IsTooEarly = quarter.EndDate.IsDeadline();
                            reports.Add(report);
                        }
                    }
                }
                return reports;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при поиске отчетов за квартал", ex);
                throw new MassReportDAOException("Ошибка при поиске отчетов за квартал", ex);
            }
        }

        /// <summary>
        /// Has no try/catch, so provider errors propagate unwrapped. The quarter parameters are
        /// added first. PrepareWhereCondition then adds its own parameters to the same command, and
        /// CommandText is set only after both conditions have been built.
        /// </summary>
        public List<MassReport.Report> GetReportsByFilters(MassReportFiltering filters)
        {
            var result = new List<MassReport.Report>();
            using (var cmd = _conn.CreateCommand())
            {
                cmd.AddParameterWithValue("@quarterStart", DbType.DateTime, filters.Quarter.StartDate, _dbParamExtension);
                cmd.AddParameterWithValue("@quarterEnd", DbType.DateTime, filters.Quarter.EndDate, _dbParamExtension);

                var whereCondition = PrepareWhereCondition(cmd, filters);
                var orderCondition = PrepareOrderCondition(filters);

                // Newlines separate the base SELECT, the WHERE and the ORDER BY. For example:
                // "...R.user_id \nWHERE ... \nORDER BY D.last_name".
                cmd.CommandText = $"{SELECT_WITHOUT_CONDITIONS}\n{whereCondition}\n{orderCondition}";
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var read = GetReportFromReader(reader);
                        read.IsTooEarly = filters.Quarter.EndDate.IsDeadline();
                        result.Add(read);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the full WHERE text and, as a side effect, adds a parameter to cmd for every
        /// placeholder it emits. The optional filters are joined with AND and appended after the
        /// fixed procedure, open-procedure and category conditions.
        /// </summary>
        private string PrepareWhereCondition(IDbCommand cmd, MassReportFiltering filters)
        {
            var emptyUserGuid = Guid.Parse("00000000-0000-0000-0000-000000000001");
            var condition = new StringBuilder();
            // The manager filter is skipped both for Guid.Empty and for the Guid parsed just
            // above. Either value therefore returns every manager's procedures.
            if (filters.ManagerId != default && !emptyUserGuid.Equals(filters.ManagerId))
            {
                condition.Append(" MP.manager_id = @manager_id ");
                cmd.AddParameterWithValue("@manager_id", DbType.Guid, filters.ManagerId, _dbParamExtension);
            }

            // A null StatusFilter means no status condition. ReportStatus.None becomes "R.status
            // is null", which, through the LEFT JOIN, matches procedures with no report in the
            // quarter. Any other value is bound as the decimal text of its integer, so a status
            // whose value is 3 binds "3".
            if (filters.StatusFilter != null)
            {
                // The optional pieces are joined with "AND " only when text is already present, so
                // the first piece never begins with AND.
                if (condition.Length > 0)
                {
                    condition.Append("AND ");
                }

                if (filters.StatusFilter == MassReport.ReportStatus.None)
                {
                    condition.Append("R.status is null ");
                }
                else
                {
                    var statusValue = (int)filters.StatusFilter;
                    condition.Append("R.status = @status ");
                    cmd.AddParameterWithValue("@status", DbType.String, statusValue.ToString(), _dbParamExtension);
                }
            }

            if (!string.IsNullOrWhiteSpace(filters.SearchQuery))
            {
                if (condition.Length > 0)
                {
                    condition.Append("AND ");
                }

                // The search text is lowercased and wrapped in %, so "Ivan" becomes "%ivan%". The
                // same pattern is bound three times. Login and debtor name are lowercased in SQL
                // (LOWER on PG, LCASE otherwise), but INN is compared as stored. % or _ typed by
                // the user act as wildcards. Text made only of whitespace adds no condition.
                var searchQuery = "%" + filters.SearchQuery.ToLower() + "%";
                var prefix = isPG ? "LOWER" : "LCASE";
                condition.Append($"({prefix}(UL.login) LIKE @search_login OR D.inn LIKE @search_inn OR {prefix}(D.name) LIKE @search_name)");
                cmd.AddParameterWithValue("@search_login", DbType.String, searchQuery, _dbParamExtension);
                cmd.AddParameterWithValue("@search_inn", DbType.String, searchQuery, _dbParamExtension);
                cmd.AddParameterWithValue("@search_name", DbType.String, searchQuery, _dbParamExtension);
            }

            // The same fixed conditions as the constant queries, written with quoted GUID
            // literals.
            var whereCondition = $"WHERE MP.procedure_id IN ('00000009-0000-0000-0000-000000000000', '0000000A-0000-0000-0000-000000000000', '0000000B-0000-0000-0000-000000000000') AND Not MP.closed AND D.category is not null AND D.category <> ''";

            // With a manager and status None the result is "WHERE ... AND  MP.manager_id =
            // @manager_id AND R.status is null ". With no optional filter it is the fixed
            // condition alone.
            return condition.Length > 0 ? $"{whereCondition} AND {condition}" : whereCondition;
        }

        /// <summary>
        /// Sorts by status first, then by period end, and always ends with D.last_name as the final
        /// key. NULLS FIRST or NULLS LAST is appended only when isPG is true, so the other dialect
        /// gets a plain ASC or DESC.
        /// </summary>
        private string PrepareOrderCondition(MassReportFiltering filters)
        {
            var condition = new StringBuilder();
            if (filters.SortStatusMode != SortMode.None)
            {
                // For status, ascending puts null statuses (no report) first and descending puts
                // them last. With status Descending and no period sort on PG, the result is "ORDER
                // BY R.status DESC NULLS LAST, D.last_name".
                var sortMod = filters.SortStatusMode == SortMode.Descending ? "DESC" : "ASC";
                var nullPlacing = MassReport.SortMode.Ascending == filters.SortStatusMode ? "NULLS FIRST" : "NULLS LAST";
                condition.Append("R.status " + sortMod);
                if (isPG)
                {
                    condition.Append(" " + nullPlacing);
                }
            }

            if (filters.SortPeriodMode != SortMode.None)
            {
                // A comma goes in only when a status key was written, so the period key is either
                // the first key or follows the status key.
                if (condition.Length > 0)
                {
                    condition.Append(", ");
                }

                var sortMod = filters.SortPeriodMode == SortMode.Descending ? "DESC" : "ASC";
                var nullPlacing = SortMode.Ascending == filters.SortStatusMode ? "NULLS FIRST" : "NULLS LAST";
                condition.Append("R.period_end_date " + sortMod);
                if (isPG)
                {
                    condition.Append(" " + nullPlacing);
                }
            }

            var sortDefault = "D.last_name";
            // When neither sort is requested, only the debtor last name orders the rows.
            return condition.Length > 0
                ? $"ORDER BY {condition}, {sortDefault}"
                : "ORDER BY " + sortDefault;
        }

        /// <summary>
        /// Метод для получения списка всех АУ
        /// </summary>
        /// <returns>Возвращает список менеджеров АУ</returns>
        public List<ManagerShortInfo> GetManagerList()
        {
            // Returns every manager with no filter. Failures are logged and wrapped in
            // MassReportDAOException.
            try
            {
                var managers = new List<ManagerShortInfo>();
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = SELECT_ALL_MANAGERS;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var manager = GetManagerFromReader(reader);
                            managers.Add(manager);
                        }
                    }
                }
                return managers;
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при поиске всех АУ", ex);
                throw new MassReportDAOException("Ошибка при поиске всех АУ", ex);
            }
        }

        /// <summary>
        /// Метод для создания отчета или обновления уже существующего отчета за тот же период
        /// </summary>
        public void CreateOrUpdate(MassReport.Report report, Guid userId, IDbTransaction transaction = null)
        {
            // A report with no period end is filed under the quarter that contains the current
            // date. The same date is used for the existence check and for the Update key; Create
            // still binds report.PeriodEndDate.
            var periodEndDate = report.PeriodEndDate ?? QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate;
            // The existence check and the write run as separate commands. Passing a transaction
            // puts both of them in it. Update targets the row just found, and Create inserts a new
            // one.
            if (IsExist(report.ManProcId, periodEndDate, transaction))
            {
                Update(report, userId, transaction);
                return;
            }
            Create(report, userId, transaction);
        }

        /// <summary>
        /// ExecuteScalar returns the first column of the first row, or null when no row exists, so
        /// any matching row counts as existing. CreateOrUpdate always passes a non-null date here.
        /// </summary>
        private bool IsExist(Guid manProcId, DateTime? finalDate, IDbTransaction transaction = null)
        {
            try
            {
                using (var command = _conn.CreateCommand())
                {
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }

                    // The query text is chosen by isPG because the row-limiting syntax differs
                    // between the two dialects.
                    command.CommandText = isPG ? CHECK_FOR_EXISTENCE_PG : CHECK_FOR_EXISTENCE_MA;

                    command.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
                    command.AddParameterWithValue("@period_end", DbType.DateTime, finalDate,
                        _dbParamExtension);

                    return command.ExecuteScalar() != null;
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при проверке на существования отчета", ex);
                throw new MassReportDAOException("Ошибка при проверке на существования отчета", ex);
            }
        }

        /// <summary>
        /// Binds report.PeriodEndDate as it is, not the current-quarter fallback that
        /// CreateOrUpdate uses for the existence check. The user id stored comes from the caller,
        /// not from the report. Failures are logged and wrapped.
        /// </summary>
        private void Create(MassReport.Report report, Guid userId, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    if (transaction != null)
                    {
                        cmd.Transaction = transaction;
                    }

                    cmd.CommandText = INSERT;
                    // The status is written as its integer value. GetReportFromReader parses it
                    // back from text with Enum.Parse.
                    int statusValue = (int)report.Status;
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, report.ManProcId, _dbParamExtension);
                    cmd.AddParameterWithValue("@user_id", DbType.Guid, userId, _dbParamExtension);
                    cmd.AddParameterWithValue("@period_start_date", DbType.DateTime, report.PeriodStartDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@period_end_date", DbType.DateTime, report.PeriodEndDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@status", DbType.Int32, statusValue, _dbParamExtension);
                    // Each nullable date is bound either with its value or with DBNull.Value. The
                    // missing case is therefore sent as an explicit database null.
                    if (report.StoredDate != null)
                    {
                        cmd.AddParameterWithValue("@stored_date", DbType.DateTime, report.StoredDate.Value, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@stored_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.ReadyDate != null)
                    {
                        cmd.AddParameterWithValue("@ready_date", DbType.DateTime, report.ReadyDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@ready_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.ApproveDate != null)
                    {
                        cmd.AddParameterWithValue("@approve_date", DbType.DateTime, report.ApproveDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@approve_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.SentDate != null)
                    {
                        cmd.AddParameterWithValue("@sent_date", DbType.DateTime, report.SentDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@sent_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.CreditorSentDate != null)
                    {
                        cmd.AddParameterWithValue("@creditor_sent_date", DbType.DateTime, report.CreditorSentDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@creditor_sent_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    cmd.AddParameterWithValue("@file_name", DbType.String, report.FileName, _dbParamExtension);
                    cmd.AddParameterWithValue("@has_manager_sign", DbType.Boolean, report.HasManagerSign, _dbParamExtension);
                    cmd.AddParameterWithValue("@attachments", DbType.String, report.AttachmentsJson, _dbParamExtension);
                    if (report.ReportDate != null)
                    {
                        cmd.AddParameterWithValue("@report_date", DbType.DateTime, report.ReportDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@report_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    // The background task flag is stored as given. ClearBackgroundTasksMark is the
                    // method that later resets it to FALSE.
                    cmd.AddParameterWithValue("@is_added_in_background_task", DbType.Boolean, report.IsAddedInBackgroundTask, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при создании отчета", ex);
                throw new MassReportDAOException("Ошибка при создании отчета", ex);
            }
        }

        private void Update(MassReport.Report report, Guid userId, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    if (transaction != null)
                    {
                        cmd.Transaction = transaction;
                    }

                    // Every value in SET comes from the report except user_id. The WHERE keys come
                    // from the report's manproc id and period end. period_start_date is never
                    // rewritten.
                    cmd.CommandText = UPDATE;
                    int statusValue = (int)report.Status;
                    cmd.AddParameterWithValue("@userId", DbType.Guid, userId, _dbParamExtension);
                    cmd.AddParameterWithValue("@status", DbType.Int32, statusValue, _dbParamExtension);
                    // StoredDate is passed here without the DBNull branch used for the other
                    // dates.
                    cmd.AddParameterWithValue("@storedDate", DbType.DateTime, report.StoredDate, _dbParamExtension);
                    if (report.ReadyDate != null)
                    {
                        cmd.AddParameterWithValue("@readyDate", DbType.DateTime, report.ReadyDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@readyDate", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.ApproveDate != null)
                    {
                        cmd.AddParameterWithValue("@approveDate", DbType.DateTime, report.ApproveDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@approveDate", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.SentDate != null)
                    {
                        cmd.AddParameterWithValue("@sentDate", DbType.DateTime, report.SentDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@sentDate", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    if (report.CreditorSentDate != null)
                    {
                        cmd.AddParameterWithValue("@creditorSentDate", DbType.DateTime, report.CreditorSentDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@creditorSentDate", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    cmd.AddParameterWithValue("@fileName", DbType.String, report.FileName, _dbParamExtension);
                    cmd.AddParameterWithValue("@hasManagerSign", DbType.Boolean, report.HasManagerSign, _dbParamExtension);
                    cmd.AddParameterWithValue("@attachments", DbType.String, report.AttachmentsJson, _dbParamExtension);
                    if (report.ReportDate != null)
                    {
                        cmd.AddParameterWithValue("@report_date", DbType.DateTime, report.ReportDate, _dbParamExtension);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@report_date", DbType.DateTime, DBNull.Value, _dbParamExtension);
                    }
                    cmd.AddParameterWithValue("@is_added_in_background_task", DbType.Boolean, report.IsAddedInBackgroundTask, _dbParamExtension);
                    cmd.AddParameterWithValue("@manProcId", DbType.Guid, report.ManProcId, _dbParamExtension);
                    // The WHERE clause uses the report's own manproc id and period end, or the end
                    // of the current quarter when the report has none. The other
                    // SET values come from the report, apart from user_id, which comes from the
                    // caller.
                    cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, report.PeriodEndDate ?? QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при обновлении отчета", ex);
                throw new MassReportDAOException("Ошибка при обновлении отчета", ex);
            }
        }

        /// <summary>
        /// Метод для удаления отчета 
        /// </summary>
        /// <param name="report">Отчет</param>
        public void Delete(MassReport.Report report, IDbTransaction transaction = null)
        {
            // With no caller transaction, the method opens its own ReadCommitted transaction on
            // the command's connection, commits it after the delete and rolls it back on failure.
            // A caller transaction is left for the caller to commit.
            var cmd = _conn.CreateCommand();
            try
            {
                if (transaction != null)
                {
                    cmd.Transaction = transaction;
                }
                else
                {
                    cmd.Transaction = cmd.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }

                cmd.CommandText = DELETE;
                cmd.AddParameterWithValue("@manProcId", DbType.Guid, report.ManProcId, _dbParamExtension);
                // PeriodEndDate is bound as it is, with no current-quarter fallback, unlike
                // CreateOrUpdate and Update.
                cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, report.PeriodEndDate, _dbParamExtension);
                cmd.ExecuteNonQuery();
                if (transaction == null)
                {
                    cmd.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    // ?. covers the case where BeginTransaction itself threw, which leaves
                    // cmd.Transaction null.
                    cmd.Transaction?.Rollback();
                }
                _log.Error("Ошибка при удалении отчета", ex);
                throw new MassReportDAOException("Ошибка при удалении отчета", ex);
            }
        }

        /// <summary>
        /// Метод для удаления отчета при генерации
        /// </summary>
        public void DeleteByStatus(Guid manProcId, DateTime periodEndDate, ReportStatus reportStatus, IDbTransaction tr = null)
        {
            // Deletes the row only if its stored status equals the given one. ToString("D") writes
            // the enum's integer in decimal, so a value of 2 binds "2".
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    cmd.CommandText = DELETE_BY_STATUS;
                    cmd.AddParameterWithValue("@manProcId", DbType.Guid, manProcId, _dbParamExtension);
                    cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, periodEndDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@status", DbType.String, ((int)reportStatus).ToString("D"), _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при удалении отчета со статусом", ex);
                throw new MassReportDAOException("Ошибка при удалении отчета со статусом", ex);
            }
        }

        /// <summary>
        /// Сбросить состояние в фоновые задачи
        /// </summary>
        public static void ClearBackgroundTasksMark(IDbConnection conn, Guid manProcId, DateTime periodEndDate, IDbTransaction tr = null)
        {
            // Has no try/catch and does not use _dbParamExtension. Only the flag on the one
            // matching row changes.
            using (var cmd = conn.CreateCommand())
            {
                if (tr != null)
                {
                    cmd.Transaction = tr;
                }
                cmd.CommandText = CLEAR_BACKGROUND_TASKS_MARK;
                cmd.AddParameterWithValue("@manProcId", DbType.Guid, manProcId);
                cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, periodEndDate);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Batch form of DeleteByStatus. The ids are inlined into the SQL by GetManprocIdWhere, and
        /// only the period end and status are parameters. An empty ids sequence produces the text
        /// "manproc_id IN ()".
        /// </summary>
        public void DeleteByStatus(IEnumerable<Guid> ids, DateTime periodEndDate, ReportStatus reportStatus, IDbTransaction tr = null)
        {
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    // The text is built from a GUID list, so each id contributes only hex digits
                    // and hyphens.
                    cmd.CommandText = $"DELETE FROM Report WHERE period_end_date = @periodEnd AND status = @status AND {GetManprocIdWhere(ids)}";

                    cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, periodEndDate, _dbParamExtension);
                    cmd.AddParameterWithValue("@status", DbType.String, ((int)reportStatus).ToString("D"), _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при удалении отчета со статусом", ex);
                throw new MassReportDAOException("Ошибка при удалении отчета со статусом", ex);
            }
        }

        /// <summary>
        /// Сбросить состояние в фоновые задачи
        /// </summary>
        public static void ClearBackgroundTasksMark(IDbConnection conn, IEnumerable<Guid> ids, DateTime periodEndDate, IDbTransaction tr = null)
        {
            // Batch form of the flag reset. It uses the same inlined id list, and the caller's
            // connection and optional transaction.
            using (var cmd = conn.CreateCommand())
            {
                if (tr != null)
                {
                    cmd.Transaction = tr;
                }
                cmd.CommandText = $"UPDATE Report SET is_added_in_background_task = FALSE WHERE period_end_date = @periodEnd AND {GetManprocIdWhere(ids)}";
                cmd.AddParameterWithValue("@periodEnd", DbType.DateTime, periodEndDate);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// The dialect comes from configuration, not from isPG, which lets this static helper run
        /// without an instance. For the id X, "MA" gives "{X}" and any other type gives "'X'",
        /// joined with ", ". Guid formatting without arguments writes the hyphenated form.
        /// </summary>
        private static string GetManprocIdWhere(IEnumerable<Guid> ids)
        {
            var connType = DbConnectionUtils.GetConnectionTypeByConfig();
            return connType == "MA"
                ? $"manproc_id IN ({string.Join(", ", ids.Select(id => $"{{{id}}}"))})"
                : $"manproc_id IN ({string.Join(", ", ids.Select(id => $"'{id}'"))})";
        }

        /// <summary>
        /// Метод для получения списка процедур для которых уже есть записи в таблице Report
        /// </summary>
        public IEnumerable<Guid> GetGuidsWithRecordInReportTable(DateTime periodEndDate)
        {
            // Failures are logged and wrapped in MassReportDAOException. The list holds every
            // procedure id that already has a Report row for that period end, whatever its status.
            try
            {
                var reportIds = new List<Guid>();
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = SELECT_ALL_MANAGER_PROCEDURE_IDS;
                    cmd.AddParameterWithValue("@period_end", DbType.DateTime, periodEndDate, _dbParamExtension);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            reportIds.Add(reader.GetGuid(0));
                        }
                    }
                }
                return reportIds;
            }
            catch (Exception ex)
            {
                const string errorMessage = "Произошла ошибки при получении процедур с записями в массовой генерации";
                _log.Error(errorMessage, ex);
                throw new MassReportDAOException("Произошла ошибки при получении процедур с записями в массовой генерации", ex);
            }
        }

        /// <summary>
        /// Метод для маппинга из IDataReader в Report
        /// </summary>
        /// <param name="reader">Принимает IDataReader</param>
        /// <returns>Возвращает Report</returns>
        private static MassReport.Report GetReportFromReader(IDataReader reader)
        {
            // Maps each column by name, so column order does not matter and unknown columns, such
            // as R.manproc_id, user_id or name, are ignored. Null columns are skipped and keep
            // their default values. ManProcId is taken from main_manproc_id, the MP side, so a
            // procedure without a report still gets its id.
            var report = new MassReport.Report();
            var localFirstName = string.Empty;
            var localLastName = string.Empty;
            var localMiddleName = string.Empty;
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                var columnName = reader.GetName(i);

                // Each recognised name is read with a fixed getter. A column whose type does not
                // suit that getter makes the read throw.
                switch (columnName)
                {
                    case "report_id":
                        report.ReportId = reader.GetInt32(i);
                        break;
                    case "main_manproc_id":
                        report.ManProcId = reader.GetGuid(i);
                        break;
                    case "procedure_id":
                        report.ProcedureId = reader.GetGuid(i);
                        break;
                    case "manager_id":
                        report.ManagerId = reader.GetGuid(i);
                        break;
                    case "shortname":
                        report.ProcedureShortName = reader.GetString(i);
                        break;
                    case "first_name":
                        localFirstName = reader.GetString(i);
                        break;
                    case "last_name":
                        localLastName = reader.GetString(i);
                        break;
                    case "middle_name":
                        localMiddleName = reader.GetString(i);
                        break;
                    case "period_start_date":
                        report.PeriodStartDate = reader.GetDateTime(i);
                        break;
                    case "period_end_date":
                        report.PeriodEndDate = reader.GetDateTime(i);
                        break;
                    case "status":
                        var status = reader.GetString(i);
                        // Enum.Parse accepts a member name or a numeric string. For example, "2"
                        // gives the member whose value is 2. Text that is neither makes it throw,
                        // and the exception reaches the calling method.
                        report.Status = (ReportStatus)Enum.Parse(typeof(ReportStatus), status);
                        break;
                    case "stored_date":
                        report.StoredDate = reader.GetDateTime(i);
                        break;
                    case "ready_date":
                        report.ReadyDate = reader.GetDateTime(i);
                        break;
                    case "approve_date":
                        report.ApproveDate = reader.GetDateTime(i);
                        break;
                    case "sent_date":
                        report.SentDate = reader.GetDateTime(i);
                        break;
                    case "creditor_sent_date":
                        report.CreditorSentDate = reader.GetDateTime(i);
                        break;
                    case "file_name":
                        report.FileName = reader.GetString(i);
                        break;
                    case "has_manager_sign":
                        report.HasManagerSign = reader.GetBoolean(i);
                        break;
                    case "author_name":
                        report.Author = reader.GetString(i);
                        break;
                    case "inn":
                        report.INN = reader.GetString(i);
                        break;
                    case "attachments":
                        report.AttachmentsJson = reader.GetString(i);
                        break;
                    case "report_date":
                        report.ReportDate = reader.GetDateTime(i);
                        break;
                    case "is_added_in_background_task":
                        report.IsAddedInBackgroundTask = reader.GetBoolean(i);
                        break;
                }
            }
            // Debtor first, middle and last names are passed to ShortName in that order. A missing
            // name becomes an empty string.
            report.DebtorName = StringUtils.ShortName(localFirstName, localMiddleName, localLastName);
            // Only the stored, ready, approve and sent dates count toward LastChangeDate. Creditor
            // send and report dates are not used.
            var dates = new List<DateTime?> { report.StoredDate, report.ReadyDate, report.ApproveDate, report.SentDate };
            report.LastChangeDate = GetLastChangeDate(dates);
            return report;
        }

        /// <summary>
        /// Starts from DateTime.MinValue as a marker, skips nulls and keeps the greatest date.
        /// Given a stored date on day 5 and a sent date on day 9, it returns day 9. It returns null
        /// when every date is null or equal to MinValue.
        /// </summary>
        private static DateTime? GetLastChangeDate(List<DateTime?> dateTimes)
        {
            DateTime? lastDate = DateTime.MinValue;
            foreach (var date in dateTimes.Where(x => x != null))
            {
                if (date.Value > lastDate)
                {
                    lastDate = date.Value;
                }
            }
            return lastDate == DateTime.MinValue ? null : lastDate;
        }

        /// <summary>
        /// Метод для маппинга ManagerShortInfo
        /// </summary>
        /// <param name="reader">Принимает IDataReader</param>
        /// <returns>Возвращает ManagerShortInfo</returns>
        private ManagerShortInfo GetManagerFromReader(IDataReader reader)
        {
            // Columns are matched by name, and null columns leave their name part as an empty
            // string.
            var manager = new ManagerShortInfo();
            var firstName = string.Empty;
            var lastName = string.Empty;
            var middleName = string.Empty;
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                var columnName = reader.GetName(i);

                switch (columnName)
                {
                    case "manager_id":
                        manager.Id = reader.GetGuid(i);
                        break;
                    case "firstname":
                        firstName = reader.GetString(i);
                        break;
                    case "lastname":
                        lastName = reader.GetString(i);
                        break;
                    case "middlename":
                        middleName = reader.GetString(i);
                        break;
                }
                // FullName is rebuilt after every non-null column, so its final value reflects all
                // three names read.
                manager.FullName = StringUtils.ShortName(firstName, middleName, lastName);
            }
            return manager;
        }
    }
}
