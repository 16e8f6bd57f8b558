/*
 * Adds two string and date helpers: a fixed day-month-year hour:minute format used in log headers,
 * and a case-insensitive string equality test.
 */
using System;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Расширение системного типа string
    /// </summary>
    public static class MyExtensions
    {
        public static string ToStringDateAndTime(this DateTime date)
        {
            return date.ToString("dd.MM.yyyy HH:mm");
        }

        public static bool CompareNoCase(this string text1, string text)
        {
            return (string.Compare(text1, text, true) == 0);
        }
    }
}
