/*
 * Produces PostgreSQL SQL fragments for the IDialect contract through one shared stateless
 * Instance, with one method for each method of the mdb dialect.
 */
namespace valvinia.db.pg
{
    using System;
    using System.Linq;
    using System.Collections.Generic;


    public class Dialect
        : IDialect
    {
        public static readonly IDialect Instance = new Dialect();


        public string rdbms()
        {
            return "pg";
        }


        public DateTime now()
        {
            return valvinia.bend.safe.DateTime.Now;
        }


        public object sql_now()
        {
            return now();
        }


        public object sql_date(DateTime dt)
        {
            return dt;
        }


        public string e(string name)
        {
            return string.Format("\"{0}\"", name);
        }


        public string concat(params string[] parts)
        {
            return "concat(" + string.Join(", ", parts) + ")";
        }


        public string dt_format(string expr, string format)
        {
            // The shared format uses nn for minutes, which to_char spells MI, so "hh24:nn" becomes
            // to_char(x,'hh24:MI').
            format = format.Replace("nn", "MI");

            return string.Format("to_char({0},'{1}')", expr, format);
        }


        public void top_limit(int limit, out string stop, out string slimit)
        {
            // The cap goes into the suffix as a LIMIT clause and the prefix stays empty, which is
            // the reverse of the mdb TOP form.
            stop = "";
            slimit = string.Format(" limit {0} ", limit);
        }


        public string in_list(string field_name, IEnumerable<string> values)
        {
            // Values become single-quoted literals, with quotes doubled and null treated as empty,
            // so f with x and o'k gives f in ('x','o''k').
            return
                field_name + " in (" +
                    string.Join(",", values.Select(s => "'" + (s ?? "").Replace("'", "''") + "'")) + ")";
        }
        
        
        public string iif(string condition, string part_if_true, string part_if_false)
        {
            // CASE WHEN takes the place of IIf, and each part is parenthesised so that operators
            // inside it bind correctly.
            return String.Format("(case when ({0}) then ({1}) else ({2}) end)", condition, part_if_true, part_if_false);
        }


        public string len(string expr)
        {
            return "length(" + expr + ")";
        }


        public string is_false(string expr)
        {
            return "(false=" + expr + ")";
        }


        public string last_insert_id()
        {
            return "SELECT lastval()";
        }
    }
}
