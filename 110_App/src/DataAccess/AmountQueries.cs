/*
 * Static loaders that fill CreditorRegistryDataSet instances through CreditorRegistryAdapter,
 * using either the shared DbConnectionManager.Connection or a connection the caller passes in.
 * Most loaders follow the same path: pick a select command from the adapter, bind an id with
 * DbAdapterHelper.AddValueParameter, fill the dataset, and on failure record the error with
 * ProjectData.SetProjectError and rethrow it wrapped in a DataAccessException. FillByCode is the
 * composite path. It fills rows through FillFiltered or NumberRows, then can compute amounts with
 * LoadWithRestDate, sets modification dates with SetLatestDates, formats bank details, and builds
 * status and mark texts. FillLogged and FillFiltered begin a ReadCommitted transaction when they
 * need their own, commit it on success and roll back the one in use on failure.
 */
using AmaCore;
using DataSync;
using CreditorRegistry;
using App.Data4;
using App.Resources;
using App.Data2;
using AppointmentSync;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Declension;
using log4net;

namespace DataAccess
{

    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class AmountQueries
    {
        public const int MaxBatchSize = 100;
        public const int BatchSize = 10;
        public const int HalfBatchSize = 50;

        public const int ModeNone = 0;
        public const int ModeFirst = 1;
        public const int ModeSecond = 2;
        public const int ModeThird = 3;
        public const int ModeFourth = 4;

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(AmountQueries));
        private static ILog log2 = LogFactory.GetLogger();

        public AmountQueries()
        {
        }

