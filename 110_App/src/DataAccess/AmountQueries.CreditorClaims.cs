/*
 * Saves pending registry rows from a typed dataset inside a transaction, reads the set of changed
 * ids for a given id, and searches creditor claims by text or by date. Before searching, the query
 * text has LIKE special characters escaped. The configured connection type then picks the SQL
 * dialect. The primary type runs on the shared connection with top as the first format argument.
 * The secondary type opens its own connection and passes top last. Any other type yields null.
 * Every helper that builds a SQL fragment reads the configured type again, so its fragments match
 * the dialect the search chose.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using GARTARO.DBHelpers;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;
using ModClaim = CreditorRegistry.CreditorRegistryDataSet;

namespace DataAccess
{
    public partial class AmountQueries
    {
        /// <summary>
        /// If no transaction is passed, the method begins a ReadCommitted transaction, commits it
        /// and rolls it back on failure. A transaction supplied by the caller is never committed or
        /// rolled back here. A null connection falls back to DbConnectionManager.Connection.
        /// </summary>
        public static void SaveDataSet(ModClaim dataSet, IDbTransaction transaction = null, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            var adapter = new ChildAdapter(ref connection);

            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                // All three adapter commands share one transaction, so inserts, updates and
                // deletes are committed or undone together.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;

                var table = dataSet.RegistryTable;
                // Changes are sent as inserts, then updates, then deletes. GetChanges returns null
                // when no row is in that state, so that pass is skipped.
                var added = table.GetChanges(DataRowState.Added);
                if (added != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, added);
                }
                var modified = table.GetChanges(DataRowState.Modified);
                if (modified != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, modified);
                }
                var deleted = table.GetChanges(DataRowState.Deleted);
                if (deleted != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, deleted);
                }

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                if (transaction == null)
                {
                    // The null check covers the case where BeginTransaction threw before
                    // Transaction was set.
                    adapter.Transaction?.Rollback();
                }

                // The original exception becomes the inner exception of the DataAccessException.
                throw new DataAccessException(StringTable.SaveClaimsError(), error);
            }
        }

        /// <summary>
        /// Runs on the shared connection, and the given transaction is assigned to the command even
        /// when it is null. The first column of each row is read as a Guid, and the HashSet drops
        /// duplicate ids.
        /// </summary>
        public static HashSet<Guid> GetChangedIds(Guid id, IDbTransaction transaction = null)
        {
            var adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            IDbCommand command = adapter.SelectChangedIdsCommand(id);
            command.Transaction = transaction;
            var ids = new HashSet<Guid>();
            using (command)
            {
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var value = reader.GetGuid(0);
                        ids.Add(value);
                    }
                }
            }

            return ids;
        }

        /// <summary>
        /// The checked cast makes any top outside 0..255 throw OverflowException, for example top =
        /// 300. The catch below wraps that exception, and any read failure, in a
        /// DataAccessException.
        /// </summary>
        public static IEnumerable<CreditorSelectForEfrsbInfo> GetCreditorClaims(QueryCreditorClaim query, int top = 10)
        {
            try
            {
                // Each special character is replaced by its escaped form before the text is used
                // in the filter or bound as a parameter.
                query.QueryText = query?.QueryText.Replace(StringTable.LikeSpecialChar1(), StringTable.LikeEscapedChar1()).Replace(StringTable.LikeSpecialChar2(), StringTable.LikeEscapedChar2()).Replace(StringTable.CachedString950(), StringTable.LikeEscapedChar3()).Replace(StringTable.LikeSpecialChar4(), StringTable.LikeEscapedChar4());
                return ReadCreditorClaims(query, checked((byte)top));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new DataAccessException(StringTable.LoadClaimsError(), error);
            }
        }

        private static IEnumerable<CreditorSelectForEfrsbInfo> ReadCreditorClaims(QueryCreditorClaim query, byte top = 10)
        {
            if (Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.PrimaryConnectionType(), false) == 0)
            {
                // The command is disposed here, but the shared connection stays open for other
                // callers.
                using (IDbCommand command = DbConnectionManager.Connection.CreateCommand())
                {
                    SetCreditorClaimParameters(command, query, top);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        return CreditorSelectForEfrsbInfo.GetItems(reader);
                    }
                }
            }

            // A type that is neither primary nor secondary returns null instead of throwing.
            if (Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.SecondaryConnectionType(), false) != 0)
            {
                return null;
            }

            // The secondary dialect opens its own connection, which is disposed after the read.
            // The ids argument is passed as null.
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    SetCreditorClaimParametersWithIds(command, query, null, top);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        return CreditorSelectForEfrsbInfo.GetItems(reader);
                    }
                }
            }
        }

        private static void SetCreditorClaimParameters(IDbCommand command, QueryCreditorClaim query, byte top = 10)
        {
            // A date query uses the fixed date clause and binds the date parameter. Otherwise the
            // text filter is used and the text is bound. Both paths bind the manager procedure id
            // from query.ManagerProcedureInfo.
            var filter = query.DateQuery.HasValue ? BuildEmptyFilter(query.QueryText) : BuildTextFilter(query.QueryText);

            {
                string text = BuildGuidFilter(query.ExcludeClaimIds);
                // Arguments are passed as top, filter, the exclude-ids clause (empty when there
                // are none), sort, and the extra filter clause.
                command.CommandText = string.Format(StringTable.ClaimsQueryFormat(), top, filter, text, GetSortClause(), GetFilterClause());
                DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), query.ManagerProcedureInfo.ManProcId, DbType.Guid);
                if (query.DateQuery.HasValue)
                {
                    DbAdapterHelper.AddParameter(command, StringTable.DateParameterName(), query.DateQuery, DbType.DateTime);
                }
                else
                {
                    // The primary dialect binds the raw escaped text.
                    DbAdapterHelper.AddParameter(command, StringTable.TextParameterName(), query.QueryText, DbType.String);
                }
            }
        }

        private static void SetCreditorClaimParametersWithIds(IDbCommand command, QueryCreditorClaim query, byte[] ids = null, byte top = 10)
        {
            var filter = query.DateQuery.HasValue ? BuildEmptyFilter(query.QueryText) : BuildTextFilter(query.QueryText);

            {
                string text = BuildGuidFilter(query.ExcludeClaimIds);
                // Here top is the last format argument, so this format string must reference it at
                // index 4, not index 0.
                command.CommandText = string.Format(StringTable.ClaimsQueryFormatSecondary(), filter, text, GetSortClause(), GetFilterClause(), top);
                DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), query.ManagerProcedureInfo.ManProcId, DbType.Guid);
                if (query.DateQuery.HasValue)
                {
                    DbAdapterHelper.AddParameter(command, StringTable.DateParameterName(), query.DateQuery, DbType.DateTime);
                }
                else
                {
                    // The secondary dialect wraps the text with TextPatternFormat before binding
                    // it.
                    DbAdapterHelper.AddParameter(command, StringTable.TextParameterName(), string.Format(StringTable.TextPatternFormat(), query.QueryText), DbType.String);
                }
            }
        }

        private static string BuildGuidFilter(IEnumerable<Guid> ids)
        {
            string result;
            // An empty id sequence yields an empty string, which adds no exclusion clause to the
            // query.
            if (!ids.Any())
            {
                result = string.Empty;
            }
            else
            {
                result = string.Format(StringTable.ExcludeIdsFilterFormat(), BuildGuidList(ids));
            }

            return result;
        }

        private static string BuildGuidList(IEnumerable<Guid> ids)
        {
            string result;
            // Each Guid is formatted with a template for its dialect: CachedString740 for primary
            // and CachedString739 otherwise. The results are joined with LocalText487, so two ids
            // give two formatted items with one separator between them.
            result = !Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.PrimaryConnectionType(), false).Equals(0) ? string.Join(StringTable.LocalText487(), ids.Select(id => string.Format(StringTable.CachedString739(), id))) : string.Join(StringTable.LocalText487(), ids.Select(id => string.Format(StringTable.CachedString740(), id)));

            return result;
        }

        private static string BuildTextFilter(string text)
        {
            string result;
            // On primary, the text is lowercased, its quotes are doubled, and it is embedded in
            // TextFilterFormat along with the constant 1. Other types get the fixed
            // TextFilterSecondary clause, which does not use the text.
            result = !Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.PrimaryConnectionType(), false).Equals(0) ? StringTable.TextFilterSecondary() : string.Format(StringTable.TextFilterFormat(), 1, QuoteLiteral(text.ToLower()));

            return result;
        }

        private static string QuoteLiteral(string text)
        {
            // Doubling single quotes keeps the value inside an SQL string literal; for example,
            // it's becomes it''s.
            return text.Replace("'", "''");
        }

        /// <summary>
        /// The text argument is ignored, and the fixed date clause is returned.
        /// </summary>
        private static string BuildEmptyFilter(string text)
        {
            return StringTable.DateFilterClause();
        }

        private static string GetSortClause()
        {
            string result;
            // Primary gets SortClausePrimary, and every other type gets SortClauseSecondary.
            result = !Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.PrimaryConnectionType(), false).Equals(0) ? StringTable.SortClauseSecondary() : StringTable.SortClausePrimary();

            return result;
        }

        private static string GetFilterClause()
        {
            string result;
            // Chosen the same way as the sort clause, so both fragments always match one dialect.
            result = !Operators.CompareString(DbConnectionUtils.GetConnectionTypeByConfig(), StringTable.PrimaryConnectionType(), false).Equals(0) ? StringTable.FilterClauseSecondary() : StringTable.FilterClausePrimary();

            return result;
        }
    }
}
