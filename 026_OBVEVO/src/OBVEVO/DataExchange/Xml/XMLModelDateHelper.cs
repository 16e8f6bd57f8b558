/*
 * Converts nullable dates to and from day.month.year strings, mapping null to an empty string and
 * back. Parsing accepts padded or unpadded day and month and throws FormatException on any other
 * shape.
 */
using System;
using System.Globalization;

namespace OBVEVO.DataExchange.Xml {
    public class XMLModelDateHelper {
        public static string GetDateString(System.Nullable<System.DateTime> date) {
            return date.HasValue ? string.Format("{0:00}.{1:00}.{2}", date.Value.Day, date.Value.Month,
                date.Value.Year) : string.Empty;
        }

        public static System.Nullable<System.DateTime> SetDate(string dateValue) {
            return !string.IsNullOrEmpty(dateValue) ? new DateTime?(DateTime.ParseExact(dateValue, "d.M.yyyy", CultureInfo.InvariantCulture)) : new DateTime?();
        }
    }
}
