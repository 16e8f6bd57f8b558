/*
 * Wraps an Access database file reached through the Jet OLE DB provider. The connection string is
 * either passed in or built from a file path, every instance uses the shared mdb dialect, and
 * CreateConnection gives the base class OleDbConnection objects.
 */
namespace valvinia.db.mdb
{
    using System.Data;
    using System.Data.OleDb;


    public class Connection
        : BaseDbConnection
    {
        public Connection()
        {
            m_dialect = Dialect.Instance;
        }


        public Connection(string connection_string)
            : base(connection_string)
        {
            m_dialect = Dialect.Instance;
        }


        public string path_to_mdb
        {
            get
            {
                string to_find = "Data Source=";
                // Takes the text after "Data Source=" up to the next semicolon, or to the end if
                // there is none; "Provider=...;Data Source=C:\db\a.mdb" gives "C:\db\a.mdb".
                int start = m_connection_string.IndexOf(to_find) + to_find.Length;
                int end = m_connection_string.IndexOf(";", start);
                
                if(-1 != end)
                    return m_connection_string.Substring(start, end - start);

                return m_connection_string.Substring(start);
            }
            set
            {
                // The setter rebuilds the whole string from the path, so any other options in the
                // old string are dropped.
                m_connection_string = build_connection_string(value);
            }
        }


        public static string build_connection_string(string fpath_to_mdb)
        {
            return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fpath_to_mdb;
        }


        protected override IDbConnection CreateConnection()
        {
            return new OleDbConnection(connection_string);
        }
    }
}
