/*
 * Builds a five-section HTML report of personal property items. BuildReport writes a title row and
 * a five-column header, then filters the same item sequence five times with WhereJsonFieldEquals
 * on the key vy() and passes each result, with its section title, to BuildGroupSection. For every
 * item, BuildGroupSection parses ItemInfo once into a dictionary and hands it to
 * GetIndividualPropertyText, GetPropertyFullAddresses, GetOwnership and GetMortgagee. Each helper
 * reads its own keys, HTML-encodes what it returns and logs its own exceptions. Errors at every
 * level are logged and swallowed, so the closing fragments are still appended when a section
 * fails.
 */
using Dialogs2;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;

namespace PersonalPropertyReports
{
    public class PersonalPropertyReportWriter
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(PersonalPropertyReportWriter));
        private const string EmDash = @"&mdash;";
        public static string BuildReport(IEnumerable<PersonalPropertyItem> personalProperty)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            htmlBuilder.Append(App.Resources.StringTable.BPJ());

            htmlBuilder.Append(App.Resources.StringTable.BoU());
            htmlBuilder.Append(App.Resources.StringTable.BpF()).Append(App.Resources.StringTable.aCO()).Append(App.Resources.StringTable.atG()).Append(App.Resources.StringTable.aCo()).Append(App.Resources.StringTable.BoV());

            htmlBuilder.Append(App.Resources.StringTable.BoY());

            htmlBuilder.Append(App.Resources.StringTable.BoU());
            // These are the five header columns, and every group row and item row below appends
            // five entries to match.
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPZ()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.Bpf()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BpG()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.Bpg()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BpA()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.BoY());
            // A failure here is logged and not rethrown. The remaining sections are skipped, but
            // the closing fragments below are still appended to what was built.
            try
            {
                // Each call enumerates personalProperty again. The key and the five values are the
                // same as the first five used by the detail report's sections.
                htmlBuilder.Append(BuildGroupSection(App.Resources.StringTable.BpH(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, App.Resources.StringTable.vy(), App.Resources.StringTable.LocalText511())));
                htmlBuilder.Append(BuildGroupSection(App.Resources.StringTable.Bph(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, App.Resources.StringTable.vy(), App.Resources.StringTable.aGo())));
                htmlBuilder.Append(BuildGroupSection(App.Resources.StringTable.atL(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, App.Resources.StringTable.vy(), App.Resources.StringTable.Bpa())));
                htmlBuilder.Append(BuildGroupSection(App.Resources.StringTable.atl(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, App.Resources.StringTable.vy(), App.Resources.StringTable.ra())));
                htmlBuilder.Append(BuildGroupSection(App.Resources.StringTable.atM(), PersonalPropertyExtensions.WhereJsonFieldEquals(personalProperty, App.Resources.StringTable.vy(), App.Resources.StringTable.rA())));
            }
            catch (Exception ex)
            {
                log.ErrorFormat(App.Resources.StringTable.Bom(), ex);
            }

            htmlBuilder.Append(App.Resources.StringTable.BoZ());
            htmlBuilder.Append(App.Resources.StringTable.BPm()).Append(App.Resources.StringTable.BPN());

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Writes the group-name row, padded to five columns with empty entries when the group has
        /// items or BPl() placeholders when it has none, then one row per item. Any exception is
        /// logged with the group name, and the text built up to that point is returned, so a
        /// malformed ItemInfo ends this section early but not the report.
        /// </summary>
        private static string BuildGroupSection(string groupName, IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            try
            {
                htmlBuilder.Append(App.Resources.StringTable.BoU());
                htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(groupName).Append(App.Resources.StringTable.Ob()).Append(App.Resources.StringTable.BoV());

                if (personalPropertyItems.Count() > 0)
                {
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(App.Resources.StringTable.BoV());
                }
                else
                {
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                }

                htmlBuilder.Append(App.Resources.StringTable.BoY());

                if (personalPropertyItems.Count() > 0)
                {
                    foreach (PersonalPropertyItem item in personalPropertyItems)
                    {
                        // Newtonsoft leaves nested objects in the dictionary as JSON tokens. The
                        // helpers read them through GetNestedJsonString or ToString.
                        Dictionary<string, object> itemInformation = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                        htmlBuilder.Append(App.Resources.StringTable.BoU());
                        // Entries follow in this order: InventoryReport, individual text,
                        // addresses, ownership, then GetMortgagee, which supplies its own opening
                        // and closing fragments. Reordering these lines moves values under
                        // different header columns.
                        htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(item.InventoryReport).Append(App.Resources.StringTable.BoV());
                        htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(GetIndividualPropertyText(itemInformation)).Append(App.Resources.StringTable.BoV());
                        htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(GetPropertyFullAddresses(itemInformation)).Append(App.Resources.StringTable.BoV());
                        htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(GetOwnership(itemInformation)).Append(App.Resources.StringTable.BoV());
                        htmlBuilder.Append(GetMortgagee(itemInformation));
                        htmlBuilder.Append(App.Resources.StringTable.BoY());
                    }
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat(App.Resources.StringTable.BpB(), groupName, ex);
            }

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Combines the LY() field of the WD() object with the LY() field of the Bpb() object. On
        /// an exception, whatever was assembled before it is returned.
        /// </summary>
        private static string GetPropertyFullAddresses(IDictionary<string, object> itemInformation)
        {
            // Check Check ItemInfo 'Address' and 'Other Address' not empty
            string propertyFullAddresses = string.Empty;
            try
            {
                string altDesc = PersonalPropertyExtensions.GetNestedJsonString(itemInformation, App.Resources.StringTable.WD(), App.Resources.StringTable.LY());
                string otherAddressDescription = PersonalPropertyExtensions.GetNestedJsonString(itemInformation, App.Resources.StringTable.Bpb(), App.Resources.StringTable.LY());

                if (!string.IsNullOrEmpty(altDesc))
                    propertyFullAddresses = App.Resources.StringTable.BpC() + WebUtility.HtmlEncode(altDesc);

                // Worked cases: with both present the result is BpC() + encoded first + Bpc() +
                // encoded second. With only the second it is BpD() + encoded second, with only the
                // first it is BpC() + encoded first, and with neither it is empty.
                if (!string.IsNullOrEmpty(otherAddressDescription))
                    propertyFullAddresses += (string.IsNullOrEmpty(propertyFullAddresses) ? App.Resources.StringTable.BpD() : App.Resources.StringTable.Bpc()) + WebUtility.HtmlEncode(otherAddressDescription);
            }
            catch (Exception ex)
            {
                log.ErrorFormat(App.Resources.StringTable.Bpd(), ex);
            }

            return propertyFullAddresses;
        }

        /// <summary>
        /// Returns the encoded BpI() value, or an empty string when the key is absent or its value
        /// is null or empty. The null check matters because a JSON null arrives as a null object,
        /// and calling ToString on it would throw.
        /// </summary>
        private static string GetOwnership(IDictionary<string, object> itemInformation)
        {
            string ownership = string.Empty;
            try
            {
                object howPropertyWhollyObj;
                if (itemInformation.TryGetValue(App.Resources.StringTable.BpI(), out howPropertyWhollyObj) && howPropertyWhollyObj != null && !string.IsNullOrEmpty(howPropertyWhollyObj.ToString()))
                    return WebUtility.HtmlEncode(howPropertyWhollyObj.ToString());
            }
            catch (Exception ex)
            {
                log.ErrorFormat(App.Resources.StringTable.Bpi(), ex);
            }

            return ownership;
        }

        /// <summary>
        /// Returns one complete entry: the mortgagee report between BPC() and BoV() when aNQ()
        /// exists and parses. Otherwise it returns the BPl() placeholder, which also covers a
        /// deserialization or MortgageeReport failure, so the row keeps five columns.
        /// </summary>
        private static string GetMortgagee(IDictionary<string, object> itemInformation)
        {
            StringBuilder htmlBuilder = new StringBuilder();
            try
            {
                if (itemInformation.ContainsKey(App.Resources.StringTable.aNQ()))
                {
                    // The stored value is a parsed JSON token or a string. ToString yields JSON
                    // text that is deserialized again into a Mortgagee.
                    Mortgagee Mortgagee = JsonConvert.DeserializeObject<Mortgagee>(itemInformation[App.Resources.StringTable.aNQ()].ToString());
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(Mortgagee.MortgageeReport()).Append(App.Resources.StringTable.BoV());
                }
                else
                    htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
            }
            catch (Exception ex)
            {
                htmlBuilder.Append(App.Resources.StringTable.Boz()).Append(App.Resources.StringTable.BPl()).Append(App.Resources.StringTable.BoV());
                log.ErrorFormat(App.Resources.StringTable.Bpe(), ex);
            }

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Nothing is returned without the BPL() key. Otherwise the encoded BPL() value comes
        /// first, followed, when BpJ() is non-empty, by a prefix and the encoded BpJ() value. For
        /// example, if the lowercase form of BpJ() equals BpK(), the result is the BPL() text +
        /// BpL() + the original-case BpJ() value.
        /// </summary>
        private static string GetIndividualPropertyText(IDictionary<string, object> itemInformation)
        {
            string outValue = string.Empty;
            try
            {
                if (!itemInformation.ContainsKey(App.Resources.StringTable.BPL()))
                    return outValue;

                object altOwnObj;
                if (itemInformation.TryGetValue(App.Resources.StringTable.BPL(), out altOwnObj) && !string.IsNullOrEmpty(altOwnObj.ToString()))
                    outValue += WebUtility.HtmlEncode(altOwnObj.ToString());

                object altOwnSizeObj;
                if (itemInformation.TryGetValue(App.Resources.StringTable.BpJ(), out altOwnSizeObj) && !string.IsNullOrEmpty(altOwnSizeObj.ToString()))
                {
                    // Only the comparison is lowercased, and the appended text keeps its original
                    // casing. Any value matching neither Bpj() nor BpK() takes the LocalText487()
                    // prefix.
                    string ownSize = altOwnSizeObj.ToString().ToLower();
                    if (ownSize == App.Resources.StringTable.Bpj())
                        outValue += App.Resources.StringTable.Bpk() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                    else if (ownSize == App.Resources.StringTable.BpK())
                        outValue += App.Resources.StringTable.BpL() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                    else
                        outValue += App.Resources.StringTable.LocalText487() + WebUtility.HtmlEncode(altOwnSizeObj.ToString());
                }
            }
            catch (Exception ex)
            {
                // On an exception, the text built so far is returned after logging.
                log.ErrorFormat(App.Resources.StringTable.Bpl(), ex);
            }

            return outValue;
        }
    }
}
