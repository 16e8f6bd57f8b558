/*
 * Computes inclusive day counts, builds payment line items from registry rows, spreads a payment
 * sum over those items, and turns the result into ledger movement rows. BuildAllocationList calls
 * BuildLineItems and sums the items' base amounts. When no row has Column45 null, it also calls
 * ComputeShares to give each item its percentage of that total. DistributeAmount then consumes a
 * sum group by group through ApplyPaymentToItem, and BuildEntriesUntil or BuildEntriesOnDate turn
 * the items into Movements rows with consecutive numbers. UpdateEntryInTransaction and
 * CreateNotification save linked claim and registry rows; the first does all its work inside one
 * transaction that is rolled back on failure.
 */
using System;
using Microsoft.VisualBasic;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Reporting;


namespace DataAccess
{

    public partial class AmountQueries
    {
        /// <summary>
        /// Counts days from dt1 to dt2 with both ends included, by stepping whole years, then whole
        /// months, then single days, and adding the length of each step. For example, dt1 = dt2
        /// skips the year and month loops, and the day loop adds 1. If dt2 is before dt1, the
        /// result is 0.
        /// </summary>
        public static int CountDaysBetween(DateTime dt1, DateTime dt2)
        {
            DateTime dttmp = dt1;
            int res = 0;

            // A year step that starts after February crosses the next year's February, so that
            // year's length is used. For example, 2019-03-10 to 2020-03-10 adds 366.
            while (DateTime.Compare(dttmp.AddYears(1), dt2) <= 0)
            {
                if (dttmp.Month > 2)
                    res += DaysInYear(dttmp.Year + 1);
                else
                    res += DaysInYear(dttmp.Year);
                dttmp = dttmp.AddYears(1);
            }

            // Adds the real length of each whole month left, so 31, 28 or 29 days depending on the
            // month stepped over.
            while (DateTime.Compare(dttmp.AddMonths(1), dt2) <= 0)
            {
                res += DateTime.DaysInMonth(dttmp.Year, dttmp.Month);
                dttmp = dttmp.AddMonths(1);
            }

            // After the month loop, a dttmp on the 1st means dt2 falls in dttmp's own month. If
            // dt2 is that month's last day, the full month is added at once. For example, Jan 1 to
            // Jan 31 gives 31, the same result the day loop would give.
            if (dttmp.Day == 1 & dt2.Day == DateTime.DaysInMonth(dttmp.Year, dttmp.Month))
            {
                res += DateTime.DaysInMonth(dttmp.Year, dttmp.Month);
            }
            else
                while (DateTime.Compare(dttmp.AddDays(1), dt2.AddDays(1)) <= 0)
                {
                    res += 1;
                    dttmp = dttmp.AddDays(1);
                }
            return res;
        }

        /// <summary>
        /// A year is a leap year exactly when its February has 29 days.
        /// </summary>
        public static int DaysInYear(int _year)
        {
            return (DateTime.DaysInMonth(_year, 2) == 29) ? 366 : 365;
        }


        /// <summary>
        /// Returns null when Column37 is empty. Otherwise it fills a fresh dataset keyed by
        /// ContractId and takes the first Registry row, so the fill is expected to yield at least
        /// one row.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRegistryRow LoadParentEntry(CreditorRegistryDataSet.CreditorRegistryRow RowAccount)
        {
            if (RowAccount.IsColumn37Null())
                return null;
            var tab = new CreditorRegistryDataSet();
            FillLogged(RowAccount.ContractId, tab, null, null);
            return tab.Registry[0];
        }

        /// <summary>
        /// Same pattern as LoadParentEntry, but it is gated on Column38 and keyed by AgentId.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRegistryRow LoadChildEntry(CreditorRegistryDataSet.CreditorRegistryRow RowAccount)
        {
            if (RowAccount.IsColumn38Null())
                return null;


            var orig = new CreditorRegistryDataSet();
            FillLogged(RowAccount.AgentId, orig, null, null);
            return orig.Registry[0];
        }

        /// <summary>
        /// Returns the date part of StartDate2, read from the row itself when soldToSuccessorOwner
        /// is set and from its parent entry otherwise. A null Title on the chosen row, or no parent
        /// at all, gives DateTime.MinValue as the "no date" value.
        /// </summary>
        public static DateTime GetEntryDate(CreditorRegistryDataSet.CreditorRegistryRow RowAccount, bool soldToSuccessorOwner)
        {  

            if (soldToSuccessorOwner)
            {
                if (RowAccount.IsTitleNull())
                {
                    return DateTime.MinValue;
                }
                else
                {
                    return RowAccount.StartDate2.Date;
                }
            }

            else
            {
                var CessionRow = LoadParentEntry(RowAccount);

                if (CessionRow != null && !CessionRow.IsTitleNull())
                {
                    return CessionRow.StartDate2.Date;
                }
                else
                {
                    return DateTime.MinValue;
                }
            }


        }

