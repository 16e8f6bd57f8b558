/*
 * Carries a debtor ИНН and a manager ИНН read from the "debtor" and "manager" query keys, and
 * either stays null when its key is missing. A raw string dictionary converts to this type
 * implicitly.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;

namespace valvinia.mod.alravio
{
    public class Args_ИНН_должника_ИНН_АУ : Args
    {
        public string ИНН_должника;
        public string ИНН_АУ;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("debtor", out ИНН_должника);
            url_args.TryGetValue("manager", out ИНН_АУ);
        }

        public static implicit operator Args_ИНН_должника_ИНН_АУ(Dictionary<string, string> url_args)
        {
            return from<Args_ИНН_должника_ИНН_АУ>(url_args);
        }
    }
}
