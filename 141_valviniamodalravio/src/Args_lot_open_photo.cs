/*
 * Pairs a JSON lot context from "json_txt" with a plain "filename" argument that is taken as it is
 * rather than parsed. Backend uses this type both to open one photo and to read one photo's bytes
 * for ETP.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using lot = valvinia.mod.alravio.lot;

namespace valvinia.mod.alravio
{
    public class Args_lot_open_photo : Args
    {
        string json_txt;
        public lot.Контекст лот;
        public string filename;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);
            url_args.TryGetValue("filename", out filename);

            var serializer = new JavaScriptSerializer();
            лот = serializer.Deserialize<lot.Контекст>(json_txt);
        }

        public static implicit operator Args_lot_open_photo(Dictionary<string, string> url_args)
        {
            return from<Args_lot_open_photo>(url_args);
        }
    }
}
