/*
 * Pages through procedures selected by the open-procedure SQL fragments on a connection that is
 * either OleDb or Postgres. GetPage counts the matching rows, then loads the first page with a
 * single limited query or a later page with provider-specific paging, and ReadItems turns each row
 * into a BackupItem. GetProcedureFlags returns the matching ids, whose values ProcedureService
 * then sets to true. These queries bind only the switch-date cutoff and the optional owner id, add
 * StringTable order clauses, and apply no priority filters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.DocumentScanning;
using App.Resources;

namespace App.Mail.Tracking {
    /// <summary>
    /// Lists procedures matched by the open-procedure fragments, applying the same cutoff to every
    /// query.
    /// </summary>
    class ProcedureListReader {
        private IDbConnection connection;
        /// <summary>
        /// Today minus two years, set once in the constructor and bound as the switch-date
        /// parameter of every query.
        /// </summary>
        private DateTime minDate;
        public ProcedureListReader(IDbConnection connection) {
            this.minDate = DateTime.Now.Date.AddYears(-2);
            this.connection = connection;
        }

        /// <summary>
        /// Maps each matching procedure id to false, optionally for one owner. Dictionary.Add
        /// throws if an id comes back twice.
        /// </summary>
        public Dictionary<Guid, bool> GetProcedureFlags(Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.AppendLine(StringTable.ProcedureIdSelect());
            sql.AppendLine(StringTable.OpenProcedureFilter());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerFilter());
            }
            Dictionary<Guid, bool> flags = new Dictionary<Guid, bool>();
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId);
            }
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
        /// Returns one page of up to pageSize rows starting at row offset. The count runs first,
        /// outside this method's catch, so its own error message surfaces. A non-positive pageSize
        /// returns an empty list without a page query. The number of rows read, the offset and the
        /// total are stored through SetPageNumber, SetTotalCount and SetPageSize.
        /// </summary>
        public PagedResult<BackupItem> GetPage(int offset, int pageSize, Guid? filterId) {
            if (offset < 0) {
                offset = 0;
            }
            int total = this.GetCount(filterId);
            if (pageSize <= 0) {
                PagedResult<BackupItem> empty = new PagedResult<BackupItem>();
                empty.SetItems(new List<BackupItem>());
                empty.SetPageNumber(0);
                empty.SetTotalCount(offset);
                empty.SetPageSize(total);
                return empty;
            }
            List<BackupItem> items = null;
            try {
                // Offset zero, a clamped negative offset included, takes the single-query path on
                // both providers.
                if (offset == 0) {
                    items = this.GetFirstPage(pageSize, filterId);
                } else if (DatabaseHelpers.IsOleDb(this.connection)) {
                    items = this.GetOleDbPage(offset, pageSize, filterId);
                } else if (DatabaseHelpers.IsPostgres(this.connection)) {
                    items = this.GetPostgresPage(offset, pageSize, filterId);
                }
            } catch (Exception ex) {
                throw new ApplicationException(StringTable.PageLoadError(), ex);
            }
            PagedResult<BackupItem> result = new PagedResult<BackupItem>();
            result.SetItems(items);
            result.SetPageNumber(items.Count);
            result.SetTotalCount(offset);
            result.SetPageSize(total);
            return result;
        }

        /// <summary>
        /// On the first page, OleDb puts TOP pageSize right after SELECT, while Postgres appends
        /// LIMIT after the order clause, so both providers limit the same ordered result.
        /// </summary>
        private List<BackupItem> GetFirstPage(int pageSize, Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectKeyword());
            if (DatabaseHelpers.IsOleDb(this.connection)) {
                sql.AppendFormat(StringTable.TopFormat(), pageSize);
            }
            sql.Append(StringTable.ProcedureColumns());
            sql.AppendLine(StringTable.ProcedureFromClause());
            sql.AppendLine(StringTable.ProcedureJoinClause());
            sql.AppendLine(StringTable.SecondJoinClause());
            sql.AppendLine(StringTable.OpenProcedureWhere());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            sql.AppendLine(StringTable.OrderByClause());
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                sql.AppendFormat(StringTable.LimitFormat(), pageSize);
            }
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    return this.ReadItems(reader);
                }
            }
        }

        /// <summary>
        /// Counts matching rows with the same cutoff and owner filter as the page queries. A null
        /// result counts as zero, and any failure is wrapped with a count message.
        /// </summary>
        private int GetCount(Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectCount());
            sql.AppendLine(StringTable.CountFromClause());
            sql.AppendLine(StringTable.OpenProcedureWhere());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddTypedParameter(command, StringTable.SwitchDateParameter(), DbType.Date, this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            try {
                using (command) {
                    object count = command.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(count)) {
                        return Convert.ToInt32(count);
                    }
                    return 0;
                }
            } catch (Exception ex) {
                throw new ApplicationException(StringTable.CountError(), ex);
            }
        }

        /// <summary>
        /// Pages on OleDb, which has no OFFSET. The inner query keeps the first
        /// offset-plus-pageSize rows under its own order clause, and the outer query takes TOP
        /// pageSize under the paged order clause. The list is then reversed after reading. For
        /// example, offset 40 with pageSize 20 gives an inner TOP 60 and an outer TOP 20.
        /// </summary>
        private List<BackupItem> GetOleDbPage(int offset, int pageSize, Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.AppendFormat(StringTable.SelectTopFormat(), pageSize);
            sql.Append(StringTable.ProcedureColumns());
            sql.AppendLine(StringTable.PagedFromClause());
            sql.AppendLine(StringTable.ProcedureJoinClause());
            sql.AppendLine(StringTable.PagedJoinClause());
            sql.AppendLine(StringTable.SubqueryStart());
            sql.AppendFormat(StringTable.SubqueryTopFormat(), pageSize + offset);
            sql.Append(StringTable.SubqueryColumns());
            sql.AppendLine(StringTable.SubqueryFromClause());
            sql.AppendLine(StringTable.SubqueryJoinClause());
            sql.AppendLine(StringTable.SubqueryWhere());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.SubqueryOwnerCondition());
            }
            sql.AppendLine(StringTable.SubqueryOrderBy());
            sql.AppendLine(StringTable.SubqueryEnd());
            sql.AppendLine(StringTable.OpenProcedureWhere());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            sql.AppendLine(StringTable.PagedOrderBy());
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.SwitchDateParameter(), this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    List<BackupItem> items = this.ReadItems(reader);
                    items.Reverse();
                    return items;
                }
            }
        }

        /// <summary>
        /// Pages on Postgres by appending the order clause, then LIMIT pageSize and OFFSET offset.
        /// For example, offset 40 with pageSize 20 skips 40 rows and returns up to 20.
        /// </summary>
        private List<BackupItem> GetPostgresPage(int offset, int pageSize, Guid? filterId) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.SelectKeyword());
            sql.Append(StringTable.ProcedureColumns());
            sql.AppendLine(StringTable.CountFromClause());
            sql.AppendLine(StringTable.LocalText663());
            sql.AppendLine(StringTable.SecondJoinClause());
            sql.AppendLine(StringTable.OpenProcedureWhere());
            if (filterId.HasValue) {
                sql.AppendLine(StringTable.OwnerCondition());
            }
            sql.AppendLine(StringTable.OrderByClause());
            sql.AppendFormat(StringTable.LimitFormat(), pageSize);
            sql.AppendFormat(StringTable.OffsetFormat(), offset);
            IDbCommand command = this.connection.CreateCommand();
            command.CommandText = sql.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.SwitchDateParameter(), this.minDate);
            if (filterId.HasValue) {
                DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, filterId.Value);
            }
            using (command) {
                using (IDataReader reader = command.ExecuteReader()) {
                    return this.ReadItems(reader);
                }
            }
        }

        /// <summary>
        /// Builds one BackupItem per remaining row from id, name, short name and switch date, read
        /// by column name. A null switch date stays null, and any other date is formatted with the
        /// display date format.
        /// </summary>
        private List<BackupItem> ReadItems(IDataReader reader) {
            string dateFormat = StringTable.DisplayDateFormat();
            List<BackupItem> items = new List<BackupItem>();
            while (reader.Read()) {
                BackupItem item = new BackupItem();
                item.SetId(DatabaseHelpers.GetValueOrDefault<Guid>(reader, StringTable.CachedString747(), default(Guid)));
                item.SetName(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.NameColumn(), null));
                item.SetShortName(DatabaseHelpers.GetValueOrDefault<string>(reader, StringTable.ShortNameColumn(), null));
                DateTime? switchDate = DatabaseHelpers.GetValueOrDefault<DateTime?>(reader, StringTable.SwitchDateColumn(), default(DateTime?));
                item.SetSwitchDate(switchDate.HasValue ? switchDate.Value.ToString(dateFormat) : null);
                items.Add(item);
            }
            return items;
        }
    }
}
