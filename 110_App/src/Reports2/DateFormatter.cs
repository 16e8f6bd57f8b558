/*
 * Converts between nullable dates and text. No value gives an empty string and null or empty text
 * gives null; otherwise day, month and year fill a StringTable format, and DateTime.Parse reads
 * text back.
 */
using App.Resources;
using System;

namespace Reports2
{
    public class DateFormatter
    {
        public static string FormatDate(DateTime? date)
        {
            if (!date.HasValue)
            {
                return string.Empty;
            }
            return string.Format(StringTable.DateFormat(), date.Value.Day, date.Value.Month, date.Value.Year);
        }

        public static DateTime? ParseDate(string text)
        {
            if (!string.IsNullOrEmpty(text))
            {
                return DateTime.Parse(text);
            }
            return null;
        }
    }
}
