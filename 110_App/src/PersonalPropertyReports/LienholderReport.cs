/*
 * Builds the report section on mortgages, bills and other securities. It writes a heading row and
 * three column headers, then four category blocks. Each block selects items whose JSON field vy()
 * equals one fixed value. BuildCategoryRows writes a title row for a category and then one row per
 * item. It uses BuildDetails for the middle cell's text and BuildMortgageeCell for the whole last
 * cell. Every helper catches, logs and returns what it has built, so a failure inside one category
 * leaves the other categories in the output.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using App.Resources;
using Dialogs2;

namespace PersonalPropertyReports
{
    public class LienholderReport
    {
        #region static members
        /// <summary>
        /// Объявление логгера
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(LienholderReport));
        #endregion

        private const string NO_INFORMATION = "&mdash;";

        /// <summary>
        /// Создает HTML-таблицу,для раздела отчета "Сведения о закладных,векселях и иных ценных бумагах"
        /// </summary>
        /// <param name="personalPropertyItems">Коллекция объектов личного имущества</param>
        /// <returns>HTML-разметка раздела</returns>
        internal static string BuildLienholderReport(IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder html = new StringBuilder();//таблица
            html.Append(StringTable.BPJ());
            html.Append(StringTable.BoU());
            html.Append(StringTable.BPy()).Append(StringTable.aCO()).Append(StringTable.ati()).Append(StringTable.aCo()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            html.Append(StringTable.BoU());
            html.Append(StringTable.Boz()).Append(StringTable.BPZ()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPz()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BpA()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            try
            {
                // The four categories always appear in this order, and each one filters the full
                // collection independently. An item whose vy value matches none of the four values
                // appears in no category.
                html.Append(BuildCategoryRows(StringTable.atm(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.vy(), StringTable.LocalText511())));
                html.Append(BuildCategoryRows(StringTable.atN(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.vy(), StringTable.aGo())));
                html.Append(BuildCategoryRows(StringTable.atn(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.vy(), StringTable.Bpa())));
                html.Append(BuildCategoryRows(StringTable.atO(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.vy(), StringTable.ra())));
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.BoM(), ex);
            }
            html.Append(StringTable.BoZ());
            html.Append(StringTable.BPm()).Append(StringTable.BPN());
            return html.ToString();
        }

        /// <summary>
        /// Returns the rows for one category: a title row built from value, followed by one row per
        /// item in categoryItems.
        /// </summary>
        private static string BuildCategoryRows(string value, IEnumerable<PersonalPropertyItem> categoryItems)
        {
            // "Сведения о закладных,векселях и иных ценных бумагах"
            StringBuilder rows = new StringBuilder();

            try
            {
                // Первая строка с названием категории
                rows.Append(StringTable.BoU());
                // The title cell gets the category name followed by Ob. The other two cells stay
                // empty when the category has items. When it has none, they are filled with BPl
                // placeholders, so an empty category is still listed.
                rows.Append(StringTable.BPC()).Append(value).Append(StringTable.Ob()).Append(StringTable.BoV());
                if (categoryItems.Count() > 0)
                {
                    rows.Append(StringTable.BPC()).Append(StringTable.BoV());
                    rows.Append(StringTable.BPC()).Append(StringTable.BoV());
                }
                else
                {
                    rows.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    rows.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                }
                rows.Append(StringTable.BoY());

                // Count() enumerates categoryItems again, in addition to the enumerations above
                // and in the foreach below.
                if (categoryItems.Count() > 0)
                {
                    foreach (PersonalPropertyItem item in categoryItems)
                    {
                        var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        rows.Append(StringTable.BoU());
                        // The item name is HTML-encoded before it goes into the cell.
                        rows.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(item.Name)).Append(StringTable.BoV());
                        // BuildDetails returns text that is already HTML-encoded, or an empty
                        // string when neither nested value is present.
                        rows.Append(StringTable.BPC()).Append(BuildDetails(info)).Append(StringTable.BoV());
                        // BuildMortgageeCell returns a complete cell including its closing BoV, so
                        // no cell wrapper is added here.
                        rows.Append(BuildMortgageeCell(info));
                        rows.Append(StringTable.BoY());
                    }
                }

            }
            catch (Exception ex)
            {
                // The category title is logged with the error. Rows built before the failure are
                // still returned, and any later items in this category are dropped.
                log.ErrorFormat(StringTable.BpB(), value, ex);
            }

            return rows.ToString();
        }

        /// <summary>
        /// Combines two nested JSON strings, read from WD and Bpb under the subkey LY. With only
        /// the first value, the result is BpC plus the encoded first value. With only the second,
        /// it is BpD plus the encoded second value. With both, it is BpC, the first value, Bpc,
        /// then the second value. With neither, it is an empty string.
        /// </summary>
        private static string BuildDetails(IDictionary<string, object> info)
        {
            string result = string.Empty;
            try
            {
                string first = PersonalPropertyExtensions.GetNestedJsonString(info, StringTable.WD(), StringTable.LY());
                string second = PersonalPropertyExtensions.GetNestedJsonString(info, StringTable.Bpb(), StringTable.LY());
                if (!string.IsNullOrEmpty(first))
                {
                    result = StringTable.BpC() + WebUtility.HtmlEncode(first);
                }

                if (!string.IsNullOrEmpty(second))
                {
                    result = (string.IsNullOrEmpty(result) ? StringTable.BpD() : result + StringTable.Bpc()) + WebUtility.HtmlEncode(second);
                }
            }
            catch (Exception ex)
            {
                // On failure, whatever was assigned to result so far is returned.
                log.ErrorFormat(StringTable.Bpd(), ex);
            }
            return result;
        }

        /// <summary>
        /// Builds the last cell of an item row. If ItemInfo contains the aNQ key, that value's text
        /// is deserialized as a Mortgagee and rendered with MortgageeReport in a BpE-prefixed cell.
        /// Otherwise a BPl placeholder cell is written.
        /// </summary>
        private static string BuildMortgageeCell(IDictionary<string, object> info)
        {
            StringBuilder cell = new StringBuilder();
            try
            {
                if (info.ContainsKey(StringTable.aNQ()))
                {
                    Mortgagee mortgagee = JsonConvert.DeserializeObject<Mortgagee>(info[StringTable.aNQ()].ToString());
                    cell.Append(StringTable.BpE()).Append(mortgagee.MortgageeReport()).Append(StringTable.BoV());
                }
                else
                {
                    cell.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                }

            }
            catch (Exception ex)
            {
                // A placeholder cell is appended on failure so that the row still ends with a last
                // cell.
                cell.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                log.ErrorFormat(StringTable.Bpe(), ex);
            }

            return cell.ToString();
        }
    }
}
