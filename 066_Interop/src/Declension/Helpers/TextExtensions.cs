/*
 * Extension helpers that build display text: they join name parts into one string, pick the
 * declined form of a name by case, add a trailing period, join values with commas, and append next
 * court hearing text. The court hearing text itself comes from
 * EfrsbMessageTextHelper.GetNextCourtHearingText; both hearing helpers place it after one blank
 * line.
 */
using System;
using System.Linq;
using System.Text;

namespace Declension.Helpers
{
    internal static class TextExtensions
    {
        public static string FormatFullName(this OBVEVO.Domain.Declension.DeclensionFIO fio)
        {
            var parts = new System.Collections.Generic.List<string>();
            // The last name is always added, even when empty; only the first and middle names are
            // skipped when null or empty, so "X", "", "Z" gives "X Z".
            parts.Add(fio.Lastname);
            if (!string.IsNullOrEmpty(fio.Firstname)) parts.Add(fio.Firstname);
            if (!string.IsNullOrEmpty(fio.Middlename)) parts.Add(fio.Middlename);
            return string.Join(" ", parts);
        }

        public static string FormatByCase(this OBVEVO.Domain.Declension.DeclensionFIOInfo info,
            OBVEVO.Domain.Declension.Padezh padezh = OBVEVO.Domain.Declension.Padezh.Nominative)
        {
            // PrepositionalNoPreposition selects the Prepositional form, and any case not listed
            // here yields an empty string.
            switch (padezh)
            {
                case OBVEVO.Domain.Declension.Padezh.Nominative:
                    return info.Nominative.FormatFullName();
                case OBVEVO.Domain.Declension.Padezh.Genitive:
                    return info.Genitive.FormatFullName();
                case OBVEVO.Domain.Declension.Padezh.Dative:
                    return info.Dative.FormatFullName();
                case OBVEVO.Domain.Declension.Padezh.Accusative:
                    return info.Accusative.FormatFullName();
                case OBVEVO.Domain.Declension.Padezh.Ablative:
                    return info.Ablative.FormatFullName();
                case OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition:
                    return info.Prepositional.FormatFullName();
                default:
                    return string.Empty;
            }
        }

        public static string AddTrailingPeriod(this string text)
        {
            // Null or empty input is returned as is, so callers never get a lone ".".
            if (string.IsNullOrEmpty(text)) return text;
            if (text.EndsWith(".")) return text;
            return text + ".";
        }

        public static void AppendCommaSeparated(this StringBuilder builder, string value)
        {
            if (string.IsNullOrEmpty(value)) return;
            // The separator depends on the builder's whole content, including text added by other
            // calls, so the first value gets no leading comma. Empty values add nothing.
            if (builder.Length > 0)
                builder.Append(", ");
            builder.Append(value);
        }

        public static void AppendNextCourtHearing(this StringBuilder builder, OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow procedure, OBVEVO.Data.ContactDS.ContactRow contact = null)
        {
            // Two line breaks leave a blank line between the existing text and the hearing text.
            builder.AppendLine().AppendLine();
            builder.Append(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(procedure, contact));
        }

        public static string AppendCourtHearingIfEnabled(this string text, OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings,
            OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow procedure, OBVEVO.Data.ContactDS.ContactRow contact = null)
        {
            // With the setting off, the input is returned unchanged and no hearing text is
            // fetched.
            if (!settings.ShowDateNextCourtHearing) return text;

            var result = new StringBuilder();
            result.Append(text);
            result.AppendLine().AppendLine();
            result.Append(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(procedure, contact));
            return result.ToString();
        }
    }
}
