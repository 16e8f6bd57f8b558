/*
 * Looks up a company through the HTTP API, turns the first JSON row into an AddressRecord, and
 * builds display text from such a record. FindCompany downloads a JSON array of string
 * dictionaries and does not throw: on failure it returns an empty record. The static
 * MatchesPattern helper tells whether an address pattern occurs at the start of a trimmed text or
 * later in it.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using App.Calendar2;
using App.Resources;

namespace App.Clients
{
    public class CompanyLookupClient : ApiClientBase
    {
        public CompanyLookupClient()
        {
        }

        public CompanyLookupClient(string baseUrl, string accessKey, IWebProxy proxy = null)
            : base(baseUrl, accessKey, proxy)
        {
        }

        public AddressRecord FindCompany(string query)
        {
            AddressRecord result = new AddressRecord();

            try
            {
                List<Dictionary<string, string>> rows = new List<Dictionary<string, string>>();

                // The query text is placed into the request as given, together with the API path
                // and client version.
                string request = string.Format(StringTable.CompanyQueryFormat(), query, this.ApiPath, this.ClientVersion);

                Log.DebugFormat(StringTable.RequestDebugFormat(), this.BaseUrl + request);

                rows = Newtonsoft.Json.JsonConvert.DeserializeObject<List<Dictionary<string, string>>>(this.DownloadText(this.BaseUrl, request));

                if (rows != null && rows.Count > 0)
                {
                    // Only the first row is used and further rows are ignored. A null or empty
                    // array leaves the default record.
                    result = new AddressRecord(rows[0]);
                }

                return result;
            }
            catch (Exception exception)
            {
                // The failure is logged only when debug logging is on. The caller gets the same
                // empty record as when no rows come back.
                if (Log.IsDebugEnabled)
                    Log.Error(StringTable.CompanyLookupFailedMessage(), exception);
                return result;
            }
        }

        /// <summary>
        /// Joins Format() output, house, street and settlement, in that order, with a fixed
        /// separator. Empty parts are skipped, and the separator is added only after text already
        /// present. Example: empty Format() with House and Street set gives House, separator,
        /// Street.
        /// </summary>
        public string FormatAddress(AddressRecord address)
        {
            StringBuilder builder = new StringBuilder();

            string formatted = address.Format();

            if (!string.IsNullOrEmpty(formatted))
            {
                builder.Append(formatted);
            }

            if (!string.IsNullOrEmpty(address.House))
            {
                if (builder.Length > 0)
                {
                    builder.Append(StringTable.LocalText487());
                }
                builder.Append(address.House);
            }

            if (!string.IsNullOrEmpty(address.Street))
            {
                if (builder.Length > 0)
                {
                    builder.Append(StringTable.LocalText487());
                }
                builder.Append(address.Street);
            }

            if (!string.IsNullOrEmpty(address.Settlement))
            {
                if (builder.Length > 0)
                {
                    builder.Append(StringTable.LocalText487());
                }
                builder.Append(address.Settlement);
            }

            return builder.ToString();
        }

        /// <summary>
        /// No match gives false. A match at index 0 gives atStart, and a later match gives its
        /// negation.
        /// </summary>
        public static bool MatchesPattern(string text, bool atStart)
        {
            int index = FindPatternIndex(text);
            if (index == -1)
            {
                return false;
            }
            else if (index == 0)
            {
                return atStart;
            }
            else
            {
                return !atStart;
            }
        }

        /// <summary>
        /// Returns the index, in the trimmed text, of the first occurrence of the matched text. It
        /// returns -1 when there is no match or the match is empty.
        /// </summary>
        private static int FindPatternIndex(string text)
        {
            text = text.Trim();

            System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(StringTable.AddressPatternRegex());
            System.Text.RegularExpressions.Match match = regex.Match(text);

            if (match.Length > 0)
            {
                return text.IndexOf(match.Value);
            }

            return -1;
        }

        private static ILog Log = LogManager.GetLogger(typeof(CompanyLookupClient));
    }
}
