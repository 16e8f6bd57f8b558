/*
 * Builds a two-column HTML summary of personal property items, showing each item's encoded Name
 * and its mortgagee entry. BuildReport writes a title row and a header row from resource strings.
 * It then writes either one placeholder row for an empty input or one row per item, parsing each
 * ItemInfo into a dictionary that GetMortgagee reads. Exceptions from the item rows are logged and
 * swallowed, so the closing fragments are still appended and the result holds the rows built
 * before a failure.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;

namespace PersonalPropertyReports
{
    public class PersonalPropertySummaryReport
    {
        private static readonly log4net.ILog LOG = log4net.LogManager.GetLogger(typeof(PersonalPropertySummaryReport));
        private const string EmDash = "&mdash;";

        public static string BuildReport(IEnumerable<PersonalPropertyItem> personalProperty)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            htmlBuilder.Append(App.Resources.StringTable.BPJ());

            htmlBuilder.Append(App.Resources.StringTable.BoU());
            htmlBuilder.Append(App.Resources.StringTable.BPj()).Append(App.Resources.StringTable.aCO()).Append(App.Resources.StringTable.atj()).Append(App.Resources.StringTable.aCo()).Append(App.Resources.StringTable.BoV());

            htmlBuilder.Append(App.Resources.StringTable.BoY());

            htmlBuilder.Append(App.Resources.StringTable.BoU());
            // These two header entries fix the column count, and every body row below appends
            // exactly two entries.
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.Bey()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BpA()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.BoY());

            try
            {
                // An empty input still yields a body row, with the BPl() placeholder in both
                // columns. Count() enumerates the sequence once before the foreach enumerates it
                // again.
                if (personalProperty.Count() == 0)
                {
                    htmlBuilder.Append(App.Resources.StringTable.BoU());
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.BoY());
                }
                else
                {
                    foreach (PersonalPropertyItem item in personalProperty)
                    {
                        // A malformed ItemInfo throws here and ends the loop. Rows already
                        // appended stay in the output, and the catch below logs the error.
                        Dictionary<string, object> itemInformation = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                        htmlBuilder.Append(App.Resources.StringTable.BoU());
                        htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(WebUtility.HtmlEncode(item.Name)).Append(App.Resources.StringTable.BoV());
                        htmlBuilder.Append(GetMortgagee(itemInformation));
                        htmlBuilder.Append(App.Resources.StringTable.BoY());
                    }
                }

            }
            catch (Exception ex)
            {
                LOG.ErrorFormat(App.Resources.StringTable.BpM(), ex);
            }

            htmlBuilder.Append(App.Resources.StringTable.BoZ());
            htmlBuilder.Append(App.Resources.StringTable.BPm()).Append(App.Resources.StringTable.BPN());

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Returns one complete entry that opens with BpE(), as in the detail report. When aNQ() is
        /// missing, or its value cannot be parsed or reported, it returns the BPl() placeholder
        /// instead, so each row stays at two columns.
        /// </summary>
        private static string GetMortgagee(IDictionary<string, object> itemInformation)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            try
            {
                if (itemInformation.ContainsKey(App.Resources.StringTable.aNQ()))
                {
                    // ToString turns the stored JSON token back into text for a second
                    // deserialization into Mortgagee.
                    Mortgagee Mortgagee = JsonConvert.DeserializeObject<Mortgagee>(itemInformation[App.Resources.StringTable.aNQ()].ToString());
                    htmlBuilder.Append(App.Resources.StringTable.BpE()).Append(Mortgagee.MortgageeReport()).Append(App.Resources.StringTable.BoV());
                }
                else
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
            }
            catch (Exception ex)
            {
                htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                LOG.ErrorFormat(App.Resources.StringTable.Bpe(), ex);
            }

            return htmlBuilder.ToString();
        }
    }
}