        /// <summary>
        /// Returns a new dataset holding every row produced by the adapter's select-all command on
        /// the shared connection.
        /// </summary>
        public static CreditorRegistryDataSet LoadAll()
        {
            try
            {
                var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
                var retval = new CreditorRegistryDataSet();
                supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectAllCommand();
                supplierMonitorExportAdapter.Adapter.Fill(retval);
                return retval;
            }
            catch (Exception ex)
            {
                // SetProjectError records the exception in the Visual Basic runtime error state
                // before it is rethrown wrapped, so the caller only ever sees a
                // DataAccessException with the original as its inner exception.
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadCreditorsError(), e);
            }
        }

        /// <summary>
        /// A null con falls back to the shared connection. When excludeRejected is true, the
        /// adapter's active-by-id command is used instead of the plain by-id command. Both commands
        /// take the id under the parameter name from StringTable.LocalText649.
        /// </summary>
        public static CreditorRegistryDataSet LoadByIdFiltered(Guid id, bool excludeRejected = false, IDbConnection con = null)
        {
            try
            {
                if (con == null)
                {
                    con = DbConnectionManager.Connection;
                }
                var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref con);
                var retval = new CreditorRegistryDataSet();
                if (excludeRejected)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectActiveByIdCommand();
                }
                else
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectByIdCommand();
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                supplierMonitorExportAdapter.Adapter.Fill(retval);
                return retval;
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadCreditorsByIdError(), e);
            }
        }

        /// <summary>
        /// Returns a List&lt;Guid&gt; typed as object, with one Guid per row read from the first
        /// column. It is empty when the command yields no rows. The adapter is built before the
        /// try, so a failure while building it is not wrapped in DataAccessException.
        /// </summary>
        public static object GetIds(Guid id, IDbTransaction transaction = null)
        {
            List<Guid> result = new List<Guid>();
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            try
            {
                var cmd = supplierMonitorExportAdapter.CreateIdListCommand(id);
                // The transaction is attached only when one is given, so the command otherwise
                // runs outside any transaction on the shared connection.
                if (transaction != null)
                {
                    cmd.Transaction = transaction;
                }
                using (cmd)
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // GetGuid(0) throws if the first column is not a Guid. That error
                            // surfaces as the DataAccessException below.
                            result.Add(reader.GetGuid(0));
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadCreditorIdsError(), e);
            }
        }

        /// <summary>
        /// Every call logs a warning formatted with the class name. The adapter's default
        /// SelectCommand is used unchanged, bound to the creditor id, and rows are filled into the
        /// caller's dataset rather than a new one. LoadFirst depends on this method.
        /// </summary>
        public static void FillLogged(Guid id, CreditorRegistryDataSet dataset, IDbTransaction transaction = null, IDbConnection con = null)
        {
            log2.WarnFormat(StringTable.ObsoleteMethodWarning(), typeof(AmountQueries).Name);
            if (con == null)
            {
                con = DbConnectionManager.Connection;
            }
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref con);
            // A ReadCommitted transaction is started only when the caller supplies none. This
            // happens outside the try, so a failure to begin it is not wrapped.
            var tran = (transaction == null) ? con.BeginTransaction(IsolationLevel.ReadCommitted) : transaction;
            try
            {
                supplierMonitorExportAdapter.Transaction = tran;
                // Both the adapter and its select command get the transaction, because a command
                // on a connection with an open transaction must carry that transaction to execute.
                supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = tran;
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(id));
                supplierMonitorExportAdapter.Adapter.Fill(dataset);
                // Commit happens only for a transaction this method began. A caller-supplied
                // transaction is left for the caller to commit.
                if (transaction == null)
                {
                    tran.Commit();
                }

            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                // Rollback is applied to whichever transaction is in use, including one the caller
                // passed in.
                tran.Rollback();
                throw new DataAccessException(StringTable.LoadCreditorsError(), e);
            }
        }

        /// <summary>
        /// Uses the adapter's default select command bound to the creditor id, with no transaction.
        /// A null con falls back to the shared connection.
        /// </summary>
        public static CreditorRegistryDataSet LoadByConnection(IDbConnection con, Guid id)
        {
            try
            {
                if (con == null)
                {
                    con = DbConnectionManager.Connection;
                }
                var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref con);
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(id));
                var retval = new CreditorRegistryDataSet();
                supplierMonitorExportAdapter.Adapter.Fill(retval);
                return retval;
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadCreditorsError(), e);
            }
        }

        /// <summary>
        /// Fills a fresh dataset through FillLogged, so the warning is logged and the same
        /// transaction rules apply. Returns the first Creditors row, or null when no rows came
        /// back.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRegistryRow LoadFirst(Guid id, IDbTransaction transaction = null)
        {
            var d = new CreditorRegistryDataSet();
            FillLogged(id, d, transaction, null);
            if (d.Creditors.RowCount > 0)
            {
                return d.Creditors[0];
            }
            return null;
        }

        /// <summary>
        /// Appends to the caller's dataset the rows matched by the by-link command for the given
        /// id. The transaction is optional.
        /// </summary>
        public static void FillByKey(Guid id, CreditorRegistryDataSet dataset, IDbTransaction transaction = null)
        {
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            try
            {
                supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectByLinkCommand();
                if (transaction != null)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.LinkIdParameter(), RecordHelper.ToDbValue(id));
                supplierMonitorExportAdapter.Adapter.Fill(dataset);
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadCreditorsError(), e);
            }
        }

        /// <summary>
        /// Returns a new dataset filled by the summary command for the given id. It is wrapped in
        /// its own LoadSummaryError message.
        /// </summary>
        public static CreditorRegistryDataSet LoadSummary(Guid id, IDbTransaction transaction = null)
        {
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            try
            {
                var retval = new CreditorRegistryDataSet();
                supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectSummaryCommand();
                if (transaction != null)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.SummaryIdParameter(), RecordHelper.ToDbValue(id));
                supplierMonitorExportAdapter.Adapter.Fill(retval);
                return retval;
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadSummaryError(), e);
            }
        }

        /// <summary>
        /// Builds the SQL text step by step before filling: a command choice, then an optional
        /// NotRejectedCondition, then the rewritten filter clause, then an order-by suffix. The
        /// order-by text is appended last. The method always begins its own ReadCommitted
        /// transaction on the shared connection, and any LoadRecord lookups below run in it.
        /// </summary>
        public static void FillFiltered(Guid id, byte reqTable, byte tableType, CreditorRegistryDataSet dataset, bool ItemsDataTableOnly = false,
            QueryBuilder SupplierFilterParameters = null)
        {
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            var tran = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                supplierMonitorExportAdapter.Transaction = tran;
                IDbCommand idbCommand;
                // The byte reqTable widens to int for Contains. For example, reqTable 10 with
                // tableType 3 selects the grouped command, while reqTable 10 with tableType 0
                // falls through to the filtered command.
                var flag2 = new List<int> {
                    3,
                    10,
                    43,
                    44,
                    50
                }.Contains(reqTable) && tableType == 3;
                if(flag2)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectGroupedCommand();
                } else if(reqTable == 2 && SupplierFilterParameters == null)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectUnfilteredCommand();
                } else
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectFilteredCommand();
                }
                supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = tran;
                // When ItemsDataTableOnly is false, the NotRejectedCondition text is added, and
                // later every row is renumbered.
                bool flag3 = !ItemsDataTableOnly;
                if (flag3)
                {
                    var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;
                    idbCommand = cmd;
                    cmd.CommandText = idbCommand.CommandText + StringTable.NotRejectedCondition();
                }
                if (SupplierFilterParameters != null)
                {
                    // Three Replace passes rewrite the builder's WhereClause. The result is
                    // appended only if something remains once FilterKeyword is removed and the
                    // text is trimmed. A clause holding nothing but that keyword therefore adds no
                    // text. Filter values are bound as parameters further down, not concatenated.
                    string s = SupplierFilterParameters.WhereClause.Replace(StringTable.FilterPrefix(), StringTable.FilterPrefixReplacement()).Replace(StringTable.FilterAlias(), StringTable.FilterAliasReplacement()).Replace(StringTable.FilterSuffix(), StringTable.EmptyText());
                    if (s.Replace(StringTable.FilterKeyword(), StringTable.EmptyText()).Trim().Length > 0)
                    {
                        var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;                        
                        idbCommand = cmd;
                        cmd.CommandText = idbCommand.CommandText + StringTable.CachedString772() + s;
                    }
                }
                // Tables below 11 are ordered by number, and the rest by name. For example, 10
                // uses OrderByNumber and 11 uses OrderByName.
                if(reqTable < 11)
                {
                    var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;
                    idbCommand = cmd;
                    cmd.CommandText = idbCommand.CommandText + StringTable.OrderByNumber();
                } else
                {
                    var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;
                    idbCommand = cmd;
                    cmd.CommandText = idbCommand.CommandText + StringTable.OrderByName();
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.TableParameter(), RecordHelper.ToDbValue(reqTable));
                // The grouped command gets no table-type parameter, which matches the flag2 case
                // above.
                if(!flag2)
                {
                    DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.TableTypeParameter(), RecordHelper.ToDbValue(tableType));
                }
                if(SupplierFilterParameters != null)
                {
                    // Each filter parameter is copied by name and value into the command, so the
                    // names in the rewritten clause must match the builder's parameter names.
                    foreach(IDbDataParameter dataParameter in SupplierFilterParameters.Parameters)
                    {
                        DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, dataParameter.ParameterName, RecordHelper.ToDbValue(dataParameter.Value));
                    }
                }
                supplierMonitorExportAdapter.Adapter.Fill(dataset);
                bool flag4 = !ItemsDataTableOnly;
                if (flag4)
                {
                    // Count is set to 1..n across every row in dataset.Creditors, in table order.
                    // This includes rows that were already in the caller's dataset before this
                    // fill. Three rows get 1, 2 and 3.
                    long num = 1L;
                    foreach (var row in dataset.Creditors)
                    {
                        row.Count = num;
                        num += 1L;
                    }
                }
                if (tableType == 3)
                {
                    foreach (var row in dataset.Creditors)
                    {
                        // Rows where Column45 or Group is null are skipped. For each remaining
                        // row, LoadRecord runs in the same transaction, and its CreditorCode
                        // values replace the row's CreditorCode.
                        bool isMarkedAsRejected = row.IsColumn45Null() || row.IsGroupNull();
                        if (!isMarkedAsRejected)
                        {
                            var unfilteredContrarctorsDataset = LoadRecord(row.SupplierId, tran);
                            if (unfilteredContrarctorsDataset.Creditors.RowCount > 0)
                            {
                                string text = string.Empty;
                                foreach (var exhibit in unfilteredContrarctorsDataset.Creditors)
                                {
                                    // A separator is added only once text is non-empty. For codes
                                    // A and B this yields A, then ListSeparator, then B. An empty
                                    // first code adds no leading separator.
                                    if (!string.IsNullOrEmpty(text))
                                    {
                                        text += StringTable.ListSeparator();
                                    }
                                    text += exhibit.CreditorCode;
                                }
                                row.CreditorCode = text;
                            }
                        }
                    }
                }
                // The commit comes after all LoadRecord calls. A failure in any of them rolls back
                // the whole read.
                tran.Commit();
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                tran.Rollback();
                throw new DataAccessException(StringTable.LoadCreditorsError(), e);
            }
        }

        /// <summary>
        /// Only rows with IsLocked set are changed. Their Region, City, Country2, Description2 and
        /// Comment fields become the bank fields of a BankDetailsInfo, and its ToString result is
        /// stored in Website2. Other rows keep their Website2.
        /// </summary>
        public static void ApplyBankDetails(CreditorRegistryDataSet AttachmentsDataset)
        {
            foreach (var ma in AttachmentsDataset.Creditors)
            {
                if (ma.IsLocked)
                {
                    BankDetailsInfo bankDetailsInfo = new BankDetailsInfo
                    {
                        Name = ma.Region,
                        BIK = ma.City,
                        Branch = ma.Country2,
                        PaymentAccount = ma.Description2,
                        CorrespondentAccount = ma.Comment
                    };
                    ma.Website2 = bankDetailsInfo.ToString();
                }
            }
        }

        /// <summary>
        /// tableType 11 to 15 fills through FillFiltered with tableType 0, so the grouped command
        /// and its parameter rules never apply and rows are ordered by name. Any other value,
        /// including the default 0, runs NumberRows once for each of 11 to 15, and each run appends
        /// to the same dataset.
        /// </summary>
        public static void FillByCode(Guid id, CreditorRegistryDataSet dataset, byte tableType = 0, bool calculateAmounts = true, bool rd = true)
        {
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            try
            {                
                if (tableType == 0)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectItemsCommand();
                }
                else
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectItemsByTableCommand();
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                if (tableType > 0)
                {
                    DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.TableParameter(), RecordHelper.ToDbValue(tableType));
                }
                switch (tableType)
                {
                    case 11:
                        FillFiltered(id, 11, 0, dataset);
                        break;
                    case 12:
                        FillFiltered(id, 12, 0, dataset);
                        break;
                    case 13:
                        FillFiltered(id, 13, 0, dataset);
                        break;
                    case 14:
                        FillFiltered(id, 14, 0, dataset);
                        break;
                    case 15:
                        FillFiltered(id, 15, 0, dataset);
                        break;
                    default:
                        NumberRows(ref dataset, 11, id);
                        NumberRows(ref dataset, 12, id);
                        NumberRows(ref dataset, 13, id);
                        NumberRows(ref dataset, 14, id);
                        NumberRows(ref dataset, 15, id);
                        break;
                }
                // LoadWithRestDate is passed DateTime.MaxValue, so every ledger entry created
                // before that moment counts toward the amounts.
                if (calculateAmounts)
                {
                    LoadWithRestDate(dataset, id, DateTime.MaxValue);
                }
                // SetLatestDates and ApplyBankDetails run even when calculateAmounts is false.
                SetLatestDates(dataset, id);
                ApplyBankDetails(dataset);
                foreach (var row in dataset.Creditors)
                {
                    // StatusText holds the nominative form of StatusCode as produced by
                    // TextUtils.DeclineCompoundNumber.
                    var tmp = TextUtils.DeclineCompoundNumber(row.StatusCode, 0, false, Padezh.Nominative);
                    row.StatusText = tmp;

                    // Address2 is built as a list of marks. The owner mark appears when Column53
                    // is non-null and OwnerId is not Guid.Empty. The verified mark appears when
                    // IsVerified2 is set and CountRecords finds records. LocalText494 appears for
                    // default rows. MarkSeparator goes only between marks, so an owner row that is
                    // also default gets the OwnerMark, then MarkSeparator, then LocalText494.
                    row.Address2 =row.IsColumn53Null() || row.OwnerId == Guid.Empty ? string.Empty : StringTable.OwnerMark();
                    // Because && short-circuits, CountRecords is called only for rows with
                    // IsVerified2 set.
                    if (row.IsVerified2 && CountRecords(row.Identifier) > 0)
                    {
                        if (!string.IsNullOrEmpty(row.Address2))
                        {
                            row.Address2 = row.Address2 + StringTable.MarkSeparator();
                        }
                        row.Address2 = row.Address2 + StringTable.VerifiedMark();
                    }
                    if (row.IsDefault)
                    {
                        if (!string.IsNullOrEmpty(row.Address2))
                        {
                            row.Address2 = row.Address2 + StringTable.MarkSeparator();
                        }
                        row.Address2 = row.Address2 + StringTable.LocalText494();
                    }

                }

            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadItemsError(), e);
            }
        }

        /// <summary>
        /// Passes the same dataset to LedgerRepository.FillInTransactionLazy and then groups its
        /// CreditorEntries by RegistryId. Each Creditors row whose Identifier matches a group with
        /// at least one non-deleted entry gets the latest ModifiedDate among those entries. Rows
        /// without such entries keep their current date.
        /// </summary>
        private static void SetLatestDates(CreditorRegistryDataSet dataset, Guid id)
        {
            try
            {
                LedgerRepository.FillInTransactionLazy(id, dataset, null);
                var source = dataset.CreditorEntries.Cast<CreditorRegistryDataSet.CreditorRow2>().Select<CreditorRegistryDataSet.CreditorRow2, CreditorRegistryDataSet.CreditorRow2>(r => r);
                List<CreditorRegistryDataSet.CreditorRow2> result = source.ToList<CreditorRegistryDataSet.CreditorRow2>();
                var list = result.GroupBy(r => r.RegistryId).Cast<IGrouping<Guid, CreditorRegistryDataSet.CreditorRow2>>().ToList<IGrouping<Guid, CreditorRegistryDataSet.CreditorRow2>>();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow itemRow in dataset.Creditors)
                {
                    var tmp = itemRow;
                    IGrouping<Guid, CreditorRegistryDataSet.CreditorRow2> grouping = list.FirstOrDefault(l => l.Key == tmp.Identifier);
                    if (grouping != null)
                    {
                        // Deleted entries are excluded because reading a field of a deleted
                        // DataRow throws. The Any check also keeps Max from running on an empty
                        // sequence, which would throw InvalidOperationException.
                        if (grouping.Any(l => l.RowState != DataRowState.Deleted))
                        {
                            IEnumerable<CreditorRegistryDataSet.CreditorRow2> source2 = grouping.Where(l => l.RowState != DataRowState.Deleted);
                            DateTime modificationDate = source2.Max(l => l.ModifiedDate);
                            itemRow.ModifiedDate = modificationDate;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.UpdateDatesError(), e);
            }
        }

        /// <summary>
        /// Does nothing when the dataset has no Creditors rows. Otherwise it loads ledger entries
        /// into a separate dataset and sets activity flags on them. It then derives amounts and
        /// percentages for each Creditors row, counting only entries created strictly before date.
        /// The ledger and flag loads sit outside the try, so their failures are not wrapped.
        /// </summary>
        public static void LoadWithRestDate(CreditorRegistryDataSet dataset, Guid id, DateTime date)
        {
            if (dataset.Creditors.Any<CreditorRegistryDataSet.CreditorRegistryRow>())
            {
                var ledger = new CreditorRegistryDataSet();
                LedgerRepository.FillInTransactionLazy(id, ledger, null);
                Dictionary<Guid, bool> dictionary = AccountRepository2.LoadFlags(id);
                foreach (var entry in ledger.CreditorEntries)
                {
                    // Entries with no ParentId are always active. Entries whose ParentId2 is a key
                    // in the flags dictionary take that flag. Any other entry keeps the IsActive
                    // value it was loaded with.
                    if (entry.IsParentIdNull())
                    {
                        entry.IsActive = true;
                    }
                    else if (dictionary.ContainsKey(entry.ParentId2))
                    {
                        entry.IsActive = dictionary[entry.ParentId2];
                    }
                }
                try
                {
                    foreach (var row in dataset.Creditors)
                    {
                        // CreditLimit sums all matching entries, and Discount sums only the active
                        // ones. Each row scans the whole entry list twice.
                        row.CreditLimit = ledger.CreditorEntries.Where(entry => entry.RegistryId == row.Identifier && entry.CreatedDate < date).Sum(entry => entry.Amount);
                        row.Discount = ledger.CreditorEntries.Where(entry => entry.RegistryId == row.Identifier && entry.CreatedDate < date && entry.IsActive).Sum(entry => entry.Amount);
                        row.Balance3 = row.Fee2 - (row.CreditLimit);
                        row.Fee = row.Fee2 - (row.Discount);
                        // A Fee2 of zero is replaced by 1 as the divisor to avoid dividing by
                        // zero. With Fee2 0 and CreditLimit 50, Amount2 becomes 5000.
                        var tmp = row.Fee2 == 0 ? 1 : row.Fee2;
                        // The ratio is rounded to two places and then scaled, giving a whole
                        // percentage. For example, Fee2 300 and CreditLimit 100 give 0.333, which
                        // rounds to 0.33 and yields Amount2 33 and Balance 67. Math.Round uses
                        // midpoint-to-even by default.
                        row.Amount2 = Math.Round(row.CreditLimit / tmp, 2) * 100;
                        row.Balance = Convert.ToDouble(100 - row.Amount2);
                        row.Tax = Math.Round(row.Discount / tmp, 2) * 100;
                        row.Total2 = 100 - (row.Tax);
                    }
                }
                catch (Exception ex)
                {
                    Exception ex2 = ex;
                    ProjectData.SetProjectError(ex);
                    Exception e = ex2;
                    throw new DataAccessException(StringTable.CalculateAmountsError(), e);
                }
            }
        }

        /// <summary>
        /// Fills through FillFiltered with ItemsDataTableOnly true, so no NotRejectedCondition is
        /// added and the 1..n renumbering there is skipped. It then numbers active rows whose
        /// StatusCode equals tableType. The count starts at 1 for each call and covers every such
        /// row in the dataset, including rows from earlier fills.
        /// </summary>
        private static void NumberRows(ref CreditorRegistryDataSet dataset, byte tableType, Guid id)
        {
            int idx = 0;
            FillFiltered(id, tableType, 0, dataset, true);
            // Non-approved rows are numbered first, ordered by Created, and approved rows continue
            // the count in table order. For example, active non-approved rows created at t2 and
            // t1, plus one approved row, get t1 = 1, t2 = 2 and approved = 3. Inactive rows keep
            // their previous Count.
            foreach (var row in dataset.Creditors.Where(l => l.StatusCode == tableType && !l.IsApproved).OrderBy(l => l.Created))
            {
                if (row.IsActive)
                {
                    // The checked addition throws OverflowException rather than wrapping past
                    // int.MaxValue.
                    idx = checked(idx + 1);
                    row.Count = idx;
                }
            }
            foreach (var row in dataset.Creditors.Where(l => l.StatusCode == tableType && l.IsApproved))
            {
                if (row.IsActive)
                {
                    idx = checked(idx + 1);
                    row.Count = idx;
                }
            }
        }

        /// <summary>
        /// Fills the caller's dataset with the rejections command and then sets IsApproved from
        /// GetChangedIds. It accepts those edits and then spreads approval from each approved row
        /// to other rows sharing its ProfileId. Edits made before AcceptChanges become unchanged
        /// rows, while the approvals spread afterwards stay pending as modified rows.
        /// </summary>
        public static void MarkRows(Guid id, CreditorRegistryDataSet dataset, IDbTransaction transaction = null, bool excludeRejected = false)
        {
            try
            {                
                var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
                supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectWithRejectionsCommand();
                // The transaction is assigned even when it is null, which leaves the command with
                // no transaction.
                supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                // The NotRejectedCondition text is appended only when excludeRejected is false.
                // OrderByNumber is always appended after it, so the order-by stays last.
                if (!excludeRejected)
                {
                    var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;
                    var idbCommand = cmd;
                    cmd.CommandText = idbCommand.CommandText + StringTable.NotRejectedCondition();
                }
                {
                    var cmd = supplierMonitorExportAdapter.Adapter.SelectCommand;
                    var idbCommand = cmd;
                    cmd.CommandText = idbCommand.CommandText + StringTable.OrderByNumber();
                }
                supplierMonitorExportAdapter.Adapter.Fill(dataset);
                var OfferItemsRejectionCommentsDataSet = GetChangedIds(id, transaction);
                foreach (var commentRow in dataset.Creditors)
                {
                    if (OfferItemsRejectionCommentsDataSet.Contains(commentRow.Identifier))
                    {
                        commentRow.IsApproved = true;
                    }
                    // Only rows that are their own profile and have an Ordinal copy Created into
                    // CreatedDate2.
                    if (commentRow.Identifier == commentRow.ProfileId && !commentRow.IsOrdinalNull())
                    {
                        commentRow.CreatedDate2 = commentRow.Created;
                    }
                }
                dataset.Creditors.AcceptChanges();

                // The query is lazy and is evaluated while the inner loop sets IsApproved. Newly
                // approved rows carry the same ProfileId as the one being processed, so at worst
                // they repeat a pass that changes nothing more.
                var IDs = dataset.Creditors.Where(l => l.IsApproved).Select(l => l.ProfileId);
                foreach (var OfferItemsID in IDs)
                {
                    foreach (var row in dataset.Creditors.Where(l => l.ProfileId == OfferItemsID && l.Identifier != l.ProfileId))
                    {
                        row.IsApproved = true;
                    }
                }
                                
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadRejectionsError(), e);
            }
        }

        /// <summary>
        /// Appends to the caller's dataset the rows matched by the by-source command for the given
        /// id. The transaction is attached only when supplied.
        /// </summary>
        public static void FillBySource(Guid id, CreditorRegistryDataSet dataset, IDbTransaction transaction = null)
        {
            var supplierMonitorExportAdapter = new CreditorRegistryAdapter(ref DbConnectionManager.Connection);
            try
            {
                supplierMonitorExportAdapter.Adapter.SelectCommand = supplierMonitorExportAdapter.CreateSelectBySourceCommand();
                if (transaction != null)
                {
                    supplierMonitorExportAdapter.Adapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(supplierMonitorExportAdapter.Adapter.SelectCommand, StringTable.SourceIdParameter(), RecordHelper.ToDbValue(id));
                supplierMonitorExportAdapter.Adapter.Fill(dataset);
            }
            catch (Exception ex)
            {
                Exception ex2 = ex;
                ProjectData.SetProjectError(ex);
                Exception e = ex2;
                throw new DataAccessException(StringTable.LoadBySourceError(), e);
            }
        }
    }
}
