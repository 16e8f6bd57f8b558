/*
 * Decodes a JSON lot context from "json_txt" and a JSON array of file names from "filenames" for
 * the photo deletion call. The two are parsed independently, each from its own raw string.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using lot = valvinia.mod.alravio.lot;

namespace valvinia.mod.alravio
{
    public class Args_lot_delete_photos : Args
    {
        string json_txt;
        string filenames_raw;
        public lot.Контекст лот;
        public string[] filenames;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);
            url_args.TryGetValue("filenames", out filenames_raw);

            var serializer = new JavaScriptSerializer();
            лот = serializer.Deserialize<lot.Контекст>(json_txt);
            // A missing or empty "filenames" value yields an empty array instead of reaching the
            // deserializer, while text such as ["a.jpg","b.jpg"] gives two names.
            filenames = string.IsNullOrEmpty(filenames_raw)
                ? new string[0]
                : serializer.Deserialize<string[]>(filenames_raw);
        }

        public static implicit operator Args_lot_delete_photos(Dictionary<string, string> url_args)
        {
            return from<Args_lot_delete_photos>(url_args);
        }
    }
}
