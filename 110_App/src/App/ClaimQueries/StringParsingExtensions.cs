/*
 * Parsing helpers that swap one StringTable text for another before calling the framework's
 * current-culture TryParse.
 */
using App.Resources;

namespace App.ClaimQueries
{
    internal static class StringParsingExtensions
    {
        /// <summary>
        /// Replaces every occurrence. A null value throws NullReferenceException instead of
        /// returning false.
        /// </summary>
        public static string NormalizeDecimalSeparator(this string value)
        {
            return value.Replace(StringTable.BJ(), StringTable.Pf());
        }

        public static bool TryParseNumber(this string value, out decimal result)
        {
            return decimal.TryParse(NormalizeDecimalSeparator(value), out result);
        }

        public static bool TryParseNumber(this string value, out double result)
        {
            return double.TryParse(NormalizeDecimalSeparator(value), out result);
        }
    }
}