        /// <summary>
        /// Unlike GetEntryDate, a missing child entry or a null Title yields DateTime.MaxValue. In
        /// date comparisons, an absent child therefore counts as later than any real date.
        /// </summary>
        public static DateTime GetChildEntryDate(CreditorRegistryDataSet.CreditorRegistryRow RowAccount)
        {

            var OrigRow = LoadChildEntry(RowAccount); 
            if (OrigRow != null && !OrigRow.IsTitleNull())
            {
                return OrigRow.StartDate2.Date;
            }
            else
            {
                return DateTime.MaxValue;
            }


        }



        public static Boolean HasMatchingRule(Guid document_id, byte EntityType, byte DocumentSubType, string DocumentName = null)
        {
            // Resolves document_id to its active id and falls back to the given id when the lookup
            // returns Guid.Empty.
            var temp_document_id = ProcedureService.FindActiveId(document_id);
            if (temp_document_id == Guid.Empty)
                temp_document_id = document_id;
            foreach (var item in ReportBuilder.PresetTiers)
            {
                // Only tiers whose Rank equals EntityType and whose Weight equals DocumentSubType
                // can decide the result. If no tier decides, the method returns false.
                if (item.Rank == EntityType & item.Weight == DocumentSubType)
                {
                    // A Depth of -1 matches when the tier has no Owner or its Owner is the
                    // resolved id. If the owner differs, the loop falls through to the name check
                    // below.
                    if (item.Depth == -1)
                    {
                        if (item.Owner == Guid.Empty || item.Owner == temp_document_id)
                            return true;
                    }
                    // For EntityType 2 with a name, the first tier that reaches this point settles
                    // the result: true when the name contains the mask, ignoring case, and false
                    // otherwise. Later tiers are not examined.
                    if (EntityType == 2 & !String.IsNullOrEmpty(DocumentName))
                    {
                        return !DocumentName.IndexOf(StringTable.DocumentNameMask(), StringComparison.CurrentCultureIgnoreCase).Equals(-1);
                    }
                }
            }
            return false;

        }
        /// <summary>
        /// Turns active top-level rows (Ordinal null) into PercentageFee items, after first
        /// recomputing entry totals as of now. Rows that share a SupplierId produce a single item,
        /// and only rows with Rank 0 are kept.
        /// </summary>
        public static List<PercentageFee> BuildLineItems(CreditorRegistryDataSet p_tab)
        {
            var Config = new List<PercentageFee>();
            var operationCounter = 1;
            var tempAccountIds = new List<Guid>();

            LedgerRepository.ComputeEntryTotals(p_tab, DateAndTime.Now, Guid.Empty, false, false);

            foreach (var accountRow in p_tab.Registry)
            {
                // Rows with Ordinal set are sub-rows. They are read only to build their top-level
                // row's code label.
                if (accountRow.IsActive && accountRow.IsOrdinalNull())
                {
                    var accountNO = string.Empty;
                    if (!accountRow.IsColumn45Null())
                    {
                        var supplierId = accountRow.SupplierId;
                        // Only the first top-level row seen for each SupplierId is used. The id is
                        // recorded before the Rank check, so a later row with the same id is
                        // skipped even if this one is not added.
                        if (tempAccountIds.FindIndex(id => id == supplierId) != -1)
                            continue;
                        tempAccountIds.Add(supplierId);

                        // Builds the label from the codes of the sub-rows with this SupplierId,
                        // ordered by Count and joined with the literal separator. If there are no
                        // sub-rows, the label stays empty and falls back to the row's own
                        // CreditorCode below.
                        var ChildrensRows = p_tab.Registry.Where(r => r.IsOrdinalNull() == false && r.SupplierId == supplierId).OrderBy(r => r.Count).ToList();

                        foreach (var childrenRow in ChildrensRows)
                        {
                            if (!string.IsNullOrEmpty(accountNO))
                                accountNO += " и ";
                            accountNO += childrenRow.CreditorCode;
                        }
                    }
                    if (string.IsNullOrEmpty(accountNO))
                        accountNO = accountRow.CreditorCode;
                    byte NDSp = 0;
                    // Priority is read only when Column05 is present; otherwise 0 is used.
                    if (accountRow.IsColumn05Null() == false)
                    {
                        NDSp = accountRow.Priority;
                    }


                    DateTime _date;

                    // Status codes 11 through 15, both included, and rows without a Title take
                    // EndDate as the due date; all other rows take StartDate2.
                    if ((accountRow.StatusCode >= 11 & accountRow.StatusCode <= 15) || accountRow.IsTitleNull())
                        _date = accountRow.EndDate;
                    else
                        _date = accountRow.StartDate2;
                    var e1 = string.Empty;

                    // Phone2 is carried only by rows without Column45 that have Field19 set; all
                    // other items get an empty string.
                    if (accountRow.IsColumn45Null() && !accountRow.IsField19Null())
                    {
                        e1 = accountRow.Phone2;
                    }




                    var row = new PercentageFee(accountRow.Identifier, string.Format(StringTable.OperationTitleFormat(), accountNO, operationCounter), accountNO, accountRow.StatusCode, NDSp, _date, e1);
                    row.Precision = accountRow.Rank;
                    // operationCounter advances only for items actually added, so titles are
                    // numbered 1, 2, 3 without gaps. BaseAmount is Fee2 minus CreditLimit, so Fee2
                    // 150 and CreditLimit 50 give 100.
                    if (row.Precision == 0)
                    {
                        row.BaseAmount = decimal.Subtract(accountRow.Fee2, accountRow.CreditLimit);
                        operationCounter++;
                        Config.Add(row);
                    }
                }
            }
            return Config;
        }



