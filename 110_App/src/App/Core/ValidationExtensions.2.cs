/*
 * Helpers for the validation rules. They add issue objects to a list while dropping nulls, read
 * text as a date that falls back to null or to the current time, join message fragments with a
 * separator from the string table, and classify a report by its lower-cased procedure number.
 * Every method is a static extension and keeps no state.
 */
using App.Resources;
using BankCards;
using System.Collections.Generic;

namespace App.Core
{
    public static class ValidationExtensions
    {
        public static void AddIfPresent(this List<ProcedureDetails> issues, ProcedureDetails issue)
        {
            // A null issue means the check passed, so only real issues reach the list.
            if (issue == null)
            {
                return;
            }
            issues.Add(issue);
        }
        public static void AddAllIfPresent(this List<ProcedureDetails> issues, IEnumerable<ProcedureDetails> items)
        {
            // A collector with nothing to inspect returns a null collection, which adds nothing
            // here. Null elements are filtered one at a time by AddIfPresent.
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
            // The return type is nullable, but the result always has a value, because null, empty
            // or unparseable text gives the current local time.
            return System.DateTime.TryParse(text, out date) ? date : System.DateTime.Now; 
        }
        public static System.DateTime? ParseDateOrNull(this string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }
            System.DateTime date;
            if (!System.DateTime.TryParse(text, out date))
            {
                return null;
            }
            return date;
        }
        public static string AppendSegment(this string text, string segment)
        {
            // The separator goes only between segments. Appending A to empty text gives A, and
            // then appending B gives A, the separator and B. A null text fails at Length.
            if (text.Length > 0)
            {
                text += StringTable.LocalText487();
            }
            return text = text + segment;
        }
        public static bool IsKindOne(this ProcedureReport report)
        {
            // A null report or procedure number short-circuits to null instead of throwing. A
            // non-null number is lower-cased before it is compared with the resource code.
            return report?.ProcedureNumber?.ToLower() == StringTable.LocalText579();
        }
        public static bool IsKindTwo(this ProcedureReport report)
        {
            return report?.ProcedureNumber?.ToLower() == StringTable.KindTwoCode();
        }
        public static bool IsKindThree(this ProcedureReport report)
        {
            return report?.ProcedureNumber?.ToLower() == StringTable.LocalText577();
        }
        /// <summary>
        /// Признак профиля Для Реорганизации или Проект плана реорганизации
        /// </summary>
        public static bool IsKindOneOrTwo(this ProcedureReport report)
        {
            return IsKindOne(report) || IsKindTwo(report);
        }
    }
}
