/*
 * Builds display text for declined full names and for message bodies that may end with
 * court-hearing text. FormatFioInfoInCase picks one declined variant of a name and hands it to
 * FormatFio. The two court-hearing helpers put two line breaks before the text from
 * EfrsbMessageTextHelper.GetNextCourtHearingText. The other helpers tidy or join plain strings.
 */
using OBVEVO.Domain.Declension;
using System.Collections.Generic;
using System.Text;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.ManagerProcedureDS;

namespace App.Declension.Extensions
{
    internal static class DeclensionExtensions
    {
        /// <summary>
        /// The last name is always added. The first and middle names are added only when non-empty,
        /// so empty parts leave no extra spaces: a name with an empty middle name gives "Last
        /// First".
        /// </summary>
        public static string FormatFio(this DeclensionFIO name)
        {
            List<string> list = new List<string>();

            list.Add(name.Lastname);

            if (!string.IsNullOrEmpty(name.Firstname))
            {
                list.Add(name.Firstname);
            }

            if (!string.IsNullOrEmpty(name.Middlename))
            {
                list.Add(name.Middlename);
            }

            return string.Join(" ", list);
        }

        /// <summary>
        /// Maps the case to the matching declined variant. PrepositionalNoPreposition uses the
        /// Prepositional variant, and any unlisted case value yields an empty string.
        /// </summary>
        public static string FormatFioInfoInCase(this DeclensionFIOInfo name, Padezh case_declension = Padezh.Nominative)
        {
            switch (case_declension)
            {
                case Padezh.Nominative:
                    return FormatFio(name.Nominative);
                case Padezh.Genitive:
                    return FormatFio(name.Genitive);
                case Padezh.Dative:
                    return FormatFio(name.Dative);
                case Padezh.Accusative:
                    return FormatFio(name.Accusative);
                case Padezh.Ablative:
                    return FormatFio(name.Ablative);
                case Padezh.PrepositionalNoPreposition:
                    return FormatFio(name.Prepositional);
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Null or empty input is returned as is. Otherwise exactly one period ends the text: "abc"
        /// becomes "abc.", and "abc." is left unchanged.
        /// </summary>
        public static string EnsureTrailingPeriod(this string data)
        {
            if (string.IsNullOrEmpty(data))
            {
                return data;
            }

            if (data.EndsWith("."))
            {
                return data;
            }

            return $"{data}.";
        }

        /// <summary>
        /// A comma separator goes in only when the builder already holds text, and empty items are
        /// skipped, so "a", "", "b" gives "a, b". Text already in the builder from other code also
        /// gets a separator.
        /// </summary>
        public static void AppendSeparated(this StringBuilder sb, string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return;
            }

            if (sb.Length > 0)
            {
                sb.Append(", ");
            }

            sb.Append(s);
        }

        public static void AppendCourtHearingText(this StringBuilder sb, ManagerProcedureRow managerProcedureRow, ContactRow contactRow = null)
        {
            sb.AppendLine().AppendLine();

            sb.Append(
                Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(
                    managerProcedureRow,
                    contactRow));
        }

        /// <summary>
        /// When the setting is off, the input is returned unchanged.
        /// </summary>
        public static string AppendCourtHearingIfEnabled(this string firstPart,
            OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo netMessageSettings,
            ManagerProcedureRow managerProcedureRow,
            ContactRow contactRow = null)
        {
            if (!netMessageSettings.ShowDateNextCourtHearing)
            {
                return firstPart;
            }

            var sb = new StringBuilder();

            sb.Append(firstPart);

            sb.AppendLine().AppendLine();

            sb.Append(
                Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(
                    managerProcedureRow,
                    contactRow));

            return sb.ToString();
        }
    }
}
