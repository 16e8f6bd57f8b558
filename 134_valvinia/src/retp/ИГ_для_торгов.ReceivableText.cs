/*
 * Builds a one-line text description of a receivable item. Personal items yield only their name.
 * Otherwise the cost, debtor name and INN are read from the item's JSON payload and joined with
 * commas. The text from получить_статус_дебиторской_задолженности and не_включен_в_КМ is then
 * appended.
 */
using qualavik;
using qualavik.obledor;
using log4net;
using Npgsql;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Web;
using System.Web.UI.WebControls;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        private static string получить_текст_дебиторской_задолженности(dynamic item)
        {
            // Personal items skip the JSON parsing and both appended suffixes.
            if (item.is_personal)
            {
                return ((string)item.name);
            }

            var содержимое_json = new List<string>();
            var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            var json = new Dictionary<string, object>();
            if (item.json != null)
            {

                // The payload may arrive as a raw JSON string or as an already built dictionary.
                if (item.json is string)
                {
                    json = serializer.Deserialize<Dictionary<string, object>>(item.json);
                }
                else
                {
                    json = item.json;
                }

                if (json != null)
                {
                    object descr = new object();
                    string dziner = string.Empty;

                    if (json.ContainsKey("cost"))
                    {
                        json.TryGetValue("cost", out descr);
                    }

                    // If there is no "cost" key, descr stays a plain object, so only string costs
                    // produce text.
                    if (descr is string)
                    {
                        dziner = получить_текст_безопасно(descr.ToString());
                    }

                    if (string.IsNullOrEmpty(dziner) == false)
                    {
                        var numParsed = 0;
                        // A cost that is not an integer falls back to 0. For example, "1500" gives
                        // 1500, but "1500.50" gives "в размере 0 руб.".
                        numParsed = int.TryParse(dziner, out numParsed) ? numParsed : 0;
                        содержимое_json.Add($"Дебиторская задолженность в размере {numParsed} руб.");
                    }
                    // This writes the cleaned name back onto the caller's item, not just a local
                    // copy.
                    item.name = получить_текст_безопасно(item.name);
                    if (string.IsNullOrEmpty(item.name) == false)
                    {
                        содержимое_json.Add($"дебитор: {item.name}");
                    }
                    // Reset so that the cost value is not mistaken for the INN when the "inn" key
                    // is absent.
                    descr = new object();
                    if (json.ContainsKey("inn"))
                    {
                        json.TryGetValue("inn", out descr);
                    }
                    if (descr is string && string.IsNullOrEmpty(descr.ToString()) == false)
                    {
                        содержимое_json.Add($"ИНН дебитора: {descr}");
                    }
                }
            }

            // With no payload the list is empty, so only the suffixes are returned, and an empty
            // dictionary is passed on.
            return string.Join(", ", содержимое_json) + получить_статус_дебиторской_задолженности(item) + не_включен_в_КМ(json);
        }
    }
}
