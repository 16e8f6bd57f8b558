/*
 * Decodes the "json_txt" query argument as a JSON lot context into лот. Backend uses this one
 * argument type for adding photos, attaching accounting-unit photos and preparing ETP photos.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using lot = valvinia.mod.alravio.lot;

namespace valvinia.mod.alravio
{
    public class Args_lot_add_photos : Args
    {
        string json_txt;
        public lot.Контекст лот;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);

            var serializer = new JavaScriptSerializer();
            лот = serializer.Deserialize<lot.Контекст>(json_txt);
        }

        public static implicit operator Args_lot_add_photos(Dictionary<string, string> url_args)
        {
            return from<Args_lot_add_photos>(url_args);
        }
    }
}
