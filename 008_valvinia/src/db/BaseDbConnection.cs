/*
 * Runs SQL on one lazily opened ADO.NET connection and maps the results to typed objects or
 * dynamic rows. Callers pass parameters as an anonymous object or an ExpandoObject.
 * fields_to_parameters turns them into name/value pairs, fill_parameters binds them to the
 * command, and logged wraps each execution with tracing. Subclasses supply CreateConnection, may
 * override OnOpen, dbvalue_to_field_type and last_insert_id, and set m_dialect so the inherited
 * proxy.Dialect methods have a target. Rows are read forward only, dropping the first skip rows
 * and stopping at limit.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Dynamic;
using System.Linq;
using System.Reflection;
using System.Text;
using log4net;

namespace valvinia.db
{
    public abstract class BaseDbConnection : proxy.Dialect, IConnection
    {
        public string m_connection_string;
        /// <summary>
        /// Shared by all instances; null until verbose_mode first reads the setting.
        /// </summary>
        static bool? _verbose_mode;
        /// <summary>
        /// Opened by the first dbconnection call and reused by every query of this instance until
        /// Dispose.
        /// </summary>
        IDbConnection m_connection = null;

        protected abstract IDbConnection CreateConnection();

        public BaseDbConnection()
        {
        }

        public BaseDbConnection(string connection_string)
            : this()
        {
            m_connection_string = connection_string;
        }

        /// <summary>
        /// Stores the connection only after Open and OnOpen succeed, so if either throws,
        /// m_connection stays null and the next call tries again.
        /// </summary>
        public IDbConnection dbconnection()
        {
            if (null == m_connection)
            {
                var con = CreateConnection();
                con.Open();
                OnOpen(con);
                m_connection = con;
            }
            return m_connection;
        }

        /// <summary>
        /// Runs once per opened connection, before it is cached and used for queries.
        /// </summary>
        protected virtual void OnOpen(IDbConnection con)
        {
        }

        public virtual string connection_string
        {
            get { return m_connection_string; }
        }

        /// <summary>
        /// Clears the field before Close, so even if Close throws, the next dbconnection call opens
        /// a new connection.
        /// </summary>
        public void Dispose()
        {
            if (null != m_connection)
            {
                var c = m_connection;
                m_connection = null;
                c.Close();
            }
        }

        /// <summary>
        /// Reads until limit rows are kept or the reader ends; -1 means no limit and 0 returns an
        /// empty list without reading. The first skip rows are read and dropped. Example: with
        /// limit 2 and skip 3 over 10 rows, rows 1 to 3 are dropped, rows 4 and 5 are kept, and the
        /// loop stops before reading row 6.
        /// </summary>
        protected List<T> execute_DbCommand<T>(IDbCommand cmd, int limit = -1, int skip = 0) where T : new()
        {
            using (var reader = logged(cmd, () => cmd.ExecuteReader()))
            {
                var rows = new List<T>();
                while ((-1 == limit || limit > rows.Count) && reader.Read())
                {
                    if (0 != skip)
                        skip--;
                    else
                        read_row(reader, rows);
                }
                return rows;
            }
        }

        /// <summary>
        /// Same loop as the generic overload, but each row becomes an ExpandoObject.
        /// </summary>
        protected Rows execute_DbCommand(IDbCommand cmd, int limit = -1, int skip = 0)
        {
            using (var reader = logged(cmd, () => cmd.ExecuteReader()))
            {
                var rows = new Rows();
                while ((-1 == limit || limit > rows.Count) && reader.Read())
                {
                    if (0 != skip)
                        skip--;
                    else
                        read_row(reader, rows);
                }
                return rows;
            }
        }

        void read_row<T>(IDataReader reader, List<T> rows) where T : new()
        {
            var row = new T();
            for (int i = 0; i < reader.FieldCount; i++)
                set_row_field(row, reader, i);
            rows.Add(row);
        }

        void read_row(IDataReader reader, Rows rows)
        {
            var row = new ExpandoObject();
            for (int i = 0; i < reader.FieldCount; i++)
                set_row_field(row, reader, i);
            rows.Add(row);
        }

        /// <summary>
        /// For an ExpandoObject, each column becomes a key holding the raw value, or null for
        /// DBNull, and Add throws if two columns share a name. For other types, the column name is
        /// matched case-sensitively to a public field first, then to a public property. Columns
        /// with no match are ignored.
        /// </summary>
        void set_row_field<T>(T row, IDataReader reader, int ifield)
        {
            string name = reader.GetName(ifield);
            var expando = (object)row as ExpandoObject;
            if (null != expando)
            {
                IDictionary<string, object> dict = expando;
                if (reader.IsDBNull(ifield))
                    dict.Add(name, null);
                else
                    dict.Add(name, reader[ifield]);
                return;
            }

            Type type = typeof(T);
            FieldInfo field = type.GetField(name);
            if (null != field)
            {
                object value = reader.IsDBNull(ifield) ? null : dbvalue_to_field_type(reader[ifield], field.FieldType);
                field.SetValue(row, value);
                return;
            }

            PropertyInfo property = type.GetProperty(name);
            if (null != property)
            {
                object value = reader.IsDBNull(ifield) ? null : dbvalue_to_field_type(reader[ifield], property.PropertyType);
                property.SetValue(row, value);
            }
        }

        /// <summary>
        /// Called only for non-null values. A short becomes a bool, true when non-zero. Byte arrays
        /// and strings convert both ways as UTF-8. Any other value headed for a string uses
        /// ToString, and int targets go through Convert.ToInt32. Every other case returns the value
        /// unchanged, leaving any mismatch to SetValue.
        /// </summary>
        protected virtual object dbvalue_to_field_type(object dbvalue, Type ftype)
        {
            if (typeof(bool) == ftype && dbvalue is short)
                return (short)dbvalue != 0;
            if (typeof(string) == ftype && typeof(byte[]) == dbvalue.GetType())
                return Encoding.UTF8.GetString((byte[])dbvalue);
            if (typeof(byte[]) == ftype && typeof(string) == dbvalue.GetType())
                return Encoding.UTF8.GetBytes((string)dbvalue);
            if (typeof(string) == ftype && typeof(string) != dbvalue.GetType())
                return dbvalue.ToString();
            if (typeof(int) == ftype)
                return Convert.ToInt32(dbvalue);
            return dbvalue;
        }

        public List<T> execute_query_limit_skip<T>(string query, object fields, int limit = -1, int skip = 0) where T : new()
        {
            var parameters = fields_to_parameters(fields);
            var con = dbconnection();
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = query;
                fill_parameters(cmd, parameters, cmd.Parameters);
                return execute_DbCommand<T>(cmd, limit, skip);
            }
        }

        public Rows execute_query_limit_skip(string query, object fields, int limit = -1, int skip = 0)
        {
            var parameters = fields_to_parameters(fields);
            var con = dbconnection();
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = query;
                fill_parameters(cmd, parameters, cmd.Parameters);
                return execute_DbCommand(cmd, limit, skip);
            }
        }

        /// <summary>
        /// A null parameter list adds nothing. Null becomes DBNull and byte arrays pass through
        /// unchanged. Every other value is sent as its ToString text, so the int 42 is bound as
        /// "42" and a DateTime as text in the current culture's format.
        /// </summary>
        public static void fill_parameters(IDbCommand cmd, IEnumerable<param> parameters, IDataParameterCollection cmd_Parameters)
        {
            if (null == parameters)
                return;
            foreach (var p in parameters)
            {
                var dbparam = cmd.CreateParameter();
                dbparam.ParameterName = p.name;
                object value = p.value;
                if (null == value)
                    dbparam.Value = DBNull.Value;
                else if (typeof(byte[]) == value.GetType())
                    dbparam.Value = value;
                else
                    dbparam.Value = value.ToString();
                // Npgsql 4 types a string as text, which PostgreSQL does not compare with numbers or
                // dates; sent untyped, the server reads the text as the column's type.
                if (dbparam is Npgsql.NpgsqlParameter npgsql_param && null != value && !(value is byte[]))
                    npgsql_param.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown;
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

        public int execute_query_get_affected_rows(string query, object fields)
        {
            var parameters = fields_to_parameters(fields);
            var con = dbconnection();
            using (var cmd = con.CreateCommand())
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

        public string prepare_insert_query(string table_name, IEnumerable<param> parameters)
        {
            var sb = new StringBuilder();
            sb.Append("insert into ");
            sb.AppendLine(table_name);
            sb.Append(" ");
            string sep = "(";
            foreach (var p in parameters)
            {
                sb.Append(sep).Append(p.name);
                sep = ", ";
            }
            sb.AppendLine(") values");
            sep = "(";
            foreach (var p in parameters)
            {
                sb.Append(sep);
                sb.Append("@").Append(p.name);
                sep = ", ";
            }
            sb.Append(");");
            return sb.ToString();
        }

        /// <summary>
        /// Runs the insert and then reuses the same command, cleared of parameters, with the
        /// dialect's last_insert_id text to read the generated key on the same session. The
        /// parameter sequence is lazy, so each of its three enumerations reads the field values
        /// again.
        /// </summary>
        public int insert_row_get_last_insert_id(string table_name, object fields)
        {
            var parameters = fields_to_parameters(fields);
            var con = dbconnection();
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = prepare_insert_query(table_name, parameters);
                fill_parameters(cmd, parameters, cmd.Parameters);
                logged(cmd, () => cmd.ExecuteNonQuery());
                cmd.CommandText = last_insert_id();
                cmd.Parameters.Clear();
                return last_insert_id(logged(cmd, () => cmd.ExecuteScalar()));
            }
        }

        /// <summary>
        /// Unboxes the scalar as an int, so a boxed long or decimal throws InvalidCastException;
        /// the pg subclass overrides this for the long from lastval.
        /// </summary>
        protected virtual int last_insert_id(object rint)
        {
            return (int)rint;
        }

        public int update_row_get_affected_rows(string table_name, object fields, object where_fields, string where_conditions)
        {
            var sb = new StringBuilder();
            sb.Append("update ");
            sb.AppendLine(table_name);
            sb.Append(" set ");
            var parameters = fields_to_parameters(fields);
            var where_parameters = null == where_fields ? null : fields_to_parameters(where_fields);
            string sep = "";
            foreach (var p in parameters)
            {
                sb.Append(sep);
                sep = ", ";
                sb.Append(p.name).Append("=@").Append(p.name);
            }
            if (null != where_conditions)
            {
                sb.Append(" where ").Append(where_conditions);
            }
            else if (null != where_parameters)
            {
                sep = " where ";
                foreach (var p in where_parameters)
                {
                    sb.Append(sep);
                    sep = " and ";
                    sb.Append(p.name).Append("=@").Append(p.name);
                }
            }
            var con = dbconnection();
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = sb.ToString();
                fill_parameters(cmd, parameters, cmd.Parameters);
                if (null != where_parameters)
                    fill_parameters(cmd, where_parameters, cmd.Parameters);
                return logged(cmd, () => cmd.ExecuteNonQuery());
            }
        }

        /// <summary>
        /// Returns null for null input. An ExpandoObject gives its keys and values. Any other
        /// object gives its public instance properties, so anonymous types work but public fields
        /// of a plain class are ignored. The result is a deferred query, evaluated again on each
        /// enumeration.
        /// </summary>
        public IEnumerable<param> fields_to_parameters(object fields)
        {
            if (null == fields)
                return null;

            var expando = fields as ExpandoObject;
            if (null != expando)
            {
                IDictionary<string, object> dict = expando;
                return dict.Select(p => new param { name = p.Key, value = p.Value });
            }

            var properties = fields.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
            return properties.Select(p => new param { name = p.Name, value = p.GetValue(fields, null) });
        }

        public static void append_for_trace(StringBuilder sb, IDataParameterCollection Parameters)
        {
            foreach (IDbDataParameter p in Parameters)
                sb.AppendLine(string.Format("   {0}={1}", p.ParameterName, p.Value));
        }

        static string trace(IDbCommand cmd)
        {
            var sb = new StringBuilder();
            sb.AppendLine();
            sb.AppendLine("------------ query:");
            sb.AppendLine(cmd.CommandText);
            sb.AppendLine("------------ parameters:");
            append_for_trace(sb, cmd.Parameters);
            sb.AppendLine("------------------------");
            return sb.ToString();
        }

        static void safe_trace(IDbCommand cmd)
        {
            if (verbose_mode)
                log.Debug(trace(cmd));
        }

        /// <summary>
        /// In verbose mode nothing is logged here, because the query was already traced before it
        /// ran; otherwise the error and the query are logged together.
        /// </summary>
        static void safe_trace_error(Exception ex, IDbCommand cmd)
        {
            if (!verbose_mode)
            {
                log.Error("exception during sql query", ex);
                log.Error(trace(cmd));
            }
        }

        static void logged(IDbCommand cmd, Action action)
        {
            safe_trace(cmd);
            try
            {
                action();
            }
            catch (Exception ex)
            {
                safe_trace_error(ex, cmd);
                throw;
            }
        }

        /// <summary>
        /// Traces the command before running it. On failure it logs through safe_trace_error and
        /// rethrows with throw, keeping the original stack trace.
        /// </summary>
        static T logged<T>(IDbCommand cmd, Func<T> action)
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

        /// <summary>
        /// Read once from AppSettings under the key valvinia.db.BaseDbConnection.verbose-mode,
        /// where only TRUE, in any letter case, turns it on. The result is cached in a static
        /// field, so later changes to the setting are not seen by the running process.
        /// </summary>
        static bool verbose_mode
        {
            get
            {
                if (!_verbose_mode.HasValue)
                {
                    var settings = LocalConfigurationManager.AppSettings;
                    string key = typeof(BaseDbConnection).FullName + ".verbose-mode";
                    string value = settings[key];
                    _verbose_mode = !string.IsNullOrEmpty(value) && string.Equals(value, "TRUE", StringComparison.OrdinalIgnoreCase);
                }
                return _verbose_mode.HasValue && _verbose_mode.Value;
            }
        }

        static ILog log = LogManager.GetLogger(typeof(BaseDbConnection));

        /// <summary>
        /// name is both the column name in generated insert and update text and the bound parameter
        /// name.
        /// </summary>
        public class param
        {
            public string name;
            public object value;
        }
    }
}
