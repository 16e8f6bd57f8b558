/*
 * Builds an HTML fragment that summarises a debtor's debts. The fragment has a header with the
 * debtor's name, the current date, the address and the main OKVED code, then a five-column table
 * with one row per debt, then a footnote. PrepareTable is the public entry point and appends the
 * pieces in a fixed order. PrepareTableHeader leaves a div, a table and a tbody open, and
 * PrepareSummaryTableHtmlFooter closes them, so the two must stay paired. Each data cell comes
 * from its own helper. The debt-sum cell and the percentage cell both use the remaining amount
 * from CalculateEozOnAnalyseDate, and missing values are shown as fixed placeholder texts.
 */
using System;
using System.Drawing;
using System.Net;
using System.Text;
using GARTARO.NameDeclension.Core;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Declension;
using OBVEVO.Reports.CS;

namespace GARTARO.Data.CS.DebitorDebt.Reports
{
    public class DebtorDebtSummaryTableHtml
    {
        public static Color BorderColor = Color.FromArgb(172, 172, 172);
        public static string BlackColor = "#000";
        public static string GrayColor = "#aeaeae";
        /// <summary>
        /// This placeholder appears in both estimate cells when a debt has no analysis price or
        /// when no percentage can be computed.
        /// </summary>
        private const string NotAvailableText = "Н/Д";

        /// <summary>
        /// The class names here match those used in the cell markup. PrepareTable does not include
        /// this block, so the classes only apply where these styles are added to the page
        /// separately.
        /// </summary>
        public static string DocumentStyles = @"
            <style type='text/css'>
                body {
                    margin: 8;
                }

                table, th, tr, td {
                    border: 1px solid black; 
                    border-collapse: collapse;
                    padding: 4px;
                }

                .summary-table__td__text-align-right {
                    text-align: right;
                }

                .summary-table__td__text-align-middle {
                    text-align: middle;
                }

                .summary-table__td__text-align-left {
                    text-align: left;
                }

                .summary-table__text-color__gray {
                    color: #aeaeae;
                }

                .summary-table__text-color__black {
                    color: #000000;
                }

           </style>";
        public static string PrepareTable(DeptorDS.DeptorRow debtorRow, DeptorsDebtDS ds)
        {
            StringBuilder htmlTableString = new StringBuilder();
            // The document header comes first and is self-contained. The table header then opens
            // the containers that the row loop fills.
            htmlTableString.Append(PrepareDocHeader(debtorRow));
            htmlTableString.Append(PrepareTableHeader());

            // When there are no debts, the body gets one blank 50px-high placeholder row.
            if (ds.DeptorsDebt.Count == 0)
            {
                htmlTableString.Append(PrepareEmptyTableRow());
            }
            else
            {
                foreach (DeptorsDebtDS.DeptorsDebtRow tableRow in ds.DeptorsDebt)
                {
                    htmlTableString.Append(PrepareSummaryTableRow(tableRow));
                }
            }

            // Closing tags must follow every row, and the footnote div goes after the closed
            // table.
            htmlTableString.Append(PrepareSummaryTableHtmlFooter());
            htmlTableString.Append(PrepareSummaryTableFooter());

            return htmlTableString.ToString();
        }

        private static string PrepareEmptyTableRow()
        {
            StringBuilder emptyRowString = new StringBuilder();

            emptyRowString.Append("<tr style='height: 50px'>");

            emptyRowString.Append("<td style='height: 50px'></td>");
            emptyRowString.Append("<td></td>");
            emptyRowString.Append("<td></td>");
            emptyRowString.Append("<td></td>");

            emptyRowString.Append("</tr>");

            return emptyRowString.ToString();
        }

        private static string PrepareSummaryTableHtmlFooter()
        {
            StringBuilder htmlFooterBuilder = new StringBuilder();

            // These tags close the div, table and tbody that PrepareTableHeader left open, in
            // reverse order.
            htmlFooterBuilder.Append("</tbody>");
            htmlFooterBuilder.Append("</table>");
            htmlFooterBuilder.Append("</div>");

            return htmlFooterBuilder.ToString();
        }

        private static string PrepareSummaryTableFooter()
        {
            StringBuilder footerBuilder = new StringBuilder();

            footerBuilder.Append("<div id='footer'>");
            // This footnote explains the asterisk used in the estimate column heading.
            footerBuilder.Append("*Ожидаемый результат взыскания");
            footerBuilder.Append("</div>");

            return footerBuilder.ToString();
        }

