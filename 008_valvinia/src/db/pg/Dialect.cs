/*
 * Produces PostgreSQL SQL fragments: double-quoted identifiers, concat(), to_char, CASE for
 * conditionals, LIMIT for row limits and lastval() for the last generated key.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace valvinia.db.pg
{
    public class Dialect : IDialect
    {
        public static readonly IDialect Instance = new Dialect();

        public string rdbms()
        {
            return "pg";
        }

        public DateTime now()
        {
            return bend.safe.DateTime.Now;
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
            return "\"" + name + "\"";
        }

        public string concat(params string[] parts)
        {
            return "concat(" + string.Join(", ", parts) + ")";
        }

        public string dt_format(string expr, string format)
        {
            // Maps the minutes token nn, as the mdb Format dialect writes it, to to_char's MI, so
            // "hh:nn" becomes "hh:MI"; other tokens pass through unchanged.
            format = format.Replace("nn", "MI");
            return "to_char(" + expr + ",'" + format + "')";
        }

        /// <summary>
        /// LIMIT goes at the end of the query, so stop is empty and slimit holds the clause.
        /// </summary>
        public void top_limit(int limit, out string stop, out string slimit)
        {
            stop = "";
            slimit = string.Format(" limit {0} ", limit);
        }

        public string in_list(string field_name, IEnumerable<string> values)
        {
            // Quotes each value with inner single quotes doubled and null as ''; an empty list
            // gives "field in ()".
            return field_name + " in (" +string.Join(",", values.Select(s => "'" + (s ?? "").Replace("'", "''") + "'")) + ")";
        }

        public string iif(string condition, string part_if_true, string part_if_false)
        {
            return "(case when (" + condition + ") then (" + part_if_true + ") else (" + part_if_false + ") end)";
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