        /// <summary>
        /// rest_sum always receives the sum of the items' BaseAmount. Percentage shares are filled
        /// in only when no registry row has Column45 null; otherwise Amount stays as BuildLineItems
        /// left it.
        /// </summary>
        public static List<PercentageFee> BuildAllocationList(CreditorRegistryDataSet p_tab, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal rest_sum)
        {
            bool IsЕстьПодЧети = p_tab.Registry.Any(r => r.IsColumn45Null());
            List<PercentageFee> Config = BuildLineItems(p_tab);
            rest_sum = Config.Sum(r => r.BaseAmount);
            if (!IsЕстьПодЧети)
                ComputeShares(ref Config, ref rest_sum);
            return Config;
        }


        public static void ComputeShares(ref List<PercentageFee> HTable, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal rest_sum)
        {

            // Divides the total by 100 through a double conversion, so each Amount below becomes a
            // percentage of the total. For example, a total of 200 and a BaseAmount of 50 give 50
            // / 2 = 25.
            decimal OST = new decimal(decimal.ToDouble(rest_sum) / 100);
            foreach (var Row in HTable)

            {
                // A zero or negative total sets every share to 0 instead of dividing. rest_sum
                // itself is not changed.
                if (decimal.Compare(OST, 0) > 0)
                {
                    Row.Amount = decimal.Divide(Row.BaseAmount, OST);
                }
                else
                    Row.Amount = 0;
            }

        }




        /// <summary>
        /// Spreads sum over the items group by group, grouping by the calendar day of DueDate.
        /// Groups are taken in the order their first item appears in the list, not sorted by date.
        /// sum is reduced as it is paid out, and items in groups reached after it hits zero get
        /// Total 0.
        /// </summary>
        public static void DistributeAmount(ref List<PercentageFee> HTable, ref decimal sum)
        {

            var HTableG = HTable.GroupBy(x => x.DueDate.Date).ToList();
            foreach (var HTabledateRows in HTableG)
            {
                if (decimal.Compare(sum, 0M) == 0)
                {


                    foreach (var Row in HTabledateRows)
                        Row.Total = 0;
                    continue;
                }

                // A single-item group takes as much of sum as its BaseAmount allows.
                if (HTabledateRows.Count() == 1)
                {
                    var singleRow = HTabledateRows.ElementAtOrDefault(0);
                    ApplyPaymentToItem(ref sum, ref singleRow);
                }
                else
                {
                    // If the group's combined base is below sum, every item is paid in full and
                    // the remainder moves on to the next group. A zero combined base also takes
                    // this path, which keeps the ratio below from dividing by zero.
                    decimal d23 = HTabledateRows.Sum(r => r.BaseAmount);
                    if (decimal.Compare(d23, sum) < 0)
                    {
                        foreach (var item in HTabledateRows)
                        {
                            var Row = item;
                            ApplyPaymentToItem(ref sum, ref Row);
                        }
                        continue;
                    }

                    // Otherwise sum is shared in proportion to each BaseAmount, rounded to 2
                    // decimals. For example, with sum 100 and bases 60 and 90, the ratio is
                    // 100/150, giving 40.00 and then 60.00, which leaves sum at 0.
                    decimal step_xar = decimal.Divide(sum, d23);
                    foreach (var item in HTabledateRows)
                    {
                        var Row = item;
                        decimal TempSum = Math.Round(decimal.Multiply(Row.BaseAmount, step_xar), 2);
                        sum = decimal.Subtract(sum, TempSum);

                        // If rounding takes more than is left, the excess is taken off this item's
                        // share and sum is clamped to 0.
                        if (decimal.Compare(sum, 0M) < 0)
                        {
                            TempSum = decimal.Add(TempSum, sum);
                            sum = 0;
                        }

                        // Pays the item from its own share, TempSum, not from the running sum,
                        // which was already reduced above.
                        ApplyPaymentToItem(ref TempSum, ref Row);
                    }
                }
            }

        }







