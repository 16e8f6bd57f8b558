/*
 * Produces Access SQL fragments: bracket quoting, + concatenation, Format, IIf, TOP for row limits
 * and @@IDENTITY for the last generated key. Dates stay DateTime values for parameter binding, and
 * the current time comes from bend.safe.DateTime.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace valvinia.db.mdb
{
    public class Dialect : IDialect
    {
        public static readonly IDialect Instance = new Dialect();

        public string rdbms()
        {
            return "mdb";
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
            return "[" + name + "]";
        }

        public string concat(params string[] parts)
        {
            return "(" + string.Join(" + ", parts) + ")";
        }

        public string dt_format(string expr, string format)
        {
            return "Format(" + expr + ",\"" + format + "\")";
        }

        /// <summary>
        /// Access limits rows with TOP right after select, so the limit goes into stop and slimit
        /// is left empty.
        /// </summary>
        public void top_limit(int limit, out string stop, out string slimit)
        {
            stop = string.Format(" top {0} ", limit);
            slimit = "";
        }

        public string in_list(string field_name, IEnumerable<string> values)
        {
            // Gives field="a" or field="b", with inner double quotes doubled and null written as
            // an empty string; an empty list yields "()".
            return "(" + string.Join(" or ", values.Select(value => field_name + "=\"" + (value ?? "").Replace("\"", "\"\"") + "\"")) + ")";
        }

        public string iif(string condition, string part_if_true, string part_if_false)
        {
            return "IIf(" + condition + "," + part_if_true + "," + part_if_false + ")";
        }

        public string len(string expr)
        {
            return "len(" + expr + ")";
        }

        public string is_false(string expr)
        {
            // Tests for false as equality with 0.
            return "(0=" + expr + ")";
        }

        public string last_insert_id()
        {
            return "SELECT @@IDENTITY";
        }
    }
}
