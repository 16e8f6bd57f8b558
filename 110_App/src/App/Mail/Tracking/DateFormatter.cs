/*
 * Converts between nullable dates and text: a null date formats as an empty string, and null or
 * empty text parses to null.
 */
using System;

namespace App.Mail.Tracking
{
    public class DateFormatter
    {
        public static string FormatDate(DateTime? date)
        {
            if (!date.HasValue)
            {
                return string.Empty;
            }

            return string.Format(App.Resources.StringTable.bgB(), date.Value.Day, date.Value.Month, date.Value.Year);
        }

        public static DateTime? ParseDate(string text)
        {
            if (!string.IsNullOrEmpty(text))
            {
                // DateTime.Parse reads the text with the current culture and throws on unparseable
                // input.
                return DateTime.Parse(text);
            }

            return null;
        }
    }
}