        /// <summary>
        /// Pays min(sum, BaseAmount) into Total and takes that amount off sum. For example, sum 70
        /// and base 50 give Total 50 with sum 20 left; sum 30 gives Total 30 with sum 0. A negative
        /// sum goes straight into Total, and sum becomes 0.
        /// </summary>
        public static void ApplyPaymentToItem(ref decimal sum, ref PercentageFee Row)
        {


            if (decimal.Compare(sum, Row.BaseAmount) > 0)
            {
                sum = decimal.Subtract(sum, Row.BaseAmount);
                Row.Total = Row.BaseAmount;


            }
            else
                if (decimal.Compare(sum, Row.BaseAmount) == 0)
            {
                Row.Total = Row.BaseAmount;
                sum = 0;

            }
            else
                    if (decimal.Compare(sum, Row.BaseAmount) < 0)
            {
                Row.Total = sum;
                sum = 0;
            }

        }



        /// <summary>
        /// Creates one Movements row for each Rank-0 item due on or before until_date, whether or
        /// not anything was paid to it. Numbering starts from the next number for pay_date and the
        /// first item's SubjectId, clamped to at least 0. An empty list gives an empty dataset.
        /// </summary>
        public static CreditorRegistryDataSet BuildEntriesUntil(bool pay_part, List<PercentageFee> HTable, double NDSRate, DateTime pay_date, DateTime until_date, string main_doc_name)
        {
            CreditorRegistryDataSet tab = new CreditorRegistryDataSet();



            long ID;
            if (HTable.Count > 0)
            {
                ID = LedgerRepository.GetNextNumberForDate(pay_date, HTable[0].SubjectId, null);
                ID = Math.Max(0, ID);
            }
            else
            {
                ID = 0;
            }

            foreach (var HTableRow in HTable)
            {
                if (HTableRow.Precision == 0 && DateTime.Compare(HTableRow.DueDate, until_date) <= 0)
                {
                    var OperRow = LedgerRepository.CreateEntry(tab);
                    OperRow.AltId = HTableRow.SubjectId;
                    OperRow.Number = ID;
                    OperRow.ModifiedDate = until_date;
                    OperRow.CreatedDate = pay_date;


                    RecordHelper.SetRowValue(OperRow, StringTable.DescriptionColumn(), main_doc_name, RecordHelper.WriteMode.Replace);


                    // pay_part selects the distributed Total; otherwise Amount is the item's
                    // ComputePercentOf result for NDSRate, converted from double.
                    if (pay_part == true)
                        OperRow.Amount = HTableRow.Total;
                    else
                        OperRow.Amount = new decimal(HTableRow.ComputePercentOf(NDSRate));
                    // Balance records the full BaseAmount, not what remains after payment.
                    OperRow.Balance = HTableRow.BaseAmount;

                    tab.Movements.AddRow(OperRow);

                    // Numbers rise by one for each row actually created, so they are consecutive.
                    ID = ID + 1;

                }
            }


            return tab;
        }


