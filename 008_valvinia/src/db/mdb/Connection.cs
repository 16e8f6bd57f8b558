/*
 * Opens an Access database file through OLE DB with the Jet 4.0 provider and uses the mdb dialect
 * for SQL fragments.
 */
using System.Data;
using System.Data.OleDb;

namespace valvinia.db.mdb
{
    public class Connection: BaseDbConnection
    {
        public Connection()
        {
            // Gives the inherited proxy.Dialect methods their target.
            m_dialect = Dialect.Instance;
        }

        public Connection(string connection_string)
            : base(connection_string)
        {
            m_dialect = Dialect.Instance;
        }

        /// <summary>
        /// Returns the text after "Data Source=" up to the next semicolon or the end of the string,
        /// so "Provider=x;Data Source=a.mdb" gives "a.mdb". The key must be present; otherwise the
        /// search starts at index 11. Setting the path rebuilds the whole connection string.
        /// </summary>
        public string path_to_mdb
        {
            get
            {
                string datasource = "Data Source=";
                int i0 = m_connection_string.IndexOf(datasource);
                int i1 = i0 + datasource.Length;
                int i2 = m_connection_string.IndexOf(";", i1);
                return -1 == i2
                           ? m_connection_string.Substring(i1)
                           : m_connection_string.Substring(i1, i2 - i1);
            }
            set { m_connection_string = build_connection_string(value); }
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
