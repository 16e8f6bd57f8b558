using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Exntensions
{
    /// <summary>
    /// Helpers for building SQL text piece by piece and for escaping LIKE patterns.
    /// </summary>
    internal static class MonitoringProceduresEfrsbIntroductionOfTheProcedureExtension
    {
        /// <summary>
        /// Each action starts at once; the list is returned so calls can be chained.
        /// </summary>
        public static List<Task> AddAction(this List<Task> tasks, Action action)
        {
            tasks.Add(Task.Factory.StartNew(action));
            return tasks;
        }

        /// <summary>
        /// Empty parts add nothing, so conditions can be joined without a leading or double AND.
        /// </summary>
        public static StringBuilder AppendWithAnd(this StringBuilder sb, string value)
        {
            if (string.IsNullOrEmpty(value))
                return sb;
            if (sb.Length > 0)
                sb.Append(" AND ");
            return sb.Append(value);
        }

        public static StringBuilder AppendWithAnd(this StringBuilder sb, StringBuilder value)
        {
            if (value == null || value.Length == 0)
                return sb;
            if (sb.Length > 0)
                sb.Append(" AND ");
            return sb.Append(value);
        }

        /// <summary>
        /// Used for ORDER BY lists; empty items are skipped.
        /// </summary>
        public static StringBuilder AppendWithComma(this StringBuilder sb, string value)
        {
            if (string.IsNullOrEmpty(value))
                return sb;

            if (sb.Length > 0)
                sb.Append(", ");
            return sb.Append(value);
        }

        /// <summary>
        /// Замена специальных символов LIKE выражений для SQL запроса
        /// </summary>
        /// <param name="value">Исходное LIKE выражение</param>
        /// <returns>Исправленное LIKE выражение</returns>
        public static string FixSqlLikeString(this string value)
        {
            // Example: "50%_a" becomes "50\%\_a", so user text matches literally; the backslash
            // itself is not escaped.
            if (string.IsNullOrEmpty(value))
                return string.Empty;
            return value.Replace("%", @"\%").Replace("_", @"\_");
        }

        /// <summary>
        /// Замена специальных символов LIKE выражений для MS SQL запроса
        /// </summary>
        /// <param name="value">Исходное LIKE выражение</param>
        /// <returns>Исправленное LIKE выражение</returns>
        public static string FixMaSqlLikeString(this string value)
        {
            // Each special character is bracketed once, so no added bracket is escaped again.
            if (string.IsNullOrEmpty(value))
                return string.Empty;
            return Regex.Replace(value, @"[\[\]%_]", "[$0]");
        }
    }
}
