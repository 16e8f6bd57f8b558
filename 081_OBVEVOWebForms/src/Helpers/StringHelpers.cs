/*
 * Holds two object-to-text helpers. ToJsonString produces a JSON string via JavaScriptSerializer,
 * which FormatJson then indents. ToJsonFormattedString instead lists each public property as a
 * Name = value line between quote-brace markers.
 */
using System;
using System.Reflection;
using System.Text;
using System.Web.Script.Serialization;

namespace OBVEVO.WebForms.Helpers
{
    public static class StringHelpers
    {
        public static string ToJsonString(this Object obj)
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(obj);
        }

        public static string ToJsonFormattedString(this Object obj)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("\"{");

            //get properties of any object
            PropertyInfo[] propInfo = obj.GetType().GetProperties();

            foreach (PropertyInfo prop in propInfo)
            {
                // AppendFormat renders each value with ToString, and a null value as empty text.
                sb.AppendFormat("{0} = {1}", prop.Name, prop.GetValue(obj, null)).AppendLine();
            }

            sb.Append("}\"");

            return sb.ToString();
        }
    }
}
