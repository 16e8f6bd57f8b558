/*
 * Implements IDialect by passing each call on to another IDialect held in m_dialect, so a subclass
 * can choose or replace the target at run time.
 */
namespace valvinia.db.proxy
{
    using System.Collections.Generic;

    public class Dialect
        : IDialect
    {
        /// <summary>
        /// Subclasses such as the proxy Connection set this field; while it is null, every method
        /// here throws NullReferenceException.
        /// </summary>
        protected IDialect m_dialect;



        public string rdbms()
        {
            return m_dialect.rdbms();
        }


        public System.DateTime now()
        {
            return m_dialect.now();
        }


        public object sql_now()
        {
            return m_dialect.sql_now();
        }


        public object sql_date(System.DateTime dt)
        {
            return m_dialect.sql_date(dt);
        }


        public string e(string name)
        {
            return m_dialect.e(name);
        }


        public string concat(params string[] parts)
        {
            // The params array is passed on unchanged, so the target sees the same parts in the
            // same order.
            return m_dialect.concat(parts);
        }


        public string dt_format(string expression, string format)
        {
            return m_dialect.dt_format(expression, format);
        }


        public void top_limit(int limit, out string stop, out string slimit)
        {
            // The out parameters are passed straight through, so the caller receives whatever
            // prefix and suffix the target dialect writes.
            m_dialect.top_limit(limit, out stop, out slimit);
        }


        public string in_list(string field_name, IEnumerable<string> values)
        {
            return m_dialect.in_list(field_name, values);
        }


        public string iif(string condition, string part_if_true, string part_if_false)
        {
            return m_dialect.iif(condition, part_if_true, part_if_false);
        }


        public string len(string expr)
        {
            return m_dialect.len(expr);
        }


        public string is_false(string expr)
        {
            return m_dialect.is_false(expr);
        }


        public string last_insert_id()
        {
            return m_dialect.last_insert_id();
        }
    }
}
