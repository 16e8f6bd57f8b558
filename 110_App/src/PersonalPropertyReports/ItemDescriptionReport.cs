/*
 * Builds one HTML section of the personal property report from only those items whose JSON field
 * under StringTable.BPL() equals StringTable.LocalText511(). It writes a heading row and a
 * four-column header, then either one row per matching item, filled from that item's ItemInfo
 * JSON, or a single placeholder row when nothing matches. Any exception while building rows is
 * logged and not rethrown. The caller still gets the markup built before the failure, followed by
 * the closing fragments. The one static method shares no state between calls.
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
    public class ItemDescriptionReport
    {
        #region static members
        /// <summary>
        /// Объявление логгера
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(ItemDescriptionReport));
        #endregion

        private const string NO_INFORMATION = "&mdash;";

        /// <summary>
        /// Генерация раздела для отчета
        /// </summary>
        /// <param name="personalPropertyItems">Коллекция объектов личного имущества</param>
        /// <returns>HTML-разметка раздела</returns>
        internal static string BuildDescriptionReport(IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder html = new StringBuilder();
            html.Append(StringTable.BPJ());
            html.Append(StringTable.BoU());
            html.Append(StringTable.BPn()).Append(StringTable.aCO()).Append(StringTable.BPr()).Append(StringTable.aCo()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            html.Append(StringTable.BoU());
            html.Append(StringTable.Boz()).Append(StringTable.BPS()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPs()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPT()).Append(StringTable.BoV());
            html.Append(StringTable.Boz()).Append(StringTable.BPt()).Append(StringTable.BoV());
            html.Append(StringTable.BoY());
            try
            {
                // The filtered sequence is enumerated twice, once by Count() and again by the
                // foreach below.
                var importantItems = PersonalPropertyExtensions.WhereJsonFieldEquals(personalPropertyItems, StringTable.BPL(), StringTable.LocalText511());
                // The placeholder row has four BPl cells, one for each of the four header columns
                // written above.
                if (importantItems.Count() == 0)
                {
                    html.Append(StringTable.BoU());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    html.Append(StringTable.BoY());
                }
                else
                    foreach (PersonalPropertyItem PersonalPropertyItem in importantItems)
                    {
                        // ItemInfo must hold a JSON object. If it cannot be parsed, the exception
                        // goes to the catch below, and rows for this item and every later item are
                        // not written.
                        var itemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(PersonalPropertyItem.ItemInfo);
                        // Seven values are read by key: the price as a double and six strings.
                        // Each is used only within this item's row.
                        var price = PersonalPropertyExtensions.GetDouble(itemInfo, StringTable.BPM());
                        string valutaCode = PersonalPropertyExtensions.GetString(itemInfo, StringTable.aky());
                        string valutaCard = PersonalPropertyExtensions.GetString(itemInfo, StringTable.BPU());
                        string bankAddress = PersonalPropertyExtensions.GetString(itemInfo, StringTable.vy());
                        string valuta = PersonalPropertyExtensions.GetString(itemInfo, StringTable.Ks());
                        string extraInfo = PersonalPropertyExtensions.GetString(itemInfo, StringTable.BPu());
                        html.Append(StringTable.BoU());
                        html.Append(StringTable.BPC());
                        html.Append(valuta);
                        // Both branches add BPv and then format extraInfo. The BPW template is
                        // used only when extraInfo is non-empty and differs from
                        // StringTable.BPV(); otherwise BPw is used.
                        if (!string.IsNullOrEmpty(extraInfo) && extraInfo != StringTable.BPV())
                        {
                            html.Append(StringTable.BPv());
                            html.AppendFormat(StringTable.BPW(), extraInfo);
                        }
                        else
                        {
                            html.Append(StringTable.BPv());
                            html.AppendFormat(StringTable.BPw(), extraInfo);
                        }
                        html.Append(StringTable.BoV());
                        // With a currency code, the cell is a single BPX template filled with
                        // bankAddress and valutaCode. Without one, BPx is filled with bankAddress
                        // alone and is followed by a line break and BPY.
                        if (!string.IsNullOrEmpty(valutaCode))
                            html.Append(StringTable.BPC()).Append(string.Format(StringTable.BPX(), bankAddress, valutaCode)).Append(StringTable.BoV());
                        else
                        {
                            html.Append(StringTable.BPC());
                            html.AppendFormat(StringTable.BPx(), bankAddress).AppendLine();
                            html.Append(StringTable.BPY());
                            html.Append(StringTable.BoV());
                        }


                        html.Append(StringTable.BPC()).Append(valutaCard).Append(StringTable.BoV());
                        // The price cell opens with BPe rather than BPC and formats the double
                        // with the CachedString973 template.
                        html.Append(StringTable.BPe()).Append(string.Format(StringTable.CachedString973(), price)).Append(StringTable.BoV());
                        html.Append(StringTable.BoY());
                    }
            }
            catch (Exception ex)
            {
                // The error is only logged, so the section is still returned with the rows that
                // were completed before the failure.
                log.ErrorFormat(StringTable.BoL(), ex);
            }
            // These closing fragments are appended whether or not row building failed.
            html.Append(StringTable.BoZ());
            html.Append(StringTable.BPm()).Append(StringTable.BPN());
            return html.ToString();
        }
    }
}
