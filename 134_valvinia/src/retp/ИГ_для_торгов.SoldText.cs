/*
 * Builds the sold-marker suffix for a trading item, preferring a boolean object_is_sale flag from
 * the item's JSON payload, which may be a string or an already-parsed dictionary, and otherwise
 * falling back to item_sold; either way the result of исключен_ли_объект is appended.
 */
namespace valvinia.retp
{
    using System.Collections.Generic;
    using Npgsql;

    public static partial class ИГ_для_торгов
    {
        private static string продан_ли_объект(dynamic item)
                {
                    System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
                    if (item.json != null)
                    {
                        Dictionary<string, object> d = new Dictionary<string, object>();
                        if (item.json is string)
                        {
                            // A JSON string is parsed into a dictionary, and a null result falls
                            // through to the item_sold fallback.
                            d = ser.Deserialize<Dictionary<string, object>>(item.json);
                        }
                        else
                        {
                            d = item.json;
                        }
                        if (d != null)
                        {
                            object obj = new object();
                            if (d.ContainsKey("object_is_sale"))
                            {
                                d.TryGetValue("object_is_sale", out obj);
                            }
                            // A missing key, or a non-boolean value such as the string "true",
                            // leaves obj as a non-bool, so item_sold decides instead.
                            if (obj is bool)
                            {
                                return ((bool)obj ? " (объект продан)" : string.Empty) + исключен_ли_объект(item);
                            }
                        }
                    }
                    return (item.item_sold ? " (объект продан)" : string.Empty) + исключен_ли_объект(item);

                }

    }
}