        private static string PrepareTableHeader()
        {
            StringBuilder htmlHeaderBuilder = new StringBuilder();

            // The header spans two rows. The first and last columns use rowspan 2, and the
            // estimate heading uses colspan 2 above its roubles and percent sub-columns. In the
            // second row, the first roubles cell sits under the debt-sum column and the next two
            // sit under the estimate.
            htmlHeaderBuilder.Append("<div id='summary-table'>");
            htmlHeaderBuilder.Append("<table>");

            htmlHeaderBuilder.Append("<thead>");

            htmlHeaderBuilder.Append("<tr>");

            htmlHeaderBuilder.Append("<th rowspan='2' width='20%'>Дебитор, дата возникновения задолженности</th>");
            htmlHeaderBuilder.Append("<th width='14%'>Сумма задолженности</th>");
            htmlHeaderBuilder.Append("<th width='16%' colspan='2'>Экспресс- оценка* mimelio.ru</th>");
            htmlHeaderBuilder.Append("<th rowspan='2' width='50%'>Существенные обстоятельства, принятые во внимание при экспресс-оценке " +
                                     "(более детальная информация в пояснительных записках на mimelio.ru)</th>");

            htmlHeaderBuilder.Append("</tr>");

            htmlHeaderBuilder.Append("<tr>");
            htmlHeaderBuilder.Append("<th>Рублей</th>");
            htmlHeaderBuilder.Append("<th width='14%'>Рублей</th>");
            htmlHeaderBuilder.Append("<th>%</th>");
            htmlHeaderBuilder.Append("</tr>");

            htmlHeaderBuilder.Append("</thead>");

            // The tbody is left open so that the rows can be appended after this header.
            htmlHeaderBuilder.Append("<tbody>");

            return htmlHeaderBuilder.ToString();
        }

        /// <summary>
        /// запись с данными о задолженности
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareSummaryTableRow(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            // Cell order must match the header's five columns: debtor, debt sum, estimate in
            // roubles, estimate percentage and circumstances.
            StringBuilder htmlTableBuilder = new StringBuilder();

            htmlTableBuilder.Append("<tr>");

            htmlTableBuilder.Append("<td>");
            htmlTableBuilder.Append(PrepareDeptorDebtColumn(tableRow));
            htmlTableBuilder.Append("</td>");

            htmlTableBuilder.Append("<td>");
            htmlTableBuilder.Append(PrepareDebtSumColumn(tableRow));
            htmlTableBuilder.Append("</td>");

            htmlTableBuilder.Append("<td>");
            htmlTableBuilder.Append(PrepareEstimatedPriceColumn(tableRow));
            htmlTableBuilder.Append("</td>");

            htmlTableBuilder.Append("<td class='summary-table__td__text-align-middle'>");
            htmlTableBuilder.Append(PrepareEstimatedPriceColumnPercentage(tableRow));
            htmlTableBuilder.Append("</td>");

            htmlTableBuilder.Append("<td>");
            htmlTableBuilder.Append(PrepareAnalyseDataColumn(tableRow));
            htmlTableBuilder.Append("</td>");

            htmlTableBuilder.Append("</tr>");

            return htmlTableBuilder.ToString();
        }

        /// <summary>
        /// первая колонка: дебитор и его долг, дата долга
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareDeptorDebtColumn(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            StringBuilder builder = new StringBuilder();
            // The debtor name, INN and address are HTML-encoded so their text cannot alter the
            // markup.
            builder.AppendFormat("<div>{0}</div>", WebUtility.HtmlEncode(tableRow.DebitorName));

            builder.Append("<div class='summary-table__td__text-align-right' style='color: #aeaeae'>");
            // A null INN and an empty INN both produce the same placeholder text.
            if (tableRow.IsinnNull() || string.IsNullOrEmpty(tableRow.inn))
            {
                builder.Append("ИНН не указан");
            }
            else
            {
                builder.Append(string.Format("ИНН: {0}", WebUtility.HtmlEncode(tableRow.inn)));
            }

            builder.Append("</div>");

            builder.Append("<div class='summary-table__td__text-align-right'>");
            if (tableRow.IsDebtDateNull())
            {
                builder.Append("Дата неизвестна");
            }
            else
            {
                // The date is formatted with the current culture's short date pattern.
                builder.Append(tableRow.DebtDate.ToShortDateString());
            }

            builder.Append("</div>");

            return builder.ToString();
        }

        /// <summary>
        /// вторая колонка: сумма долга
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareDebtSumColumn(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            StringBuilder builder = new StringBuilder();

            builder.Append("<div class='summary-table__td__text-align-right'>");
            // Only a null Summ shows the placeholder. Otherwise the cell shows the remaining
            // amount, not the raw sum. For example, Summ 10000, price_sold 0, ExactSumm 2000 and
            // DebtValue 500 give 7500.
            if (tableRow.IsSummNull())
            {
                builder.Append("Сумма не указана");
            }
            else
            {
                builder.AppendFormat("{0}", StringUtils.FormatCurrency(CalculateEozOnAnalyseDate(tableRow)));
            }

            builder.Append("</div>");

            return builder.ToString();
        }

