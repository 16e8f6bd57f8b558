/*
 * Renders personal property items as one HTML table per group, with columns chosen from the data.
 * BuildGroupedReport groups items by GroupId, takes each group's title from the matching
 * PersonalPropertyGroup, and calls BuildGroupTable. BuildGroupTable deserializes ItemInfo into
 * CustomItem objects, decides whether ownership and quantity columns are needed, and writes header
 * and item rows with the same column set. GetIndividualFilledHTML turns an item's ownership type
 * and amount into the ownership column's text. Nothing here catches exceptions, so a parse error
 * reaches the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using OBVEVO.Domain.PersonalProperty;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace PersonalPropertyReports
{
    public class PersonalPropertyGroupReport
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(PersonalPropertyGroupReport));
        private const string EmDash = @"&mdash;";

        public static string BuildGroupedReport(IEnumerable<PersonalPropertyGroup> personalPropertyGroups, IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            StringBuilder htmlBuilder = new StringBuilder();

            // GroupBy keeps groups in the order their first item appears, so table order follows
            // the item sequence, not personalPropertyGroups. Groups without items produce no
            // table, and a GroupId with no matching group gets an empty title.
            foreach (var item in personalPropertyItems.GroupBy(i => i.GroupId))
            {
                string groupName = personalPropertyGroups.FirstOrDefault(g => g.GroupId == item.Key)?.Title ?? string.Empty;
                htmlBuilder.Append(BuildGroupTable(groupName, item.Select(i => i)));
            }

            return htmlBuilder.ToString();
        }

        private static string BuildGroupTable(string groupName, IEnumerable<PersonalPropertyItem> personalPropertyItems)
        {
            // This guards against an empty sequence, although groups coming from GroupBy always
            // hold at least one item.
            if (!personalPropertyItems.Any()) return String.Empty;

            StringBuilder htmlBuilder = new StringBuilder();

            // items is a lazy Select, so ItemInfo is deserialized again by each of the two Any
            // checks and by the foreach below.
            var items = personalPropertyItems.Select(i => JsonConvert.DeserializeObject<CustomItem>(i.ItemInfo));

            // представляет табличку с информацией. (какие колонки печатать)
            bool isIndividual = items.Any(i => i.OwnershipType != PersonalItemOwnershipTypeExtension.GetDescriptionString(PersonalItemOwnershipType.EMPTY));
            // Both flags are decided per table. Once any item sets one, every row of this table
            // gets that column, with a placeholder where the item has no value.
            bool isShare = items.Any(i => !string.IsNullOrEmpty(i.Quantity));

            htmlBuilder.Append(App.Resources.StringTable.Bpo());
            htmlBuilder.Append(App.Resources.StringTable.BoU());


            // Counts the header columns: three fixed ones (BpQ, BiN, BpA) plus one for each
            // optional column. For example, both flags true gives 5, one gives 4 and neither gives
            // 3. The value is formatted into BpP() for the title entry.
            int headerRowSpan = 3;
            if (isShare && isIndividual) headerRowSpan += 2;
            else if (isShare || isIndividual) headerRowSpan++;

            htmlBuilder.Append(string.Format(App.Resources.StringTable.BpP(), headerRowSpan)).Append(App.Resources.StringTable.aCO()).Append(WebUtility.HtmlEncode(groupName)).Append(App.Resources.StringTable.aCo()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.BoY());

            htmlBuilder.Append(App.Resources.StringTable.BoU());
            htmlBuilder.Append(App.Resources.StringTable.Bpp()).Append(App.Resources.StringTable.BpQ()).Append(App.Resources.StringTable.BoV());

            if (isIndividual)
                htmlBuilder.Append(App.Resources.StringTable.Bpp()).Append(App.Resources.StringTable.Bpf()).Append(App.Resources.StringTable.BoV());

            if (isShare)
                htmlBuilder.Append(App.Resources.StringTable.Bpp()).Append(App.Resources.StringTable.Bpq()).Append(App.Resources.StringTable.BoV());

            htmlBuilder.Append(App.Resources.StringTable.Bpp()).Append(App.Resources.StringTable.BiN()).Append(App.Resources.StringTable.BoV());
            htmlBuilder.Append(App.Resources.StringTable.Bpp()).Append(App.Resources.StringTable.BpA()).Append(App.Resources.StringTable.BoV());

            htmlBuilder.Append(App.Resources.StringTable.BoY());

            foreach (var item in items)
            {
                htmlBuilder.Append(App.Resources.StringTable.BoU());
                htmlBuilder.Append(App.Resources.StringTable.BpR()).Append(WebUtility.HtmlEncode(item.Name)).Append(App.Resources.StringTable.BoV());

                // Optional entries are appended under the same flags and in the same order as the
                // header, which keeps each row aligned with it.
                if (isIndividual)
                {
                    string share = GetIndividualFilledHTML(item);
                    // Empty ownership text switches to the Bps() variant with the BPl()
                    // placeholder; otherwise BpS() is used with the already-encoded text. The
                    // mortgage entry below follows the same pattern.
                    htmlBuilder.Append(App.Resources.StringTable.Bpr()).Append(string.IsNullOrEmpty(share) ? App.Resources.StringTable.Bps() : App.Resources.StringTable.BpS()).Append(App.Resources.StringTable.BpT()).Append(string.IsNullOrEmpty(share) ? App.Resources.StringTable.BPl() : share).Append(App.Resources.StringTable.BoV());
                }
                if (isShare)
                    htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(WebUtility.HtmlEncode(item.Quantity)).Append(App.Resources.StringTable.BoV());

                // A missing Address yields an empty entry rather than the placeholder.
                htmlBuilder.Append(App.Resources.StringTable.BPC()).Append(WebUtility.HtmlEncode(item.Address?.FullAddress ?? string.Empty)).Append(App.Resources.StringTable.BoV());

                string mortgage = item.MortgageeItem.GetMortgageeReport();
                htmlBuilder.Append(App.Resources.StringTable.Bpr()).Append(string.IsNullOrEmpty(mortgage) ? App.Resources.StringTable.Bps() : App.Resources.StringTable.BpS()).Append(App.Resources.StringTable.BpT()).Append(string.IsNullOrEmpty(mortgage) ? App.Resources.StringTable.BPl() : mortgage).Append(App.Resources.StringTable.BoV());

                htmlBuilder.Append(App.Resources.StringTable.BoY());
            }

            htmlBuilder.Append(App.Resources.StringTable.BoZ());
            htmlBuilder.Append(App.Resources.StringTable.Bpt());

            return htmlBuilder.ToString();
        }

        /// <summary>
        /// Compares OwnershipType by exact string equality with the description strings of JOINT,
        /// SHARE and INDIVIDUAL in turn. JOINT and SHARE format the encoded OwnershipAmount into
        /// BpU() or BpV(), falling back to Bpu() or Bpv() when it is empty; INDIVIDUAL ignores the
        /// amount. Any other type returns an empty string, which the caller replaces with the
        /// placeholder.
        /// </summary>
        private static string GetIndividualFilledHTML(CustomItem customItem)
        {
            if (customItem.OwnershipType == PersonalItemOwnershipTypeExtension.GetDescriptionString(PersonalItemOwnershipType.JOINT))
            {
                if (!string.IsNullOrEmpty(customItem.OwnershipAmount))
                    return string.Format(App.Resources.StringTable.BpU(), WebUtility.HtmlEncode(customItem.OwnershipAmount));
                else return App.Resources.StringTable.Bpu();
            }

            if (customItem.OwnershipType == PersonalItemOwnershipTypeExtension.GetDescriptionString(PersonalItemOwnershipType.SHARE))
            {
                if (!string.IsNullOrEmpty(customItem.OwnershipAmount))
                    return string.Format(App.Resources.StringTable.BpV(), WebUtility.HtmlEncode(customItem.OwnershipAmount));
                else return App.Resources.StringTable.Bpv();
            }

            if (customItem.OwnershipType == PersonalItemOwnershipTypeExtension.GetDescriptionString(PersonalItemOwnershipType.INDIVIDUAL))
                return App.Resources.StringTable.BpW();

            return String.Empty;
        }
    }
}
