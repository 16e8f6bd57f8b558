/*
 * Base class for table adapters. It picks a connection, creates an OleDb or Npgsql data adapter to
 * match it, and builds commands whose SQL is rewritten when the connection produces Npgsql
 * commands. Each of the four command properties stores its value and passes it on to DataAdapter,
 * which the constructor has already created, so a derived constructor's assignments through these
 * setters reach the data adapter. Connection, Transaction and the remaining commands are public
 * fields that callers read or set directly.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using AmaCore;
using App.Data4;
using App.Resources;

namespace DataSync {
	[global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public abstract class AdapterBase
    {
        
        public IDbCommand SelectCommand
        {
            get
            {
                return selectCommand;
            }
            set
            {
                selectCommand = value;
                // DataAdapter is created in the constructor, so it is null here only if a caller
                // has cleared that public field; in that case the command is kept but not
                // forwarded.
                if (null != DataAdapter)
                {
                    DataAdapter.SelectCommand = selectCommand;
                }
            }
        }

        public IDbCommand InsertCommand
        {
            get
            {
                return insertCommand;
            }
            set
            {
                insertCommand = value;
                if (null != DataAdapter)
                {
                    DataAdapter.InsertCommand = insertCommand;
                }
            }
        }

        public IDbCommand UpdateCommand
        {
            get
            {
                return updateCommand;
            }
            set
            {
                updateCommand = value;
                if (null != DataAdapter)
                {
                    DataAdapter.UpdateCommand = updateCommand;
                }
            }
        }

        public IDbCommand DeleteCommand
        {
            get
            {
                return deleteCommand;
            }
            set
            {
                deleteCommand = value;
                if (null != DataAdapter)
                {
                    DataAdapter.DeleteCommand = deleteCommand;
                }
            }
        }
		
        private IDbCommand selectCommand;

        private IDbCommand insertCommand;

        private IDbCommand updateCommand;

        private IDbCommand deleteCommand;

        public IDbConnection Connection;
        public IDbTransaction Transaction;

        public IDbDataAdapter DataAdapter;
        public IDbCommand SecondaryCommand;

        public IDbCommand ReadCommand;
        public IDbCommand WriteCommand;

        public AdapterBase(ref IDbConnection connection) {
            Initialize(ref connection);
        }

        /// <summary>
        /// A null connection makes the adapter use the shared DbConnectionManager connection,
        /// calling ResetConnection when OpenConnection returns false. The ref argument is never
        /// written, so the caller's variable stays null. DataAdapter is created last because its
        /// type depends on Connection.
        /// </summary>
        private void Initialize(ref IDbConnection connection) {
            if (null == connection)
            {
                if (!DbConnectionManager.OpenConnection(AppConfig.Current().UseLargeIcons))
                {
                    DbConnectionManager.ResetConnection();
                }
                this.Connection = DbConnectionManager.Connection;
            }
            else
            {
                this.Connection = connection;
            }
            this.DataAdapter = CreateDataAdapter();
        }

        /// <summary>
        /// The Npgsql check looks at the runtime type of the created command, so other providers
        /// keep the SQL as written. Transaction is not assigned to the command here.
        /// </summary>
        public IDbCommand CreateCommand2(string sql) {
            IDbCommand command;
            command = this.Connection.CreateCommand();
            command.CommandText = sql;
            if (command.GetType().Equals(typeof(Npgsql.NpgsqlCommand))) {
                command.CommandText = ConvertForNpgsql(sql);
            }
            return command;
        }

        /// <summary>
        /// Same steps as CreateCommand2, but for any given connection and without needing an
        /// adapter instance.
        /// </summary>
        public static IDbCommand CreateCommand3(IDbConnection connection, string sql) {
            IDbCommand command;
            command = connection.CreateCommand();
            command.CommandText = sql;
            if (command.GetType().Equals(typeof(Npgsql.NpgsqlCommand))) {
                command.CommandText = ConvertForNpgsql(sql);
            }
            return command;
        }

        private static string ConvertForNpgsql(string sql)
        {
            // The row-limit rewrite runs before token replacement, so the pattern is matched
            // against the text before any token has changed.
            sql = ReplaceRowLimit(sql);
            sql = ReplaceDialectTokens(sql);
            return sql;
        }

        private static string ReplaceRowLimit(string sql)
        {
            System.Text.RegularExpressions.Match match;
            // Matches on a lowercased copy but applies its Index and Length to the original text,
            // which requires lowercasing to leave the length unchanged.
            match = System.Text.RegularExpressions.Regex.Match(sql.ToLower(), StringTable.RowLimitPattern());
            if (match.Success)
            {
                int limit;
                // The limit is the second space-separated word of the match: a match reading "word
                // 25" gives 25. A match with no space, or with a non-number in that place, throws.
                limit = int.Parse(match.Value.Split(' ')[1]);
                // Removes the match and the one character after it, so if the match ends the
                // string, Remove throws.
                sql = sql.Remove(match.Index, match.Length + 1);
                // RowLimitFormat receives the shortened SQL as {0} and the limit as {1}.
                sql = string.Format(StringTable.RowLimitFormat(), sql, limit);
            }
            return sql;
        }

        private static string ReplaceDialectTokens(string sql)
        {
            // Start 1 and count -1 replace every occurrence, and CompareMethod.Binary makes the
            // match case-sensitive.
            sql =Strings.Replace(sql, StringTable.SourceDialectToken(), StringTable.TargetDialectToken(),1, -1, CompareMethod.Binary);
            return sql;
        }

        private IDbDataAdapter CreateDataAdapter()
        {
            DbConnectionManager.ConnectionKind kind;
            kind = DbConnectionManager.GetConnectionKind(this.Connection);
            IDbDataAdapter adapter= null;
            // OleDb and Npgsql are the only kinds handled; any other kind throws
            // NotSupportedException from the constructor, so no adapter is built.
            switch (kind) {
                case DbConnectionManager.ConnectionKind.OleDb:
                    adapter = new System.Data.OleDb.OleDbDataAdapter();
                    break;
                case DbConnectionManager.ConnectionKind.Npgsql:
                    adapter = new Npgsql.NpgsqlDataAdapter();
                    break;
                default:
                    throw new NotSupportedException(StringTable.UnsupportedConnectionMessage());
                    
            }

            return adapter;

        }
    }
}
