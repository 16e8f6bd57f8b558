using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;

namespace valvinia.mod.alravio
{
    /// <summary>
    /// ИНН plus the list of gartaro_ids whose accounting units are requested; it can be built from
    /// three dictionary shapes.
    /// </summary>
    public class Args_get_bankrupt_objects : Args
    {
        public string ИНН;
        public string[] gartaro_ids;
        string gartaro_ids_raw;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("inn", out ИНН);

            // gartaro_ids arrives as a JSON array text, for example ["1","2"], which becomes a
            // two-element array.
            url_args.TryGetValue("gartaro_ids", out gartaro_ids_raw);
            var jser = new JavaScriptSerializer();
            gartaro_ids = jser.Deserialize<string[]>(gartaro_ids_raw);
        }
        /// <summary>
        /// This overload reads only gartaro_ids, so ИНН stays null when the arguments come from an
        /// array dictionary.
        /// </summary>
        public override void fill_from(Dictionary<string, string[]> url_args)
        {
            url_args.TryGetValue("gartaro_ids", out gartaro_ids);
        }

        public static Args_get_bankrupt_objects FromStringDict(Dictionary<string, string> url_args)
        {
            return from<Args_get_bankrupt_objects>(url_args);
        }

        public static Args_get_bankrupt_objects FromArrayDict(Dictionary<string, string[]> url_args)
        {
            return from<Args_get_bankrupt_objects>(url_args);
        }

        /// <summary>
        /// Values of the wrong runtime type are ignored, so a non-string inn or a non-string[] ids
        /// value leaves that field null.
        /// </summary>
        public static Args_get_bankrupt_objects FromDynamicDict(Dictionary<string, object> url_args)
        {
            var args = new Args_get_bankrupt_objects();

            if (url_args.TryGetValue("inn", out var inn_value) && inn_value is string inn)
            {
                args.ИНН = inn;
            }

            if (url_args.TryGetValue("gartaro_ids", out var gartaro_ids_value) && gartaro_ids_value is string[] gartaro_ids_array)
            {
                args.gartaro_ids = gartaro_ids_array;
            }

            return args;
        }
    }
}
