/*
 * Opens PostgreSQL connections through Npgsql, from either a full connection string or separate
 * host, port, database and credential fields. Values read from the database are converted into the
 * types the base class asks for.
 */
namespace valvinia.db.pg
{
    using System;
    using System.Data;
    using Npgsql;
    using System.Text;


    public class Connection
        : BaseDbConnection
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


        public override string connection_string
        {
            get
            {
                // The string is built from the fields only on the first read when none was given,
                // and is then cached, so later changes to the fields do not reach it. Host falls
                // back to localhost and Port to the builder's default.
                if (string.IsNullOrEmpty(m_connection_string))
                {
                    var csb = new NpgsqlConnectionStringBuilder();
                    csb.Host = !string.IsNullOrEmpty(Host) ? Host : "localhost";

                    if (Port.HasValue)
                        csb.Port = Port.Value;

                    csb.Database = Database;
                    csb.UserName = Username;
                    csb.Password = Password;

                    m_connection_string = csb.ToString();
                }

                return m_connection_string;
            }
        }


        protected override IDbConnection CreateConnection()
        {
            return new NpgsqlConnection(connection_string);
        }


        protected override object dbvalue_to_field_type(object dbvalue, Type ftype)
        {
            // чтение из int2, потому что считали, что больше не нужно будет и 
            // стали хранить в int2.
            if (typeof(bool) == ftype && dbvalue is Int16)
            {
                // An int2 value of 0 gives false, and any other value gives true.
                return 0 != ((Int16)dbvalue);
            }

            // чтение из bytea и запись в string
            if (typeof(string) == ftype && typeof(byte[]) == dbvalue.GetType())
            {
                return Encoding.UTF8.GetString((byte[])dbvalue);
            }
            
            // int8 и прочие не строковые значения, а нужна строка.
            if (typeof(string) == ftype && typeof(string) != dbvalue.GetType())
            {
                return dbvalue.ToString();
            }

            if (typeof(int) == ftype)
            {
                return System.Convert.ToInt32(dbvalue);
            }

            return dbvalue;
        }


        protected override int last_insert_id(object rint)
        {
            // lastval() comes back as a long and is reduced modulo 2147483647 to fit an int, so
            // 2147483650 becomes 3.
            return (int)(((long)rint) % 2147483647);
        }
    }
}
