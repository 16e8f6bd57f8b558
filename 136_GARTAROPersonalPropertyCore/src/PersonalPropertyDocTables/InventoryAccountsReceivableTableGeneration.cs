/*
 * Renders the receivables table of the inventory document as HTML, with four columns: debtor,
 * amount, nature of the obligation and its basis. Every item passed in becomes one row, with
 * fields read from its ItemInfo JSON via PersonalPropertyItemHelper, and an empty input yields one
 * row of four dashes. Exceptions are logged, and the table is closed with whatever rows were
 * already written.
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
    public class InventoryAccountsReceivableTableGeneration
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryAccountsReceivableTableGeneration));

        private const string MDASH = "&mdash;";

        internal static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
        {
            StringBuilder result = new StringBuilder();

            // Создание таблицы
            result.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

            result.Append("<tr>");
            result.Append("<td colspan=\"4\" align=\"center\">").Append("<b>").Append("Дебиторская задолженность").Append("</b>").Append("</td>");
            result.Append("</tr>");

            result.Append("<tr>");
            result.Append("<td align=\"center\">").Append("Дебитор").Append("</td>");
            result.Append("<td align=\"center\">").Append("Сумма задолженности").Append("</td>");
            result.Append("<td align=\"center\">").Append("Содержание обязательства").Append("</td>");
            result.Append("<td align=\"center\">").Append("Основание возникновения").Append("</td>");
            result.Append("</tr>");

            try
            {
                // No subgroup filtering happens here: every item in the sequence is treated as a
                // receivable. Count() and the foreach each enumerate items once.
                if (items.Count() == 0)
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
                    foreach (var item in items)
                    {
                        // The four fields read below come from these JSON keys: "cost", "name",
                        // "contents_of_obligation" and "foundation".
                        var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        double cost = PersonalPropertyItemHelper.GetDoubleField(jsonObj, "cost");
                        string debitorName = PersonalPropertyItemHelper.GetField(jsonObj, "name");
                        string contentsOfObligation = PersonalPropertyItemHelper.GetField(jsonObj, "contents_of_obligation");
                        string foundation = PersonalPropertyItemHelper.GetField(jsonObj, "foundation");

                        result.Append("<tr>");

                        // The debtor name and the two text fields are HTML-encoded, since they
                        // come straight from the item's JSON.
                        result.Append("<td>").Append(WebUtility.HtmlEncode(debitorName)).Append("</td>");

                        // A zero amount leaves the cell blank. Otherwise it is right-aligned with
                        // two decimals, e.g. 25000 prints as 25,000.00.
                        if (cost == 0)
                        {
                            result.Append("<td>").Append("").Append("</td>");
                        }
                        else
                        {
                            result.Append("<td align=\"right\">").Append($"{cost:#,0.00}").Append("</td>");
                        }

                        result.Append("<td>").Append(WebUtility.HtmlEncode(contentsOfObligation)).Append("</td>");
                        result.Append("<td>").Append(WebUtility.HtmlEncode(foundation)).Append("</td>");

                        result.Append("</tr>");
                    }
                }
            }
            catch (Exception exception)
            {
                // Rows appended before the failure remain in the output, and the table below is
                // still closed.
                _log.ErrorFormat(
                    "Ошибка при формировании таблицы с объектами имущества гражданина группы \"Дебиторская задолженность\": {0}", exception);
            }

            // Unlike the cash and accounts tables, no empty paragraph follows this table.
            result.Append("</table>");

            return result.ToString();
        }
    }
}
