/*
 * A cofounder entry whose date values are kept as raw strings, with a helper that parses them on
 * demand.
 */
using System;

namespace Interop.Mimelio.Subsidiary.Model
{
    public class MimelioControlPersonV2
    {
        public ControlPersonContactTypes ContactType { get; set; }

        public string InformationSource { get; set; }

        public string Inn { get; set; }

        public string Ogrn { get; set; }

        public string Lastname { get; set; }

        public string Firstname { get; set; }

        public string Middlename { get; set; }

        public string DateFromStr { get; set; }

        public string DateToStr { get; set; }

        public string DateRosdStr { get; set; }

        public string ItemsData { get; set; }

        public string Name { get; set; }

        public string WorkPosition { get; set; }

        public string WorkPositionChangeLog { get; set; }

        /// <summary>
        /// Returns null for null or empty input, and for any text that does not match the exact
        /// pattern below in the invariant culture, such as a value with fractional seconds or a
        /// time-zone suffix. A match comes back with DateTimeKind.Unspecified. The method reads no
        /// instance state, so any of the three date strings can be passed.
        /// </summary>
        public DateTime? GetDateTime(string dateStr)
        {
            if (string.IsNullOrEmpty(dateStr))
            {
                return null;
            }

            DateTime date = DateTime.MinValue;
            IFormatProvider provider = System.Globalization.CultureInfo.InvariantCulture;
            System.Globalization.DateTimeStyles styles = System.Globalization.DateTimeStyles.None;
            string format = "yyyy-MM-ddTHH:mm:ss";
            if (DateTime.TryParseExact(dateStr, format, provider, styles, out date))
            {
                return date;
            }

            return null;
        }
    }
}
