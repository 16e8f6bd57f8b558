/*
 * Renders the valuables table of the inventory document as HTML, in three columns: item, location
 * and pledge details. Items are split by their "type" field into four subgroups in a fixed order.
 * For each subgroup, CreateRowsForCashSubTable writes a title row and then one row per item. The
 * location comes from GetCashAddress and the pledge cell from GetMortgagee, both read from the
 * item's ItemInfo JSON.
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
    public class InventoryCashTableGeneration
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryCashTableGeneration));

        private const string MDASH = "&mdash;";

        /// <summary>
        /// Only "type" values "0" to "3" are selected, so an item with any other type does not
        /// appear in the table.
        /// </summary>
        internal static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder result = new StringBuilder();

            // Создание таблицы
            result.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

            result.Append("<tr>");
            result.Append("<td colspan=\"3\" align=\"center\">").Append("<b>").Append("Ценное имущество").Append("</b>").Append("</td>");
            result.Append("</tr>");

            result.Append("<tr>");
            result.Append("<td align=\"center\">").Append("Вид и наименование имущества").Append("</td>");
            result.Append("<td align=\"center\">").Append("Место нахождения/место хранения").Append("</td>");
            result.Append("<td align=\"center\">").Append("Сведения о залоге и залогодержателе").Append("</td>");
            result.Append("</tr>");

            try
            {
                // Each subgroup builder catches its own errors, so a failure in one subgroup still
                // lets the following ones be appended.
                result.Append(
                    CreateRowsForCashSubTable(
                        "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши",
                        PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "0")
                    )
                );

                result.Append(
                    CreateRowsForCashSubTable(
                        "Предметы искусства",
                        PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "1")
                    )
                );

                result.Append(
                    CreateRowsForCashSubTable(
                        "Имущество, необходимое для профессиональных занятий",
                        PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "2")
                    )
                );

                result.Append(
                    CreateRowsForCashSubTable(
                        "Иное ценное имущество",
                        PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "3")
                    )
                );
            }
            catch (Exception exception)
            {
                _log.ErrorFormat(
                    "Ошибка при формировании таблицы имущества гражданина группы \"Ценное имущество\": {0}", exception);
            }

            result.Append("</table>");

            result.Append("<p>").Append("</p>");

            return result.ToString();
        }

        /// <summary>
        /// The title row's two other cells are left blank when the subgroup has items and show
        /// dashes when it is empty. The item rows follow it. On an error, the exception is logged
        /// and the rows built so far are returned.
        /// </summary>
        private static string CreateRowsForCashSubTable(string tableTitle, IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder result = new StringBuilder();

            try
            {
                result.Append("<tr>");
                // Titles are fixed strings passed in by GenerateTable and are written without
                // encoding.
                result.Append("<td>").Append(tableTitle).Append(":").Append("</td>");

                if (items.Count() > 0)
                {   
                    result.Append("<td>").Append("").Append("</td>");
                    result.Append("<td>").Append("").Append("</td>");
                } else
                {
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                }

                result.Append("</tr>");

                // items is enumerated by both Count() calls and again by the foreach.
                if (items.Count() > 0)
                {
                    foreach (var item in items)
                    {
                        var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        result.Append("<tr>");
                        // The item name is HTML-encoded, while the address comes back from
                        // GetCashAddress already encoded.
                        result.Append("<td>").Append(WebUtility.HtmlEncode(item.Name)).Append("</td>");
                        result.Append("<td>").Append(GetCashAddress(jsonObj)).Append("</td>");
                        // GetMortgagee returns a complete cell, not just text, which keeps each
                        // item row at three columns.
                        result.Append(GetMortgagee(jsonObj));
                        result.Append("</tr>");
                    }
                }
            }
            catch (Exception exception)
            {
                _log.ErrorFormat(
                    "Ошибка при формировании строк по подгруппе:\r\n" +
                    "Подгруппа: {0}\r\n" +
                    "Ошибка: {1}",
                    tableTitle, exception);
            }

            return result.ToString();
        }

        /// <summary>
        /// Example: address "A" with storage "B" gives "Место нахождения: A. Место хранения: B".
        /// Storage alone gives "Место хранения: B", and neither gives an empty string. On an error,
        /// the text built so far is returned after logging.
        /// </summary>
        private static string GetCashAddress(IDictionary<string, object> jsonObj)
        {
            string result = string.Empty;
            try
            {
                string address = PersonalPropertyItemHelper.GetNestedField(jsonObj, "address", "text");
                string storage_address = PersonalPropertyItemHelper.GetNestedField(jsonObj, "storage_address", "text");

                if (!string.IsNullOrEmpty(address))
                {
                    result = "Место нахождения: " + WebUtility.HtmlEncode(address);
                }

                if (!string.IsNullOrEmpty(storage_address))
                {
                    result = string.IsNullOrEmpty(result) ? "Место хранения: " : result + ". Место хранения: ";
                    result += WebUtility.HtmlEncode(storage_address);
                }
            }
            catch (Exception exception)
            {
                _log.ErrorFormat("Ошибка при получении адреса объекта ИГ: {0}", exception);
            }

            return result;
        }

        /// <summary>
        /// Always appends exactly one cell: the pledge report when a "mortgagee" key exists, and a
        /// dash when the key is absent or parsing fails.
        /// </summary>
        private static string GetMortgagee(IDictionary<string, object> jsonObj)
        {
            StringBuilder result = new StringBuilder();

            try
            {
                Mortgagee mortgagee;
                if (jsonObj.ContainsKey("mortgagee"))
                {
                    // The nested value's string form is parsed again as JSON into a Mortgagee,
                    // whose MortgageeReport() output goes into the cell as is.
                    mortgagee = JsonConvert.DeserializeObject<Mortgagee>(jsonObj["mortgagee"].ToString());
                    result.Append("<td align=\"left\">").Append(mortgagee.MortgageeReport()).Append("</td>");
                } else
                {
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                }
            }
            catch (Exception exception)
            {
                result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                _log.ErrorFormat("Ошибка при получении сведений о залогодержателе: {0}", exception);
            }

            return result.ToString();
        }
    }
}
