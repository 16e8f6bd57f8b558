/*
 * Reads a single ИНН from the "inn" query key, null when absent; the manager, debtor and
 * bank-account lookups all take this argument.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;

namespace valvinia.mod.alravio
{
    public class Args_ИНН : Args
    {
        public string ИНН;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("inn", out ИНН);
        }

        public static implicit operator Args_ИНН(Dictionary<string, string> url_args)
        {
            return from<Args_ИНН>(url_args);
        }
    }
}
