/*
 * Joins text fragments into one string: each non-empty value is appended, preceded by " AND " once
 * the builder already holds text, so "a" then "b" gives "a AND b". Null or empty values leave the
 * builder unchanged.
 */
using System.Text;

namespace GARTARO.BackgroundTasks.Exntensions
{
    internal static class BackgroundTasksExtension
    {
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
    }
}
