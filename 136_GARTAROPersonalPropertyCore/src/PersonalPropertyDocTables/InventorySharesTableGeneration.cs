/*
 * Builds an HTML fragment for an inventory document: a six-column table of shares and other
 * participation in commercial organizations. GenerateTable writes a title row and a header row,
 * then writes either one row of dashes when there are no items, or one row per item. Each item's
 * row takes the item's Name and the JSON object stored in ItemInfo, which is parsed into a
 * dictionary. The two private helpers read the address and mortgagee data from that dictionary.
 * When that data is missing or fails to read, they fall back to an empty string or a dash and log
 * the exception, so one bad item does not abort the table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Core.PersonalPropertyDocTables
{
    /// <summary>
    /// Генерация html таблицы с акциями и иным участием в коммерческих организациях (инвентаризация)
    /// </summary>
    public class InventorySharesTableGeneration
    {
        /// <summary>
        /// Shared by both helpers and only written to when the address or mortgagee lookup throws.
        /// </summary>
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(InventorySharesTableGeneration));
        /// <summary>
        /// HTML entity for an em dash, used as the placeholder in empty cells; it is appended as
        /// raw markup, never encoded.
        /// </summary>
        private const string MDASH = "&mdash;";
        /// <summary>
        /// items is enumerated twice, once by Count() and once by foreach, so a lazily built
        /// sequence is evaluated twice.
        /// </summary>
        public static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder resultHtml = new StringBuilder();

            // начало таблицы
            resultHtml.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");
            // шапка таблицы
            resultHtml.Append("<tr>");
            // The colspan of 6 matches the six header cells and the six cells in each data row;
            // adding a column means changing all three places.
            resultHtml.Append("<td colspan=\"6\" align=\"center\">")
                .Append("<b>")
                .Append("Акции и иное участие в коммерческих организациях")
                .Append("</b>")
                .Append("</td>");
            resultHtml.Append("</tr>");

            resultHtml.Append("<tr>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Наименование и организационно-правовая форма организации")
                .Append("</td>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Местонахождение организации (адрес)")
                .Append("</td>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Уставный, складочный капитал, паевый фонд (руб.)")
                .Append("</td>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Доля участия")
                .Append("</td>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Основание участия")
                .Append("</td>");
            resultHtml.Append("<td align=\"center\">")
                .Append("Сведения о залоге и залогодержателе")
                .Append("</td>");
            resultHtml.Append("</tr>");

            // строки таблицы
            if (items.Count() == 0)
            {
                // если объектов нет, то выводим пустую строку с прочерками
                resultHtml.Append("<tr>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                resultHtml.Append("</tr>");
            }
            else
            {
                foreach (var item in items)
                {
                    // Nested JSON objects stay as Json.NET token objects inside the dictionary,
                    // which is why GetMortgagee can turn the mortgagee value back into JSON text
                    // with ToString.
                    var itemJsonObj = JsonConvert.DeserializeObject< Dictionary<string, object> > (item.ItemInfo);

                    // A capital_sum of 0 is shown as an empty cell rather than a dash or "0.00".
                    var capitalSum = PersonalPropertyItemHelper.GetDoubleField(itemJsonObj, "capital_sum");
                    var fraction = PersonalPropertyItemHelper.GetField(itemJsonObj, "proportion_portion");
                    var participation = PersonalPropertyItemHelper.GetField(itemJsonObj, "participation_string");
                    // A non-empty Name wins; short_name from the JSON is used only when Name is
                    // null or empty.
                    var shortName = string.IsNullOrEmpty(item.Name)
                        ? PersonalPropertyItemHelper.GetField(itemJsonObj, "short_name")
                        : item.Name;

                    resultHtml.Append("<tr>");
                    // Free-text values are HTML-encoded before insertion; the capital sum is not,
                    // since it is produced by number formatting.
                    resultHtml.Append("<td>")
                        .Append(WebUtility.HtmlEncode(shortName))
                        .Append("</td>");
                    resultHtml.Append("<td>")
                        .Append(WebUtility.HtmlEncode(GetSharesAddress(itemJsonObj)))
                        .Append("</td>");
                    // "{0:#,0.00}" groups thousands and keeps two decimals, e.g. 1234567.5 becomes
                    // "1,234,567.50", with separators taken from the current culture.
                    resultHtml.Append("<td align=\"right\">")
                        .Append(capitalSum == 0 ? string.Empty : string.Format("{0:#,0.00}", capitalSum))
                        .Append("</td>");
                    resultHtml.Append("<td align=\"right\">")
                        .Append(WebUtility.HtmlEncode(fraction))
                        .Append("</td>");
                    resultHtml.Append("<td>")
                        .Append(WebUtility.HtmlEncode(participation))
                        .Append("</td>");
                    // Unlike the other cells, GetMortgagee returns the whole sixth td element,
                    // including its alignment.
                    resultHtml.Append(GetMortgagee(itemJsonObj));
                    resultHtml.Append("</tr>");
                }
            }

            // конец таблицы
            resultHtml.Append("</table>");
            // An empty paragraph is appended after the closing table tag as part of the returned
            // fragment.
            resultHtml.Append("<p></p>");

            return resultHtml.ToString();
        }

        /// <summary>
        /// Returns the "text" value nested under "address", or an empty string when it is missing,
        /// empty, or the lookup throws; the caller does the HTML encoding.
        /// </summary>
        private static string GetSharesAddress(IDictionary<string, object> jsonObj)
        {
            var sharesAddress = string.Empty;
            try
            {
                var address = PersonalPropertyItemHelper.GetNestedField(jsonObj, "address", "text");

                if (!string.IsNullOrEmpty(address))
                {
                    return address;
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении адреса объекта ИГ: {0}", ex);
            }
            return sharesAddress;
        }

        /// <summary>
        /// Получить сведения о залоге и залогодержателе
        /// </summary>
        /// <param name="jsonObj"></param>
        /// <returns></returns>
        private static string GetMortgagee(IDictionary<string, object> jsonObj)
        {
            var res = new StringBuilder();
            try
            {
                // Without a "mortgagee" key the cell is a centered dash; with one, the value is
                // parsed into Mortgagee and the text from MortgageeReport is inserted into a
                // left-aligned cell as is, without encoding.
                if (jsonObj.ContainsKey("mortgagee"))
                {
                    var mortgagee =
                        JsonConvert.DeserializeObject<Mortgagee>(jsonObj["mortgagee"].ToString());
                
                    res.Append("<td align=\"left\">")
                        .Append(mortgagee.MortgageeReport())
                        .Append("</td>");
                }
                else
                {
                    res.Append("<td align=\"center\">")
                        .Append(MDASH)
                        .Append("</td>");
                }

            }
            catch (Exception ex)
            {
                // A parse failure or an exception from MortgageeReport is logged, and a centered
                // dash cell is appended.
                res.Append("<td align=\"center\">")
                    .Append(MDASH)
                    .Append("</td>");
                _log.ErrorFormat("Ошибка при получении сведений о залогодержателе: {0}", ex);
            }

            return res.ToString();
        }
    }
}
