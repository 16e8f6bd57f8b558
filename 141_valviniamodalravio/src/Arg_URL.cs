/*
 * Reads the "url" query argument into a field that stays null when the key is absent; the implicit
 * conversion lets a raw argument dictionary stand in for this type.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;

namespace valvinia.mod.alravio
{
    public class Arg_URL : Args
    {
        public string url;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("url", out url);
        }

        public static implicit operator Arg_URL(Dictionary<string, string> url_args)
        {
            return from<Arg_URL>(url_args);
        }
    }
}
