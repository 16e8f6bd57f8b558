/*
 * Declares the database contract: IConnection joins IDialect's SQL-building helpers with query
 * execution, the raw IDbConnection, and insert and update helpers that take a table name plus
 * field objects. Typed queries need T with a parameterless constructor; untyped ones return Rows.
 * As IDisposable, a connection can sit in a using block.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace valvinia.db
{
    public interface IConnection : IDialect, IDisposable
    {
        IDbConnection dbconnection();

        /// <summary>
        /// Both overloads default to limit -1 and skip 0; what those values do to the SQL depends
        /// on the implementation.
        /// </summary>
        List<T> execute_query_limit_skip<T>(string query, object parameters, int limit = -1, int skip = 0) where T : new();
        Rows execute_query_limit_skip(string query, object parameters, int limit = -1, int skip = 0);

        List<T> execute_query<T>(string query, object parameters = null) where T : new();
        Rows execute_query(string query, object parameters = null);

        int execute_query_get_affected_rows(string query, object parameters = null);
        void execute_query_no_results(string query, object parameters = null);

        int insert_row_get_last_insert_id(string table, object fields);
        int update_row_get_affected_rows(string table, object fields, object where, string where_conditions = null);
    }

    public interface IDialect
    {
        string rdbms();
        DateTime now();
        object sql_now();
        object sql_date(DateTime dt);

        string e(string name);

        string concat(params string[] parts);

        string dt_format(string expression, string format);

        /// <summary>
        /// Gives two separate SQL fragments through out parameters, so a caller can place each one
        /// at its own spot in a statement.
        /// </summary>
        void top_limit(int limit, out string stop, out string slimit);
        string in_list(string field_name, IEnumerable<string> values);
        string iif(string condition, string part_if_true, string part_if_false);
        string len(string expr);
        string is_false(string expr);
        string last_insert_id();
    }
}
