/*
 * Extension methods that read one value from a string-keyed object dictionary as a double, string
 * or int. A missing key, a null value, a value whose text is empty, or a failed conversion all
 * give 0.0, an empty string or 0.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace OBVEVO.DBUpdate
{
    static class DynamicExtensions
    {
        /// <summary>
        /// For example, "1,5" becomes "1.5" and gives 1.5, while "1,234.5" becomes "1.234.5", which
        /// does not parse.
        /// </summary>
        public static double GetDouble(this IDictionary<string, object> dictionary, string key)
        {
            try
            {
                if (dictionary.ContainsKey(key) && dictionary[key] != null && dictionary[key].ToString() != string.Empty)
                {
                    // The comma is swapped for a dot and parsed with the invariant culture, so the
                    // result does not depend on the current culture; any parse failure is caught
                    // and yields 0.0.
                    return Convert.ToDouble(dictionary[key].ToString().Replace(",", "."), CultureInfo.InvariantCulture);
                }
            }
            catch (Exception)
            {
                return 0.0;
            }
            return 0.0;

        }
        public static string GetString(this IDictionary<string, object> dictionary, string key)
        {
            try
            {
                if (dictionary.ContainsKey(key) && dictionary[key] != null && dictionary[key].ToString() != string.Empty)
                {
                    return dictionary[key].ToString();
                }
            }
            catch (Exception)
            {
                return string.Empty;
            }
            return string.Empty;

        }
        public static int GetInt(this IDictionary<string, object> dictionary, string key)
        {
            try
            {
                if (dictionary.ContainsKey(key) && dictionary[key] != null && dictionary[key].ToString() != string.Empty)
                {
                    // Converts the raw object, not its text: a double 2.5 is rounded to the even
                    // 2, a string "2.5" fails to parse, and a long above Int32.MaxValue overflows;
                    // both failures give 0.
                    return Convert.ToInt32(dictionary[key]);
                }
            }
            catch (Exception)
            {
                return 0;
            }
            return 0;

        }
    }
}
