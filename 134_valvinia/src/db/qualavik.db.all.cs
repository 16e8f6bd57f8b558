/*
 * Opens database connections for two backends and runs parameterized SQL through them. Connection
 * inspects a connection string to choose between the Jet OLE DB backend and PostgreSQL, then
 * builds the matching wrapper, raw IDbConnection or dialect. BaseDbConnection keeps one lazily
 * opened connection per instance and turns an anonymous object or ExpandoObject into named
 * parameters. It fills a command, runs it inside a logging wrapper and maps each result row either
 * onto a new T by column name or into an ExpandoObject. Callers create the wrapper, issue any
 * number of queries on the shared connection, then Dispose it to close that connection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using valvinia.db.mdb;
using valvinia.db.pg;
using System.Configuration;

namespace valvinia.db
{
    public static class Connection
    {
        public static IConnection Create(string connection_string)
        {
            // rdbms_by_connection_string returns only one of the two constants, so the switch
            // picks mdb.Connection or pg.Connection.
            string rdbms = rdbms_by_connection_string(connection_string);
            switch (rdbms)
            {
                case mdb: return new mdb.Connection(connection_string);
                case pg:  return new pg.Connection(connection_string);
                default: throw new Exception("unexpected rdbms \"" + rdbms + "\"" + " for connection string \"" + connection_string + "\"");
            }
        }

        public static string rdbms_by_connection_string(string connection_string)
        {
            // IndexOf here is case-sensitive, so only a string containing the exact text
            // Provider=Microsoft.Jet.OLEDB is treated as mdb; a string such as
            // Host=localhost;Database=x falls through to pg.
            if (-1 == connection_string.IndexOf("Provider=Microsoft.Jet.OLEDB"))
            {
                return pg; // default
            }
            return mdb;
        }

        /// <summary>
        /// Returns an unopened provider connection and reports through rdbms which backend was
        /// picked, so the caller can fetch the matching dialect with GetDialect.
        /// </summary>
        public static System.Data.IDbConnection Create_DbConnection(string connection_string, out string rdbms)
        {
            rdbms = rdbms_by_connection_string(connection_string);
            switch (rdbms)
            {
                case mdb: return new System.Data.OleDb.OleDbConnection(connection_string);
                case pg:  return new Npgsql.NpgsqlConnection(connection_string);
                default: throw new Exception("unexpected rdbms \"" + rdbms + "\"" + " for connection string \"" + connection_string + "\"");
            }
        }

        /// <summary>
        /// Any string other than the mdb or pg constants throws, so callers should pass a value
        /// produced by rdbms_by_connection_string or one of those constants.
        /// </summary>
        public static IDialect GetDialect(string rdbms)
        {
            switch (rdbms)
            {
                case mdb: return valvinia.db.mdb.Dialect.Instance;
                case pg:  return valvinia.db.pg.Dialect.Instance;
                default:  throw new Exception("unexpected rdbms \"" + rdbms + "\"");
            }
        }

        /// <summary>
        /// These values serve both as the switch labels above and as the results of
        /// rdbms_by_connection_string, so they must stay in step.
        /// </summary>
        public const string mdb = "mdb";
        public const string pg  = "pg";
    }

    /// <summary>
    /// Result list for the untyped query path; each element is an ExpandoObject filled by read_row.
    /// </summary>
    public class Rows : List<object>
    {
    }
}

namespace valvinia.db
{
    using System.Configuration;
    using System.Data;
    using System.Dynamic;
    using System.Linq;
    using System.Reflection;
    using System.Text;
    using System.Web;
    using System.Web.Script.Serialization;
    using log4net;
    using valvinia.db;
    using System.Collections.Generic;

    /// <summary>
    /// Subclasses supply only CreateConnection; every query member here works through the single
    /// IDbConnection it returns.
    /// </summary>
    public abstract class BaseDbConnection : proxy.Dialect, IConnection, IDialect, IDisposable
    {
        protected static string connection_string_from_config(string ConfigFileName, string ConnectionStringKey)
        {
            // Opens the named file as an exe config with no user-level overlay, independent of the
            // running application's own config.
            var configmap = new ExeConfigurationFileMap { 
                ExeConfigFilename = ConfigFileName 
            };
            var config = ConfigurationManager.OpenMappedExeConfiguration(configmap, ConfigurationUserLevel.None); 
            var csettings = config.ConnectionStrings;
            // If ConnectionStringKey is absent the indexer yields null, and reading
            // ConnectionString then throws a NullReferenceException.
            var cs = csettings.ConnectionStrings[ConnectionStringKey];
            return cs.ConnectionString;
        }

        /// <summary>
        /// Set by the string constructor; the parameterless constructor leaves it null unless a
        /// subclass assigns it or overrides connection_string.
        /// </summary>
        public string m_connection_string;

        public BaseDbConnection()
        {
        }

        public BaseDbConnection(string connection_string) : this()
        {
            m_connection_string = connection_string;
        }

        private IDbConnection m_connection;
        
        protected abstract IDbConnection CreateConnection();

        /// <summary>
        /// Opens the connection on the first call and returns the same open instance afterwards, so
        /// every query on this object shares one connection; after Dispose the field is null and
        /// the next call opens a fresh one.
        /// </summary>
        public IDbConnection dbconnection()
        {
            if (null == m_connection)
            {
                var con = CreateConnection();
                con.Open();
                m_connection = con;
            }
            return m_connection;
        }

        public virtual string connection_string 
        {
            get { return m_connection_string; }
        }

        public void Dispose()
        {
            if (null != m_connection)
            {
                // The field is cleared before Close, so a failing Close still leaves no stale
                // reference, and a second Dispose does nothing.
                var c = m_connection;
                m_connection = null;
                c.Close();
            }
        }

        /// <summary>
        /// Skipped rows are read and dropped before counting starts, and limit is checked before
        /// each Read, so nothing past the limit is fetched. Example: limit 2 and skip 3 return rows
        /// 4 and 5, limit 0 reads nothing, -1 means no limit, and any other negative limit yields
        /// an empty list.
        /// </summary>
        protected List<T> execute_DbCommand<T>(IDbCommand cmd, int limit = -1, int skip = 0) where T : new()
        {
            using (var reader = logged(cmd, () => cmd.ExecuteReader()))
            {
                List<T> rows = new List<T>();
                while ((-1 == limit || limit > rows.Count) && reader.Read())
                {
                    if (0 != skip)
                    {
                        skip --;
                        continue;
                    }
                    read_row<T>(reader, rows);
                }
                return rows;
            }
        }

        /// <summary>
        /// Same paging as the generic overload, but each row becomes an ExpandoObject keyed by
        /// column name.
        /// </summary>
        protected Rows execute_DbCommand(IDbCommand cmd, int limit = -1, int skip = 0)
        {
            using (var reader = logged(cmd, () => cmd.ExecuteReader()))
            {
                Rows rows = new Rows();
                while ((-1 == limit || limit > rows.Count) && reader.Read())
                {
                    if (0 != skip)
                    {
                        skip --;
                        continue;
                    }
                    read_row(reader, rows);
                }
                return rows;
            }
        }

        /// <summary>
        /// A fresh T from its parameterless constructor is filled column by column, then appended.
        /// </summary>
        void read_row<T>(IDataReader reader, List<T> rows) where T : new()
        {
            T row = new T();
            for (int i = 0; i < reader.FieldCount; i ++)
            {
                set_row_field(row, reader, i);
            }
            rows.Add(row);
        }

        void read_row(IDataReader reader, Rows rows)
        {
            var row = new ExpandoObject();
            for (int i = 0; i < reader.FieldCount; i ++)
            {
                set_row_field(row, reader, i);
            }
            rows.Add(row);
        }

        private void set_row_field<T>(T row, IDataReader reader, int ifield)
        {
            string field_name = reader.GetName(ifield);
            // A dynamic row takes every column, with DBNull turned into null; a result with two
            // columns of the same name throws on the second Add, because ExpandoObject rejects
            // duplicate keys.
            var dynrow = row as ExpandoObject;
            if (null != dynrow)
            {
                IDictionary<string, object> d = dynrow;
                if (reader.IsDBNull(ifield))
                {
                    d.Add(field_name, null);
                }
                else
                {
                    d.Add(field_name, reader[ifield]);
                }
                return;
            }
            // A typed row is matched by exact, case-sensitive column name, first against a public
            // field and then against a public property; columns matching neither are ignored.
            Type type = typeof(T);
            FieldInfo field = type.GetField(field_name);
            if (null != field)
            {
                object ret = reader.IsDBNull(ifield) ? null : dbvalue_to_field_type(reader[ifield], field.FieldType);
                field.SetValue(row, ret);
                return;
            }
            PropertyInfo property = type.GetProperty(field_name);
            if (null != property)
            {
                object ret = reader.IsDBNull(ifield) ? null : dbvalue_to_field_type(reader[ifield], property.PropertyType);
                property.SetValue(row, ret);
            }
        }

        /// <summary>
        /// A bool target expects the value to box a bool or a short; any other boxed type throws an
        /// InvalidCastException.
        /// </summary>
        protected virtual object dbvalue_to_field_type(object dbvalue, Type t)
        {
            // PG BIT -> C# bool
            if (typeof(bool) == t)
            {
                // Example: true passes through unchanged, a short 1 gives true and a short 0 gives
                // false.
                return dbvalue is bool ? (bool) dbvalue : (short) dbvalue != 0;
            }
            // PG BLOB or PG BYTEA -> C# string
            if (typeof(string) == t  && typeof(byte[]) == dbvalue.GetType())
            {
                // The bytes are decoded as UTF-16 little-endian, two bytes per character.
                return System.Text.Encoding.Unicode.GetString((byte[]) dbvalue);     
            }
            // A non-string value aimed at a string target, such as an int 42, becomes its ToString
            // text "42".
            if (typeof(string) == t  && typeof(string) != dbvalue.GetType())
            {
                return dbvalue.ToString();
            }
            // Anything else is returned as the provider boxed it, so the target member type must
            // accept that type or SetValue throws.
            return dbvalue;
        }

        public List<T> execute_query_limit_skip<T>(string query, object fields, int limit = -1, int skip = 0) where T : new()
        {
            var parameters = fields_to_parameters(fields);
            // The command is disposed only after execute_DbCommand has copied every wanted row
            // into a list, so the returned rows outlive the reader and the command.
            using (var cmd = dbconnection().CreateCommand())
            {
                cmd.CommandText = query;
                fill_parameters(cmd, parameters, cmd.Parameters);
                return execute_DbCommand<T>(cmd, limit, skip);
            }
        }

        public Rows execute_query_limit_skip(string query, object fields, int limit = -1, int skip = 0)
        {
            var parameters = fields_to_parameters(fields);
            using (var cmd = dbconnection().CreateCommand())
            {
                cmd.CommandText = query;
                fill_parameters(cmd, parameters, cmd.Parameters);
                return execute_DbCommand(cmd, limit, skip);
            }
        }

        private static void fill_parameters(IDbCommand cmd, IEnumerable<param> parameters, IDataParameterCollection cmd_Parameters)
        {
            // A null sequence comes from a null fields object, and the command then runs with no
            // parameters.
            if (null == parameters)
            {
                return;
            }
            foreach (var p in parameters)
            {
                var dbparam = cmd.CreateParameter();
                dbparam.ParameterName = p.name;
                // A Guid keeps its own type with DbType.Guid; every other non-null value is sent
                // as its ToString text, so an int 5 goes as "5" and a DateTime in the current
                // culture's format, while null becomes DBNull.Value.
                if (null != p.value && p.value.GetType() == typeof(Guid))
                {
                    dbparam.Value = p.value;
                    dbparam.DbType = DbType.Guid;
                }
                else
                {
                    dbparam.Value = null != p.value ? (object) p.value.ToString() : DBNull.Value;
                }
                cmd_Parameters.Add(dbparam);
            }
        }

        public List<T> execute_query<T>(string query, object fields) where T : new()
        {
            return execute_query_limit_skip<T>(query, fields, -1, 0);
        }

        public Rows execute_query(string query, object fields)
        {
            return execute_query_limit_skip(query, fields, -1, 0);
        }

        /// <summary>
        /// Runs a non-query and returns the provider's affected-row count, using the same shared
        /// connection as the select helpers.
        /// </summary>
        public int execute_query_get_affected_rows(string query, object fields)
        {
            var parameters = fields_to_parameters(fields);
            var connection = dbconnection();
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = query;
                fill_parameters(cmd, parameters, cmd.Parameters);
                return logged(cmd, () => cmd.ExecuteNonQuery());
            }
        }

        public void execute_query_no_results(string query, object fields)
        {
            execute_query_get_affected_rows(query, fields);
        }

        public int insert_row_get_last_insert_id(string table_name, object fields)
        {
            var parameters = fields_to_parameters(fields);
            var sql = new StringBuilder();
            sql.Append("insert into ");
            sql.AppendLine(table_name);
            sql.Append(" ");
            // For fields with properties a and b, this builds insert into t (a, b) values (@a,
            // @b); over three lines, with the placeholders in the same order as the column list.
            string separator = "(";
            foreach (var p in parameters)
            {
                sql.Append(separator).Append(p.name);
                separator = ", ";
            }
            sql.AppendLine(") values");
            separator = "(";
            foreach (var p in parameters)
            {
                sql.Append(separator);
                sql.Append("@").Append(p.name);
                separator = ", ";
            }
            sql.Append(");");
            var connection = dbconnection();
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = sql.ToString();
                fill_parameters(cmd, parameters, cmd.Parameters);
                logged(cmd, () => cmd.ExecuteNonQuery());
                // The same command is reused for the identity query, so its text is swapped for
                // the last_insert_id() SQL and the insert parameters are cleared before
                // ExecuteScalar; both statements run over the one connection held by this object.
                cmd.CommandText = last_insert_id();
                cmd.Parameters.Clear();
                return last_insert_id(logged(cmd, () => cmd.ExecuteScalar()));
            }
        }

        /// <summary>
        /// Unboxes the scalar straight to int, so a provider returning long or decimal needs an
        /// override here or the cast throws InvalidCastException.
        /// </summary>
        protected virtual int last_insert_id(object rint)
        {
            return (int) rint;
        }

        public int update_row_get_affected_rows(string table_name, object fields, object where_fields, string where_conditions)
        {
            var sql = new StringBuilder();
            sql.Append("update ");
            sql.AppendLine(table_name);
            sql.Append(" set ");
            var parameters = fields_to_parameters(fields);
            var where_parameters = null == where_fields ? null : fields_to_parameters(where_fields);
            // Example: fields with name and where_fields with id, and no conditions, give update t
            // set name=@name where id=@id; with neither where argument the statement touches every
            // row.
            string separator = "";
            foreach (var p in parameters)
            {
                sql.Append(separator);
                separator = ", ";
                sql.Append(p.name).Append("=@").Append(p.name);
            }
            // where_conditions, when given, replaces the generated equality list, yet where_fields
            // are still bound below, so the condition text can refer to them as @name.
            if (null != where_conditions)
            {
                sql.Append(" where ").Append(where_conditions);
            }
            else if (null != where_parameters)
            {
                separator = " where ";
                foreach (var p in where_parameters)
                {
                    sql.Append(separator);
                    separator = " and ";
                    sql.Append(p.name).Append("=@").Append(p.name);
                }
            }
            var connection = dbconnection();
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = sql.ToString();
                fill_parameters(cmd, parameters, cmd.Parameters);
                if (null != where_parameters)
                {
                    // Bound after the set parameters, so both groups share one parameter
                    // collection.
                    fill_parameters(cmd, where_parameters, cmd.Parameters);
                }
                return logged(cmd, () => cmd.ExecuteNonQuery());
            }
        }

        public IEnumerable<param> fields_to_parameters(object fields)
        {
            if (null == fields)
            {
                return null;
            }
            var expando = fields as ExpandoObject;
            if (null != expando)
            {
                return expando.Select(p => new param { name = p.Key, value = p.Value });
            }
            // Select is deferred, so property values are read each time the sequence is
            // enumerated; insert and update enumerate it twice, once for the SQL text and once for
            // binding.
            return fields.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public)
                .Select(p => new param { name = p.Name, value = p.GetValue(fields, null) });
        }

        /// <summary>
        /// Formats the SQL text and then each parameter as name=value on its own line, between
        /// dashed markers, for the debug and error logs.
        /// </summary>
        private static string trace(IDbCommand cmd)
        {
            var text = new StringBuilder();
            text.AppendLine();
            text.AppendLine("------------ query:");
            text.AppendLine(cmd.CommandText);
            text.AppendLine("------------ parameters:");
            foreach (IDbDataParameter p in cmd.Parameters)
            {
                text.AppendLine(string.Format("   {0}={1}", p.ParameterName, p.Value));
            }
            text.AppendLine("------------------------");
            return text.ToString();
        }

        private static void safe_trace(IDbCommand cmd)
        {
            // The debug trace is written before execution, and only when verbose_mode is on.
            if (verbose_mode)
            {
                log.Debug(trace(cmd));
            }
        }

        private static void safe_trace_error(Exception ex, IDbCommand cmd)
        {
            if (!verbose_mode)
            {
                log.Error("exception during sql query", ex);
                log.Error(trace(cmd));
            }
        }

        private static void logged(IDbCommand cmd, Action action)
        {
            safe_trace(cmd);
            try
            {
                action();
            }
            catch (Exception ex)
            {
                safe_trace_error(ex, cmd);
                // throw; rethrows the original exception with its stack trace once the error has
                // been logged.
                throw;
            }
        }

        /// <summary>
        /// The generic form returns the command's result, whether a reader, a row count or a
        /// scalar, while applying the same trace-first pattern.
        /// </summary>
        private static T logged<T>(IDbCommand cmd, Func<T> action)
        {
            safe_trace(cmd);
            try
            {
                return action();
            }
            catch (Exception ex)
            {
                safe_trace_error(ex, cmd);
                throw;
            }
        }

        static ILog log = LogManager.GetLogger(typeof(BaseDbConnection));
        static bool? _verbose_mode;

        static bool verbose_mode
        {
            get
            {
                if (!_verbose_mode.HasValue)
                {
                    var appsettings = ConfigurationManager.AppSettings;
                    var key = typeof(BaseDbConnection).FullName + ".verbose-mode";
                    var value = appsettings[key];
                    // The setting key is the full type name plus .verbose-mode; only the value
                    // TRUE in any letter case enables it, and the result is cached after the first
                    // read, so later config changes are not seen.
                    _verbose_mode = !string.IsNullOrEmpty(value) && string.Equals(value, "TRUE", StringComparison.OrdinalIgnoreCase); 
                }
                return _verbose_mode.HasValue && _verbose_mode.Value;
            }
        }

        /// <summary>
        /// Name and value pair produced by fields_to_parameters; the name serves both as the SQL
        /// column name and, prefixed with @, as the parameter name.
        /// </summary>
        public class param
        {
            public string name;
            public object value;
        }
    }
}
