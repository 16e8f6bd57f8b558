/*
 * Builds the display text for an item of a custom group. Items that are not personal yield only
 * their name. Personal items join their name, quantity and ownership type from a JSON payload with
 * commas, then append the results of продан_ли_объект and оставлен_ли_за_залоговым_кредитором. The
 * chosen ownership label is also written back to the item as ownership_type_txt.
 */
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    /// <summary>
    /// ИГ по торгам
    /// </summary>
    public static partial class ИГ_для_торгов
    {
        private static string получить_текст_для_объектов_кастомной_группы(dynamic item)
        {
            if (!item.is_personal) return item.name;

            List<string> inf = new List<string>();
            JavaScriptSerializer boJavaScriptSerializer = new JavaScriptSerializer();

            if (!string.IsNullOrEmpty(item.name)) inf.Add(item.name);

            if (item.json != null)
            {
                Dictionary<string, dynamic> json = new Dictionary<string, dynamic>();
                // The payload may arrive as a raw JSON string or as an already parsed dictionary;
                // only strings are deserialized.
                if (item.json is string) json = boJavaScriptSerializer.Deserialize<Dictionary<string, dynamic>>(item.json);
                else json = item.json;

                if (json != null)
                {
                    // Starts as a plain object, so if the key is absent the type check below fails
                    // and no ownership text is added.
                    dynamic own_type = new object();
                    dynamic qty = null;

                    if (json.ContainsKey("ownership_type")) json.TryGetValue("ownership_type", out own_type);
                    if (json.ContainsKey("quantity")) json.TryGetValue("quantity", out qty);

                    // For example, quantity 3 adds "количество 3 шт."; an empty value adds
                    // nothing.
                    if (qty != null && !string.IsNullOrEmpty(qty.ToString())) inf.Add(string.Format("количество {0} шт.", qty));

                    if (own_type is string || own_type is int || own_type is double)
                    {
                        // A value that does not parse as an integer, such as 1.5 or "abc", becomes
                        // 0 and gets the label Индивидуальная.
                        int own_type_val = int.TryParse(own_type.ToString(), out int res) ? res : 0;

                        if (own_type != null)
                        {
                            switch (own_type_val)
                            {
                                case 0:
                                    item.ownership_type_txt = "Индивидуальная";
                                    break;
                                case 1:
                                    item.ownership_type_txt = "Долевая";
                                    break;
                                case 2:
                                    item.ownership_type_txt = "Совместная";
                                    break;
                                // Codes outside 0 to 2 clear the text, so no ownership part is
                                // added.
                                default:
                                    item.ownership_type_txt = string.Empty;
                                    break;
                            }
                            if (!string.IsNullOrEmpty(item.ownership_type_txt)) inf.Add(string.Format("вид собственности: {0}", item.ownership_type_txt));
                        }
                    }
                }
            }

            // With no name and nothing taken from the JSON, an empty string is returned and the
            // suffixes are skipped.
            if (inf.Count == 0) return string.Empty;
            else return string.Join(", ", inf) + ИГ_для_торгов.продан_ли_объект(item)
                + ИГ_для_торгов.оставлен_ли_за_залоговым_кредитором(item);
        }
    }
}
