/*
 * Builds HTML table fragments for a procedure's reports: one method renders contract rows for each
 * team member, and the other renders a statement of creditor amounts by queue with a closing
 * totals row. For the statement, creditor rows and the procedure are loaded, and
 * CollectPaymentGroups condenses pattern-matched rows into one summary row per group and returns
 * the rest. FilterRecords then prunes those rows against account transactions, and
 * AppendScheduleRows or AppendOverdueRows turns the survivors into report rows. Two decimal
 * totals, passed by ref through every step, collect the fee and paid sums that the totals row
 * prints. Each summary row is the last row of its group, edited in place so that Fee2 holds the
 * summed fee and CreditLimit the paid amount.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using AmaCore;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using Reporting;
using OBVEVO.Domain.Procedures;
using CreditorRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;
using ProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// Renders one main table row per team row, then one row per additional contract parsed
        /// from the row's Phone column, then an optional termination row. When useTemplate is set,
        /// an extra template cell is added after the name cell. When highlightMissing is set, rows
        /// without a CreatedAt value get the missing-date style on their cells.
        /// </summary>
        protected string BuildContractRows(bool useTemplate, ManagerProcedureTeamDataSet team, bool highlightMissing = false)
        {
            StringBuilder sb = new StringBuilder();

            foreach (ManagerProcedureTeamDataSet.TeamRow row in team.TeamTable)
            {
                // The count starts at 1 for the main contract, adds one per additional contract
                // and adds one more if the row is locked. For example, a JSON list of two
                // contracts on a locked row gives 1 + 2 + 1 = 4.
                int contractCount = 1;
                List<AdditionalContractInfo> additionalContracts = new List<AdditionalContractInfo>();
                if (!row.IsPhoneNull())
                {
                    // If the Phone text is the JSON literal null, the result is null, so the count
                    // stays at 1 and the additional-contract loop below is skipped.
                    additionalContracts = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(row.Phone);
                    if (additionalContracts != null)
                    {
                        contractCount = checked(additionalContracts.Count + 1);
                    }
                }

                if (row.IsLocked)
                {
                    contractCount = checked(contractCount + 1);
                }

                // A count of 1 yields an empty hint. Any other count is wrapped in the prefix and
                // suffix and passed into every cell start format below. IIf evaluates both
                // branches before choosing.
                string countHint = Conversions.ToString(Interaction.IIf(contractCount == 1, string.Empty, string.Concat(StringTable.ContractCountPrefix(), contractCount.ToString(), StringTable.ContractCountSuffix())));
                string cellStyle = string.Empty;
                if (row.IsCreatedAtNull())
                {
                    if (highlightMissing)
                    {
                        cellStyle = StringTable.MissingDateStyle();
                    }
                }

                sb.Append(StringTable.RowStart());
                sb.AppendFormat(StringTable.CellStartFormat(), countHint, cellStyle).Append(HttpUtility.HtmlEncode(row.Status)).Append(StringTable.CellEnd());
                sb.AppendFormat(StringTable.CellStartFormat(), countHint, cellStyle).Append(HttpUtility.HtmlEncode(TextUtils.FormatPersonName(row.Title, row.Description, row.Name))).Append(StringTable.CellEnd());
                if (useTemplate)
                {
                    sb.AppendFormat(StringTable.TemplateCellFormat(), countHint);
                }

                string addressText = ContractRepository.BuildAddressWithAdditionalContracts(row);
                string paymentText = ContractRepository.BuildPaymentText(row);
                sb.AppendFormat(StringTable.AddressCellFormat(), cellStyle).Append(addressText).Append(StringTable.CellEnd());
                sb.AppendFormat(StringTable.PaymentCellFormat(), cellStyle).Append(paymentText).Append(StringTable.CellEnd());
                // The short-name cell closes on its own line but follows the same cell pattern as
                // the status and name cells.
                sb.AppendFormat(StringTable.CellStartFormat(), countHint, cellStyle).Append(HttpUtility.HtmlEncode(ContractRepository.BuildShortName(row)));
                sb.Append(StringTable.CellEnd());
                sb.Append(StringTable.RowEnd());
                if (additionalContracts != null)
                {
                    // Each additional contract gets a separate row that holds its number, its date
                    // and extra text built from both the contract and its parent row. A second
                    // cell shows the amount text built from the contract's amount, payment type
                    // and regularity.
                    foreach (AdditionalContractInfo contract in additionalContracts)
                    {
                        sb.Append(StringTable.RowStart());
                        sb.Append(StringTable.AdditionalContractCellStart());
                        string contractText = $"{StringTable.ContractNumberPrefix()}{HttpUtility.HtmlEncode(contract.NumberContract)}";
                        contractText += StringTable.ContractDatePrefix();
                        contractText += HttpUtility.HtmlEncode(contract.DateContract);
                        contractText += BuildAdditionalContractText(contract, row);
                        sb.Append(contractText);
                        sb.Append(StringTable.CellEnd());
                        sb.Append(StringTable.AdditionalPaymentCellStart()).Append(ContractRepository.BuildPaymentAmountText(contract.Amount, contract.PaymentType, contract.Regularity)).Append(StringTable.CellEnd());
                        sb.Append(StringTable.RowEnd());
                    }
                }

                string terminationText = ContractRepository.BuildTerminationAgreementText(row);
                // The termination row is emitted only when the repository returns non-empty text.
                if (!string.IsNullOrEmpty(terminationText))
                {
                    sb.Append(StringTable.RowStart());
                    sb.Append(StringTable.TerminationCellStart());
                    sb.Append(terminationText);
                    sb.Append(StringTable.CellEnd());
                    sb.Append(StringTable.RowEnd());
                }
            }

            // With no team rows, a single placeholder row keeps the table non-empty. The template
            // variant matches the extra column that useTemplate adds.
            if (team.TeamTable.Count == 0)
            {
                if (useTemplate)
                {
                    sb.Append(StringTable.EmptyTemplateRow());
                }
                else
                {
                    sb.Append(StringTable.EmptyRow());
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// The five headers are written in order, and each is followed by the rows of its queue.
        /// The fifth header and its queue are skipped when the header is null or empty.
        /// </summary>
        private string BuildStatementDocument(bool inThousands, string firstHeader, string secondHeader, string thirdHeader, string fourthHeader, string fifthHeader)
        {
            StringBuilder sb = new StringBuilder();

            decimal totalNaturalLimit = default;
            decimal totalPropertyBorrdered = default;

            // Every total is divided by num before formatting. With inThousands, a total of
            // 2,500,000 prints from 2500 using the alternate format string.
            int num = 1;
            string text = StringTable.CachedString973();
            if (inThousands)
            {
                num = 1000;
                text = StringTable.CachedString974();
            }

            CreditorRegistryDataSet m = new CreditorRegistryDataSet();
            AmountQueries.FillByCode(abjx, m, 0, true, true);
            // Only the first procedure row is used, so the lookup expects at least one row.
            ProcedureRow debtor = ProcedureService.LoadByIdentifier(abjx).Procedures[0];
            List<CreditorRow> list = new List<CreditorRow>();
            // CollectPaymentGroups may already add group summary rows to list and to both totals.
            // The rows it returns are the ones still to be filtered and appended.
            List<CreditorRow> collection = CollectPaymentGroups(m, ref list, ref totalNaturalLimit, ref totalPropertyBorrdered);
            FilterRecords(ref collection, debtor);
            // The ShowSidePanel setting selects grouped schedule rows; otherwise each qualifying
            // record is added as is by AppendOverdueRows.
            if (AppConfig.Current().ShowSidePanel)
            {
                AppendScheduleRows(collection, debtor, ref list, ref totalNaturalLimit, ref totalPropertyBorrdered);
            }
            else
            {
                AppendOverdueRows(collection, ref list, ref totalNaturalLimit, ref totalPropertyBorrdered);
            }

            sb.Append(firstHeader);
            BuildReport(StatusCode.FirstQueue, sb, list, debtor);
            sb.Append(secondHeader);
            BuildReport(StatusCode.SecondQueue, sb, list, debtor);
            sb.Append(thirdHeader);
            BuildReport(StatusCode.ThirdQueue, sb, list, debtor);
            sb.Append(fourthHeader);
            BuildReport(StatusCode.FourthQueue, sb, list, debtor);
            if (!string.IsNullOrEmpty(fifthHeader))
            {
                sb.Append(fifthHeader);
                BuildReport(StatusCode.FifthQueue, sb, list, debtor);
            }

            sb.Append(StringTable.RowStart());
            // The total label switches to the joint variant when the primary GUID is of the Ninth
            // ownership type.
            sb.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.TotalRowStart(), Interaction.IIf(RecordHelper.IsGuidOfType(GetPrimaryGuid(), RecordHelper.OwnershipType2.Ninth), StringTable.JointTotalLabel(), StringTable.TotalLabel())), StringTable.TotalLabelSuffix()), StringTable.TotalCellEnd()), StringTable.CellEnd()));

            sb.Append(StringTable.ValueCellStart() + string.Format(text, Convert.ToDouble(decimal.Divide(totalNaturalLimit, num))) + StringTable.CellEnd());
            sb.Append(StringTable.ValueCellStart() + string.Format(text, Convert.ToDouble(decimal.Divide(totalPropertyBorrdered, num))) + StringTable.CellEnd());

            decimal subtractNaturalAndPropertyBorrowed = decimal.Subtract(totalNaturalLimit, totalPropertyBorrdered);
            // The remaining amount is the total limit minus the total paid, clamped at zero. For
            // example, totals of 1500 and 2000 with num 1 give -500, which prints as 0.
            sb.Append(StringTable.ValueCellStart() + string.Format(text, Conversions.ToDouble(Interaction.IIf(decimal.Compare(decimal.Divide(subtractNaturalAndPropertyBorrowed, num), decimal.Zero) < 0, 0, decimal.Divide(subtractNaturalAndPropertyBorrowed, num)))) + StringTable.CellEnd());
            sb.Append(StringTable.RowEnd());

            return sb.ToString();
        }

        /// <summary>
        /// The kept rows are those that are inactive or have a status code above 15, plus active
        /// rows with a status of 15 or less that have no matching transaction or whose transaction
        /// is closed. When the account has no transactions at all, records is left unchanged.
        /// </summary>
        private void FilterRecords(ref List<CreditorRow> records, ProcedureRow procedure)
        {
            AccountDataSet accounts = AccountRepository2.LoadByIdentifier(procedure.IdentifierValue4);

            List<CreditorRow> list = records.Where(c => !c.IsActive || c.StatusCode > 15).ToList();

            if (accounts.Transactions.Count != 0)
            {
                List<AccountDataSet.TransactionRow> transactions = accounts.Transactions.ToList();
                foreach (CreditorRow record in records.Where(g => g.IsActive && g.StatusCode <= 15))
                {
                    // Transactions are matched to a record by comparing AccountId with the
                    // record's Identifier. Only the first match is considered.
                    AccountDataSet.TransactionRow transaction = transactions.Find(t => t.AccountId == record.Identifier);
                    if (transaction == null || transaction.IsClosed)
                    {
                        list.Add(record);
                    }
                }

                records = list;
            }
        }

        /// <summary>
        /// When ShowConfirmDialogs is on, rows whose Title2 equals one of three patterns are
        /// grouped and condensed into summary rows added to rows. The returned list then excludes
        /// those pattern rows. In both branches only rows with EndDate on or before today are
        /// returned.
        /// </summary>
        private List<CreditorRow> CollectPaymentGroups(CreditorRegistryDataSet data, ref List<CreditorRow> rows, ref decimal totalAmount, ref decimal totalPaid)
        {
            List<CreditorRow> result;
            if (AppConfig.Current().ShowConfirmDialogs)
            {
                string firstPattern = StringTable.FirstPaymentPattern();
                string secondPattern = StringTable.SecondPaymentPattern();
                string thirdPattern = StringTable.ThirdPaymentPattern();
                // The grouping runs over a copy of the table, so the summary edits made by
                // AppendSortedPayments land on copied rows and leave data.Creditors unchanged for
                // the query that builds the result.
                CreditorRegistryDataSet.CreditorTable table = (CreditorRegistryDataSet.CreditorTable)data.Creditors.Copy();
                // One counter runs through the three group loops and is reset before each. The
                // isLast test compares it with each loop's own group count, so only the last
                // group of each loop is flagged.
                int index = 0;

                // The three patterns group by different keys: ProfileId, OwnerId and ReferenceId3.
                List<IGrouping<Guid, CreditorRow>> firstGroups = table.Where(r => r.Title2 == firstPattern).GroupBy(r => r.ProfileId).ToList();
                foreach (IList<CreditorRow> group in firstGroups)
                {
                    // For the first pattern, the last group gets the period text only when the
                    // primary GUID is also of the First or Fifth ownership type.
                    AppendSortedPayments(group, ref totalAmount, ref totalPaid, rows, StringTable.FirstGroupLabel(), firstGroups.Count == checked(index + 1) && (RecordHelper.IsGuidOfType(GetPrimaryGuid(), RecordHelper.OwnershipType2.First) || RecordHelper.IsGuidOfType(GetPrimaryGuid(), RecordHelper.OwnershipType2.Fifth)));
                    index = checked(index + 1);
                }

                index = 0;
                List<IGrouping<Guid, CreditorRow>> secondGroups = table.Where(r => r.Title2 == secondPattern).GroupBy(r => r.OwnerId).ToList();
                foreach (IList<CreditorRow> group in secondGroups)
                {
                    AppendSortedPayments(group, ref totalAmount, ref totalPaid, rows, StringTable.SecondGroupLabel(), secondGroups.Count == checked(index + 1));
                    index = checked(index + 1);
                }

                index = 0;
                List<IGrouping<Guid, CreditorRow>> thirdGroups = table.Where(r => r.Title2 == thirdPattern).GroupBy(r => r.ReferenceId3).ToList();
                foreach (IList<CreditorRow> group in thirdGroups)
                {
                    AppendSortedPayments(group, ref totalAmount, ref totalPaid, rows, StringTable.ThirdGroupLabel(), thirdGroups.Count == checked(index + 1));
                    index = checked(index + 1);
                }

                result = data.Creditors.Where(r => r.Title2 != firstPattern && r.Title2 != secondPattern && r.Title2 != thirdPattern && r.EndDate <= DateTime.Today).ToList();
            }
            else
            {
                result = data.Creditors.Where(r => r.EndDate <= DateTime.Today).ToList();
            }

            return result;
        }

        /// <summary>
        /// For each record, every remaining row with the same decision label is grouped by
        /// ContactId, and each group becomes one summary row titled with that record's Title2.
        /// Processed rows are removed from remaining, so a later record whose label was already
        /// handled finds no groups and adds nothing. The index restarts for each record, so isLast
        /// marks the final group of that record's label.
        /// </summary>
        private void AppendScheduleRows(List<CreditorRow> records, ProcedureRow procedure, ref List<CreditorRow> rows, ref decimal totalAmount, ref decimal totalPaid)
        {
            List<CreditorRow> remaining = records;
            int index = 0;
            foreach (CreditorRow record in records)
            {
                string label = GetDecisionLabel(procedure, record);
                List<IGrouping<Guid, CreditorRow>> groups = remaining.Where(c => GetDecisionLabel(procedure, c) == label).GroupBy(c => c.ContactId).ToList();
                index = 0;
                foreach (IList<CreditorRow> group in groups)
                {
                    // The group's Address is passed through when every row shares it; otherwise a
                    // mixed-values text replaces it.
                    string header = group[0].Address;
                    if (group.All(f => f.Address == header))
                    {
                        AppendPaymentRows(group, ref totalAmount, ref totalPaid, rows, record.Title2, groups.Count == checked(index + 1), header);
                    }
                    else
                    {
                        AppendPaymentRows(group, ref totalAmount, ref totalPaid, rows, record.Title2, groups.Count == checked(index + 1), StringTable.MixedValuesText());
                    }

                    index = checked(index + 1);
                    foreach (CreditorRow item in group)
                    {
                        // Each removal builds a new list, so the records list being enumerated is
                        // never modified.
                        remaining = remaining.Where(v => v != item).ToList();
                    }
                }
            }
        }

        /// <summary>
        /// Keeps only rows with EndDate on or before today, sorted by EndDate, and turns the latest
        /// row into the group summary. Its Fee2 becomes the sum of the group's fees, and its
        /// CreditLimit becomes the ledger amounts summed over all rows. Both values are added to
        /// the running totals. A group left empty by the date filter adds nothing.
        /// </summary>
        private void AppendSortedPayments(IList<CreditorRow> group, ref decimal totalAmount, ref decimal totalPaid, IList<CreditorRow> rows, string title, bool isLast)
        {
            group = group.Where(r => r.EndDate <= DateTime.Today).OrderBy(r => r.EndDate).ToList();

            if (group.Count > 0)
            {
                decimal paid = default;
                foreach (CreditorRow current in group)
                {
                    CreditorRegistryDataSet details = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(current.Identifier, abjr.GetTimestamp(), details, null);
                    // Aggregate starts from the running paid value, so the amounts accumulate
                    // across every row of the group, not just the current one.
                    paid = details.CreditorDetails.Aggregate(paid, (sum, detail) => decimal.Add(sum, detail.Amount));
                }

                CreditorRow last = group[checked(group.Count - 1)];
                // The sum is taken before Fee2 is overwritten, so the last row's own fee is
                // included. For example, fees of 100 and 250 give 350.
                last.Fee2 = group.Sum(h => h.Fee2);
                ProcedureRow procedure = ProcedureService.LoadByIdentifier(abjx).Procedures[0];
                DateTime startDate;
                if (procedure.IsColumn38Null())
                {
                    startDate = procedure.DateValue3;
                }
                else
                {
                    startDate = procedure.DateValue14;
                }

                last.Title2 = title;
                string address = group[0].Address;
                if (isLast)
                {
                    DateTime endDate;
                    if (procedure.IsColumn15Null())
                    {
                        endDate = procedure.DateValue2;
                    }
                    else
                    {
                        endDate = procedure.DateValue8;
                    }

                    // The period ends at the end of the previous month unless the procedure's end
                    // date is earlier, in which case the end date is used.
                    DateTime periodEnd = GetPreviousMonthEnd();
                    if (DateTime.Compare(periodEnd, endDate) > 0)
                    {
                        periodEnd = endDate;
                    }

                    last.Title2 = last.Title2 + StringTable.PeriodFromText() + startDate.ToShortDateString() + StringTable.PeriodToText() + periodEnd.ToShortDateString();
                }

                // A non-uniform group's summary gets an empty address.
                if (group.All(f => f.Address == address))
                {
                    last.Address = address;
                }
                else
                {
                    last.Address = string.Empty;
                }

                last.CreditLimit = paid;
                totalAmount = decimal.Add(totalAmount, last.Fee2);
                totalPaid = decimal.Add(totalPaid, paid);
                rows.Add(last);
            }
        }

        /// <summary>
        /// Works like AppendSortedPayments but with a strict EndDate before today, a
        /// caller-supplied address and no period text. A summary row whose Column53 is set and
        /// whose owner's first transaction has a closing date but is not closed is still added, but
        /// with CreditLimit zero and nothing added to either total.
        /// </summary>
        private void AppendPaymentRows(IList<CreditorRow> group, ref decimal totalAmount, ref decimal totalPaid, IList<CreditorRow> rows, string title, bool isLast, string address = "")
        {
            group = group.Where(r => r.EndDate < DateTime.Today).OrderBy(r => r.EndDate).ToList();
            if (group.Count > 0)
            {
                decimal paid = default(decimal);
                foreach (CreditorRow current in group)
                {
                    CreditorRegistryDataSet details = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(current.Identifier, abjr.GetTimestamp(), details, null);
                    paid = details.CreditorDetails.Aggregate(paid, (sum, detail) => decimal.Add(sum, detail.Amount));
                }

                CreditorRow last = group[checked(group.Count - 1)];
                last.Fee2 = group.Sum(h => h.Fee2);
                last.Title2 = title;
                last.Address = address;
                bool excluded = false;
                if (!last.IsColumn53Null())
                {
                    AccountDataSet accounts = AccountRepository2.LoadByGuid(last.OwnerId, null);
                    if (accounts.Transactions.Count > 0)
                    {
                        AccountDataSet.TransactionRow transaction = accounts.Transactions[0];
                        if (!transaction.IsClosingDateNull() && !transaction.IsClosed)
                        {
                            last.CreditLimit = decimal.Zero;
                            totalAmount = decimal.Add(totalAmount, decimal.Zero);
                            totalPaid = decimal.Add(totalPaid, decimal.Zero);
                            excluded = true;
                        }
                    }
                }

                if (!excluded)
                {
                    last.CreditLimit = paid;
                    totalAmount = decimal.Add(totalAmount, last.Fee2);
                    totalPaid = decimal.Add(totalPaid, paid);
                }

                rows.Add(last);
            }
        }

        /// <summary>
        /// Each active row with a status of 15 or less is added unchanged except for CreditLimit,
        /// which is set to its ledger sum up to the current time. Both its Fee2 and that sum go
        /// into the totals, and rows that fail the test are dropped.
        /// </summary>
        private void AppendOverdueRows(List<CreditorRow> records, ref List<CreditorRow> rows, ref decimal totalAmount, ref decimal totalPaid)
        {
            foreach (CreditorRow record in records)
            {
                if (record.IsActive && record.StatusCode <= 15)
                {
                    totalAmount = decimal.Add(totalAmount, record.Fee2);
                    CreditorRegistryDataSet details = new CreditorRegistryDataSet();
                    LedgerRepository.FillByGuidAndDate(record.Identifier, DateTime.Now, details, null);
                    decimal paid = default(decimal);
                    paid = details.CreditorDetails.Aggregate(paid, (sum, detail) => decimal.Add(sum, detail.Amount));
                    totalPaid = decimal.Add(totalPaid, paid);
                    record.CreditLimit = paid;
                    rows.Add(record);
                }
            }
        }
    }
}
