/*
 * Opens PostgreSQL connections through Npgsql, building the connection string from Host, Port,
 * Database, Username and Password when none was given. Each new connection gets its date style set
 * before first use, and generated keys are read as 64-bit values and folded into an int.
 */
using System.Data;
using Npgsql;

namespace valvinia.db.pg
{
    public class Connection: BaseDbConnection
    {
        public string Host;
        public int? Port;
        public string Database;
        public string Username;
        public string Password;

        public Connection()
        {
            m_dialect = Dialect.Instance;
        }

        public Connection(string connection_string)
            : base(connection_string)
        {
            m_dialect = Dialect.Instance;
        }

        /// <summary>
        /// Built once and cached in m_connection_string, so field changes after the first read have
        /// no effect. An empty Host becomes localhost, and a null Port keeps the builder's default.
        /// </summary>
        override public string connection_string
        {
            get
            {
                if (string.IsNullOrEmpty(m_connection_string))
                {
                    var connstr = new NpgsqlConnectionStringBuilder();
                    connstr.Host = string.IsNullOrEmpty(Host) ? "localhost": Host ;
                    if (Port != null)
                        connstr.Port = (int)Port;
                    connstr.Database = Database;
                    connstr.Username = Username;
                    connstr.Password = Password;
                    m_connection_string = connstr.ToString();
                }
                return m_connection_string;
            }
        }

        protected override IDbConnection CreateConnection()
        {
            return new NpgsqlConnection(connection_string);
        }

        /// <summary>
        /// lastval returns a bigint, so rint is a boxed long. Values at or above int.MaxValue wrap
        /// by remainder: 2147483648 becomes 1, and 2147483647 becomes 0.
        /// </summary>
        protected override int last_insert_id(object rint)
        {
            const long mod = int.MaxValue;
            long lid = (long)rint;
            return (int)(lid % mod);
        }

        /// <summary>
        /// Runs before the connection is cached, so every query on it outputs dates in ISO form and
        /// reads ambiguous input dates as day-month-year.
        /// </summary>
        protected override void OnOpen(IDbConnection con)
        {
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = "set datestyle = 'ISO, DMY';";
                cmd.ExecuteNonQuery();
            }
        }
    }
}
