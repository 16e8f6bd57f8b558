/*
 * Decodes the "json_txt" query argument into a lot context for the open-photos-folder call. It has
 * the same shape as Args_lot_add_photos, and the parameter type of lot_open_photos_folder decides
 * which implicit conversion applies.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using lot = valvinia.mod.alravio.lot;

namespace valvinia.mod.alravio
{
    public class Args_lot_open_photos_folder : Args
    {
        string json_txt;
        public lot.Контекст лот;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);

            var serializer = new JavaScriptSerializer();
            лот = serializer.Deserialize<lot.Контекст>(json_txt);
        }

        public static implicit operator Args_lot_open_photos_folder(Dictionary<string, string> url_args)
        {
            return from<Args_lot_open_photos_folder>(url_args);
        }
    }
}
