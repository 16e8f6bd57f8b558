/*
 * Holds an ИНН and a search string for the accounting-unit search, taken from the "inn" and
 * "search_string" query keys; a missing key leaves its field null.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;

namespace valvinia.mod.alravio
{
    public class Args_find_bankrupt_objects : Args
    {
        public string ИНН;
        public string поисковая_строка;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("inn", out ИНН);
            url_args.TryGetValue("search_string", out поисковая_строка);
        }

        public static implicit operator Args_find_bankrupt_objects(Dictionary<string, string> url_args)
        {
            return from<Args_find_bankrupt_objects>(url_args);
        }
    }
}
