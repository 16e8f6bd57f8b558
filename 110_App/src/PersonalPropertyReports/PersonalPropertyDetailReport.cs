/*
 * Builds one HTML string that lists personal property items in seven sections. BuildReport writes
 * a title row and a five-column header from resource strings. It then filters the same item
 * sequence seven times with WhereJsonFieldEquals, using the key vy() and a different value each
 * time, and hands each result to BuildGroupSection. For each item, BuildGroupSection parses
 * ItemInfo once into a dictionary and passes it to getOwnership, GetPropertyFullAddresses and
 * GetMortgagee, which read their own keys and catch and log their own exceptions. All markup comes
 * from App.Resources.StringTable.
 */
using Dialogs2;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using App.Resources;
namespace PersonalPropertyReports
{
    public class PersonalPropertyDetailReport
    {
        public static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(PersonalPropertyDetailReport));
        private const string EmDash = "&mdash;";

        public static string BuildReport(IEnumerable<PersonalPropertyItem> personalProperty)
        {
            StringBuilder htmlBuilder = new StringBuilder();

            // The output opens with BPJ(), then a title row naming the report, then a header row
            // whose five Boz…BoV entries set the column count that every later row repeats.
            htmlBuilder.Append(App.Resources.StringTable.BPJ());

            htmlBuilder.Append(StringTable.BoU());
            htmlBuilder.Append(StringTable.BpF()).Append(StringTable.aCO()).Append(StringTable.atg()).Append(StringTable.aCo()).Append(StringTable.BoV());

            htmlBuilder.Append(StringTable.BoY());

            htmlBuilder.Append(StringTable.BoU());
            htmlBuilder.Append(StringTable.Boz()).Append(StringTable.Bpm()).Append(StringTable.BoV());
            htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BpN()).Append(StringTable.BoV());
            htmlBuilder.Append(StringTable.Boz()).Append(StringTable.Bpf()).Append(StringTable.BoV());
            htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BiN()).Append(StringTable.BoV());
            htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BpA()).Append(StringTable.BoV());
            htmlBuilder.Append(StringTable.BoY());

            // Failures inside a group are already caught in BuildGroupSection. Anything that
            // reaches this handler is logged and rethrown, so the caller gets an exception instead
            // of a partial report.
            try
            {
                htmlBuilder.Append(BuildGroupSection(StringTable.ato(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.LocalText511())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atP(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.aGo())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atp(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.Bpa())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atQ(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.ra())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atq(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.rA())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atR(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.awK())));
                htmlBuilder.Append(BuildGroupSection(StringTable.atr(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, StringTable.vy(), StringTable.Bpn())));
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.BoN(), ex);
                throw;
            }

            // These closing fragments are reached only when no exception escaped the sections
            // above, because that handler rethrows.
            htmlBuilder.Append(StringTable.BoZ());
            htmlBuilder.Append(StringTable.BPm()).Append(StringTable.BPN());

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Returns a row with the group name, padded with four entries so it spans the header's
        /// five columns, followed by one row per item. Exceptions are logged with the group name
        /// and not rethrown, so the text appended before the failure is returned and the other
        /// sections still render.
        /// </summary>
        private static string BuildGroupSection(string groupName, IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            try
            {
                htmlBuilder.Append(StringTable.BoU());
                htmlBuilder.Append(StringTable.BPC()).Append(groupName).Append(StringTable.Ob()).Append(StringTable.BoV());

                // A group with items pads its name row with four empty BPC() entries. An empty
                // group uses four BPl() placeholders instead, so an empty section still shows a
                // full row.
                if (personalPropertyItems.Count() > 0)
                {
                    htmlBuilder.Append(StringTable.BPC()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.BPC()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.BPC()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.BPC()).Append(StringTable.BoV());
                }
                else
                {
                    htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                    htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                }

                htmlBuilder.Append(StringTable.BoY());

                if (personalPropertyItems.Count() > 0)
                {
                    foreach (PersonalPropertyItem item in personalPropertyItems)
                    {
                        // ItemInfo is parsed once per item, and the dictionary is shared by the
                        // three helpers below. Newtonsoft leaves nested JSON objects as token
                        // objects in it, and a malformed ItemInfo throws into the section handler.
                        Dictionary<string, object> itemInformation = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        htmlBuilder.Append(StringTable.BoU());
                        // Entries follow in this order: InventoryReport, the encoded BpO() field,
                        // ownership text, address and mortgagee. GetMortgagee supplies its own
                        // opening and closing fragments, unlike the other four.
                        htmlBuilder.Append(StringTable.BPC()).Append(item.InventoryReport).Append(StringTable.BoV());
                        htmlBuilder.Append(StringTable.BPC()).Append(WebUtility.HtmlEncode(PersonalPropertyExtensions.GetString(itemInformation, StringTable.BpO()))).Append(StringTable.BoV());
                        htmlBuilder.Append(StringTable.BPC()).Append(getOwnership(itemInformation)).Append(StringTable.BoV());
                        htmlBuilder.Append(StringTable.BPC()).Append(GetPropertyFullAddresses(itemInformation)).Append(StringTable.BoV());
                        htmlBuilder.Append(GetMortgagee(itemInformation));
                        htmlBuilder.Append(StringTable.BoY());
                    }
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.BpB(), groupName, ex);
            }

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Returns one complete entry, so the row keeps five columns whether aNQ() is present,
        /// missing or unparsable. The missing case and the failing case both produce the BPl()
        /// placeholder.
        /// </summary>
        private static string GetMortgagee(IDictionary<string, object> itemInformation)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            try
            {
                if (itemInformation.ContainsKey(StringTable.aNQ()))
                {
                    // The stored value is a parsed JSON token or a string. ToString turns it back
                    // into JSON text for a second deserialization into Mortgagee.
                    Mortgagee mortgagee = JsonConvert.DeserializeObject<Mortgagee>(itemInformation[StringTable.aNQ()].ToString());
                    htmlBuilder.Append(StringTable.BpE()).Append(mortgagee.MortgageeReport()).Append(StringTable.BoV());
                }
                else
                    htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
            }
            catch (Exception ex)
            {
                htmlBuilder.Append(StringTable.Boz()).Append(StringTable.BPl()).Append(StringTable.BoV());
                log.ErrorFormat(StringTable.Bpe(), ex);
            }

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Without the BPL() key the result is empty, even if BpJ() is set. Otherwise it is the
        /// encoded BPL() value followed, when BpJ() is non-empty, by a prefix chosen from that
        /// value and then the encoded value itself. On an exception, the text built so far is
        /// returned after logging.
        /// </summary>
        private static string getOwnership(IDictionary<string, object> itemInformation)
        {
            string outValue = string.Empty;
            try
            {
                if (!itemInformation.ContainsKey(StringTable.BPL()))
                    return outValue;

                object howProbObj;
                if (itemInformation.TryGetValue(StringTable.BPL(), out howProbObj) && !string.IsNullOrEmpty(howProbObj.ToString()))
                {
                    outValue += WebUtility.HtmlEncode(howProbObj.ToString());
                }

                object altOwnSizeObj;
                if (itemInformation.TryGetValue(StringTable.BpJ(), out altOwnSizeObj) && !string.IsNullOrEmpty(altOwnSizeObj.ToString()))
                {
                    // Only the comparison uses the lowercased copy, and the appended text keeps
                    // its original casing. A value matching neither Bpj() nor BpK() gets the
                    // LocalText487() prefix.
                    string ownSize = altOwnSizeObj.ToString().ToLower();
                    if (ownSize == StringTable.Bpj())
                        outValue += StringTable.Bpk() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                    else if (ownSize == StringTable.BpK())
                        outValue += StringTable.BpL() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                    else
                        outValue += StringTable.LocalText487() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.Bpl(), ex);
            }

            return outValue;
        }

        /// <summary>
        /// Reads the LY() field inside the WD() object through GetNestedJsonString and returns it
        /// HTML-encoded. It returns an empty string when that field is empty or the lookup throws.
        /// </summary>
        private static string GetPropertyFullAddresses(IDictionary<string, object> itemInformation)
        {
            string propertyFullAddresses = string.Empty;
            try
            {
                string altDesc = PersonalPropertyExtensions.GetNestedJsonString(itemInformation, StringTable.WD(), StringTable.LY());
                if (!string.IsNullOrEmpty(altDesc))
                    return WebUtility.HtmlEncode(altDesc);
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.Bpd(), ex);
            }

            return propertyFullAddresses;
        }
    }
}
