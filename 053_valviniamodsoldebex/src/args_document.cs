/*
 * Turns posted JSON text into an object carrying a file name and HTML body, and lets a string
 * convert to it implicitly.
 */
using System.Web.Script.Serialization;


namespace valvinia.mod.soldebex
{
    public class Args_document
    {
        private static JavaScriptSerializer js_serializer = new JavaScriptSerializer();

        public string filename;
        public string file_body_html;

        /// <summary>
        /// Public fields are filled from JSON keys with matching names.
        /// </summary>
        public static Args_document from(string post_data) { return js_serializer.Deserialize<Args_document>(post_data); }
        public static implicit operator Args_document (string post_data) { return from (post_data); }
    }
}
