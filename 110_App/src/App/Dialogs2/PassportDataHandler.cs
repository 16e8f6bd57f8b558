/*
 * Fills a PassportInfo from a contact row, splitting the free-text "issued by" field into issue
 * date, division code and issuer name. Also wraps SubdivisionClient lookups as SubdivisionInfo
 * sequences, and declares the data objects passed between the passport form, its callers and the
 * page. LinkSettings uses the JSON names showLink and linkText.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using OBVEVO.Domain.PassportDocument;
using AmaCore;
using App.Bridge;
using App.Browser;
using App.Resources;
using CreditorRegistry;
using Newtonsoft.Json;

namespace App.Dialogs2
{
    public static class PassportInfoMapper
    {
        /// <summary>
        /// Mutates and returns the same info so calls can be chained. BirthDate is kept unchanged
        /// when the row has none. Serial and Number are overwritten with empty strings when null.
        /// </summary>
        public static PassportInfo ApplyTo(this PassportInfo info, BankContactCollection.ContactRow ДаннныеПаспорта)
        {
            string given = string.Empty;
            if (!ДаннныеПаспорта.IsКемВыданNull() && !string.IsNullOrWhiteSpace(ДаннныеПаспорта.КемВыдан))
            {
                // The date and code found in КемВыдан are later cut out so GivenBy holds only the
                // issuer. The date is parsed with the application's culture, and GivenDate stays
                // unchanged if parsing fails.
                given = AddressSplitter.ExtractDate(ДаннныеПаспорта.КемВыдан);
                DateTime info_given;
                if (!string.IsNullOrEmpty(given) && DateTime.TryParse(given, new System.Globalization.CultureInfo(StringTable.CultureName()), System.Globalization.DateTimeStyles.None, out info_given))
                    info.GivenDate = info_given;
                info.GivenCode = AddressSplitter.FindByPattern(ДаннныеПаспорта.КемВыдан, StringTable.DivisionCodePattern(), System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                info.GivenBy = ДаннныеПаспорта.КемВыдан;
                if (!string.IsNullOrWhiteSpace(given))
                    info.GivenBy = info.GivenBy.Replace(given, string.Empty).Trim();
                if (!string.IsNullOrWhiteSpace(info.GivenCode))
                    info.GivenBy = info.GivenBy.Replace(info.GivenCode, string.Empty).Trim();
                if (!string.IsNullOrEmpty(info.GivenBy))
                {
                    // After the date and code are removed, separator characters can be left at
                    // either edge. Each pass drops one character and trims.
                    while (info.GivenBy.StartsWith(StringTable.IssuerSeparator()))
                        info.GivenBy = info.GivenBy.Substring(1).Trim();
                    while (info.GivenBy.EndsWith(StringTable.IssuerSeparator()))
                        info.GivenBy = info.GivenBy.Substring(0, info.GivenBy.Length - 1).Trim();
                }   
            }

            if (!ДаннныеПаспорта.IsДатаРожденияNull()) info.BirthDate = ДаннныеПаспорта.ДатаРождения;

            info.Serial = ДаннныеПаспорта.IsСерияNull() ? string.Empty : ДаннныеПаспорта.Серия;
            info.Number = ДаннныеПаспорта.IsНомерNull() ? string.Empty : ДаннныеПаспорта.Номер;

            return info;
        }
    }

    internal class SubdivisionProvider
    {
        private readonly SubdivisionClient _dpkClient;
        /// <summary>
        /// The search argument is stored on the client's WebClient property.
        /// </summary>
        public SubdivisionProvider(string code, string search)
        {
            _dpkClient = new SubdivisionClient(code);
            _dpkClient.WebClient = search;
        }

        public IEnumerable<SubdivisionInfo> GetSubdivisions(string title)
        {
            // If MigrateSection returns null, the null-conditional yields null, which is replaced
            // by an empty sequence so callers can enumerate without a check.
            var result = _dpkClient.MigrateSection(title)
                ?.Select(e => new SubdivisionInfo
                {
                    Id = e.Primary,
                    Name = e.Secondary,
                    Code = e.Label
                });
            if (result == null) result = Enumerable.Empty<SubdivisionInfo>();
            return result;
        }
    }

    public class PassportData
    {
        public PassportInfo Passport { get; set; }
        public string Token { get; set; }
        public bool SupportIsActive { get; set; }
        public bool SearchAvailable { get; set; }
        public bool IsDialogOpen { get; set; }
        public string Notes { get; set; }
    }

    public class PassportFormResult : EventArgs
    {
        public bool Submitted { get; set; }
        public string Note { get; set; }
    }

    internal class LinkSettings
    {
        /// <summary>
        /// These JSON names must match the property names the page script sends and reads.
        /// </summary>
        [JsonProperty("showLink")]
        public bool ShowLink { get; set; }
        [JsonProperty("linkText")]
        public string LinkText { get; set; }
    }
}
