/*
 * Turns a trade item's form_incorporation code into the Russian name of a legal form. The item's
 * json member may arrive either as a JSON string or as an already-parsed dictionary, and both
 * paths end in one dictionary. The code is read from that dictionary and matched against the digit
 * strings "0" to "7". A null json, a missing key, a non-string value or an unknown code gives an
 * empty string.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {

        private static string GetFormIncorporationText(dynamic item)
        {
            var jsSerializer = new JavaScriptSerializer();
            
            if (item.json != null)
            {
                Dictionary<string, object> json;
                // в кейсе втп использует форматирование филды в строку как json, поэтому надо сначала в два шага десериализировать в объекте 
                if (item.json is string)
                {
                    json = jsSerializer.Deserialize<Dictionary<string, object>>(item.json);
                }
                else
                {
                    json = item.json;
                }

                // A plain object, not a string, so a missing key falls through the is-string check
                // below to the empty result.
                object formIncorporation = new object();
                if (json != null && json.ContainsKey("form_incorporation"))
                {
                    json.TryGetValue("form_incorporation", out formIncorporation);
                }

                // Only string codes match; a JSON number such as 2 deserializes as an int and is
                // not matched.
                if (formIncorporation is string)
                {
                    switch (formIncorporation.ToString())
                    {
                        case "0":
                            return "Акционерное общество";
                        case "1":
                            return "Публичное акционерное общество";
                        case "2":
                            return "Общество с ограниченной ответственностью";
                        case "3":
                            return "Полное товарищество";
                        case "4":
                            return "Товарищество на вере";
                        case "5":
                            return "Крестьянское (фермерское) хозяйство";
                        case "6":
                            return "Производственный кооператив";
                        case "7":
                            return "Хозяйственное партнерство";
                        default:
                            break;
                    }
                }
            }
            // The common fallback for every unmatched case above.
            return string.Empty;
        }
    }
}
