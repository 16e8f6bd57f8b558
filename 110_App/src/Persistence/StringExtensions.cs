/*
 * Small string helpers: one adds a trailing ", " to non-empty text unless it is already there, the
 * other appends non-empty text to a StringBuilder with a blank line between entries.
 */
using log4net;

using System;
namespace Persistence
{
    public static class StringExtensions
    {
        internal static string EnsureTrailingSuffix(this string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return text;
            }

            if (text.EndsWith(", "))
            {
                return text;
            }

            return text + ", ";
        }

        public static void AppendWithSeparator(this System.Text.StringBuilder builder, string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            // No separator before the first entry, so appending "a" then "b" gives "a\n\nb".
            if (builder.Length > 0)
            {
                builder.Append("\n\n");
            }

            builder.Append(text);
        }
    }
}
