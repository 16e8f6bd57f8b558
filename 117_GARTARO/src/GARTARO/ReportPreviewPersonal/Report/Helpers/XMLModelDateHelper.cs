using System;

namespace GARTARO.ReportPreviewPersonal.Report.Helpers
{
    /// <summary>
    /// Converts between nullable dates and the day.month.year strings used in report models.
    /// </summary>
    public static class XMLModelDateHelper
    {
        public static string GetDateString(this DateTime? date)
        {
            // For example 5 March 2024 gives "05.03.2024"; the year is not padded.
            return date.HasValue
                ? $"{date.Value.Day:00}.{date.Value.Month:00}.{date.Value.Year}"
                : "";
        }

        /// <summary>
        /// Parsing reads the fixed day.month.year order, and text that is not such a date throws.
        /// </summary>
        public static DateTime? SetDate(string dateValue)
        {
            return string.IsNullOrEmpty(dateValue)
                ? null
                : (DateTime?)DateTime.ParseExact(dateValue, "d.M.yyyy", System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