        /// <summary>
        /// третья колонка: предполагаемая стоимость взыскания, руб.
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareEstimatedPriceColumn(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            StringBuilder builder = new StringBuilder();

            builder.Append("<div class='summary-table__td__text-align-right'>");

            if (tableRow.Isanalyse_priceNull() || string.IsNullOrEmpty(tableRow.analyse_price))
            {
                builder.Append(NotAvailableText);
            }
            else
            {
                // Dots become commas before parsing, so TryParse with the current culture accepts,
                // for example, 1234.5 as 1234,5 when that culture uses a comma decimal separator.
                // If parsing fails, the modified text is encoded and shown as it is.
                string ap = tableRow.analyse_price.Replace('.', ',');
                if (Double.TryParse(ap, out double price))
                {
                    builder.AppendFormat("{0}", StringUtils.FormatCurrency(price));
                }
                else
                {
                    builder.AppendFormat("{0}", WebUtility.HtmlEncode(ap));
                }
            }

            builder.Append("</div>");

            return builder.ToString();
        }

        /// <summary>
        /// четвертая колонка: оценка в процентах, %
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareEstimatedPriceColumnPercentage(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            StringBuilder builder = new StringBuilder();

            string estimatedPricePercentage = NotAvailableText;
            builder.Append("<div class='summary-table__td__text-align-right'>");
            if (!tableRow.Isanalyse_priceNull() && !string.IsNullOrEmpty(tableRow.analyse_price))
            {
                try
                {
                    // This cell parses the price differently from the roubles cell. It removes
                    // spaces, turns commas into dots and uses the invariant culture, so 1 234,5
                    // becomes 1234.5. Any parse failure is swallowed, and the cell keeps the
                    // placeholder.
                    double estimatedPrice = double.Parse(tableRow.analyse_price.Replace(" ", "").Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                    // The percentage compares the estimate with the remaining debt amount, not
                    // with the raw sum.
                    estimatedPricePercentage = CalculateEstimatedPricePercentage(CalculateEozOnAnalyseDate(tableRow), estimatedPrice);
                }
                catch (Exception)
                {
                }
            }

            if (!string.IsNullOrEmpty(estimatedPricePercentage))
            {
                builder.Append(estimatedPricePercentage);
            }
            else
            {
                builder.Append(NotAvailableText);
            }

            builder.Append("</div>");

            return builder.ToString();
        }

        /// <summary>
        /// пятая колонка: существенные обстоятельства
        /// </summary>
        /// <param name="tableRow"></param>
        /// <returns></returns>
        private static string PrepareAnalyseDataColumn(DeptorsDebtDS.DeptorsDebtRow tableRow)
        {
            StringBuilder builder = new StringBuilder();

            builder.Append("<div>");
            // When there is no analysis text, the message shown depends on the boolean flag tested
            // below.
            if (tableRow.Isanalyse_dataNull() || string.IsNullOrEmpty(tableRow.analyse_data))
            {
                if (tableRow.allow_send_to_mimelio)
                {
                    builder.Append("Нет данных об анализе дебиторской задолженности");
                }
                else
                {
                    builder.Append("Данные для оценки на сайт пробили.ру не передавались");
                }
            }
            else
            {
                // The analysis text is inserted as markup without encoding. Every paragraph opened
                // with a double-quoted style attribute gets a zero margin prepended to that style,
                // and paragraphs written any other way are left unchanged.
                builder.Append(tableRow.analyse_data.Replace("<p style=\"", "<p style=\"margin: 0; "));
            }

            builder.Append("</div>");

            builder.Append("<div class='summary-table__td__text-align-right summary-table__text-color__gray' style='color: #aeaeae; font-size: 12px;'>");
            // Only a null address shows the placeholder. An empty string still prints the label
            // with nothing after it.
            if (tableRow.IsDebitorAddressNull())
            {
                builder.Append("Адрес дебитора не указан");
            }
            else
            {
                builder.AppendFormat("Адрес: {0}", WebUtility.HtmlEncode(tableRow.DebitorAddress));
            }

            builder.Append("</div>");

            return builder.ToString();
        }

        private static string PrepareDocHeader(DeptorDS.DeptorRow debtorRow)
        {
            StringBuilder headerBuilder = new StringBuilder();

            headerBuilder.Append("<div id='header'>");
            //header - название
            headerBuilder.Append("<div id='doc-title'>");
            headerBuilder.Append("<h3>");
            // A null name becomes empty, and legal entities keep this raw name in the heading.
            string name = debtorRow.IsnameNull() ? string.Empty : debtorRow.name;
            bool isPhysical = DeptorBO.IsPhysical(debtorRow);
            if (isPhysical)
            {
                // For physical persons, the heading uses the full name declined into the genitive
                // case instead of the stored name.
                name = DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(debtorRow, null, null), Padezh.Genitive);
            }
            // The date in the heading is the moment the report is built, not any date stored on
            // the debts.
            headerBuilder.AppendFormat("Сводный анализ дебиторской задолженности перед {0} на {1}", WebUtility.HtmlEncode(name), DateTime.Now.ToShortDateString());
            headerBuilder.Append("</h3>");
            headerBuilder.Append("</div>");

            //header - адрес должника
            headerBuilder.Append("<div id='debtor-address' style='text-align: right; color: #aeaeae; font-size: 14px;'>");
            // The stored full address takes priority. Without it, the address is composed from the
            // postal index, region, city and street parts, with null parts treated as empty, and
            // an empty result prints the not-specified text.
            if (debtorRow.IsfulladdressNull())
            {
                string index = debtorRow.Ispost_indexNull() ? string.Empty : debtorRow.post_index;
                string region = debtorRow.Isregion1Null() ? string.Empty : debtorRow.region1;
                string city = debtorRow.IscityNull() ? string.Empty : debtorRow.city;
                string address = debtorRow.Isa_addressNull() ? string.Empty : debtorRow.a_address;
                string fullAddress = StringUtils.GetFullAddress(index, region, city, address);
                if (string.IsNullOrEmpty(fullAddress))
                {
                    headerBuilder.AppendFormat("Адрес: {0}", "не указан");
                }
                else
                {
                    headerBuilder.AppendFormat("Адреc: {0}", WebUtility.HtmlEncode(fullAddress));
                }
            }
            else
            {
                headerBuilder.AppendFormat("Адрес: {0}", WebUtility.HtmlEncode(debtorRow.fulladdress));
            }

            headerBuilder.Append("</div>");

            //header - основной OКВЭД
            headerBuilder.Append("<div id='debtor-additional-info' style='text-align: right; color: #aeaeae; font-size: 14px;'>");
            // A missing OKVED prints a placeholder only for non-physical debtors. Physical persons
            // get an empty info div.
            if (debtorRow.IsokvedNull())
            {
                if (!isPhysical)
                {
                    headerBuilder.AppendFormat("Основной ОКВЭД: {0}", "не указан");
                }
            }
            else
            {
                // The value goes through Convert.ToString before encoding, so encoding is given a
                // string regardless of the column's type.
                headerBuilder.AppendFormat("Основной ОКВЭД: {0}", WebUtility.HtmlEncode(Convert.ToString(debtorRow.okved)));
            }

            headerBuilder.Append("</div>");
            headerBuilder.Append("</div>");

            return headerBuilder.ToString();
        }
        #region Helpers

