/*
 * Builds the details section of the personal property report for every item passed in, with no
 * filtering. It writes a heading row and four column headers, then one row per item with four
 * values read from the item's ItemInfo JSON. For an empty collection it writes a single row of
 * four BPl placeholder cells instead. Exceptions are logged and not rethrown. The section ends
 * with BoZ only, without the BPm/BPN trailer that the other sections append.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using App.Resources;
using Dialogs2;

namespace PersonalPropertyReports
{
    public class ItemDetailsReport
    {
        #region static members
        /// <summary>
        /// Объявление логгера
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(ItemDetailsReport));
        #endregion

        private const string NO_INFORMATION = "&mdash;";

        /// <summary>
        /// Генерация раздела для отчета
        /// </summary>
        /// <param name="personalPropertyItems">Коллекция объектов личного имущества</param>
        /// <returns>HTML-разметка раздела</returns>
        internal static string BuildDetailsReport(IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder html = new StringBuilder();
            html.Append(StringTable.BPJ());
            html.Append(StringTable.BoU());
            html.Append(StringTable.BPn()).Append(StringTable.aCO()).Append(StringTable.atJ()).Append(StringTable.aCo()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            html.Append(StringTable.BoU());
            html.Append(StringTable.Boz()).Append(StringTable.BPO()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPo()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPP()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPp()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            try
            {
                // Count() enumerates the collection once here, and the foreach below enumerates it
                // again.
                if (personalPropertyItems.Count() == 0)
                {
                    html.Append(StringTable.BoU());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.BoY());

                }
                else
                {
                    foreach (PersonalPropertyItem PersonalPropertyItem in personalPropertyItems)
                    {
                        // Each ItemInfo is parsed as a JSON object. A parse failure stops the
                        // loop, and the error is logged by the catch below.
                        var itemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(PersonalPropertyItem.ItemInfo);
                        // The price is read from key BPQ. The other sections read their price from
                        // BPM instead.
                        var price = PersonalPropertyExtensions.GetDouble(itemInfo, StringTable.BPQ());
                        string valuta = PersonalPropertyExtensions.GetString(itemInfo, StringTable.Ks());
                        string AccountNumber = PersonalPropertyExtensions.GetString(itemInfo, StringTable.BPq());
                        string InsuredSum = PersonalPropertyExtensions.GetString(itemInfo, StringTable.BPR());
                        html.Append(StringTable.BoU());
                        html.Append(StringTable.BPC()).Append(valuta).Append(StringTable.BoV());
                        // A price of exactly zero produces an empty BPC cell rather than a
                        // formatted 0. Any other value is formatted with CachedString973 in a BPe
                        // cell.
                        if (price == 0)
                            html.Append(StringTable.BPC()).Append(StringTable.BoV());
                        else
                            html.Append(StringTable.BPe()).Append(string.Format(StringTable.CachedString973(), price)).Append(StringTable.BoV());

                        // The account number and insured sum are written as the strings read from
                        // ItemInfo. They fill the last two of the four columns.
                        html.Append(StringTable.BPC()).Append(AccountNumber).Append(StringTable.BoV());
                        html.Append(StringTable.BPC()).Append(InsuredSum).Append(StringTable.BoV());
                        html.Append(StringTable.BoY());
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and not rethrown, so rows completed before the failure
                // stay in the returned markup.
                log.ErrorFormat(StringTable.Bok(), ex);
            }
            html.Append(StringTable.BoZ());
            return html.ToString();
        }
    }
}
