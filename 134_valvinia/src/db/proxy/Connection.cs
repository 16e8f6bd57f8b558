/*
 * Forwards every connection call and every dialect call to a wrapped IConnection. The connection
 * is given in the constructor or swapped later through the connection property. Because the same
 * object backs the query methods here and the inherited dialect methods, the SQL fragments always
 * match the database the queries are sent to.
 */
namespace valvinia.db.proxy
{
    using System.Collections.Generic;
    using System.Data;


    public class Connection
        : Dialect, IConnection
    {
        private IConnection m_connection;


        public Connection(IConnection connection)
        {
            m_connection = connection;
            // The wrapped connection also serves as the dialect, so both fields must always point
            // at the same object.
            m_dialect = connection;
        }

        /// <summary>
        /// Leaves both the connection and the dialect null, so any call made before the connection
        /// property is set throws NullReferenceException.
        /// </summary>
        public Connection()
        {
        }


        public IConnection connection
        {
            get { return m_connection; }
            set 
            {
                m_connection = value;
                m_dialect = value;
            }
        }


        public IDbConnection dbconnection()
        {
            return m_connection.dbconnection();
        }


        public List<T> execute_query_limit_skip<T>(string query, object parameters, int limit = -1, int skip = 0) where T : new()
        {
            return m_connection.execute_query_limit_skip<T>(query, parameters, limit, skip);
        }


        public Rows execute_query_limit_skip(string query, object parameters, int limit = -1, int skip = 0)
        {
            return m_connection.execute_query_limit_skip(query, parameters, limit, skip);
        }


        public List<T> execute_query<T>(string query, object parameters = null) where T : new()
        {
            return m_connection.execute_query<T>(query, parameters);
        }


        public Rows execute_query(string query, object parameters = null)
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


        public int update_row_get_affected_rows(string table, object fields, object where, string where_conditions = null)
        {	
            return m_connection.update_row_get_affected_rows(table, fields, where, where_conditions);
        }


        public void Dispose()
        {
            if(null != m_connection)
            {
                // The field is cleared before the inner Dispose runs, so a second Dispose, or one
                // reached again from inside it, finds null and does nothing.
                var connection = m_connection;
                m_connection = null;
                connection.Dispose();
            }
        }
    }
}