        /// <summary>
        /// The remaining amount is Summ minus price_sold, ExactSumm and DebtValue, with each null
        /// column counted as 0, so the result can be negative. Any exception returns 0.
        /// </summary>
        private static double CalculateEozOnAnalyseDate(DeptorsDebtDS.DeptorsDebtRow debtorRow)
        {
            try
            {
                double summ = debtorRow.IsSummNull() ? 0 : debtorRow.Summ;
                double priceSold = debtorRow.Isprice_soldNull() ? 0 : debtorRow.price_sold;
                double exactSumm = debtorRow.IsExactSummNull() ? 0 : debtorRow.ExactSumm;
                double debtValue = debtorRow.IsDebtValueNull() ? 0 : debtorRow.DebtValue;

                return summ - priceSold - exactSumm - debtValue;
            }
            catch (Exception) { }
            return 0;
        }

        private static string CalculateEstimatedPricePercentage(double debtValue, double estimatedPrice)
        {
            try
            {
                // A percentage is produced only when the estimate is positive and the remaining
                // amount is nonzero, so a negative remaining amount gives a negative percentage.
                // For example, an estimate of 3000 against 7500 gives 40.00, formatted with two
                // decimals and the current culture's separators.
                if (estimatedPrice > 0 && debtValue != 0)
                {
                    double estimatedPricePercentage = (estimatedPrice / debtValue) * 100;
                    return estimatedPricePercentage.ToString("N2");
                }
                else
                {
                    return NotAvailableText;
                }
            }
            catch (Exception)
            {
                return NotAvailableText;
            }
        }
        #endregion          
    }
}
