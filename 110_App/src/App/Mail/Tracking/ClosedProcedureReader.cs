/*
 * Reads closed procedures from the database and keeps a key/value setting that holds the last
 * switch date. ClosedProcedureReader builds SQL text from StringTable fragments. It binds a cutoff
 * date, two years before the day the reader was built, plus an optional owner id, and limits rows
 * differently for OleDb and Postgres connections. GetClosedPage counts the matching rows, then
 * fetches either the first page or a later page, and ReadRecords turns every row into a
 * ProcedureRecord. ConfigurationStore reads the switch-date setting and writes it within one
 * transaction, checks for a table by name prefix, and looks up one procedure's names by id.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using App.DocumentScanning;
using App.Resources;

namespace App.Mail.Tracking {
    /// <summary>
    /// Lists closed procedures page by page on a connection that is either OleDb or Postgres,
    /// applying the same cutoff date to every query.
    /// </summary>
    class ClosedProcedureReader {
        /// <summary>
        /// Every query here creates its commands from this connection, but nothing here opens or
        /// closes it, so the caller must pass an open connection and keep it alive.
        /// </summary>
        private IDbConnection connection;
        /// <summary>
        /// Today's date minus two years, fixed when the reader is built, so a long-lived instance
        /// keeps the cutoff it started with. It is bound to both the close-date and switch-date
        /// parameters of each query.
        /// </summary>
        private readonly DateTime minDate;
        public ClosedProcedureReader(IDbConnection connection) {
            this.minDate = DateTime.Now.Date.AddYears(-2);
            this.connection = connection;
        }

        /// <summary>
        /// Returns the id of every procedure matched by the closed-procedure filter and the cutoff,
        /// optionally narrowed to filterId, each mapped to false; ProcedureService.GetClosedFlags
        /// then sets the values to true. Dictionary.Add throws if the query yields the same id
        /// twice.
        /// </summary>
        public Dictionary<Guid, bool> GetClosedProcedureFlags(Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.AppendLine(StringTable.ProcedureIdSelect());
            sql.AppendLine(StringTable.ClosedProcedureFilter());
            // The owner clause is added only when a filter id is given, and its parameter below
            // follows the same test, so the text and the parameters stay in step.
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerFilter());
            }
            Dictionary<Guid, bool> flags = new Dictionary<Guid, bool>();
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            // Parameters are added in the same order as their placeholders appear in the text,
            // because providers with positional binding, such as OleDb, match them by order rather
            // than by name.
            DatabaseHelpers.AddTypedParameter(command, StringTable.CloseDateParameter(), DbType.Date, this.minDate);
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId);
            }
            // The inner using closes the reader before the outer one disposes the command.
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    while (reader.Read()) {
                        flags.Add(reader.GetGuid(0), false);
                    }
                }
            }
            return flags;
        }

        /// <summary>
        /// Fetches one page of closed procedures, using query.GetPageNumber as a row offset and
        /// GetRowLimit as the page size. GetCount runs before any rows are read and applies the
        /// cutoff and owner filter but not the priority filters that the page queries add.
        /// </summary>
        public PagedResult<ProcedureRecord> GetClosedPage(QueryParameters query) {
            int offset = query.GetPageNumber();
            // A negative offset is treated as the first page, so the branches below only ever see
            // zero or a positive offset.
            if (offset < 0) {
                offset = 0;
            }
            int rowLimit = query.GetRowLimit();
            int total = this.GetCount(query.GetSessionId());
            // With no positive row limit, no page query runs and an empty list is returned. The
            // offset goes through SetTotalCount and the count through SetPageSize, the same
            // mapping used for a full page below.
            if (rowLimit <= 0) {
                PagedResult<ProcedureRecord> empty = new PagedResult<ProcedureRecord>();
                empty.SetItems(new List<ProcedureRecord>());
                empty.SetPageNumber(0);
                empty.SetTotalCount(offset);
                empty.SetPageSize(total);
                return empty;
            }
            List<ProcedureRecord> records = null;
            try {
                // Offset zero uses a single limited query on both providers, while later pages
                // need provider-specific paging. For example, offset 20 with limit 10 goes to
                // GetOleDbPage on OleDb and to GetPostgresPage on Postgres.
                if (offset == 0) {
                    records = this.GetFirstPage(query);
                } else if (DatabaseHelpers.IsOleDb(this.connection)) {
                    records = this.GetOleDbPage(query);
                } else if (DatabaseHelpers.IsPostgres(this.connection)) {
                    records = this.GetPostgresPage(query);
                }
            } catch (Exception ex) {
                throw new ApplicationException(StringTable.ClosedPageLoadError(), ex);
            }
            PagedResult<ProcedureRecord> result = new PagedResult<ProcedureRecord>();
            result.SetItems(records);
            result.SetPageNumber(records.Count);
            result.SetTotalCount(offset);
            result.SetPageSize(total);
            return result;
        }

        /// <summary>
        /// Reads the first rowLimit rows. OleDb limits them with TOP right after SELECT, and
        /// Postgres with LIMIT appended at the end. The owner condition and the priority filters
        /// from AppendFilters sit in between.
        /// </summary>
        private List<ProcedureRecord> GetFirstPage(QueryParameters query) {
            int rowLimit = query.GetRowLimit();
            Guid? filterId = query.GetSessionId();
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectKeyword());
            if (DatabaseHelpers.IsOleDb(this.connection)) {
                sql.AppendFormat(StringTable.TopFormat(), rowLimit);
            }
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureColumns());
            sql.AppendLine(StringTable.ProcedureFromClause());
            sql.AppendLine(StringTable.ProcedureJoinClause());
            sql.AppendLine(StringTable.SecondJoinClause());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureWhere()).AppendLine();
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            this.AppendFilters(sql, query);
            // Appended last because in Postgres LIMIT follows the WHERE conditions.
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.AppendFormat(StringTable.LimitFormat(), rowLimit);
            }
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.CloseDateParameter(), DbType.Date, this.minDate);
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    return this.ReadRecords(reader);
                }
            }
        }

        /// <summary>
        /// Counts closed procedures past the cutoff, optionally for one owner. A null scalar counts
        /// as zero, and any failure is rethrown with a count-specific message, so GetClosedPage
        /// fails before it runs any page query.
        /// </summary>
        private int GetCount(Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectCount());
            sql.AppendLine(StringTable.CountFromClause());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureWhere()).AppendLine();
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.CloseDateParameter(), DbType.Date, this.minDate);
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            try {
                using (command) {
                    object count = command.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(count)) {
                        // Convert.ToInt32 accepts the scalar whatever integer type the provider
                        // returns, and throws if the value lies outside the Int32 range.
                        return Convert.ToInt32(count);
                    }
                    return 0;
                }
            } catch (Exception ex) {
                throw new ApplicationException(StringTable.ClosedCountError(), ex);
            }
        }

        /// <summary>
        /// Reads a later page on OleDb, which has no OFFSET. An inner query keeps the first
        /// offset-plus-limit rows, and the outer query joins that result and takes TOP limit rows
        /// with the inverted priority filters. The list is then reversed after reading. For
        /// example, offset 20 with limit 10 gives an inner TOP 30 and an outer TOP 10.
        /// </summary>
        private List<ProcedureRecord> GetOleDbPage(QueryParameters query) {
            StringBuilder sql = new StringBuilder();
            sql.AppendFormat(StringTable.SelectTopFormat(), query.GetRowLimit());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureColumns());
            sql.AppendLine(StringTable.PagedFromClause());
            sql.AppendLine(StringTable.ProcedureJoinClause());
            sql.AppendLine(StringTable.PagedJoinClause());
            sql.AppendLine(StringTable.SubqueryStart());
            // The inner row count is the limit plus the raw page number. GetClosedPage only calls
            // this method when that number is above zero.
            sql.AppendFormat(StringTable.SubqueryTopFormat(), query.GetRowLimit() + query.GetPageNumber());
            sql.Append(StringTable.SubqueryColumns());
            sql.AppendLine(StringTable.SubqueryFromClause());
            sql.AppendLine(StringTable.SubqueryJoinClause());
            sql.AppendFormat(StringTable.SubqueryLineFormat(), StringTable.ClosedProcedureWhere()).AppendLine();
            Guid? filterId = query.GetSessionId();
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.SubqueryOwnerCondition());
            }
            this.AppendFilters(sql, query);
            sql.AppendLine(StringTable.SubqueryEnd());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureWhere()).AppendLine();
            filterId = query.GetSessionId();
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            // The outer filters come from GetInvertedFilterCondition, which swaps the Elevated and
            // Critical conditions used by the inner query's filters.
            this.AppendInvertedFilters(sql, query);
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.CloseDateParameter(), this.minDate);
            DatabaseHelpers.AddParameter(command, StringTable.SwitchDateParameter(), this.minDate);
            filterId = query.GetSessionId();
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    List<ProcedureRecord> records = this.ReadRecords(reader);
                    // ReadRecords keeps the reader's order, so this reversal is the only
                    // reordering applied to the page.
                    records.Reverse();
                    return records;
                }
            }
        }

        /// <summary>
        /// Reads a later page on Postgres, appending LIMIT and OFFSET after the filters. The offset
        /// is the raw page number, which GetClosedPage has already found to be above zero. For
        /// example, page number 20 with row limit 10 skips 20 rows and returns up to 10.
        /// </summary>
        private List<ProcedureRecord> GetPostgresPage(QueryParameters query) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectKeyword());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureColumns());
            sql.AppendLine(StringTable.CountFromClause());
            sql.AppendLine(StringTable.LocalText663());
            sql.AppendLine(StringTable.SecondJoinClause());
            sql.AppendFormat(StringTable.LineFormat(), StringTable.ClosedProcedureWhere()).AppendLine();
            Guid? filterId = query.GetSessionId();
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            this.AppendFilters(sql, query);
            sql.AppendFormat(StringTable.LimitFormat(), query.GetRowLimit());
            sql.AppendFormat(StringTable.OffsetFormat(), query.GetPageNumber());
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.CloseDateParameter(), this.minDate);
            DatabaseHelpers.AddParameter(command, StringTable.SwitchDateParameter(), this.minDate);
            filterId = query.GetSessionId();
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    return this.ReadRecords(reader);
                }
            }
        }

        /// <summary>
        /// Adds the normal priority conditions after one AND keyword, joined with AND separators.
        /// When no filter is active nothing is appended and the WHERE clause stays as it was built.
        /// </summary>
        private void AppendFilters(StringBuilder sql, QueryParameters query) {
            List<string> conditions = this.BuildFilterConditions(query, false);
            if (conditions.Any<string>()) {
                sql.AppendLine(StringTable.AndKeyword());
                sql.AppendLine(string.Join(StringTable.AndSeparator(), conditions));
            }
        }

        /// <summary>
        /// Works like AppendFilters but uses the inverted conditions that the outer OleDb paging
        /// query needs.
        /// </summary>
        private void AppendInvertedFilters(StringBuilder sql, QueryParameters query) {
            List<string> conditions = this.BuildFilterConditions(query, true);
            if (conditions.Any<string>()) {
                sql.AppendLine(StringTable.AndKeyword());
                sql.AppendLine(string.Join(StringTable.AndSeparator(), conditions));
            }
        }

        /// <summary>
        /// Builds one condition for each non-zero filter, in primary, secondary, tertiary, extra
        /// order. Each condition is the filter's column text followed by the condition text for its
        /// priority. For example, a primary filter of Elevated and a tertiary filter of Critical
        /// give two entries and skip the other two filters, while all four at zero give an empty
        /// list.
        /// </summary>
        private List<string> BuildFilterConditions(QueryParameters query, bool inverted) {
            Func<Priority, string> condition = null;
            if (inverted) {
                condition = new Func<Priority, string>(this.GetInvertedFilterCondition);
            } else {
                condition = new Func<Priority, string>(this.GetFilterCondition);
            }
            List<string> conditions = new List<string>();
            if (query.GetPrimaryFilter() != 0) {
                conditions.Add(StringTable.PrimaryFilterColumn() + condition(query.GetPrimaryFilter()));
            }
            if (query.GetSecondaryFilter() != 0) {
                conditions.Add(StringTable.SecondaryFilterColumn() + condition(query.GetSecondaryFilter()));
            }
            if (query.GetTertiaryFilter() != 0) {
                conditions.Add(StringTable.TertiaryFilterColumn() + condition(query.GetTertiaryFilter()));
            }
            if (query.GetExtraFilter() != 0) {
                conditions.Add(StringTable.ExtraFilterColumn() + condition(query.GetExtraFilter()));
            }
            return conditions;
        }

        /// <summary>
        /// Maps Elevated and Critical to their condition text. Any other non-zero priority puts an
        /// empty string after the column text.
        /// </summary>
        private string GetFilterCondition(Priority priority) {
            switch (priority) {
                case Priority.Elevated:
                    return StringTable.ElevatedCondition();
                case Priority.Critical:
                    return StringTable.CriticalCondition();
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Mirrors GetFilterCondition: Elevated gets the Critical text and Critical the Elevated
        /// text, and any other priority yields an empty string.
        /// </summary>
        private string GetInvertedFilterCondition(Priority priority) {
            switch (priority) {
                case Priority.Elevated:
                    return StringTable.CriticalCondition();
                case Priority.Critical:
                    return StringTable.ElevatedCondition();
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Turns every remaining row into a ProcedureRecord, reading the columns by name. Dates are
        /// formatted with the display format: start date into Description, close date into Notes
        /// and switch date into Category. A null close or switch date gives a null string, while a
        /// missing start date falls back to default(DateTime) and is formatted like any other date.
        /// </summary>
        private List<ProcedureRecord> ReadRecords(IDataReader reader) {
            string dateFormat = StringTable.DisplayDateFormat();
            List<ProcedureRecord> records = new List<ProcedureRecord>();
            while (reader.Read()) {
                ProcedureRecord record = new ProcedureRecord();
                record.SetProcedureId(DatabaseHelpers.GetValueOrDefault<Guid>(reader, StringTable.CachedString747(), default(Guid)));
                record.SetDescription(DatabaseHelpers.GetValueOrDefault<DateTime>(reader, StringTable.ProcedureStartColumn(), default(DateTime)).ToString(dateFormat));
                DateTime? closeDate = DatabaseHelpers.GetValueOrDefault<DateTime?>(reader, StringTable.CloseDateColumn(), default(DateTime?));
                record.SetNotes(closeDate.HasValue ? closeDate.Value.ToString(dateFormat) : null);
                DateTime? switchDate = DatabaseHelpers.GetValueOrDefault<DateTime?>(reader, StringTable.SwitchDateColumn(), default(DateTime?));
                record.SetCategory(switchDate.HasValue ? switchDate.Value.ToString(dateFormat) : null);
                record.SetProcedureTitle(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.NameColumn(), null));
                record.SetProcedureCode(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.ShortNameColumn(), null));
                records.Add(record);
            }
            return records;
        }
    }

    /// <summary>
    /// Stores the last switch date as text under a fixed key. It keeps one SQL variant for Postgres
    /// and one for every other connection, and answers a few lookups on the same connection.
    /// </summary>
    class ConfigurationStore {
        private IDbConnection connection;
        public ConfigurationStore(IDbConnection connection) {
            this.connection = connection;
        }

        /// <summary>
        /// Reads the stored switch-date text and parses it first with the storage format, then with
        /// the display format, both under the invariant culture. A missing value, or text that
        /// matches neither format, gives null. Any exception, query failures included, is rethrown
        /// as DataMappingException.
        /// </summary>
        public DateTime? GetLastSwitchDate() {
            StringBuilder sql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.Append(StringTable.PostgresSwitchDateSelect());
                sql.Append(StringTable.PostgresKeyFilter());
            } else {
                sql.Append(StringTable.OleDbSwitchDateSelect());
                sql.Append(StringTable.OleDbKeyFilter());
            }
            object value;
            try {
                using (IDbCommand command = this.connection.CreateCommand()) {
                    command.CommandText = sql.ToString();
                    DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameter(), DbType.String, StringTable.SwitchDateKey());
                    value = command.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(value)) {
                        DateTime parsed = DateTime.MinValue;
                        if (DateTime.TryParseExact(value.ToString(), StringTable.StorageDateFormat(), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out parsed)) {
                            return new DateTime?(parsed);
                        }
                        if (DateTime.TryParseExact(value.ToString(), StringTable.DisplayDateFormat(), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out parsed)) {
                            return new DateTime?(parsed);
                        }
                        return new DateTime?();
                    }
                    return new DateTime?();
                }
            } catch (Exception ex) {
                throw new DataMappingException(StringTable.SwitchDateReadError(), ex);
            }
        }

        /// <summary>
        /// Writes the switch date as an upsert inside a read-committed transaction, so the
        /// existence check and the write commit together. On any failure the transaction is rolled
        /// back if it was started, and the error is wrapped. If BeginTransaction itself fails, the
        /// variable stays null and no rollback is attempted.
        /// </summary>
        public void SaveSwitchDate(DateTime switchDate) {
            IDbTransaction transaction = null;
            try {
                transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);
                if (this.HasSwitchDate(transaction)) {
                    this.UpdateSwitchDate(switchDate, transaction);
                } else {
                    this.InsertSwitchDate(switchDate, transaction);
                }
                transaction.Commit();
            } catch (Exception ex) {
                if (transaction != null) {
                    transaction.Rollback();
                }
                throw new DataMappingException(StringTable.SwitchDateSaveError(), ex);
            }
        }

        /// <summary>
        /// Reports whether a row exists for the switch-date key. A null scalar counts as no row.
        /// The (int) cast unboxes, so only an Int32 scalar gets through, and any other type throws
        /// and is wrapped.
        /// </summary>
        private bool HasSwitchDate(IDbTransaction transaction) {
            StringBuilder sql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.Append(StringTable.PostgresSwitchDateCount());
                sql.Append(StringTable.PostgresKeyFilter());
            } else {
                sql.Append(StringTable.OleDbSwitchDateCount());
                sql.Append(StringTable.OleDbKeyFilter());
            }
            try {
                using (IDbCommand command = this.connection.CreateCommand()) {
                    command.CommandText = sql.ToString();
                    // Each command must join the caller's transaction; OleDb, for one, throws when
                    // a command runs on a connection with a pending local transaction but has none
                    // set.
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameter(), DbType.String, StringTable.SwitchDateKey());
                    object count = command.ExecuteScalar();
                    if (DatabaseHelpers.IsNull(count)) {
                        return false;
                    }
                    return (int)count > 0;
                }
            } catch (Exception ex) {
                throw new DataMappingException(StringTable.SwitchDateCheckError(), ex);
            }
        }

        /// <summary>
        /// Inserts the key with the date written in the storage format, the same format
        /// GetLastSwitchDate tries first, so a saved value reads back without falling through to
        /// the display format.
        /// </summary>
        private void InsertSwitchDate(DateTime switchDate, IDbTransaction transaction) {
            StringBuilder sql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.Append(StringTable.PostgresSwitchDateInsert());
            } else {
                sql.Append(StringTable.OleDbSwitchDateInsert());
            }
            sql.Append(StringTable.SwitchDateInsertValues());
            try {
                using (IDbCommand command = this.connection.CreateCommand()) {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameter(), DbType.String, StringTable.SwitchDateKey());
                    DatabaseHelpers.AddTypedParameter(command, StringTable.ValueParameter(), DbType.String, switchDate.ToString(StringTable.StorageDateFormat()));
                    command.ExecuteNonQuery();
                }
            } catch (Exception ex) {
                throw new DataMappingException(StringTable.SwitchDateInsertError(), ex);
            }
        }

        /// <summary>
        /// Overwrites the stored value for the switch-date key. The value parameter is added before
        /// the key parameter to match SET before WHERE in the text under positional binding.
        /// </summary>
        private void UpdateSwitchDate(DateTime switchDate, IDbTransaction transaction) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SwitchDateUpdateStart());
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.Append(StringTable.PostgresSwitchDateSet());
                sql.Append(StringTable.PostgresKeyFilter());
            } else {
                sql.Append(StringTable.OleDbSwitchDateSet());
                sql.Append(StringTable.OleDbKeyFilter());
            }
            try {
                using (IDbCommand command = this.connection.CreateCommand()) {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(command, StringTable.ValueParameter(), DbType.String, switchDate.ToString(StringTable.StorageDateFormat()));
                    DatabaseHelpers.AddTypedParameter(command, StringTable.KeyParameter(), DbType.String, StringTable.SwitchDateKey());
                    command.ExecuteNonQuery();
                }
            } catch (Exception ex) {
                throw new DataMappingException(StringTable.SwitchDateUpdateError(), ex);
            }
        }

        /// <summary>
        /// Returns true only on an open OleDb connection whose schema lists a table of the
        /// restricted type whose name starts with the switch-table prefix. Postgres, other
        /// connection types and closed OleDb connections all give false without any query.
        /// </summary>
        internal bool HasSwitchTable() {
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                return false;
            }
            try {
                OleDbConnection oleDbConnection = this.connection as OleDbConnection;
                if (oleDbConnection != null && oleDbConnection.State == ConnectionState.Open) {
                    // The four OLE DB table restriction slots are catalog, schema, table name and
                    // table type. Only the type is set here, so every table of that type is
                    // returned.
                    object[] restrictions = new object[] { null, null, null, StringTable.TableSchemaType() };
                    foreach (DataRow row in oleDbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, restrictions).Rows) {
                        if (row[StringTable.TableNameColumn()] != null && row[StringTable.TableNameColumn()].ToString().StartsWith(StringTable.SwitchTablePrefix())) {
                            return true;
                        }
                    }
                }
                return false;
            } catch (Exception ex) {
                throw new DataMappingException(StringTable.SwitchTableCheckError(), ex);
            }
        }

        /// <summary>
        /// Looks up one procedure's name and short name by id. Missing column values default to
        /// empty strings, and an id with no row gives null. Unlike the other methods here, errors
        /// from this lookup are not wrapped.
        /// </summary>
        public CodePair GetProcedure(Guid procedureId) {
            string sql = StringTable.ProcedureByIdSelect();
            using (IDbCommand command = this.connection.CreateCommand()) {
                command.CommandText = sql;
                DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, procedureId);
                using (IDataReader reader = command.ExecuteReader()) {
                    if (reader.Read()) {
                        CodePair pair = new CodePair();
                        pair.SetFirst(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.NameColumn(), string.Empty));
                        pair.SetSecond(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.ShortNameColumn(), string.Empty));
                        return pair;
                    }
                }
            }
            return null;
        }
    }
}
