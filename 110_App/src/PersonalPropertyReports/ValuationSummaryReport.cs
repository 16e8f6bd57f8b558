/*
 * Builds a two-column valuation section for items whose JSON field under BPL() equals aGo(). It
 * writes a heading row and two column headers. It then writes one row per matching item, with the
 * price cell before the currency cell, or a single placeholder row when nothing matches.
 * Exceptions are logged and not rethrown. The trailer fragments are then appended.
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
    public class ValuationSummaryReport
    {
        #region static members
        /// <summary>
        /// Объявление логгера
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(ValuationSummaryReport));
        #endregion

        private const string NO_INFORMATION = "&mdash;";

        /// <summary>
        /// Генерация раздела для отчета
        /// </summary>
        /// <param name="personalPropertyItems">Коллекция объектов личного имущества</param>
        /// <returns>HTML-разметка раздела</returns>
        internal static string BuildValuationReport(IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder html = new StringBuilder();
            html.Append(StringTable.BPJ());
            html.Append(StringTable.BoU());
            html.Append(StringTable.BPj()).Append(StringTable.aCO()).Append(StringTable.BPK()).Append(StringTable.aCo()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            html.Append(StringTable.BoU());
            html.Append(StringTable.Boz()).Append(StringTable.Bco()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPk()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            try
            {
                // The filtered sequence is enumerated by Count() and again by the foreach.
                IEnumerable<PersonalPropertyItem> importantItems = PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.BPL(), StringTable.aGo());
                if (importantItems.Count() == 0)
                {
                    html.Append(StringTable.BoU());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.BoY());
                }
                else
                    foreach (PersonalPropertyItem PersonalPropertyItem in importantItems)
                    {
                        var itemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(PersonalPropertyItem.ItemInfo);
                        // The currency comes from the aky key, the same key that
                        // PersonalPropertyReport reads the account currency from.
                        string valuta = PersonalPropertyExtensions.GetString(itemInfo, StringTable.aky());
                        var price = PersonalPropertyExtensions.GetDouble(itemInfo, StringTable.BPM());
                        html.Append(StringTable.BoU());
                        // A price of exactly zero shows the ao text in a BPC cell. Any other value
                        // is formatted with CachedString973 in a BPe cell.
                        if (price == 0)
                            html.Append(StringTable.BPC()).Append(StringTable.ao()).Append(StringTable.BoV());
                        else
                            html.Append(StringTable.BPe()).Append(string.Format(StringTable.CachedString973(), price)).Append(StringTable.BoV());
                        html.Append(StringTable.BPC()).Append(valuta).Append(StringTable.BoV());
                        html.Append(StringTable.BoY());
                    }
            }
            catch (Exception ex)
            {
                // The error is only logged, and the rows completed before it stay in the returned
                // markup.
                log.ErrorFormat(StringTable.BoK(), ex);
            }
            html.Append(StringTable.BoZ());
            html.Append(StringTable.BPm()).Append(StringTable.BPN());
            return html.ToString();
        }        
    }
}
