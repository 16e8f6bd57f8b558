/*
 * Renders the cash-on-hand table of the inventory document as HTML. It keeps only items whose
 * "vid" field equals "1", then emits one row per item with the amount and currency read from its
 * ItemInfo JSON, or a single row of dashes when none match. Any exception is logged, and the table
 * is still closed and returned with the rows built so far.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Core.PersonalPropertyDocTables
{
    public class InventoryAccountsCashTableGeneration
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryAccountsCashTableGeneration));

        private const string MDASH = "&mdash;";

        internal static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder result = new StringBuilder();

            // Создание таблицы
            result.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

            result.Append("<tr>");
            result.Append("<td colspan=\"2\" align=\"center\">").Append("<b>").Append("Наличные денежные средства").Append("</b>").Append("</td>");
            result.Append("</tr>");

            result.Append("<tr>");
            result.Append("<td align=\"center\">").Append("Сумма").Append("</td>");
            result.Append("<td align=\"center\">").Append("Валюта").Append("</td>");
            result.Append("</tr>");

            try
            {
                // Оставим только объекты из подгруппы "Наличные денежные средства"
                var itemsInSubTroup = PersonalPropertyItemHelper.GetItemsInSubTroup(items, "vid", "1");

                // Count() enumerates the filtered sequence once, and the foreach below enumerates
                // it again.
                if (itemsInSubTroup.Count() == 0)
                {
                    result.Append("<tr>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("</tr>");
                }
                else
                {
                    foreach (var item in itemsInSubTroup)
                    {
                        // Both fields are read through PersonalPropertyItemHelper from the
                        // deserialized ItemInfo dictionary.
                        var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        string currency = PersonalPropertyItemHelper.GetField(jsonObj, "valuta");
                        double sum = PersonalPropertyItemHelper.GetDoubleField(jsonObj, "balance");

                        result.Append("<tr>");

                        // A zero balance leaves the amount cell blank instead of printing 0.00. A
                        // non-zero balance such as 1500.5 is shown as 1,500.50 in the current
                        // culture's separators.
                        if (sum == 0)
                        {
                            result.Append("<td>").Append("").Append("</td>");
                        }
                        else
                        {
                            result.Append("<td align=\"right\">").Append($"{sum:#,0.00}").Append("</td>");
                        }

                        // The currency text comes from the item's JSON, so it is HTML-encoded
                        // before being placed in the cell.
                        result.Append("<td>").Append(WebUtility.HtmlEncode(currency)).Append("</td>");
                        result.Append("</tr>");
                    }
                }
            }
            catch (Exception exception)
            {
                _log.ErrorFormat(
                    "Ошибка при формировании таблицы с объектами имущества гражданина группы \"Наличные денежные средства\": {0}", exception);
            }

            result.Append("</table>");

            result.Append("<p>").Append("</p>");

            return result.ToString();
        }
    }
}
