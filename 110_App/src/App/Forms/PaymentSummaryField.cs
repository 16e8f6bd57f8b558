/*
 * Builds the data for a debt-claim report from a ClaimData value. DebtClaimReport.ApplyValue fills
 * the header dates and flags, merges one PaymentSummaryField for each status code from 11 to 15,
 * and turns creditor registry rows into ClaimDetailSection children that carry their ledger
 * payments. Each PaymentSummaryField sums the fees and active payments of its own status code,
 * apart from the totals the report adds up across the rows it lays out. When MergeCurrentPayments
 * is set, status-11 rows whose Title2 matches one of four patterns are collapsed per contact into
 * a single aggregated row by AddClaimGroup, cut off at the current month's last day from Clock.
 * FullNameForm and PassportForm declare numbered person and passport fields, each with an id array
 * matching its field attributes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic.CompilerServices;
using Addresses;
using AmaCore;
using App.Adapters;
using App.Appointments;
using App.Data4;
using App.Elements;
using App.Reporting2;
using App.Resources;
using App.Schema;
using CreditorRegistry;
using DataAccess;
using Documents;
using Reporting;
using Reporting2;
using Reports;

namespace App.Forms
{
    /// <summary>
    /// Summary block for one status code, passed in as queue. It shows that code with its debt
    /// total, paid total and remainder, computed from the registry rows of that code alone.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PaymentSummaryField : ContainerElement
    {
        /// <summary>
        /// Status code this summary filters on. Only the constructor sets it, and ApplyValue also
        /// writes it into the Queue field.
        /// </summary>
        private int queue;
        [Element("queue", "")]
        protected XmlFieldElement Queue;
        [Element("curr_debt_total", "")]
        protected XmlFieldElement CurrentDebtTotal;
        [Element("payment_total", "")]
        protected XmlFieldElement PaymentTotal;
        [Element("payment_rest", "")]
        protected XmlFieldElement PaymentRest;

        /// <summary>
        /// Expects value to be a ClaimData, so any other type fails the cast. Both totals start at
        /// zero on every call, so applying twice does not double them.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            ClaimData claimData = (ClaimData) value;
            Queue.Load(Conversions.ToString(queue));
            decimal num1 = new decimal();
            decimal num2 = new decimal();
            string str = StringTable.SummaryClaimPattern();
            foreach (CreditorRegistryDataSet.CreditorRegistryRow current in claimData.Registry.Creditors)
            {
                // A row counts only when it is active, carries exactly this status code and ended
                // on or before LastDate.
                if (current.IsActive & current.StatusCode == queue && DateTime.Compare(current.EndDate, claimData.LastDate) <= 0)
                {
                    // With merged current payments, a status-11 row matching the summary pattern
                    // is skipped unless it ended by the cutoff. The cutoff is the earlier of the
                    // current month's last day and LastDate, the same computation AddClaimGroup
                    // uses.
                    if (claimData.MergeCurrentPayments && current.StatusCode == 11 && Regex.IsMatch(current.Title2, str, RegexOptions.IgnoreCase))
                    {
                        DateTime dateTime = DebtClaimReport.Elements();
                        if (DateTime.Compare(dateTime, claimData.LastDate) > 0)
                            dateTime = claimData.LastDate;
                        if (DateTime.Compare(current.EndDate, dateTime) > 0)
                            continue;
                    }
                    // Example: rows with Fee2 100 and 40 and active payments of 30 and 40 give a
                    // debt of 140, paid 70 and rest 70.
                    num1 = decimal.Add(num1, current.Fee2);
                    CreditorRegistryDataSet payments = new CreditorRegistryDataSet();
                    // Payments up to ReferenceDate are loaded into a fresh dataset for each row,
                    // and only the active ones add to the paid total.
                    LedgerRepository.FillByGuidAndDate(current.Identifier, claimData.ReferenceDate, payments, null);
                    LedgerRepository.RefreshMarks(payments);
                    foreach (CreditorRegistryDataSet.CreditorRow2 payment in payments.Payments)
                    {
                        if (payment.IsActive)
                            num2 = decimal.Add(num2, payment.Amount);
                    }
                }
            }
            // The rest is plain debt minus paid and is not clamped, so overpayment gives a
            // negative value.
            this.PaymentRest.SetData(decimal.Subtract(num1, num2));
            this.CurrentDebtTotal.SetData(num1);
            this.PaymentTotal.SetData(num2);
        }

        public PaymentSummaryField(int queue)
            : base(StringTable.PaymentSummaryElementName(), ToggleState.Off)
        {
            this.queue = queue;
        }
    }

    /// <summary>
    /// Debt-claim report element. ApplyValue lays out its summary blocks and claim sections and
    /// fills the header fields from one ClaimData.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtClaimReport : ContainerElement
    {
        [Element("start_date", "«__» _____ 20__ г.")]
        protected XmlFieldElement StartDate;
        [Element("fin_date", "«__» _____ 20__ г.")]
        protected XmlFieldElement FinishDate;
        [Element("curr_debt_total", "")]
        protected XmlFieldElement DebtTotal;
        [Element("payment_total", "")]
        protected XmlFieldElement PaidTotal;
        [Element("payment_rest", "")]
        protected XmlFieldElement RemainingPayment;
        [Element("is_physical_procedure", "")]
        protected XmlFieldElement IsPhysicalProcedure;
        [Element("print_claim_date", "")]
        protected XmlFieldElement PrintClaimDate;
        [Element("print_claim_procedure", "")]
        protected XmlFieldElement PrintClaimProcedure;
        [Element("only_not_payed_claims", "")]
        protected XmlFieldElement OnlyUnpaidClaims;
        [Element("date_print", "«__» _____ 20__ г.")]
        protected XmlFieldElement PrintDate;
        [Element("deptor_name", "")]
        protected XmlFieldElement DebtorName;
        [Element("managertitle", "")]
        protected XmlFieldElement ManagerTitle;
        [Element("managershortname", "")]
        protected XmlFieldElement ManagerShortName;
        [Element("creditor_name", "")]
        protected XmlFieldElement CreditorName;
        /// <summary>
        /// Public static time source behind Elements(). Assigning another ITimestamped shifts the
        /// month-end cutoff for every report and summary that calls Elements().
        /// </summary>
        public static ITimestamped Clock = new TimestampSource();

        /// <summary>
        /// Gives the base element the report name and caption, then sets the same name again
        /// through SetName.
        /// </summary>
        public DebtClaimReport()
            : base(StringTable.DebtClaimReportName(), ToggleState.Off, StringTable.DebtClaimReportCaption())
        {
            SetName(StringTable.DebtClaimReportName());
        }

        public DebtClaimReport(string name, ToggleState mode, string caption)
            : base(name, mode, caption)
        {
        }

        /// <summary>
        /// Does nothing unless value is a ReportBase. Otherwise each child of the form, cast to
        /// XmlFieldElement, gets reference defaults taken from that report.
        /// </summary>
        internal static void FillSubformFields(BaseForm form, object value)
        {
            if (value is ReportBase)
            {
                ReportBase report = (ReportBase) value;
                foreach (XmlFieldElement field in form.GetChildren())
                    ReferenceFormatter.ApplyReferenceDefaults(field, report);
            }
        }

        /// <summary>
        /// Works in three stages. It merges the per-status summaries, builds ClaimDetailSection
        /// entries from grouped and ungrouped rows into one list, then merges that list sorted by
        /// status. num1 holds the debt total and num2 the paid total, and both are shared by ref
        /// with AddClaimGroup.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            ClaimData claimData = (ClaimData) value;
            StartDate.Load(claimData.StartDate.ToShortDateString());
            this.FinishDate.Load(claimData.ReferenceDate.ToShortDateString());
            // One summary block for each status code from 11 to 15, each filtering the registry on
            // its own code.
            this.Merge(new PaymentSummaryField(11));
            this.Merge(new PaymentSummaryField(12));
            this.Merge(new PaymentSummaryField(13));
            this.Merge(new PaymentSummaryField(14));
            this.Merge(new PaymentSummaryField(15));
            List<ClaimDetailSection> list = new List<ClaimDetailSection>();
            decimal num1 = new decimal();
            decimal num2 = new decimal();
            string dateFilterPattern = StringTable.FirstClaimPattern();
            string dateInsideBrackPattern = StringTable.SecondClaimPattern();
            string rosrestrColl = StringTable.ThirdClaimPattern();
            string dateOnlyFilterPattern = StringTable.FourthClaimPattern();
            // Grouping works on a copy of the table. AddClaimGroup rewrites Fee2, Title2, EndDate
            // and Address on a group's last row, and the copy keeps those changes out of
            // claimData.Registry.Creditors, which is read again below to build ets.
            CreditorRegistryDataSet.CreditorTable claims = (CreditorRegistryDataSet.CreditorTable) claimData.Registry.Creditors.Copy();

            // The four passes have the same shape and differ only in pattern, group title and the
            // pair of ownership types that switches on the period text. A row matching several
            // patterns is picked up by each pass that it matches.
            if (claimData.MergeCurrentPayments)
            {
                int index = 0;

                // Active status-11 rows matching the first pattern, one group per ContactId.
                // ToList fixes the group count used in the last-group test.
                List<IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow>> firstGroups = claims
                    .Where(row => row.IsActive && row.StatusCode == 11 && Regex.IsMatch(row.Title2, dateFilterPattern, RegexOptions.IgnoreCase))
                    .GroupBy(row => row.ContactId)
                    .ToList();
                foreach (IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow> group in firstGroups)
                {
                    // index restarts at zero for each of the four group loops, so this flag
                    // holds only for the last group of each loop.
                    AddClaimGroup(claimData, (IList<CreditorRegistryDataSet.CreditorRegistryRow>) group, ref num1, ref num2, list,
                        StringTable.FirstGroupTitle(),
                        firstGroups.Count == checked(index + 1) && (RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.FirstSecondary) || RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.FirstPrimary)));
                    index = checked(index + 1);
                }

                index = 0;
                // Same as the first pass, for rows matching the second pattern.
                List<IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow>> secondGroups = claims
                    .Where(row => row.IsActive && row.StatusCode == 11 && Regex.IsMatch(row.Title2, dateInsideBrackPattern, RegexOptions.IgnoreCase))
                    .GroupBy(row => row.ContactId)
                    .ToList();
                foreach (IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow> group in secondGroups)
                {
                    AddClaimGroup(claimData, (IList<CreditorRegistryDataSet.CreditorRegistryRow>) group, ref num1, ref num2, list,
                        StringTable.SecondGroupTitle(),
                        secondGroups.Count == checked(index + 1) && (RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.Secondary) || RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.Primary)));
                    index = checked(index + 1);
                }

                index = 0;
                // Same as the first pass, for rows matching the third pattern.
                List<IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow>> thirdGroups = claims
                    .Where(row => row.IsActive && row.StatusCode == 11 && Regex.IsMatch(row.Title2, rosrestrColl, RegexOptions.IgnoreCase))
                    .GroupBy(row => row.ContactId)
                    .ToList();
                foreach (IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow> group in thirdGroups)
                {
                    AddClaimGroup(claimData, (IList<CreditorRegistryDataSet.CreditorRegistryRow>) group, ref num1, ref num2, list,
                        StringTable.ThirdGroupTitle(),
                        thirdGroups.Count == checked(index + 1) && (RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.ThirdSecondary) || RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.ThirdPrimary)));
                    index = checked(index + 1);
                }

                index = 0;
                // Same as the first pass, for rows matching the fourth pattern.
                List<IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow>> fourthGroups = claims
                    .Where(row => row.IsActive && row.StatusCode == 11 && Regex.IsMatch(row.Title2, dateOnlyFilterPattern, RegexOptions.IgnoreCase))
                    .GroupBy(row => row.ContactId)
                    .ToList();
                foreach (IGrouping<Guid, CreditorRegistryDataSet.CreditorRegistryRow> group in fourthGroups)
                {
                    AddClaimGroup(claimData, (IList<CreditorRegistryDataSet.CreditorRegistryRow>) group, ref num1, ref num2, list,
                        StringTable.FourthGroupTitle(),
                        fourthGroups.Count == checked(index + 1) && (RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.FourthSecondary) || RecordHelper.IsGuidOfType(claimData.ProcedureTypeId, RecordHelper.OwnershipType2.FourthPrimary)));
                    index = checked(index + 1);
                }
            }

            // Rows laid out one section per claim, as opposed to the grouped rows above.
            List<CreditorRegistryDataSet.CreditorRegistryRow> ets;
            if (claimData.MergeCurrentPayments)
            {
                // && binds tighter than ||, so a row qualifies if it has status 11 and matches
                // none of the four patterns, or if it has any status above 11. Rows below 11 drop
                // out here, and IsActive is checked in the loop below.
                ets = claimData.Registry.Creditors
                    .Where(row => row.StatusCode == 11
                                  && !Regex.IsMatch(row.Title2, dateFilterPattern, RegexOptions.IgnoreCase)
                                  && !Regex.IsMatch(row.Title2, dateInsideBrackPattern, RegexOptions.IgnoreCase)
                                  && !Regex.IsMatch(row.Title2, rosrestrColl, RegexOptions.IgnoreCase)
                                  && !Regex.IsMatch(row.Title2, dateOnlyFilterPattern, RegexOptions.IgnoreCase)
                                  || row.StatusCode > 11)
                    .ToList();
            }
            else
                ets = claimData.Registry.Creditors.ToList();

            foreach (CreditorRegistryDataSet.CreditorRegistryRow claim in ets)
            {
                // Rows that are inactive, have a status above 15 or ended after LastDate stay out
                // of both the totals and the sections.
                if (claim.IsActive && claim.StatusCode <= 15 && DateTime.Compare(claim.EndDate, claimData.LastDate) <= 0)
                {
                    num1 = decimal.Add(num1, claim.Fee2);
                    CreditorRegistryDataSet payments = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(claim.Identifier, claimData.ReferenceDate, payments, null);
                    LedgerRepository.RefreshMarks(payments);
                    if (payments.Payments.Any())
                    {
                        // Walks backwards so that removing a row does not shift the indices still
                        // to be visited. When it finishes, only active payments remain in the
                        // dataset that the section receives.
                        for (int barPart = checked(payments.Payments.Count - 1); barPart >= 0; barPart = checked(barPart + -1))
                        {
                            CreditorRegistryDataSet.CreditorRow2 payment = payments.Payments[barPart];
                            if (!payment.IsActive)
                                payments.Payments.RemoveRow(payment);
                        }
                    }

                    // Marks the remaining payment rows as unchanged before the dataset is handed
                    // to the section. Balance is written after this step.
                    payments.AcceptChanges();
                    list.Add(new ClaimDetailSection(claim, payments));
                    // Running balance per payment. Example: Fee2 100 with payments of 30 then 50
                    // gives balances of 70 then 20.
                    decimal rest = claim.Fee2;
                    foreach (CreditorRegistryDataSet.CreditorRow2 current in payments.Payments)
                    {
                        if (current.IsActive)
                        {
                            num2 = decimal.Add(num2, current.Amount);
                            rest = decimal.Subtract(rest, current.Amount);
                            current.Balance = rest;
                        }
                    }
                }
            }

            // Sections are merged one status at a time in this order, and numbering restarts at 1
            // for each status.
            AddSections(list, StatusCode.Pending);
            AddSections(list, StatusCode.Running);
            AddSections(list, StatusCode.Completed);
            AddSections(list, StatusCode.Failed);
            AddSections(list, StatusCode.Cancelled);
            // The remainder goes in as a decimal through SetData, while the two totals are loaded
            // as strings.
            this.RemainingPayment.SetData(decimal.Subtract(num1, num2));
            this.DebtTotal.Load(Conversions.ToString(num1));
            this.PaidTotal.Load(Conversions.ToString(num2));
            this.IsPhysicalProcedure.SetData(claimData.IsPhysicalProcedure);
            this.PrintClaimDate.SetData(claimData.PrintClaimDate);
            this.PrintClaimProcedure.SetData(claimData.PrintClaimProcedure);
            this.OnlyUnpaidClaims.SetData(claimData.IsActive);
            this.CreditorName.SetData(claimData.CreditorName);
            PrintDate.SetData(claimData.ReferenceDate.ToShortDateString());
            this.DebtorName.SetData(claimData.DebtorName);
            this.ManagerTitle.SetData(claimData.ManagerTitle);
            this.ManagerShortName.SetData(claimData.ManagerShortName);
        }

        /// <summary>
        /// Merges the sections of one status and renumbers them through Claim.Count. Sections whose
        /// Reference is not null come first, ordered by EndDate. Those with a null Reference
        /// follow, ordered by their existing Count, and the numbering continues after the first
        /// set.
        /// </summary>
        private void AddSections(List<ClaimDetailSection> sections, StatusCode status)
        {
            int itemIndex = 1;
            // Both queries are lazy and run during the foreach loops below. Renumbering the first
            // set cannot reorder the second, because a section sits in only one set depending on
            // whether its Reference is null.
            IEnumerable<ClaimDetailSection> dated = sections
                .Where(section => section.Claim.StatusCode == (int) status && !section.Claim.IsReferenceNull())
                .OrderBy(section => section.Claim.EndDate);
            IEnumerable<ClaimDetailSection> numbered = sections
                .Where(section => section.Claim.StatusCode == (int) status && section.Claim.IsReferenceNull())
                .OrderBy(section => section.Claim.Count);

            foreach (ClaimDetailSection current in dated)
            {
                // Overwrites Count on the claim row itself, so the number shown follows this
                // ordering instead of the stored one.
                current.Claim.Count = itemIndex;
                Merge(current);
                itemIndex = checked(itemIndex + 1);
            }

            foreach (ClaimDetailSection current in numbered)
            {
                current.Claim.Count = itemIndex;
                Merge(current);
                itemIndex = checked(itemIndex + 1);
            }
        }

        /// <summary>
        /// Collapses one contact's claims into a single section that holds one payment row.
        /// debtTotal gains the summed fees and paidTotal gains every active payment. Example:
        /// claims with Fee2 100 and 200 and active payments of 50 and 70 give a final Amount of
        /// 120, a Balance of 180, a debt increase of 300 and a paid increase of 120.
        /// </summary>
        private void AddClaimGroup(ClaimData claimData, IList<CreditorRegistryDataSet.CreditorRegistryRow> claims, ref decimal debtTotal, ref decimal paidTotal, IList<ClaimDetailSection> sections, string title, bool showPeriod)
        {
            // Cutoff is the earlier of the current month's last day and LastDate.
            DateTime cutoff = Elements();
            if (DateTime.Compare(cutoff, claimData.LastDate) > 0)
                cutoff = claimData.LastDate;
            // Claims ending after the cutoff are dropped. Sorting by EndDate makes the last
            // element the latest claim, and that claim becomes the aggregated row.
            claims = claims
                .Where(row => DateTime.Compare(row.EndDate, cutoff) <= 0)
                .OrderBy(row => row.EndDate)
                .ToList();
            // An empty group after filtering adds no section and leaves both totals unchanged.
            if (claims.Count > 0)
            {
                // After the loop this holds the last active payment seen, taken from claims in
                // EndDate order and, within each claim, payments in ModifiedDate order.
                CreditorRegistryDataSet.CreditorRow2 ett1 = null;
                StringBuilder stringBuilder = new StringBuilder();
                decimal runningTotal = new decimal();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow current in claims)
                {
                    CreditorRegistryDataSet payments = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(current.Identifier, claimData.ReferenceDate, payments, null);
                    LedgerRepository.RefreshMarks(payments);
                    foreach (CreditorRegistryDataSet.CreditorRow2 current2 in payments.Payments.OrderBy(payment => payment.ModifiedDate))
                    {
                        if (current2.IsActive)
                        {
                            ett1 = current2;
                            runningTotal = decimal.Add(runningTotal, current2.Amount);
                            paidTotal = decimal.Add(paidTotal, current2.Amount);
                            // The original amount has already been added to runningTotal, so
                            // overwriting it turns this payment into the cumulative total for the
                            // whole group.
                            ett1.Amount = runningTotal;
                            // The separator goes only between dates, never before the first one.
                            // Each payment's Name, if present, follows its date as a note.
                            if (stringBuilder.Length > 0)
                                stringBuilder.AppendFormat(StringTable.DateSeparatorFormat(), StringTable.CachedString745());
                            stringBuilder.Append(current2.ModifiedDate.ToShortDateString());
                            if (!string.IsNullOrEmpty(current2.Name))
                                stringBuilder.AppendFormat(StringTable.NoteFormat(), current2.Name);
                        }
                    }
                }

                CreditorRegistryDataSet.CreditorRegistryRow ets = claims[checked(claims.Count - 1)];
                // Sum is evaluated before the assignment, so this row's own original Fee2 is
                // counted exactly once.
                ets.Fee2 = claims.Sum(row => row.Fee2);
                debtTotal = decimal.Add(debtTotal, ets.Fee2);
                ets.Title2 = title;
                // The period runs from claimData.DueDate to the latest EndDate in the group.
                if (showPeriod)
                {
                    ets.Title2 = string.Concat(ets.Title2, StringTable.PeriodFromText(), claimData.DueDate.ToShortDateString(),
                        StringTable.PeriodToText(), claims.Max(row => row.EndDate).ToShortDateString());
                    ets.EndDate = claims.Max(row => row.EndDate);
                }
                ets.Address = string.Empty;
                // With no active payment in the group, the section carries an empty payment array
                // and false, and only the fee reaches debtTotal.
                if (ett1 != null)
                {
                    ett1.Balance = decimal.Subtract(ets.Fee2, ett1.Amount);
                    ett1.Name = stringBuilder.ToString();
                    sections.Add(new ClaimDetailSection(ets, new CreditorRegistryDataSet.CreditorRow2[1] {ett1}, true));
                }
                else
                    sections.Add(new ClaimDetailSection(ets, new CreditorRegistryDataSet.CreditorRow2[0], false));
            }
        }

        /// <summary>
        /// Returns midnight on the last day of the month given by Clock. For a February timestamp
        /// in a leap year that is day 29. An EndDate with a later time on that day compares as
        /// after the cutoff.
        /// </summary>
        public static DateTime Elements()
        {
            DateTime dateTime = Clock.GetTimestamp();
            return new DateTime(dateTime.Year, dateTime.Month,
                DateTime.DaysInMonth(dateTime.Year, dateTime.Month));
        }
    }
}

namespace App.Rendering
{
    /// <summary>
    /// Form with six name fields, numbered 794 to 799, for initials and for names in several
    /// grammatical cases.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    [Caption("ФИО", "ФИО")]
    public class FullNameForm : BaseForm
    {
        [FormField(794L, "ИО_полностью", "________________________")]
        [Caption("И.О. полностью")]
        protected XmlFieldElement FullInitials;
        [FormField(795L, "ФИО_Род", "____________")]
        [Caption("ФИО (род. пад.)")]
        protected XmlFieldElement FullNameGenitive;
        [FormField(796L, "ФИО_Твор", "____________")]
        [Caption("ФИО (твор. пад.)")]
        protected XmlFieldElement FullNameInstrumental;
        [FormField(797L, "ФИО_Дат", "____________")]
        [Caption("ФИО (дат. пад.)")]
        protected XmlFieldElement FullNameDative;
        [FormField(798L, "Фамилия_ИО", "____________")]
        [Caption("Фамилия И.О.")]
        protected XmlFieldElement SurnameInitials;
        [Caption("Фамилия И.О. (дат. падеж)")]
        [FormField(799L, "Фамилия_ИО_Дат", "____________")]
        protected XmlFieldElement SurnameInitialsDative;

        /// <summary>
        /// Holds the same six ids as the FormField attributes above, in declaration order, so a
        /// change to a field id must be made in both places.
        /// </summary>
        protected internal static long[] FieldIds = new long[6]
        {
            794L,
            795L,
            796L,
            797L,
            798L,
            799L
        };

        public FullNameForm()
            : base(StringTable.FullNameCaption(), ToggleState.Off, StringTable.FullNameCaption())
        {
        }
    }

    /// <summary>
    /// Form with six passport fields, numbered 802 to 807.
    /// </summary>
    [Caption("Паспортные данные", "Паспортные_данные")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PassportForm : BaseForm
    {
        [FormField(802L, "Серия", "________")]
        [Caption("Серия")]
        protected XmlFieldElement Series;
        [FormField(803L, "Номер", "________")]
        [Caption("Номер")]
        protected XmlFieldElement Number;
        [FormField(804L, "Выдан", "________")]
        [Caption("Выдан")]
        protected XmlFieldElement IssuedBy;
        [FormField(805L, "Код_подразделения", "________")]
        [Caption("Код подразделения")]
        protected XmlFieldElement DivisionCode;
        [FormField(806L, "Место_рождения", "____________")]
        [Caption("Место рождения")]
        protected XmlFieldElement BirthPlace;
        [FormField(807L, "Дата_рождения", "________")]
        [Caption("Дата рождения")]
        protected XmlFieldElement BirthDate;
        /// <summary>
        /// Holds the same six ids as the FormField attributes above, in declaration order. Keep the
        /// two in step when adding or renumbering a field.
        /// </summary>
        protected internal static long[] PassportFieldIds = new long[6]
        {
            802L,
            803L,
            804L,
            805L,
            806L,
            807L
        };

        public PassportForm()
            : base(StringTable.PassportElementName(), ToggleState.Off, StringTable.PassportCaption())
        {
        }
    }
}
