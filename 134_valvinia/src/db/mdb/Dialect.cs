/*
 * Produces SQL fragments in Access syntax for the IDialect contract, through one shared stateless
 * Instance that every mdb connection uses.
 */
namespace valvinia.db.mdb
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
            return "mdb";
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
            // Brackets quote identifiers, so e("Order") gives [Order].
            return string.Format("[{0}]", name);
        }


        public string concat(params string[] parts)
        {
            // Access joins strings with +, so concat("a","b") gives (a + b).
            return "(" + string.Join(" + ", parts) + ")";
        }


        public string dt_format(string expr, string format)
        {
            return string.Format("Format({0},\"{1}\")", expr, format);
        }


        public void top_limit(int limit, out string stop, out string slimit)
        {
            // The row cap goes into the prefix placed after SELECT, and the suffix stays empty;
            // limit 5 gives " top 5 ".
            stop = string.Format(" top {0} ", limit);
            slimit = "";
        }


        public string in_list(string field_name, IEnumerable<string> values)
        {
            // Each value becomes a double-quoted equality, with inner quotes doubled and null
            // treated as empty, and the equalities are joined by or; field f with values x and a"b
            // gives (f="x" or f="a""b").
            var orealtion =
                values.Select(value => field_name + "=\"" + (value ?? "").Replace("\"", "\"\"") + "\"");

            return "(" + string.Join(" or ", orealtion) + ")";
        }


        public string iif(string condition, string part_if_true, string part_if_false)
        {
            return String.Format("IIf({0},{1},{2})", condition, part_if_true, part_if_false);
        }


        public string len(string expr)
        {
            return "len(" + expr + ")";
        }


        public string is_false(string expr)
        {
            // Booleans are compared with 0, which is the false value in Access.
            return "(0=" + expr + ")";
        }


        public string last_insert_id()
        {
            return "SELECT @@IDENTITY";
        }
    }
}