        /// <summary>
        /// Same numbering as BuildEntriesUntil, but only items with a positive Total produce rows,
        /// and both dates are set to pay_date.
        /// </summary>
        public static CreditorRegistryDataSet BuildEntriesOnDate(bool pay_part, List<PercentageFee> HTable, double NDSRate, DateTime pay_date, string main_doc_name)
        {
            CreditorRegistryDataSet tab = new CreditorRegistryDataSet();



            long ID;
            if (HTable.Count > 0)
            {
                ID = LedgerRepository.GetNextNumberForDate(pay_date, HTable[0].SubjectId, null);
                ID = Math.Max(0, ID);
            }
            else
            {
                ID = 0;
            }

            foreach (var HTableRow in HTable)
            {
                if (decimal.Compare(HTableRow.Total, 0M) > 0)
                {
                    var OperRow = LedgerRepository.CreateEntry(tab);
                    OperRow.AltId = HTableRow.SubjectId;
                    OperRow.Number = ID;
                    OperRow.ModifiedDate = pay_date;
                    OperRow.CreatedDate = pay_date;

                    RecordHelper.SetRowValue(OperRow, StringTable.DescriptionColumn(), main_doc_name, RecordHelper.WriteMode.Replace);

                    if (pay_part == true)
                        OperRow.Amount = HTableRow.Total;
                    else
                        OperRow.Amount = new decimal(HTableRow.ComputePercentOf(NDSRate));

                    // Balance is what stays unpaid. For example, base 50 and Total 30 give 20.
                    OperRow.Balance = decimal.Subtract(HTableRow.BaseAmount, HTableRow.Total);


                    tab.Movements.AddRow(OperRow);

                    ID = ID + 1;
                }
            }


            return tab;
        }





