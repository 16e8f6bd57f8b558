/*
 * Extension helpers that assemble message text. They build a full name by joining name parts with
 * spaces and pick the declined form of a name for a given grammatical case. They also add a decree
 * block from MessageTextFormatter.BuildDecreeText after a blank line, either into an existing
 * StringBuilder or onto a string when the settings ask for the next hearing date.
 */
using CreditorRegistry;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace App.Efrsb.CreditorReport
{
    internal static class TextExtensions
    {
        /// <summary>
        /// Lastname is always added, even when null or empty. Firstname and Middlename are skipped
        /// when null or empty, so Lastname "A", Firstname null and Middlename "C" give "A C".
        /// </summary>
        public static string GetFullName(this OBVEVO.Domain.Declension.DeclensionFIO fio)
        {
            List<string> parts = new List<string>();
            parts.Add(fio.Lastname);
            if (!string.IsNullOrEmpty(fio.Firstname))
            {
                parts.Add(fio.Firstname);
            }
            if (!string.IsNullOrEmpty(fio.Middlename))
            {
                parts.Add(fio.Middlename);
            }
            return string.Join(@" ", parts);
        }

        /// <summary>
        /// Each handled case maps to its matching form, and PrepositionalNoPreposition reads the
        /// Prepositional form. Any other value returns an empty string instead of throwing.
        /// </summary>
        public static string GetDeclinedName(this OBVEVO.Domain.Declension.DeclensionFIOInfo fio, OBVEVO.Domain.Declension.Padezh padezh = OBVEVO.Domain.Declension.Padezh.Nominative)
        {
            switch (padezh)
            {
                case OBVEVO.Domain.Declension.Padezh.Nominative:
                    return fio.Nominative.GetFullName();
                case OBVEVO.Domain.Declension.Padezh.Genitive:
                    return fio.Genitive.GetFullName();
                case OBVEVO.Domain.Declension.Padezh.Dative:
                    return fio.Dative.GetFullName();
                case OBVEVO.Domain.Declension.Padezh.Accusative:
                    return fio.Accusative.GetFullName();
                case OBVEVO.Domain.Declension.Padezh.Ablative:
                    return fio.Ablative.GetFullName();
                case OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition:
                    return fio.Prepositional.GetFullName();
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Null or empty input comes back unchanged. Otherwise the result ends in exactly one added
        /// space: "abc" becomes "abc " and "abc " stays as it is.
        /// </summary>
        public static string EnsureTerminator(this string startWithText)
        {
            if (string.IsNullOrEmpty(startWithText))
            {
                return startWithText;
            }
            if (startWithText.EndsWith(@" "))
            {
                return startWithText;
            }
            return startWithText + @" ";
        }

        /// <summary>
        /// Null or empty text is ignored. A space goes in only when the builder already holds
        /// something, so appending "a", then "", then "b" to an empty builder gives "a b".
        /// </summary>
        public static void AppendSeparated(this System.Text.StringBuilder builder, string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }
            if (builder.Length > 0)
            {
                builder.Append(@" ");
            }
            builder.Append(text);
        }

        public static void AppendMessageBlock(this System.Text.StringBuilder builder, ManagerProcedureDataSet.ManagerProcedureRow info, BankContactCollection.ContactRow contact = null)
        {
            // The two AppendLine calls leave a blank line between the existing content and the
            // decree text.
            builder.AppendLine().AppendLine();
            builder.Append(MessageTextFormatter.BuildDecreeText(info, contact));
        }

        /// <summary>
        /// When ShowDateNextCourtHearing is off, the input is returned as it is. Otherwise a new
        /// string is returned with the same blank-line separator and decree block that
        /// AppendMessageBlock writes into a builder.
        /// </summary>
        public static string AppendHearingDate(this string initialMessageText, OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, ManagerProcedureDataSet.ManagerProcedureRow information, BankContactCollection.ContactRow contact = null)
        {
            if (!settings.ShowDateNextCourtHearing)
            {
                return initialMessageText;
            }
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            builder.Append(initialMessageText);
            builder.AppendLine().AppendLine();
            builder.Append(MessageTextFormatter.BuildDecreeText(information, contact));
            return builder.ToString();
        }
    }
}
