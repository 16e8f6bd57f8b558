/*
 * Builds the text header of a report and holds the cash-flow and row types used around it.
 * ReportHeaderBuilder loads a procedure, a manager, a debtor, a procedure type and a page row in
 * its constructor. BuildHeader then assembles recipient, procedure, manager, debtor and case lines
 * from them, with bold markers and line breaks chosen from the page path's ending. CashFlow reads
 * rows of an owner-scoped query by column name. ReportRowList sums income and expense rows,
 * optionally leaving out kind-3 rows whose pair identifier occurs exactly twice.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using GARTARO.Domain;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

#endregion

#pragma warning disable format

namespace Reports
{
    /// <summary>
    /// The attribute exposes this public class to COM callers, so its public members' names and
    /// signatures are seen outside .NET code as well.
    /// </summary>
    [ComVisible(true)]
    public class ReportHeaderBuilder
    {
        /// <summary>
        /// Cache behind OutputFormat; once it holds a non-empty value it is returned as is and
        /// never recomputed.
        /// </summary>
        private string outputFormat;

        /// <summary>
        /// Each instance holds its own rows. Constructing a second builder does not change
        /// the rows that any earlier instance uses in BuildHeader.
        /// </summary>
        private ManagerProcedureDataSet.ManagerProcedureRow Procedure { get; set; }

        private ManagerDataSet.ManagerRow Manager { get; set; }

        private DebtorTable.DebtorRow Debtor { get; set; }

        private RecordSet2.ProcedureTypeRecord ProcedureType { get; set; }

        private Guid PageId { get; set; }

        private DocumentDataSet.DocumentRow Page { get; set; }

        /// <summary>
        /// Derives the markup format from the ending of Page.Path: the first format, else the
        /// second, else the fallback. When the page row or its path is missing it returns an empty
        /// string without caching, so a later call tries again. An empty format matches neither
        /// known format string in GetLineBreak and MakeBold, so their defaults are used.
        /// </summary>
        private string OutputFormat
        {
            get
            {
                if (string.IsNullOrEmpty(outputFormat))
                {
                    if (Page == null || Page.IsPathNull() || string.IsNullOrEmpty(Page.Path))
                    {
                        return string.Empty;
                    }

                    if (Page.Path.EndsWith(StringTable.FirstOutputFormat()))
                    {
                        outputFormat = StringTable.FirstOutputFormat();
                    }
                    else if (Page.Path.EndsWith(StringTable.SecondOutputFormat()))
                    {
                        outputFormat = StringTable.SecondOutputFormat();
                    }
                    else
                    {
                        outputFormat = StringTable.FallbackOutputFormat();
                    }
                }

                return outputFormat;
            }
        }

        /// <summary>
        /// Falls back to an empty string so the procedure title in BuildHeader is still formatted
        /// when no procedure type row is set.
        /// </summary>
        private string ProcedureTypeName
        {
            get
            {
                if (ProcedureType != null)
                {
                    return ProcedureType.Name;
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Starts from the default break and replaces it only when format equals one of the two
        /// known format strings. Any other value, including the empty string OutputFormat may
        /// return, yields the default.
        /// </summary>
        public static string GetLineBreak(string format = "word")
        {
            string lineBreak = StringTable.CachedString745();
            if (format == StringTable.FirstOutputFormat())
            {
                lineBreak = StringTable.FirstFormatLineBreak();
            }
            else if (format == StringTable.SecondOutputFormat())
            {
                lineBreak = StringTable.SecondFormatLineBreak();
            }

            return lineBreak;
        }

        /// <summary>
        /// Routes every break through OutputFormat so all breaks in one header share the page's
        /// format.
        /// </summary>
        private string NewLine()
        {
            return GetLineBreak(OutputFormat);
        }

        /// <summary>
        /// The template takes three items: {0} is the start marker, {1} the text and {2} the end
        /// marker. The first format swaps only the markers. The second also swaps the template. For
        /// text "Case 12" the result is the chosen template with the start marker, "Case 12" and
        /// the end marker substituted in that order.
        /// </summary>
        public static string MakeBold(string text, string format = "word")
        {
            string template = StringTable.CachedString710();
            string boldStart = StringTable.DefaultBoldStart();
            string boldEnd = StringTable.DefaultBoldEnd();
            if (format == StringTable.FirstOutputFormat())
            {
                boldStart = StringTable.MarkupBoldStart();
                boldEnd = StringTable.MarkupBoldEnd();
            }
            else if (format == StringTable.SecondOutputFormat())
            {
                template = StringTable.SecondFormatBoldTemplate();
                boldStart = StringTable.MarkupBoldStart();
                boldEnd = StringTable.MarkupBoldEnd();
            }

            return string.Format(template, boldStart, text, boldEnd);
        }

        /// <summary>
        /// Instance shortcut that applies the page-derived format, so callers inside BuildHeader
        /// never pass a format themselves.
        /// </summary>
        private string Bold(string text)
        {
            return MakeBold(text, OutputFormat);
        }

        /// <summary>
        /// Each load takes the first row of its result with [0], so every identifier must match at
        /// least one row. PageId is assigned before the page lookup, which reads the property. Page
        /// may still end up null, which OutputFormat tolerates.
        /// </summary>
        public ReportHeaderBuilder(Guid procedureId, Guid managerId, Guid debtorId, Guid procedureTypeId, Guid pageId)
        {
            Procedure = ProcedureService.LoadByIdentifier(procedureId).ManagerProcedures[0];
            Manager = DebtorRepository2.LoadManager(managerId).Managers[0];
            Debtor = DebtorRepository.LoadDebtorDefault(debtorId).Debtors[0];
            ProcedureType = RecordQueries.LoadByIdInTransaction(procedureTypeId, null, null).ProcedureTypes[0];
            PageId = pageId;
            Page = PageGateway.FindFirstPage(PageId);
        }

        /// <summary>
        /// Prefers the trimmed Column25 value. It falls back to joining Column07, Column06,
        /// Column08 and Column09 when that value is null, empty, only whitespace or equal to the
        /// not-specified text. For example, Column25 = "   " trims to "" and triggers the join. A
        /// null manager returns the not-specified text.
        /// </summary>
        private static string GetManagerName(ManagerDataSet.ManagerRow manager)
        {
            string name = StringTable.NotSpecifiedText();
            if (manager != null)
            {
                if (!manager.IsColumn25Null() && !string.IsNullOrEmpty(manager.Column25))
                {
                    name = manager.Column25.Trim();
                }

                if (string.IsNullOrEmpty(name) || name == StringTable.NotSpecifiedText())
                {
                    name = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Standard);
                }
            }

            return name;
        }

        /// <summary>
        /// Appends blocks in a fixed order: the recipient title and address, then the procedure,
        /// manager and debtor lines, which depend on the ownership kind of the procedure, then two
        /// case details. The final line gets no trailing break.
        /// </summary>
        public string BuildHeader()
        {
            StringBuilder text = new StringBuilder();
            // Contacts are looked up by Procedure.IdentifierValue2 and only the first one is used.
            // With no contacts both the name and the address stay empty and the placeholder texts
            // below are written.
            BankContactCollection contacts = AddressRepository.LoadByKey(Procedure.IdentifierValue2, null, null);
            string recipientName = string.Empty;
            string recipientAddress = string.Empty;
            if (contacts.Contacts.Count > 0)
            {
                recipientName = contacts.Contacts[0].Name;
                recipientAddress = AddressRepository.GetShortAddress(contacts.Contacts[0].Id);
            }

            if (string.IsNullOrEmpty(recipientName))
            {
                text.AppendFormat(Bold(StringTable.NoRecipientTitle()), new object[0]);
            }
            else
            {
                text.AppendFormat(Bold(string.Format(StringTable.RecipientTitleFormat(), recipientName)), new object[0]);
            }

            text.Append(NewLine());
            if (string.IsNullOrEmpty(recipientAddress))
            {
                text.Append(StringTable.NoRecipientAddress());
            }
            else
            {
                text.AppendFormat(StringTable.SingleValueFormat(), recipientAddress);
            }

            // Two breaks leave one blank line between the recipient block and the procedure block.
            text.Append(NewLine());
            text.Append(NewLine());

            // Joint-ownership layout: procedure title, manager title, manager name, a blank line,
            // then the debtor title and debtor address, each ending with a break.
            if (RecordHelper.IsJointOwnershipInDb(Procedure.KindId))
            {
                text.AppendFormat(Bold(string.Format(StringTable.ProcedureTitleFormat(), ProcedureTypeName)), new object[0]).Append(NewLine());
                text.AppendFormat(Bold(DebtorRepository2.GetManagerTitle(Manager.Column01, false, null, false, null)), new object[0]).Append(NewLine());
                text.AppendFormat(StringTable.SingleValueFormat(), GetManagerName(Manager)).Append(NewLine());
                text.Append(NewLine());
                text.AppendFormat(Bold(string.Format(StringTable.DebtorTitleFormat(), DebtorRepository.GetDebtorField(Debtor.Id, null, null))), new object[0]).Append(NewLine());
                // The address is taken from the four main parts. If they join to empty, the four
                // postal parts are used, and if those are empty too, the not-specified text.
                string debtorAddress = TextUtils.JoinParts(Debtor.AddressPart1, Debtor.AddressPart2, Debtor.AddressPart3, Debtor.AddressPart4, TextUtils.JoinMode.Standard);
                if (string.IsNullOrEmpty(debtorAddress))
                {
                    debtorAddress = TextUtils.JoinParts(Debtor.PostalAddressPart1, Debtor.PostalAddressPart2, Debtor.PostalAddressPart3, Debtor.PostalAddressPart4, TextUtils.JoinMode.Standard);
                    if (string.IsNullOrEmpty(debtorAddress))
                    {
                        debtorAddress = StringTable.NotSpecifiedText();
                    }
                }

                text.AppendFormat(StringTable.SingleValueFormat(), debtorAddress).Append(NewLine());
                text.Append(NewLine());
            }
            else
            {
                // For common ownership the debtor name line is left out. For any other kind the
                // debtor name is written in bold between the procedure title and the manager
                // title.
                bool isCommon = RecordHelper.IsGuidOfType(Procedure.KindId, RecordHelper.OwnershipType2.Common);
                if (isCommon)
                {
                    text.AppendFormat(Bold(string.Format(StringTable.ProcedureTitleFormat(), ProcedureTypeName)), new object[0]).Append(NewLine());
                    // No break here; the single break after the branch ends the manager title line
                    // in both cases.
                    text.AppendFormat(Bold(DebtorRepository2.GetManagerTitle(Manager.Column01, false, null, false, null)), new object[0]);
                }
                else
                {
                    text.AppendFormat(Bold(string.Format(StringTable.ProcedureTitleFormat(), ProcedureTypeName)), new object[0]).Append(NewLine());
                    text.AppendFormat(Bold(Debtor.Name), new object[0]).Append(NewLine());
                    text.AppendFormat(Bold(DebtorRepository2.GetManagerTitle(Manager.Column01, false, null, false, null)), new object[0]);
                }

                text.Append(NewLine());
                text.AppendFormat(StringTable.SingleValueFormat(), GetManagerName(Manager)).Append(NewLine());
                text.Append(NewLine());

                // Same test as isCommon. Only common-ownership procedures get the debtor title and
                // address block. Other kinds already showed the debtor name above.
                if (RecordHelper.IsGuidOfType(Procedure.KindId, RecordHelper.OwnershipType2.Common))
                {
                    text.AppendFormat(Bold(string.Format(StringTable.DebtorTitleFormat(), DebtorRepository.GetDebtorField(Debtor.Id, null, null))), new object[0]).Append(NewLine());
                    // Same three-step address fallback as the joint-ownership branch: main parts,
                    // then postal parts, then the not-specified text.
                    string debtorAddress = TextUtils.JoinParts(Debtor.AddressPart1, Debtor.AddressPart2, Debtor.AddressPart3, Debtor.AddressPart4, TextUtils.JoinMode.Standard);
                    if (string.IsNullOrEmpty(debtorAddress))
                    {
                        debtorAddress = TextUtils.JoinParts(Debtor.PostalAddressPart1, Debtor.PostalAddressPart2, Debtor.PostalAddressPart3, Debtor.PostalAddressPart4, TextUtils.JoinMode.Standard);
                        if (string.IsNullOrEmpty(debtorAddress))
                        {
                            debtorAddress = StringTable.NotSpecifiedText();
                        }
                    }

                    text.AppendFormat(StringTable.SingleValueFormat(), debtorAddress).Append(NewLine());
                    text.Append(NewLine());
                }
            }

            // The two closing lines show Procedure.CaseNumber and Procedure.TextValue5 through
            // their own format strings. These are written for every ownership kind.
            text.AppendFormat(Bold(string.Format(StringTable.FirstDetailFormat(), Procedure.CaseNumber)), new object[0]).Append(NewLine());
            text.AppendFormat(Bold(string.Format(StringTable.SecondDetailFormat(), Procedure.TextValue5)), new object[0]);
            return text.ToString();
        }
    }

    internal class CashFlow
    {
        public Guid Id { get; set; }

        public int Kind { get; set; }

        public Guid? RelatedId { get; set; }

        public bool IsIncome { get; set; }

        public bool IsPaid { get; set; }

        public decimal Amount { get; set; }

        /// <summary>
        /// Matches columns by name, so column order in the query does not matter and unknown
        /// columns are ignored. A DBNull column is skipped, leaving the default: Guid.Empty, 0,
        /// null, false or 0m.
        /// </summary>
        public CashFlow(IDataReader reader)
        {
            for (int index = 0; index < reader.FieldCount; index++)
            {
                if (reader.IsDBNull(index))
                {
                    continue;
                }

                string column = reader.GetName(index);
                if (column == StringTable.CashFlowIdColumn())
                {
                    Id = reader.GetGuid(index);
                }
                else if (column == StringTable.CashFlowKindColumn())
                {
                    Kind = reader.GetInt32(index);
                }
                else if (column == StringTable.CashFlowRelatedIdColumn())
                {
                    RelatedId = reader.GetGuid(index);
                }
                else if (column == StringTable.CashFlowIncomeColumn())
                {
                    IsIncome = reader.GetBoolean(index);
                }
                else if (column == StringTable.CashFlowPaidColumn())
                {
                    IsPaid = reader.GetBoolean(index);
                }
                else if (column == StringTable.CashFlowAmountColumn())
                {
                    Amount = reader.GetDecimal(index);
                }
            }
        }

        /// <summary>
        /// Binds ownerId as a single Guid parameter and builds one CashFlow per row that is read.
        /// An empty result gives an empty list. Any exception, including one from a closed
        /// connection or a column type mismatch in the constructor, is rethrown as
        /// DataAccessException with the original as the inner exception.
        /// </summary>
        public static List<CashFlow> LoadByOwner(IDbConnection connection, Guid ownerId)
        {
            try
            {
                List<CashFlow> result = new List<CashFlow>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = BuildQuery();
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), ownerId, DbType.Guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new CashFlow(reader));
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.CashFlowLoadError(), ex);
            }
        }

        /// <summary>
        /// AppendLine ends each of the four query parts with Environment.NewLine, so the parts
        /// never run together on one line.
        /// </summary>
        private static string BuildQuery()
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.CashFlowQueryPart1());
            query.AppendLine(StringTable.CashFlowQueryPart2());
            query.AppendLine(StringTable.CashFlowQueryPart3());
            query.AppendLine(StringTable.CashFlowQueryPart4());
            return query.ToString();
        }
    }

    /// <summary>
    /// Caption and value pair. The value is a double, unlike the decimal amounts used by CashFlow
    /// and ReportRow.
    /// </summary>
    internal class StatementLine
    {
        public string Caption { get; set; }

        public double Value { get; set; }

        public StatementLine(string caption, double value)
        {
            Caption = caption;
            Value = value;
        }
    }

    internal class ReportRowList
    {
        /// <summary>
        /// Rows starts as an empty list, so the totals below return 0 instead of failing when
        /// nothing was added.
        /// </summary>
        public ReportRowList()
        {
            Rows = new List<ReportRow>();
        }

        public List<ReportRow> Rows { get; set; }

        /// <summary>
        /// Sums the amounts of every income row, whatever its kind or pair.
        /// </summary>
        public decimal IncomeTotal
        {
            get { return Rows.Where(row => row.IsIncome).Sum(row => row.Amount); }
        }

        /// <summary>
        /// Leaves out income rows of OperationKind 3 whose PairId is shared by exactly two rows.
        /// For example, a kind-3 income row of 100 and a kind-3 expense row of 100 sharing one
        /// PairId, plus an ordinary income row of 50, give IncomeTotal 150 and this total 50.
        /// Kind-3 rows must carry a PairId, because the lookup reads PairId.Value.
        /// </summary>
        public decimal IncomeTotalWithoutTransfers
        {
            get
            {
                Dictionary<Guid, int> pairCounts = CountByPair();
                return Rows.Where(row => row.IsIncome && (row.OperationKind != 3 || pairCounts[row.PairId.Value] != 2)).Sum(row => row.Amount);
            }
        }

        public decimal ExpenseTotal
        {
            get { return Rows.Where(row => !row.IsIncome).Sum(row => row.Amount); }
        }

        /// <summary>
        /// Mirror of IncomeTotalWithoutTransfers for non-income rows. A pair of three or more rows
        /// counts as not exactly two, so all of its rows stay in the sum.
        /// </summary>
        public decimal ExpenseTotalWithoutTransfers
        {
            get
            {
                Dictionary<Guid, int> pairCounts = CountByPair();
                return Rows.Where(row => !row.IsIncome && (row.OperationKind != 3 || pairCounts[row.PairId.Value] != 2)).Sum(row => row.Amount);
            }
        }

        /// <summary>
        /// Counts rows per PairId across all rows, whatever their kind or direction, and skips rows
        /// with no PairId. The dictionary is rebuilt on every call, so each access to the filtered
        /// totals rescans Rows twice.
        /// </summary>
        public Dictionary<Guid, int> CountByPair()
        {
            Dictionary<Guid, int> counts = new Dictionary<Guid, int>();
            foreach (ReportRow row in Rows)
            {
                if (!row.PairId.HasValue)
                {
                    continue;
                }

                if (counts.ContainsKey(row.PairId.Value))
                {
                    counts[row.PairId.Value] = counts[row.PairId.Value] + 1;
                }
                else
                {
                    counts.Add(row.PairId.Value, 1);
                }
            }

            return counts;
        }
    }

    /// <summary>
    /// Row of a report list. OperationKind and PairId together decide whether ReportRowList leaves
    /// the row out of the filtered totals.
    /// </summary>
    internal class ReportRow
    {
        public Guid Id { get; set; }

        public Guid ParentId { get; set; }

        public AccountingGroupsEnum Group { get; set; }

        public RecordHelper.ProcessStage Stage { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }

        public string DocumentNumber { get; set; }

        public string Comment { get; set; }

        public bool IsIncome { get; set; }

        public decimal Amount { get; set; }

        public DateTime Date { get; set; }

        public string Note { get; set; }

        public int OperationKind { get; set; }

        /// <summary>
        /// Null for rows that belong to no pair. CountByPair ignores such rows.
        /// </summary>
        public Guid? PairId { get; set; }
    }
}

#pragma warning restore format