        /// <summary>
        /// Runs inside one ReadCommitted transaction: it stamps ids onto the document's registry
        /// row, then links it to claim entries in the way chosen by the number of accounts and
        /// existing type-10 links. pay_id, main_id and main_guid are written back to the caller as
        /// soon as they are assigned, so they keep their new values even if the transaction later
        /// rolls back.
        /// </summary>
        public static void UpdateEntryInTransaction(CreditorRegistryDataSet.CreditorRegistryRow mainDoc, ref long pay_id, ref long main_id, ref System.Guid main_guid)
        {
            ClaimRegistryDataAccess TabOperAdapt = null;
            RegistryAdapter AccountMainAdapt = null;
            IDbTransaction dbTran = null;
            try
            {
                AccountMainAdapt = new RegistryAdapter(ref DbConnectionManager.Connection);
                TabOperAdapt = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
                // Both adapters are built on the shared connection. Every command used below is
                // given dbTran so that it runs inside this transaction.
                dbTran = AccountMainAdapt.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                AccountMainAdapt.DataAdapter.SelectCommand = AccountMainAdapt.CreateSelectByCreditorCommand();
                AccountMainAdapt.DataAdapter.SelectCommand.Transaction = dbTran;
                // The filter text is appended before the order text, so the query ends with its
                // condition followed by its ordering.
                AccountMainAdapt.DataAdapter.SelectCommand.CommandText += StringTable.RegistryQueryFilter();
                AccountMainAdapt.DataAdapter.SelectCommand.CommandText += StringTable.RegistryQueryOrder();
                DbAdapterHelper.AddValueParameter(AccountMainAdapt.DataAdapter.SelectCommand, StringTable.AccountParameter(), RecordHelper.ToDbValue(mainDoc.CreditorId));
                CreditorRegistryDataSet MainAccountTable = new CreditorRegistryDataSet();
                AccountMainAdapt.DataAdapter.Fill(MainAccountTable);
                var source_tab = new CreditorRegistryDataSet();
                CreditorRegistryDataSet.CreditorRow SourceRow;
                // The claim loaded for CreditorId supplies the record id and level that drive the
                // sequence numbers and the type-10 link lookup.
                DataSetLoader2.LoadDataSetInTransaction(mainDoc.CreditorId, source_tab, dbTran);
                SourceRow = source_tab.Claims[0];
                System.Guid Orig_Guid2 = SourceRow.RecordId;
                byte OrigDocType = SourceRow.Level;


                CreditorRegistryDataSet Orig_tab1 = new CreditorRegistryDataSet();
                DataSetLoader2.LinkEntriesByType(SourceRow.RecordId, (byte)10, SourceRow.Level, SourceRow.ContactId, Orig_tab1, false, dbTran);

                CreditorRegistryDataSet OrigAccountTable = new CreditorRegistryDataSet();

                FillLogged(mainDoc.Identifier, OrigAccountTable, dbTran, null);

                // The registry row is updated only when the document's own row exists. Zero ids
                // are replaced by newly generated sequence numbers.
                if (OrigAccountTable.Registry.RowCount > 0)
                {
                    CreditorRegistryDataSet.CreditorRegistryRow AccountOrigRow = OrigAccountTable.Registry[0];
                    if (pay_id == 0)
                        pay_id = NextSequenceWithType(Orig_Guid2, (byte)10, OrigDocType, System.Guid.Empty, dbTran);
                    if (main_id == 0)
                        main_id = NextSequence(Orig_Guid2, System.Guid.Empty, (byte)10, dbTran);


                    // A new grouping Guid is generated only for rows with Column45 set, and only
                    // when the caller did not pass one. Rows without Column45 keep their
                    // SupplierId.
                    if (!mainDoc.IsColumn45Null() && main_guid == System.Guid.Empty)
                        main_guid = System.Guid.NewGuid();
                    AccountOrigRow.Count = pay_id;
                    AccountOrigRow.Amount = main_id;
                    if (main_guid != System.Guid.Empty) AccountOrigRow.SupplierId = main_guid;

                    AccountMainAdapt.DataAdapter.UpdateCommand.Transaction = dbTran;
                    AccountMainAdapt.DataAdapter.Update(OrigAccountTable);
                }

                // Exactly one account row selects the first branch; zero or several account rows
                // take the else branch.
                if (MainAccountTable.Registry.RowCount == 1)
                {
                    // With no existing type-10 link, the queue update command runs with document
                    // type 10 and the account id.
                    if (Orig_tab1.Claims.RowCount == 0)
                    {
                        TabOperAdapt.UpdateQueueCommand.Transaction = dbTran;
                        DbAdapterHelper.AddValueParameter(TabOperAdapt.UpdateQueueCommand, StringTable.DocumentTypeParameter(), RecordHelper.ToDbValue(10));
                        DbAdapterHelper.AddValueParameter(TabOperAdapt.UpdateQueueCommand, StringTable.AccountParameter(), RecordHelper.ToDbValue(mainDoc.CreditorId));
                        TabOperAdapt.UpdateQueueCommand.ExecuteNonQuery();
                    }
                    else
                    {
                        // With an existing link, the document is attached to that link's entry and
                        // the source claim is saved with totals.
                        var Orig_rowChild2 = Orig_tab1.Claims[0];
                        ExecuteEntityLinkUpdate(AccountMainAdapt, dbTran, mainDoc.Identifier, Orig_rowChild2.EntryId);

                        var sList = new List<CreditorRegistryDataSet.CreditorRow>();
                        sList.Add(SourceRow);

                        decimal total1 = 0;
                        decimal total2 = 0;
                        DataSetLoader2.SaveEntriesWithTotals(sList, Orig_rowChild2.IsActive, dbTran, false, ref total1, ref total2);

                    }
                }
                else
                {
                    if (Orig_tab1.Claims.RowCount == 0)
                    {
                        var tab1 = new CreditorRegistryDataSet();
                        TabOperAdapt.DataAdapter.SelectCommand = TabOperAdapt.SelectAllByRegistryCommand;
                        TabOperAdapt.DataAdapter.SelectCommand.Transaction = dbTran;
                        DbAdapterHelper.AddValueParameter(TabOperAdapt.DataAdapter.SelectCommand, StringTable.AccountParameter(), RecordHelper.ToDbValue(mainDoc.CreditorId));

                        TabOperAdapt.DataAdapter.Fill(tab1);
                        CreditorRegistryDataSet source_tab3 = new CreditorRegistryDataSet();


                        ((AdapterBase)TabOperAdapt).InsertCommand.Transaction = dbTran;
                        TabOperAdapt.UpdateIsRootCommand.Transaction = dbTran;
                        TabOperAdapt.UpdatePrevCommand.Transaction = dbTran;

                        // With no existing link, the account's claims are loaded, and each root
                        // row's chain is copied into source_tab3.
                        DataRow[] rows = tab1.Claims.Select(StringTable.RootRowsFilter());

                        for (int i = 0, loopTo = rows.Length - 1; i <= loopTo; i++)
                        {
                            SourceRow = (CreditorRegistryDataSet.CreditorRow)rows[i];
                            Dictionary<System.Guid, System.Guid> ParentGuidMain = null;

                            ProcedureService.InsertChainLinks(TabOperAdapt, tab1, source_tab3, SourceRow, SourceRow.RecordId, System.Guid.Empty, dbTran, (byte)10, (byte)0, ref ParentGuidMain);



                        }

                        // Each row added by the chain copy is then linked to the document through
                        // its OwnerId.
                        rows = source_tab3.Claims.Select(StringTable.AddedRowsFilter());
                        foreach (DataRow row1 in rows)
                        {
                            SourceRow = (CreditorRegistryDataSet.CreditorRow)row1;
                            ExecuteEntityLinkUpdate(AccountMainAdapt, dbTran, mainDoc.Identifier, SourceRow.OwnerId);
                        }
                    }
                    else
                    {
                        var Orig_rowChild2 = Orig_tab1.Claims[0];
                        ExecuteEntityLinkUpdate(AccountMainAdapt, dbTran, mainDoc.Identifier, Orig_rowChild2.EntryId);

                    }
                }
                // Commit happens only after every branch succeeds. Any exception rolls back and is
                // rethrown as DataAccessException, with the original as the inner exception.
                dbTran.Commit();
            }
            catch (Exception ex)
            {
                var e1 = ex;
                if (dbTran != null)
                    dbTran.Rollback();
                throw new DataAccessException(StringTable.SavingFailedMessage(), e1);
            }
        }



