/*
 * Turns a JSON post body into a file name, its HTML body and a procedure object through one shared
 * JavaScriptSerializer; the implicit conversion from string lets the ajax dispatcher pass the post
 * text directly.
 */
using System.Linq;
using valvinia.bend;
using System.Web.Script.Serialization;

namespace valvinia.mod.alravio
{
    public class Args_document
    {
        public string filename;
        public string file_body_html;
        public valvinia.mod.Deserializable_Процедура процедура;

        public static Args_document from(string post_data)
        {
            return js_serializer.Deserialize<Args_document>(post_data);
        }
        public static implicit operator Args_document(string post_data)
        {
            return from(post_data);
        }

        static JavaScriptSerializer js_serializer = new JavaScriptSerializer();
    }
}
