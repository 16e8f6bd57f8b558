/*
 * Builds the text of a message about one ProcedureRecord, and splits a person's full name into
 * name parts. BuildMessage is the public entry point. It joins a header from
 * ProcedureMessageBuilder, the body from BuildBody and the manager block from BuildManagerBlock.
 * When the settings ask for it, it also adds decree text from MessageTextFormatter. BuildBody
 * relies on FormatRegistrationNumbers for the creditor's Inn and Ogrn line; all methods are static
 * and share no mutable state.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using log4net;
using AmaCore;
using App.Data4;
using App.Efrsb.CreditorReport;
using App.Resources;
using CreditorRegistry;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;

namespace App.Calendar2
{
    public class MessageBuilder
    {
        /// <summary>
        /// Writes the period, quantity and note captions, each followed by its value, in that fixed
        /// order; a null Column10 note becomes StringTable.MissingValue(), and the block always
        /// ends with StringTable.LineEnd().
        /// </summary>
        private static string BuildManagerBlock(ManagerDataSet.ManagerRow manager)
        {
            var sb = new StringBuilder();
            sb.Append(StringTable.ManagerPeriodCaption());
            sb.Append(FormatHelper.FormatPeriod(manager));
            sb.Append(StringTable.ManagerQuantityCaption());
            sb.Append(FormatHelper.FormatQuantity(manager));
            sb.Append(StringTable.ManagerNoteCaption());
            sb.Append(manager.IsColumn10Null() ? StringTable.MissingValue() : manager.Column10);
            sb.Append(StringTable.LineEnd());
            return sb.ToString();
        }

        private static string GetCode(ProcedureRecord record, string fallback = "")
        {
            string code = fallback;
            if (!string.IsNullOrEmpty(record.GetCode()))
                code = record.GetCode();
            if (!string.IsNullOrEmpty(code) && code.Substring(code.Length - 1, 1) == StringTable.LineEnd())
                code = code.Substring(0, code.Length - 1);
            return code;
        }

        /// <summary>
        /// Writes Inn first, then Ogrn, with StringTable.LocalText487() between them only when both
        /// are written; Person2 creditors get PersonOgrnFormat, others OgrnFormat. With neither
        /// value the result is empty, and BuildBody then drops the numbers line.
        /// </summary>
        private static string FormatRegistrationNumbers(BankContactCollection.ContactRow contact)
        {
            var sb = new StringBuilder();
            if (!contact.IsInnNull() && !string.IsNullOrEmpty(contact.Inn))
                sb.AppendFormat(StringTable.InnFormat(), contact.Inn);
            if (!string.IsNullOrEmpty(contact.Ogrn))
            {
                if (sb.Length > 0)
                    sb.Append(StringTable.LocalText487());
                if (contact.CreditorGroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                    sb.AppendFormat(StringTable.PersonOgrnFormat(), contact.Ogrn);
                else
                    sb.AppendFormat(StringTable.OgrnFormat(), contact.Ogrn);
            }

            return sb.ToString();
        }

        /// <summary>
        /// For the Person2 group the creditor's full name goes through TextUtils.DeclinePhrase with
        /// Padezh.Genitive, otherwise the plain Name is used. Numbers, title and closing date
        /// appear only when present, while a missing code or modification date is written as
        /// StringTable.MissingValue(), so those two lines are always emitted.
        /// </summary>
        private static string BuildBody(ManagerProcedureDataSet.ManagerProcedureRow procedure, ProcedureRecord record)
        {
            string creditorName = record.Status.CreditorGroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)
                ? TextUtils.DeclinePhrase(record.Status.FullName, Padezh.Genitive)
                : record.Status.Name;
            string documentText = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, false, true, true);
            string numbers = FormatRegistrationNumbers(record.Status);
            var sb = new StringBuilder();
            sb.AppendFormat(StringTable.DocumentFormat(), documentText);
            sb.AppendFormat(StringTable.CreditorFormat(), creditorName);
            if (!string.IsNullOrEmpty(numbers))
                sb.AppendFormat(StringTable.NumbersFormat(), numbers);
            sb.AppendFormat(StringTable.TotalFormat(), record.GetTotal());
            // The raw record code is used here, with no trailing-character stripping as GetCode
            // does.
            string code = StringTable.MissingValue();
            if (!string.IsNullOrEmpty(record.GetCode()))
                code = record.GetCode();
            sb.AppendFormat(StringTable.CodeFormat(), code);
            if (!string.IsNullOrEmpty(record.GetTitle()))
                sb.AppendFormat(StringTable.TitleFormat(), record.GetTitle());
            if (record.GetClosedAt().HasValue)
                sb.AppendFormat(StringTable.ClosedAtFormat(), record.GetClosedAt().Value);
            sb.Append(StringTable.LineEnd());
            string modifiedAt = StringTable.MissingValue();
            if (record.GetModifiedAt().HasValue)
                modifiedAt = record.GetModifiedAt().Value.ToString(StringTable.DateFormat());
            sb.AppendFormat(StringTable.ModifiedAtFormat(), modifiedAt);
            return sb.ToString();
        }

        /// <summary>
        /// Sections are joined with StringTable.Separator(); the decree text is preceded by two
        /// line breaks and added only when settings.ShowDateNextCourtHearing is true.
        /// </summary>
        public static string BuildMessage(EfrsbMessageSettingsInfo settings, ManagerProcedureDataSet.ManagerProcedureRow procedure,
            ManagerDataSet.ManagerRow manager, ProcedureRecord record)
        {
            var sb = new StringBuilder();
            sb.Append(ProcedureMessageBuilder.BuildMessageById(settings, procedure.IdentifierValue4, procedure.DebtorId, procedure.Id, true));
            sb.Append(StringTable.Separator());
            sb.Append(BuildBody(procedure, record));
            sb.Append(StringTable.Separator());
            sb.Append(BuildManagerBlock(manager));
            if (settings.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Overwrites creditor.Name, FirstName and MiddleName on both paths. Whitespace runs are
        /// first replaced by StringTable.Separator(); if StringTable.NamePattern() matches
        /// case-insensitively, groups 1 to 3 fill the fields. fullName must not be null, since Trim
        /// is called on it.
        /// </summary>
        public static void ParseCreditorName(string fullName, BankContactCollection.ContactRow creditor)
        {
            var Fio = Regex.Replace(fullName.Trim(), StringTable.WhitespacePattern(), StringTable.Separator());
            string patternFio = StringTable.NamePattern();
            Match match = Regex.Match(Fio, patternFio, RegexOptions.IgnoreCase);
            if (match.Success)
            {
                creditor.Name = match.Groups[1].Value;
                creditor.FirstName = match.Groups[2].Value;
                creditor.MiddleName = match.Groups[3].Value;
                return;
            }

            // Fallback when the pattern fails: splitting on the space character, the first word
            // becomes Name, the second FirstName, and all remaining words are joined by
            // Separator() into MiddleName; absent parts get StringTable.EmptyPart(). Example:
            // words W1 W2 W3 W4 give Name W1, FirstName W2, MiddleName W3 and W4 joined.
            var strings = Fio.Split(' ');
            creditor.Name = strings.Length > 0 ? strings[0] : StringTable.EmptyPart();
            creditor.FirstName = strings.Length > 1 ? strings[1] : StringTable.EmptyPart();
            creditor.MiddleName = strings.Length > 2 ? string.Join(StringTable.Separator(), strings.Skip(2)) : StringTable.EmptyPart();
        }

        private static readonly ILog _log = LogManager.GetLogger(typeof(MessageBuilder));
    }
}