        /// <summary>
        /// Creates or reuses a level-1 claim for guid1 and adds a registry row for accountRow's
        /// outstanding amount. It then appends a note to the claim's Signature and to the original
        /// row's City2 and saves both. It returns true on success; any failure is rethrown wrapped
        /// in an Exception, so false is never returned.
        /// </summary>
        public static bool CreateNotification(CreditorRegistryDataSet.CreditorRegistryRow accountRow, System.Guid guid1, QueryResult.ProcessingOptions options, string VatRateText, string opNameSW, ref long idPay, ref long idMain, ref System.Guid pay_guid)
        {
            var filter = new ActiveItemFilter();
            filter.Item = accountRow;
            bool status = false;


            // The label is built from the manager name of the first procedure loaded for guid1.
            string AccountNO = DebtorRepository2.GetManagerName(ProcedureService.LoadByIdentifier(guid1).Procedures[0].ManagerId, true, (ManagerDataSet)null, false, (IDbTransaction)null);
            string label = String.Format(StringTable.LabelFormat(), StringTable.LabelPrefix(), AccountNO);
            {
                CreditorRegistryDataSet tab1;

                try
                {
                    tab1 = new CreditorRegistryDataSet();
                    DataSetLoader2.LinkEntriesByType(guid1, accountRow.StatusCode, (byte)1, accountRow.ContactId, tab1, false, (IDbTransaction)null);
                    var tab_to = new CreditorRegistryDataSet();
                    CreditorRegistryDataSet.CreditorRow row2;
                    if (tab1.Claims.RowCount > 0)
                    {
                        row2 = tab1.Claims[0];
                        // A claim that is already preferred is copied, given a new number and
                        // saved. It is then reloaded, so row2 reflects the stored state.
                        if (row2.IsPreferred)
                        {
                            var tab2 = new CreditorRegistryDataSet();
                            tab2.Claims.ImportRow(row2);
                            row2.Number = DataSetLoader2.GetNextNumber(row2.RecordId, row2.Kind, row2.Level, System.Guid.Empty, (IDbTransaction)null);
                            DataSetLoader2.SaveEntry(row2, tab2.Claims[0], true, tab1);
                            tab1.Clear();
                            DataSetLoader2.LinkEntriesByType(guid1, accountRow.StatusCode, (byte)1, accountRow.ContactId, tab1, false, (IDbTransaction)null);
                            row2 = tab1.Claims[0];
                        }
                    }

                    else
                    {
                        // With no existing claim, a new one is built with the entry date parsed
                        // from opNameSW as a short date and the next number for guid1.
                        row2 = DataSetLoader2.CreateEntry(tab_to);
                        row2.Sequence = accountRow.Sequence;
                        row2.ContactId = accountRow.ContactId;
                        row2.EntryDate = CommonHelpers.ParseDate(opNameSW, CommonHelpers.DateMode.Short);
                        row2.Number = DataSetLoader2.GetNextNumber(guid1, accountRow.StatusCode, (byte)1, System.Guid.Empty, (IDbTransaction)null);
                        row2.Kind = accountRow.StatusCode;
                        row2.Level = (byte)1;
                        row2.RecordId = guid1;
                        tab_to.Claims.AddRow(row2);
                    }
                    CreditorRegistryDataSet.CreditorRegistryRow DocType2Row = CreateNewItem(tab_to);
                    CopyItemFields(accountRow, DocType2Row);
                    DocType2Row.CreditorId = row2.EntryId;
                    // Fee2 becomes what is still owed: the original Fee2 minus the current ledger
                    // balance of accountRow.
                    DocType2Row.Fee2 = decimal.Subtract(accountRow.Fee2, LedgerRepository.GetBalance(accountRow.Identifier, DateTime.Now, accountRow.ProfileId, true));
                    DocType2Row.Phone = String.Format(StringTable.PaybackFormat(), accountRow.Phone, VatRateText);
                    DocType2Row.StartDate2 = CommonHelpers.ParseDate(opNameSW, CommonHelpers.DateMode.Short);

                    // A zero idPay gets a new sequence number, and a zero idMain falls back to
                    // accountRow.Amount. A Guid is created only for rows with Column45 set and
                    // only when pay_guid is empty.
                    if (idPay == 0)
                        idPay = NextSequenceWithType(guid1, row2.Kind, row2.Level, System.Guid.Empty, (IDbTransaction)null);

                    if (idMain == 0)
                        idMain = accountRow.Amount;
                    if (!accountRow.IsColumn45Null() && pay_guid == System.Guid.Empty)
                        pay_guid = System.Guid.NewGuid();

                    DocType2Row.Count = idPay;
                    DocType2Row.Amount = idMain;

                    if (pay_guid != System.Guid.Empty)
                        DocType2Row.SupplierId = pay_guid;

                    tab_to.Registry.AddRow(DocType2Row);

                    SaveAndReturnId(tab_to, StringTable.SaveOperationName(), (IDbTransaction)null);

                    // The number is read before tab1 is cleared and refilled below.
                    long entryNumber = row2.Number;
                    tab1.Clear();
                    DataSetLoader2.LinkEntriesByType(guid1, accountRow.StatusCode, (byte)1, accountRow.ContactId, tab1, true, (IDbTransaction)null);
                    // Takes the first claim that is not deleted. First throws when there is none,
                    // and the catch block wraps that error.
                    var claimRow = tab1.Claims.First(r => r.RowState != DataRowState.Deleted);

                    string kindText = StringTable.PaymentKindText();
                    bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(ProcedureService.LoadByIdentifier(guid1).Procedures[0].DebtorId, (IDbTransaction)null);
                    // Status code 3 uses the debtor-specific text only when the procedure's debtor
                    // is the default one.
                    if (hasDefaultDebtor && accountRow.StatusCode == 3)
                        kindText = StringTable.PaymentKindTextForDebtor();

                    string note = String.Format(StringTable.NoteFormat(), entryNumber, kindText, VatRateText, label);
                    // The note is appended only if Signature does not already contain it, so
                    // repeated calls do not add it twice. A separator goes in front only when
                    // Signature already has text.
                    if (string.IsNullOrEmpty(claimRow.Signature) || !claimRow.Signature.Contains(note))
                    {
                        if (!Information.IsDBNull(claimRow.Signature) && !string.IsNullOrEmpty(claimRow.Signature))
                            note = StringTable.LocalText487() + note;
                        claimRow.Signature = claimRow.Signature + note;
                    }

                    LoadByOwner(claimRow.EntryId, tab1, (IDbTransaction)null);
                    bool hasPending = tab1.Registry.Any(filter.IsPendingItem);
                    bool hasOtherPending = tab1.Registry.ToList().Exists(filter.IsOtherPendingItem);
                    // The claim is marked preferred only when Column15 is set, the claim has
                    // registry rows, and neither pending filter matches any of them.
                    if (!claimRow.IsColumn15Null() && tab1.Registry.RowCount > 0 && !hasPending && !hasOtherPending)
                        claimRow.IsPreferred = true;

                    ChangeTracker.ApplyOptions(claimRow, options, false, options);
                    DataSetLoader2.SaveEntry(claimRow, tab1.Claims[0], false, tab1);



                    CreditorRegistryDataSet main_tab = new CreditorRegistryDataSet();

                    FillLogged(accountRow.Identifier, main_tab, (IDbTransaction)null, (IDbConnection)null);


                    // The original registry row is reloaded so that the note is appended to its
                    // stored City2, not to the in-memory accountRow.
                    var row_main = main_tab.Registry[0];


                    row_main.CreditorId = accountRow.CreditorId;

                    // A separator is added only when City2 already has text.
                    if (!Information.IsDBNull(row_main.City2) && !string.IsNullOrEmpty(row_main.City2))
                        row_main.City2 = row_main.City2 + StringTable.LocalText487();

                    if (hasDefaultDebtor && accountRow.StatusCode == 3)
                        kindText = StringTable.BalanceKindTextForDebtor();
                    else
                        kindText = StringTable.BalanceKindText();

                    row_main.City2 = row_main.City2 + String.Format(StringTable.NoteFormat(), DocType2Row.Count, kindText, VatRateText, label);

                    RecordHelper.SetRowValue(row_main, StringTable.CachedString773(), StringTable.OperationNamePrefix(), RecordHelper.WriteMode.Append);

                    SaveDemandChanges(row_main, main_tab.Registry[0], false, main_tab, (IDbTransaction)null, true);

                    status = true;
                }
                catch (Exception ex)
                {
                    Exception ex1 = ex;
                    throw new Exception(StringTable.NotSavedMessage(), ex1);
                }
            }


            return status;


        }
    }
}
