/*
 * Collects a JSON lot context and four integer sizing and paging values from the query for the
 * preview listing. Backend applies the limit and offset itself and passes the sizes to the photo
 * provider unchanged.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using lot = valvinia.mod.alravio.lot;

namespace valvinia.mod.alravio
{
    public class Args_lot_photos_for_preview : Args
    {
        string json_txt;
        public lot.Контекст лот;
        public int max_width;
        public int max_height;
        public int offset;
        public int limit;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);
            url_args.TryGetValue("max_width", out var max_width_raw);
            url_args.TryGetValue("max_height", out var max_height_raw);
            url_args.TryGetValue("offset", out var offset_raw);
            url_args.TryGetValue("limit", out var limit_raw);

            var serializer = new JavaScriptSerializer();
            лот = serializer.Deserialize<lot.Контекст>(json_txt);
            // int.TryParse sets its output to 0 when the text is missing or not a number, so "abc"
            // or an absent "limit" both give 0; Backend then treats a limit of 0 as 20.
            int.TryParse(max_width_raw, out max_width);
            int.TryParse(max_height_raw, out max_height);
            int.TryParse(offset_raw, out offset);
            int.TryParse(limit_raw, out limit);
        }

        public static implicit operator Args_lot_photos_for_preview(Dictionary<string, string> url_args)
        {
            return from<Args_lot_photos_for_preview>(url_args);
        }
    }
}
