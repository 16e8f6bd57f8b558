/*
 * Small helpers for building SQL text and starting tasks: joiners that place AND or a comma only
 * between non-empty parts, and two ways of escaping LIKE patterns.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Exntensions
{
    internal static class MonitoringProceduresCreditorClaimExtension
    {
        /// <summary>
        /// The task starts at once, and the list is returned so calls can be chained.
        /// </summary>
        public static List<Task> AddAction(this List<Task> tasks, Action action)
        {
            tasks.Add(Task.Factory.StartNew(action));
            return tasks;
        }

        /// <summary>
        /// Example: an empty sb plus "a" gives "a", and then "b" gives "a AND b". Null or empty
        /// values leave sb unchanged.
        /// </summary>
        public static StringBuilder AppendWithAnd(this StringBuilder sb, string value)
        {
            if (string.IsNullOrEmpty(value)) return sb;
            if (sb.Length > 0) sb.Append(" AND ");
            return sb.Append(value);
        }

        public static StringBuilder AppendWithAnd(this StringBuilder sb, StringBuilder value)
        {
            if (value == null || value.Length == 0) return sb;
            if (sb.Length > 0) sb.Append(" AND ");
            return sb.Append(value);
        }

        public static StringBuilder AppendWithComma(this StringBuilder sb, string value)
        {
            if (string.IsNullOrEmpty(value)) return sb;
            if (sb.Length > 0) sb.Append(", ");
            return sb.Append(value);
        }

        /// <summary>
        /// Escapes % and _ with a backslash, so "5%_x" becomes "5\%\_x". Null or empty input gives
        /// an empty string.
        /// </summary>
        public static string FixSqlLikeString(this string value)
        {
            if (string.IsNullOrEmpty(value)) return string.Empty;
            return value.Replace("%", "\\%").Replace("_", "\\_");
        }

        /// <summary>
        /// Wraps each [, ], % or _ in brackets instead, so "a_b" becomes "a[_]b" and "[x]" becomes
        /// "[[]x[]]".
        /// </summary>
        public static string FixMaSqlLikeString(this string value)
        {
            if (string.IsNullOrEmpty(value)) return string.Empty;

            return Regex.Replace(value, @"[\[\]%_]", "[$0]");
        }
    }
}
