/*
 * Builds the text for an "other securities" item, returning the plain name for non-personal items.
 * For personal items it reads issuer, nominal value and total from the item's JSON and appends the
 * sale and pledge-creditor status texts.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        static string получить_текст_для_иных_ценных_бумаг(dynamic item, bool isShortDesc = false)
        {
            if (!item.is_personal) return item.name;

            if (item.json != null)
            {
                // item.json may be raw JSON text, which is deserialized, or an already-built
                // dictionary, which is used directly.
                Dictionary<string, object> jsonData = item.json is string ? new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(item.json) : item.json; 
                if (jsonData != null)
                {
                    // Absent keys leave these placeholder objects, which fail the string checks
                    // below, so that field is omitted.
                    object person_released_security = new object();
                    object nominal = new object();
                    object total = new object();
                    if (jsonData.ContainsKey("person_released_security")) jsonData.TryGetValue("person_released_security", out person_released_security);
                    if (jsonData.ContainsKey("nominal")) jsonData.TryGetValue("nominal", out nominal);
                    if (jsonData.ContainsKey("total")) jsonData.TryGetValue("total", out total);
                    Dictionary<string, string> word = new Dictionary<string, string>();
                    if (person_released_security is string) word.Add("лицо, выпустившее ценную бумагу", person_released_security.ToString());
                    if (nominal is string) word.Add("номинальная величина обязательства", получить_текст_безопасно(nominal.ToString()) + " руб.");
                    // Short descriptions leave out the total count.
                    if (!isShortDesc && total is string) word.Add("общее количество:", total.ToString());

                    return получить_текст_из_словаря(item.name, word) + продан_ли_объект(item) + оставлен_ли_за_залоговым_кредитором(item);
                }
            }

            // A personal item without usable JSON yields an empty string.
            return string.Empty;
        }
    }
}
