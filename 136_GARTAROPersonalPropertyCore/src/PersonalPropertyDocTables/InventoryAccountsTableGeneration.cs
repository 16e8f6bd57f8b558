/*
 * Renders the bank-accounts table of the inventory document as HTML. It keeps only items whose
 * "vid" field equals "0" and writes one four-column row per account: bank and account number,
 * account type and currency, opening date, and balance. Missing account numbers and currencies are
 * flagged in red in the output. An empty selection yields one row of dashes, and any exception is
 * logged while the table is still closed and returned.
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
    public class InventoryAccountsTableGeneration
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryAccountsTableGeneration));

        private const string MDASH = "&mdash;";

        internal static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder result = new StringBuilder();

            // Создание таблицы
            result.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

            result.Append("<tr>");
            result.Append("<td colspan=\"4\" align=\"center\">").Append("<b>").Append("Денежные средства на расчетных счетах").Append("</b>").Append("</td>");
            result.Append("</tr>");

            result.Append("<tr>");
            result.Append("<td align=\"center\">")
                .Append("Наименование банка и иной кредитной организации, номер счета")
                .Append("</td>");
            result.Append("<td align=\"center\">").Append("Вид и валюта счета").Append("</td>");
            result.Append("<td align=\"center\">").Append("Дата открытия счета").Append("</td>");
            result.Append("<td align=\"center\">").Append("Остаток на счете").Append("</td>");
            result.Append("</tr>");

            try
            {
                // Оставим только объекты из подгруппы "Денежные средства на расчетных счетах"
                var itemsInSubTroup = PersonalPropertyItemHelper.GetItemsInSubTroup(items, "vid", "0");

                // The filtered sequence is enumerated twice, once by Count() and once by the
                // foreach.
                if (itemsInSubTroup.Count() == 0)
                {
                    result.Append("<tr>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
                    result.Append("</tr>");
                }
                else
                {
                    foreach (var item in itemsInSubTroup)
                    {
                        // All six fields are read through PersonalPropertyItemHelper from the
                        // item's ItemInfo JSON and HTML-encoded where they are written.
                        var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        double sum = PersonalPropertyItemHelper.GetDoubleField(jsonObj, "balance");
                        string currency = PersonalPropertyItemHelper.GetField(jsonObj, "valuta");
                        string dateOpening = PersonalPropertyItemHelper.GetField(jsonObj, "date_opening");
                        string type = PersonalPropertyItemHelper.GetField(jsonObj, "type");
                        string bankName = PersonalPropertyItemHelper.GetField(jsonObj, "name");
                        string accNumber = PersonalPropertyItemHelper.GetField(jsonObj, "account_number");

                        result.Append("<tr>");

                        result.Append("<td>");
                            result.Append(WebUtility.HtmlEncode(bankName));
                            // An account number that is null, empty or "-1" is treated as absent,
                            // and a red "[не указан]" placeholder is shown in place of the number.
                            if (!string.IsNullOrEmpty(accNumber) && accNumber != "-1")
                            {
                                result.Append(",<br>");
                                result.AppendFormat("счет № {0}", WebUtility.HtmlEncode(accNumber));
                            }
                            else
                            {
                                result.Append(",<br>");
                                result.AppendFormat("счет № <span style=\"color: red;\">[не указан]</span>", accNumber);
                            }
                        result.Append("</td>");

                        // With no currency recorded, the cell still names one, showing "Рубль" in
                        // red so the assumed value stands out.
                        if (!string.IsNullOrEmpty(currency))
                        {
                            result.Append("<td>").Append($"Вид счета: {WebUtility.HtmlEncode(type)}\r\nВалюта счета: {WebUtility.HtmlEncode(currency)}").Append("</td>");
                        }
                        else
                        {
                            result.Append("<td>");
                            result.AppendFormat("Вид счета: {0}", WebUtility.HtmlEncode(type)).AppendLine();
                            result.Append("Валюта счета: <span style=\"color: red;\">Рубль</span>");
                            result.Append("</td>");
                        }

                        // The opening date is printed as the raw string stored in the JSON,
                        // encoded but not reformatted.
                        result.Append("<td>").Append(WebUtility.HtmlEncode(dateOpening)).Append("</td>");

                        // The balance is always printed, so zero shows as 0.00. This differs from
                        // the cash table, which blanks zero amounts.
                        result.Append("<td align=\"right\">").Append($"{sum:#,0.00}").Append("</td>");
                        result.Append("</tr>");
                    }
                }
            }
            catch (Exception exception)
            {
                // Rows already appended stay in the output, and the closing tag and trailing
                // paragraph are still written.
                _log.ErrorFormat(
                    "Ошибка при формировании таблицы с объектами имущества гражданина группы \"Денежные средства на расчетных счетах\": {0}", exception);
            }

            result.Append("</table>");

            result.Append("<p>").Append("</p>");

            return result.ToString();
        }
    }
}
