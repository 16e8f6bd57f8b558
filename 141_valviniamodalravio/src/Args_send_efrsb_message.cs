/*
 * Decodes the "json_txt" query argument as a JSON publication draft for ЕФРСБ. Backend passes the
 * resulting object to the external method that places the draft and returns that method's string
 * result.
 */
using System.Collections.Generic;
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;
using emod = valvinia.mod.alravio.efrsb;

namespace valvinia.mod.alravio
{
    public class Args_send_efrsb_message : Args
    {
        string json_txt;
        public emod.На_публикацию_в_ЕФРСБ публикация;

        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("json_txt", out json_txt);
            var jser = new JavaScriptSerializer();
            публикация = jser.Deserialize<emod.На_публикацию_в_ЕФРСБ>(json_txt);
        }

        public static implicit operator Args_send_efrsb_message(Dictionary<string, string> url_args)
        {
            return from<Args_send_efrsb_message>(url_args);
        }
    }
}
