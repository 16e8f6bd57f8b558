/*
 * Loads a creditor's claim rows as ProcedureRecord objects and turns them into notice text and
 * report summaries. LoadClaims and CreateSingleClaim produce the records. BuildNotice renders one
 * group of records and BuildGroupedNotice renders a dictionary of groups; both wrap a header from
 * ProcedureMessageBuilder, a body, the manager block and optional decree text. BuildReportGroups
 * and BuildReportGroupsByKey fold the same records into ReportSummary totals and code labels. In
 * each group the first record supplies the creditor, the reference code and the dates. Groups
 * passed to body or report builders must therefore be non-empty, since a null from FirstOrDefault
 * is dereferenced.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using log4net;
using AmaCore;
using App.Data4;
using App.Efrsb.CreditorReport;
using App.Efrsb.Messages;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;

namespace App.Calendar2
{
    public class NoticeFactory
    {
        /// <summary>
        /// Fetches the registry rows for the claim's ContactId and keeps those with Rank 0,
        /// narrowed to inactive rows when the claim itself is inactive. Rows whose Priority isn't 4
        /// come first and Priority-4 rows last, each part keeping registry order: priorities
        /// 4,1,4,2 become 1,2,4,4. Any exception is logged and rethrown as DataAccessException with
        /// the original as inner exception.
        /// </summary>
        public static IEnumerable<ProcedureRecord> LoadClaims(Guid procedureId, CreditorRegistryDataSet.CreditorRegistryRow claim)
        {
            try
            {
                CreditorRegistryDataSet registry = AmountQueries.FetchEntity(procedureId, claim.ContactId, null);
                var ordered = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
                IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> rows;
                if (claim.IsActive)
                    rows = registry.CreditorRegistry.Where(x => x.Rank == 0);
                else
                    rows = registry.CreditorRegistry.Where(x => x.Rank == 0 && !x.IsActive);

                ordered.AddRange(rows.Where(x => x.Priority != 4));
                ordered.AddRange(rows.Where(x => x.Priority == 4));
                var retList = new List<ProcedureRecord>();
                foreach (var row in ordered)
                {
                    // Date matching: if the claim has a CreatedDate (Column51 not null), only rows
                    // with exactly that CreatedDate are kept; if it has none, only rows that also
                    // lack one are kept.
                    DateTime? claimDate = !claim.IsColumn51Null() ? claim.CreatedDate : (DateTime?)null;
                    if (claimDate.HasValue)
                    {
                        if (!row.IsColumn51Null() && row.CreatedDate == claimDate.Value)
                            retList.Add(new ProcedureRecord(row));
                    }
                    else if (row.IsColumn51Null())
                    {
                        retList.Add(new ProcedureRecord(row));
                    }
                }

                return retList;
            }
            catch (Exception exception)
            {
                _log.Error(StringTable.LoadClaimsError(), exception);
                throw new DataAccessException(StringTable.LoadClaimsError(), exception);
            }
        }

        /// <summary>
        /// Wraps one claim row in a single-element list without querying anything. Each setter runs
        /// only when the IsXNull check just before it returns false, so missing columns leave the
        /// record's defaults. Failures are logged and rethrown as DataAccessException.
        /// </summary>
        public static IEnumerable<ProcedureRecord> CreateSingleClaim(Guid procedureId, CreditorRegistryDataSet.CreditorRegistryRow claim)
        {
            try
            {
                var record = new ProcedureRecord();
                if (!claim.IsVersionNull())
                    record.SetTotal(claim.Balance2);
                if (!claim.IsColumn51Null())
                    record.SetModifiedAt(claim.CreatedDate);
                if (!claim.IsLevelNull())
                    record.SetCode(claim.Address);
                if (!claim.IsKindNull())
                    record.SetSummary(claim.Title2);
                return new List<ProcedureRecord> { record };
            }
            catch (Exception exception)
            {
                _log.Error(StringTable.CreateClaimError(), exception);
                throw new DataAccessException(StringTable.CreateClaimError(), exception);
            }
        }

        /// <summary>
        /// Period, quantity and note captions with their values in fixed order; a null Column10
        /// note becomes StringTable.MissingValue(), and the block always ends with LineEnd().
        /// </summary>
        private static string BuildManagerBlock(ManagerDataSet.ManagerRow manager)
        {
            var stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.ManagerPeriodCaption());
            stringBuilder.Append(FormatHelper.FormatPeriod(manager));
            stringBuilder.Append(StringTable.ManagerQuantityCaption());
            stringBuilder.Append(FormatHelper.FormatQuantity(manager));
            stringBuilder.Append(StringTable.ManagerNoteCaption());
            stringBuilder.Append(manager.IsColumn10Null() ? StringTable.MissingValue() : manager.Column10);
            stringBuilder.Append(StringTable.LineEnd());
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Takes the record's code when non-empty, else the fallback, then removes the final
        /// character if it equals StringTable.LineEnd(); only one character is removed. Callers
        /// pass MissingValue() for display and EmptyPart() for report labels.
        /// </summary>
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
        /// For non-Person2 creditors, Ogrn is written first, with MissingValue() when absent; the
        /// Inn part is always appended, also falling back to MissingValue(). LocalText487()
        /// separates the two only when the Ogrn part was written.
        /// </summary>
        private static string FormatRegistrationNumbers(BankContactCollection.ContactRow contact)
        {
            var sb = new StringBuilder();
            if (contact.CreditorGroupId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
            {
                string ogrn = StringTable.MissingValue();
                if (!contact.IsOgrnNull() && !string.IsNullOrEmpty(contact.Ogrn))
                    ogrn = contact.Ogrn;
                sb.AppendFormat(StringTable.OgrnFormat(), ogrn);
            }

            string inn = StringTable.MissingValue();
            if (sb.Length > 0)
                sb.Append(StringTable.LocalText487());
            if (!contact.IsInnNull() && !string.IsNullOrEmpty(contact.Inn))
                inn = contact.Inn;
            sb.AppendFormat(StringTable.InnFormat(), inn);
            return sb.ToString();
        }

        /// <summary>
        /// Inn is always shown, falling back to MissingValue(). The Ogrn part is left out entirely
        /// when ogrn is empty; otherwise it gets the person or organisation caption chosen by
        /// isPerson.
        /// </summary>
        private static string FormatRegistrationLine(string inn, string ogrn, bool isPerson)
        {
            var sb = new StringBuilder();
            string innText = StringTable.MissingValue();
            if (!string.IsNullOrEmpty(inn))
                innText = inn;
            sb.Append(StringTable.InnCaption() + innText);
            if (string.IsNullOrEmpty(ogrn))
                return sb.ToString();
            sb.Append(StringTable.LocalText487() + (isPerson ? StringTable.PersonOgrnCaption() : StringTable.OgrnCaption()) +
                      StringTable.Separator() + ogrn);
            return sb.ToString();
        }

        /// <summary>
        /// Joins the FormatClaim output for each record with StringTable.LocalText487() between
        /// items; an empty sequence yields an empty string.
        /// </summary>
        private static string FormatClaimList(IEnumerable<ProcedureRecord> records, bool withCode = false)
        {
            var sb = new StringBuilder();
            foreach (var record in records)
            {
                if (sb.Length > 0)
                    sb.Append(StringTable.LocalText487());
                sb.Append(FormatClaim(record, withCode));
            }

            return sb.ToString();
        }

        /// <summary>
        /// A zero total is shown as StringTable.EmptyAmount() rather than a formatted number, and
        /// an empty summary also becomes EmptyAmount(). The code is appended only when withCode is
        /// set, which FormatClaimList callers do when the group's codes differ.
        /// </summary>
        private static string FormatClaim(ProcedureRecord record, bool withCode = false)
        {
            var sb = new StringBuilder();
            string amount;
            if (record.GetTotal() != decimal.Zero)
                amount = record.GetTotal().ToString(StringTable.AmountFormat());
            else
                amount = StringTable.EmptyAmount();
            sb.AppendFormat(StringTable.ClaimAmountFormat(), amount);
            sb.AppendFormat(StringTable.ClaimTotalFormat(), amount);
            string summary = string.IsNullOrEmpty(record.GetSummary()) ? StringTable.EmptyAmount() : record.GetSummary();
            sb.Append(summary);
            if (withCode)
                sb.AppendFormat(StringTable.ClaimCodeFormat(), GetCode(record, StringTable.MissingValue()));
            return sb.ToString();
        }

        /// <summary>
        /// The first record supplies the creditor name, registration numbers and reference code.
        /// When its GetQuantity() is 100, only that record's total is shown and codes are not
        /// compared; otherwise totals are summed and codes checked. Example: totals 10, 20, 30 with
        /// codes A, A, B give a total of 60 and differentCodes true, so each list item carries its
        /// own code and no common code line is written.
        /// </summary>
        private static string BuildGroupBody(ManagerProcedureDataSet.ManagerProcedureRow procedure, IEnumerable<ProcedureRecord> records)
        {
            ProcedureRecord first = records.FirstOrDefault();
            string creditorName = first.Status.CreditorGroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)
                ? TextUtils.DeclinePhrase(first.Status.FullName, Padezh.Genitive)
                : first.Status.Name;
            string code = GetCode(first, StringTable.MissingValue());
            string totalText;
            bool differentCodes = false;
            if (first.GetQuantity() == 100)
            {
                totalText = first.GetTotal().ToString(StringTable.AmountFormat());
            }
            else
            {
                differentCodes = !records.All(x => GetCode(x, StringTable.MissingValue()) == code);
                decimal total = records.Sum(x => x.GetTotal());
                totalText = total.ToString(StringTable.AmountFormat());
            }

            string documentText = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, false, true, true);
            string numbers = FormatRegistrationNumbers(first.Status);
            var sb = new StringBuilder();
            sb.AppendFormat(StringTable.GroupDocumentFormat(), documentText);
            sb.AppendFormat(StringTable.GroupCreditorFormat(), creditorName, numbers, totalText);
            // With one record, its code is written by SingleCodeFormat. With several, the list
            // follows and a common code line is added only when all codes matched. records is
            // enumerated several times, so a lazy sequence is re-run each time.
            if (records.Count() > 1)
            {
                sb.AppendFormat(StringTable.ClaimListFormat(), FormatClaimList(records, differentCodes));
                if (!differentCodes)
                    sb.AppendFormat(StringTable.CommonCodeFormat(), code);
            }
            else
            {
                sb.AppendFormat(StringTable.SingleCodeFormat(), code);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Starts with the document text between NoticeOpening() and NoticeClosing(). More than one
        /// group adds GroupsCaption() and puts each group on a new line after GroupMarker(). A
        /// single group is appended with no caption or marker, and an empty dictionary leaves just
        /// the opening text.
        /// </summary>
        private static string BuildGroupedBody(ManagerProcedureDataSet.ManagerProcedureRow procedure,
            Dictionary<string, List<ProcedureRecord>> groups)
        {
            var sb = new StringBuilder();
            string documentText = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, false, true, true);
            sb.AppendFormat(StringTable.NoticeOpening() + documentText + StringTable.NoticeClosing());
            if (groups.Count > 1)
            {
                sb.Append(StringTable.GroupsCaption());
                foreach (List<ProcedureRecord> group in groups.Values)
                {
                    sb.AppendLine().Append(StringTable.GroupMarker());
                    AppendGroup(sb, group);
                }
            }
            else if (groups.Count == 1)
            {
                AppendGroup(sb, groups[groups.Keys.First()]);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Prefers a non-empty ShortName over Name; a null Name becomes an empty string.
        /// </summary>
        private static string GetCreditorName(BankContactCollection.ContactRow contact)
        {
            string name = contact?.Name ?? string.Empty;
            if (!contact.IsShortNameNull() && !string.IsNullOrEmpty(contact.ShortName))
                name = contact.ShortName;
            return name;
        }

        /// <summary>
        /// Applies the same totals and code rules as BuildGroupBody, but writes captioned lines
        /// straight into sb and uses FormatRegistrationLine. For non-Person2 creditors it takes the
        /// short name via GetCreditorName. The first record must have a modification date, because
        /// its Value is read unconditionally for the closing date line, written with
        /// ToShortDateString in the current culture.
        /// </summary>
        private static void AppendGroup(StringBuilder sb, IEnumerable<ProcedureRecord> records)
        {
            bool differentCodes = false;
            string totalText;
            ProcedureRecord first = records.FirstOrDefault();
            string code = GetCode(first, StringTable.MissingValue());
            BankContactCollection.ContactRow contact = first.Status;
            bool isPerson = (contact?.CreditorGroupId ?? Guid.Empty) == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            string name = isPerson ? TextUtils.DeclinePhrase(contact.FullName, Padezh.Genitive) : GetCreditorName(contact);
            string numbers = FormatRegistrationLine(contact.IsInnNull() ? string.Empty : contact.Inn,
                contact.IsOgrnNull() ? string.Empty : contact.Ogrn, isPerson);
            if (first.GetQuantity() == 100)
            {
                totalText = first.GetTotal().ToString(StringTable.AmountFormat());
            }
            else
            {
                differentCodes = !records.All(x => GetCode(x, StringTable.MissingValue()) == code);
                decimal total = records.Sum(x => x.GetTotal());
                totalText = total.ToString(StringTable.AmountFormat());
            }

            sb.Append(string.Concat(new[]
            {
                StringTable.CreditorCaption(), name, StringTable.NumbersCaption(), numbers, StringTable.AmountCaption(),
                totalText, StringTable.AmountEnd()
            }));
            if (records.Count() > 1)
            {
                sb.Append(string.Concat(StringTable.ClaimListCaption(), FormatClaimList(records, differentCodes), StringTable.LineEnd()));
                if (!differentCodes)
                    sb.Append(string.Concat(StringTable.CodeCaption(), code, StringTable.LineEnd()));
            }
            else
            {
                sb.Append(string.Concat(StringTable.CodeCaption(), code, StringTable.LineEnd()));
            }

            sb.Append(string.Concat(StringTable.DateCaption(), first.GetModifiedAt().Value.ToShortDateString(), StringTable.LineEnd()));
        }

        /// <summary>
        /// Folds all records into one ReportSummary. Amount is the sum of totals, and ValidFrom and
        /// the category come from the first record. The label lists each distinct non-empty code
        /// once, in first-seen order, separated by LocalText487(): codes A, B, A give the label A,
        /// separator, B. Records whose resolved code is empty still add to Amount.
        /// </summary>
        internal static IEnumerable<ReportSummary> BuildReportGroups(IEnumerable<ProcedureRecord> records)
        {
            var result = new List<ReportSummary>();
            ProcedureRecord first = records.FirstOrDefault();
            var seenCodes = new List<string>();
            var summary = new ReportSummary { ValidFrom = first.GetModifiedAt() };
            summary.SetCategory(new IndividualContractor(first.Status));
            foreach (var record in records)
            {
                summary.Amount += record.GetTotal();
                string code = GetCode(record, StringTable.EmptyPart());
                if (!string.IsNullOrEmpty(code) && !seenCodes.Contains(code))
                {
                    if (summary.GetLabel().Length > 0)
                        summary.SetLabel(string.Concat(summary.GetLabel(), StringTable.LocalText487()));
                    summary.SetLabel(string.Concat(summary.GetLabel(), code));
                    seenCodes.Add(code);
                }
            }

            result.Add(summary);
            return result;
        }

        /// <summary>
        /// Applies the BuildReportGroups rule to each dictionary group, yielding one summary per
        /// group; keys are not used, and seen codes are tracked per group.
        /// </summary>
        internal static IEnumerable<ReportSummary> BuildReportGroupsByKey(Dictionary<string, List<ProcedureRecord>> groups)
        {
            var result = new List<ReportSummary>();
            foreach (List<ProcedureRecord> group in groups.Values)
            {
                ProcedureRecord first = group.FirstOrDefault();
                var seenCodes = new List<string>();
                var summary = new ReportSummary { ValidFrom = first.GetModifiedAt() };
                summary.SetCategory(new IndividualContractor(first.Status));
                foreach (var record in group)
                {
                    summary.Amount += record.GetTotal();
                    string code = GetCode(record, StringTable.EmptyPart());
                    if (!string.IsNullOrEmpty(code) && !seenCodes.Contains(code))
                    {
                        if (summary.GetLabel().Length > 0)
                            summary.SetLabel(string.Concat(summary.GetLabel(), StringTable.LocalText487()));
                        summary.SetLabel(string.Concat(summary.GetLabel(), code));
                        seenCodes.Add(code);
                    }
                }

                result.Add(summary);
            }

            return result;
        }

        /// <summary>
        /// Single-group notice: sections are separated by StringTable.Separator(), and the decree
        /// text, preceded by two line breaks, is added only when settings.ShowDateNextCourtHearing
        /// is true.
        /// </summary>
        public static string BuildNotice(EfrsbMessageSettingsInfo settings, ManagerProcedureDataSet.ManagerProcedureRow procedure,
            ManagerDataSet.ManagerRow manager, IEnumerable<ProcedureRecord> records)
        {
            var sb = new StringBuilder();
            sb.Append(ProcedureMessageBuilder.BuildMessageById(settings, procedure.IdentifierValue4, procedure.DebtorId, procedure.Id, true));
            sb.Append(StringTable.Separator());
            sb.Append(BuildGroupBody(procedure, records));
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
        /// Multi-group variant: sections are separated by two line breaks instead of Separator(),
        /// and the body comes from BuildGroupedBody.
        /// </summary>
        public static string BuildGroupedNotice(EfrsbMessageSettingsInfo settings, ManagerProcedureDataSet.ManagerProcedureRow procedure,
            ManagerDataSet.ManagerRow manager, Dictionary<string, List<ProcedureRecord>> groups)
        {
            var sb = new StringBuilder();
            sb.Append(ProcedureMessageBuilder.BuildMessageById(settings, procedure.IdentifierValue4, procedure.DebtorId, procedure.Id, true));
            sb.AppendLine().AppendLine();
            sb.Append(BuildGroupedBody(procedure, groups));
            sb.AppendLine().AppendLine();
            sb.Append(BuildManagerBlock(manager));
            if (settings.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return sb.ToString();
        }

        private static readonly ILog _log = LogManager.GetLogger(typeof(NoticeFactory));
    }
}
