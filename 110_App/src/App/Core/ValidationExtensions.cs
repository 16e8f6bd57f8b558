/*
 * Extension helpers shared by the report checks. They add issues to a list only when present,
 * parse dates with either a null or a current-time fallback, build messages by joining segments
 * with a separator from the string table, and decide a report's kind by matching its lower-cased
 * procedure number against resource codes.
 */
using System.Collections.Generic;

namespace App.Core
{
    public static class ValidationExtensions
    {
        public static void AddIfPresent(this List<ProcedureDetails> issues, ProcedureDetails issue)
        {
            // Checks signal success by returning null, so null issues are skipped.
            if (issue == null)
            {
                return;
            }
            issues.Add(issue);
        }
        public static void AddAllIfPresent(this List<ProcedureDetails> issues, IEnumerable<ProcedureDetails> items)
        {
            // Collectors return null when their data is missing, and this guard turns that case
            // into a no-op.
            if (items == null)
            {
                return;
            }

            foreach (ProcedureDetails item in items)
            {
                AddIfPresent(issues, item);
            }
        }
        public static System.DateTime? ParseDateOrNow(this string text)
        {
            System.DateTime date;
            // Null, empty or unparseable text falls back to DateTime.Now, so callers can read the
            // value without checking HasValue.
            return System.DateTime.TryParse(text, out date) ? date : System.DateTime.Now;
        }
        public static System.DateTime? ParseDateOrNull(this string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }
            System.DateTime date;
            // Unlike ParseDateOrNow, this method keeps a missing or unreadable date as null, so
            // the caller can treat the date as absent.
            if (!System.DateTime.TryParse(text, out date))
            {
                return null;
            }
            return date;
        }
        public static string AppendSegment(this string text, string segment)
        {
            // No separator is placed before the first segment, and each later segment is preceded
            // by the separator resource. The text argument must be non-null.
            if (text.Length > 0)
            {
                text += App.Resources.StringTable.LocalText487();
            }
            return text = text + segment;
        }
        public static bool IsKindOne(this BankCards.ProcedureReport report)
        {
            return report?.ProcedureNumber?.ToLower() == App.Resources.StringTable.LocalText579();
        }
        public static bool IsKindTwo(this BankCards.ProcedureReport report)
        {
            return report?.ProcedureNumber?.ToLower() == App.Resources.StringTable.KindTwoCode();
        }
        public static bool IsKindThree(this BankCards.ProcedureReport report)
        {
            return report?.ProcedureNumber?.ToLower() == App.Resources.StringTable.LocalText577();
        }
        /// <summary>
        /// Признак профиля Для Реорганизации или Проект плана реорганизации
        /// </summary>
        public static bool IsKindOneOrTwo(this BankCards.ProcedureReport report)
        {
            // True when either the kind-one code or the kind-two code matches the lower-cased
            // procedure number.
            return IsKindOne(report) || IsKindTwo(report);
        }
    }
}
