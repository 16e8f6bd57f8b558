/*
 * Wraps another IConnection and forwards every query and dialect call to it. The target is given
 * at construction or assigned later through connection. Setting it also retargets the inherited
 * dialect, so SQL text and execution refer to the same database. Until a target is set, every call
 * throws NullReferenceException. Dispose disposes the wrapped connection and drops the reference.
 */
using System.Collections.Generic;
using System.Data;

namespace valvinia.db.proxy
{
    public class Connection: Dialect, IConnection
    {
        IConnection m_connection;

        /// <summary>
        /// Assigning null clears both targets, and assigning a new connection does not dispose the
        /// previous one.
        /// </summary>
        public IConnection connection
        {
            get { return m_connection; }
            set {
                m_connection = value;
                m_dialect = value;
            }
        }

        public Connection()
        {
        }

        /// <summary>
        /// Sets the same connection and dialect pairing as the connection setter.
        /// </summary>
        public Connection(IConnection connection)
        {
            m_connection = connection;
            m_dialect = connection;
        }

        public IDbConnection dbconnection()
        {
            return m_connection.dbconnection();
        }

        public List<T> execute_query_limit_skip<T>(string query, object parameters, int limit = -1, int skip = 0) where T : new()
        {
            return m_connection.execute_query_limit_skip<T>(query, parameters, limit, skip);
        }

        public db.Rows execute_query_limit_skip(string query, object parameters, int limit = -1, int skip = 0)
        {
            return m_connection.execute_query_limit_skip(query, parameters, limit, skip);
        }

        /// <summary>
        /// parameters defaults to null, which BaseDbConnection turns into no bound parameters.
        /// </summary>
        public List<T> execute_query<T>(string query, object parameters = null) where T : new()
        {
            return m_connection.execute_query<T>(query,parameters);
        }

        public db.Rows execute_query(string query, object parameters = null)
        {
            return m_connection.execute_query(query, parameters);
        }

        public int execute_query_get_affected_rows(string query, object parameters = null)
        {
            return m_connection.execute_query_get_affected_rows(query, parameters);
        }

        public void execute_query_no_results(string query, object parameters = null)
        {
            m_connection.execute_query_no_results(query, parameters);
        }

        public int insert_row_get_last_insert_id(string table_name, object fields)
        {
            return m_connection.insert_row_get_last_insert_id(table_name, fields);
        }

        /// <summary>
        /// where_conditions defaults to null, so a call with only where builds the clause from the
        /// where fields in BaseDbConnection.
        /// </summary>
        public int update_row_get_affected_rows(string table, object fields, object where, string where_conditions = null)
        {
            return m_connection.update_row_get_affected_rows(table, fields, where, where_conditions);
        }

        /// <summary>
        /// Clears the reference before disposing, so a second Dispose does nothing; m_dialect still
        /// points at the old connection.
        /// </summary>
        public void Dispose()
        {
            if (null != m_connection)
            {
                var c = m_connection;
                m_connection = null;
                c.Dispose();
            }
        }
    }
}
