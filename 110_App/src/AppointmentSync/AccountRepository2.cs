/*
 * Loads, reshapes and saves account transaction data through TransactionDataAccess adapters on the
 * shared connection from DbConnectionManager, and returns typed datasets. Most loaders follow one
 * path: create an adapter, pick a command, bind parameters, sometimes map the source table onto a
 * named typed table, Fill, often AcceptChanges, and wrap any failure in DataAccessException.
 * Post-processing helpers run in a fixed order on freshly loaded rows, such as running totals per
 * product, record texts and codes, and spreading amounts into per-account columns. Writers either
 * join a caller's transaction or open their own ReadCommitted one, which they commit or roll back.
 * Two nested calculators load one table when built and sum amounts whose row descriptions match
 * names looked up from ItemIndex.
 */
namespace AppointmentSync {
  /// <summary>
  /// Exposed to COM; every member of the outer class except the empty constructor is static, so COM
  /// clients get an instance that carries no state of its own.
  /// </summary>
  [global::System.Runtime.InteropServices.ComVisible(true)]
  public class AccountRepository2 {

    /// <summary>
    /// Sums Amount over Flags rows loaded once in the constructor, selecting rows by matching each
    /// row's Description against upper-cased names looked up for the requested account ids.
    /// </summary>
    public class BalanceCalculator {
      /// <summary>
      /// Dataset filled once in the constructor; both Sum methods and the Table property read its
      /// Flags table, so rows changed through Table are seen by later sums.
      /// </summary>
      protected global::CreditorRegistry.InternalDataSet account;

      /// <summary>
      /// Lookup used to turn each requested account id into the name that row descriptions are
      /// compared against.
      /// </summary>
      protected ItemIndex labels;

      /// <summary>
      /// Logger shared by all BalanceCalculator instances, named by a string-table entry.
      /// </summary>
      protected static log4net.ILog log = log4net.LogManager.GetLogger(global::App.Resources.StringTable.BalanceLoggerName());

      /// <summary>
      /// Passes Guid.Empty as the owner, so LoadTypedRows takes its account-id branch and loads
      /// kind 2 rows into Flags for this account.
      /// </summary>
      public BalanceCalculator(global::System.Guid accountId) {
        this.account = AccountRepository2.LoadTypedRows(accountId, global::System.Guid.Empty);
        this.labels = new ItemIndex();
      }

      /// <summary>
      /// Returns the live Flags table, not a copy; edits made through it change what SumForAccounts
      /// and SumForAccount add up.
      /// </summary>
      public global::CreditorRegistry.InternalDataSet.FlagColumnIndex Table {
        get {
          return this.account.Flags;
        }
      }

      /// <summary>
      /// Builds a set of upper-cased names from the ids, then adds Amount for every Flags row
      /// created on or before date whose upper-cased, trimmed Description is in that set; returns 0
      /// for an empty id array or when nothing matches.
      /// </summary>
      public decimal SumForAccounts(global::System.DateTime date, global::System.Guid[] accountIds) {
        decimal total = 0;
        global::System.Collections.Hashtable names = new global::System.Collections.Hashtable();
        global::System.Guid[] ids = accountIds;
        for (int index = 0; index < ids.Length; index = index + 1) {
          global::System.Guid id = ids[index];
          // Upper-casing here and on the row side makes the match case-insensitive under the
          // current culture.
          string name = this.labels.FindUniqueNameById(id).ToUpper();
          // Ids whose name is empty add nothing to the set, so their rows never count.
          if (name.CompareTo(string.Empty) != 0) {
            // Hashtable.Add throws ArgumentException on a repeated key, so two ids that resolve to
            // the same upper-cased name make this method fail instead of counting that name once.
            names.Add(name, id);
          }
        }
        foreach (global::CreditorRegistry.InternalDataSet.FlagRow row in this.account.Flags) {
          // The date test is inclusive and compares full DateTime values, so a row created later
          // on the same day as date is left out; for example date at 12:00 excludes a row created
          // at 12:01.
          if (global::System.DateTime.Compare(row.CreatedDate, date) <= 0 && names.ContainsKey(row.Description.ToUpper().Trim())) {
            total = decimal.Add(total, row.Amount);
          }
        }
        return total;
      }
      /// <summary>
      /// Same as SumForAccounts for a single id: builds a one-entry name set and sums Amount of
      /// Flags rows created on or before date whose Description matches it.
      /// </summary>
      public decimal SumForAccount(global::System.DateTime date, global::System.Guid accountId) {
        decimal total = 0;
        global::System.Collections.Hashtable names = new global::System.Collections.Hashtable();
        string name = this.labels.FindUniqueNameById(accountId).ToUpper();
        if (name.CompareTo(string.Empty) != 0) {
          names.Add(name, accountId);
        }
        foreach (global::CreditorRegistry.InternalDataSet.FlagRow row in this.account.Flags) {
          // Description is upper-cased but not trimmed here, so a description with surrounding
          // spaces matches in SumForAccounts but not in this method.
          if (global::System.DateTime.Compare(row.CreatedDate, date) <= 0 && names.ContainsKey(row.Description.ToUpper())) {
            total = decimal.Add(total, row.Amount);
          }
        }
        return total;
      }
    }
    /// <summary>
    /// Same summing scheme as BalanceCalculator, but over the Payments table of kind 1 rows and
    /// with names from FindNameById.
    /// </summary>
    public class LineBalanceCalculator {
      /// <summary>
      /// Dataset filled once in the constructor; its Payments table is what Table exposes and what
      /// both Sum methods scan.
      /// </summary>
      protected global::CreditorRegistry.InternalDataSet account;

      protected ItemIndex labels;

      /// <summary>
      /// Logger shared by all LineBalanceCalculator instances, named by its own string-table entry.
      /// </summary>
      protected static log4net.ILog log = log4net.LogManager.GetLogger(global::App.Resources.StringTable.LineBalanceLoggerName());

      /// <summary>
      /// With Guid.Empty as owner, LoadEntriesOfType uses its account-id branch and loads kind 1
      /// rows, mapped onto the Payments table.
      /// </summary>
      public LineBalanceCalculator(global::System.Guid accountId) {
        this.account = AccountRepository2.LoadEntriesOfType(accountId, global::System.Guid.Empty);
        this.labels = new ItemIndex();
      }

      /// <summary>
      /// Returns the live Payments table; changes made through it are seen by later sums.
      /// </summary>
      public global::CreditorRegistry.InternalDataSet.PaymentDataTable Table {
        get {
          return this.account.Payments;
        }
      }

      /// <summary>
      /// Upper-cases the name of each id, skips empty names, and sums Amount of Payments rows
      /// created on or before date whose upper-cased Description is among those names; no trimming
      /// is applied on either side.
      /// </summary>
      public decimal SumForAccounts(global::System.DateTime date, global::System.Guid[] accountIds) {
        decimal total = 0;
        global::System.Collections.Hashtable names = new global::System.Collections.Hashtable();
        global::System.Guid[] ids = accountIds;
        for (int index = 0; index < ids.Length; index = index + 1) {
          global::System.Guid id = ids[index];
          // Uses FindNameById rather than the FindUniqueNameById lookup of BalanceCalculator, so
          // the two calculators can resolve the same id to different names.
          string name = this.labels.FindNameById(id).ToUpper();
          if (name.CompareTo(string.Empty) != 0) {
            // A repeated upper-cased name makes Hashtable.Add throw ArgumentException, so the ids
            // passed in must resolve to distinct names.
            names.Add(name, id);
          }
        }
        foreach (global::CreditorRegistry.InternalDataSet.PaymentRow row in this.account.Payments) {
          // Inclusive, full-timestamp comparison: rows created exactly at date count, rows created
          // any later do not.
          if (global::System.DateTime.Compare(row.CreatedDate, date) <= 0 && names.ContainsKey(row.Description.ToUpper())) {
            total = decimal.Add(total, row.Amount);
          }
        }
        return total;
      }
      /// <summary>
      /// Single-id form of SumForAccounts: the name set holds at most one entry, and an empty name
      /// yields 0.
      /// </summary>
      public decimal SumForAccount(global::System.DateTime date, global::System.Guid accountId) {
        decimal total = 0;
        global::System.Collections.Hashtable names = new global::System.Collections.Hashtable();
        string name = this.labels.FindNameById(accountId).ToUpper();
        if (name.CompareTo(string.Empty) != 0) {
          names.Add(name, accountId);
        }
        foreach (global::CreditorRegistry.InternalDataSet.PaymentRow row in this.account.Payments) {
          if (global::System.DateTime.Compare(row.CreatedDate, date) <= 0 && names.ContainsKey(row.Description.ToUpper())) {
            total = decimal.Add(total, row.Amount);
          }
        }
        return total;
      }
    }

    /// <summary>
    /// Empty constructor; all working members of this class are static.
    /// </summary>
    public AccountRepository2() {
    }

    /// <summary>
    /// Creates a Transactions row with a fresh TransactionId and CreatedAt set to now, but does not
    /// add it to the table; the caller sets the other columns and calls AddTransactionRow.
    /// </summary>
    public static global::DataSync.AccountDataSet.TransactionRow NewEntry(global::DataSync.AccountDataSet data) {
      global::DataSync.AccountDataSet.TransactionRow row = data.Transactions.NewTransactionRow();
      row.TransactionId = global::System.Guid.NewGuid();
      row.CreatedAt = global::System.DateTime.Now;
      return row;
    }

    /// <summary>
    /// Loads the transactions for id, and when the first loaded row has a LinkId, runs a second
    /// query bound to that link id and the same id into the same dataset. The optional transaction
    /// is attached to both commands.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByGuid(global::System.Guid id, global::System.Data.IDbTransaction transaction = null) {
      // Logs a warning naming this class on every call, before any database work.
      AccountRepository2.log.WarnFormat(global::App.Resources.StringTable.ObsoleteCallWarning(), typeof(AccountRepository2).Name);
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        // The cast reaches the SelectCommand member declared on AdapterBase and puts it on the
        // adapter used for Fill.
        dataAccess.DataAdapter.SelectCommand = ((global::DataSync.AdapterBase)dataAccess).SelectCommand;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.IdParameter(), global::App.Data4.RecordHelper.ToDbValue(id));
        // Without a caller transaction the command runs outside any transaction; with one it must
        // belong to the shared connection.
        if (transaction != null) {
          dataAccess.DataAdapter.SelectCommand.Transaction = transaction;
        }
        dataAccess.DataAdapter.Fill(data);
        // Only the first row's LinkId is checked; a null LinkId or an empty result skips the
        // second query.
        if (data.Transactions.Count > 0 && !data.Transactions[0].IsLinkIdNull()) {
          // The second fill uses the access object's InsertCommand as the select command, bound to
          // the link id and the original id.
          dataAccess.DataAdapter.SelectCommand = dataAccess.InsertCommand;
          global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LinkIdParameter(), data.Transactions[0].LinkId);
          global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.IdParameter(), id);
          if (transaction != null) {
            dataAccess.DataAdapter.SelectCommand.Transaction = transaction;
          }
          // Fills into the same dataset, so rows from both queries end up in one Transactions
          // table.
          dataAccess.DataAdapter.Fill(data);
        }
        return data;
      } catch (global::System.Exception caught) {
        // Records the error in the Visual Basic runtime's project error state, then rethrows it
        // wrapped in DataAccessException with a string-table message; every method below handles
        // failures the same way.
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadError(), ex);
      }
    }
    /// <summary>
    /// Loads every row returned by SelectAllCommand into a new AccountDataSet, with no parameters
    /// and no transaction.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadAll() {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectAllCommand();
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadAllError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for a parent id and a boolean flag; both values go through RecordHelper.ToDbValue
    /// before being bound.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadFlagged(global::System.Guid parentId, bool flag) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByFlagCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentIdParameter(), global::App.Data4.RecordHelper.ToDbValue(parentId));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.FlagParameter(), global::App.Data4.RecordHelper.ToDbValue(flag));
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadFlaggedError(), ex);
      }
    }
    /// <summary>
    /// Fills the Entries table for one account, or for an owner when ownerId is not empty, applies
    /// an optional filter, then gives each row a Reference label from its Count and a per-product
    /// running total in Tax. Uses the shared connection.
    /// </summary>
    private static global::CreditorRegistry.InternalDataSet LoadRawRows(global::System.Guid accountId, global::System.Guid ownerId, string filter = null, global::System.Collections.ArrayList parameters = null) {
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        // Clearing and re-adding the mapping makes Fill put the source table's rows into the
        // Entries table instead of a new table.
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.EntriesTableName());
        global::System.Data.IDbCommand command;
        // Guid.Empty means no owner: the account id is bound to the command from
        // SelectByAccountCommand; otherwise only the owner id is bound and accountId is not used.
        if (ownerId == global::System.Guid.Empty) {
          command = dataAccess.SelectByAccountCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        }
        else {
          // The owner branch takes the access object's DeleteCommand as its query and binds the
          // owner id to it.
          command = dataAccess.DeleteCommand;
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        }
        // Must run before the command is placed on the adapter and filled, because it rewrites
        // CommandText and adds parameters.
        ApplyFilter(command, filter, parameters);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        decimal runningTotal = 0;
        // Maps ProductId to the running total so far; rows of different products may be
        // interleaved in the result.
        global::System.Collections.Hashtable totals = new global::System.Collections.Hashtable();
        foreach (global::CreditorRegistry.InternalDataSet.InternalDataRow row in data.Entries) {
          // The first row of a product starts from a boxed int 0; Conversions.ToDecimal below
          // accepts both that int and later decimal totals.
          if (!totals.Contains(row.ProductId)) {
            totals.Add(row.ProductId, 0);
          }
          runningTotal = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(totals[row.ProductId]);
          // Count indexes KindLabels, so it must be 0 to 5; any other value throws
          // IndexOutOfRangeException and the whole load fails.
          row.Reference = KindLabels()[row.Count];
          // Tax becomes the product's running sum of UnitPrice in fill order; for rows P1 10, P2
          // 5, P1 7 the Tax values are 10, 5 and 17.
          row.Tax = decimal.Add(runningTotal, row.UnitPrice);
          totals[row.ProductId] = row.Tax;
        }
        // Accepting here keeps the computed Reference and Tax values from showing up as pending
        // modifications.
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadEntriesError(), ex);
      }
    }
    /// <summary>
    /// Same load and running-total pass as the other overload, but on a caller-supplied connection;
    /// null falls back to the shared connection.
    /// </summary>
    private static global::CreditorRegistry.InternalDataSet LoadRawRows(global::System.Data.IDbConnection connection, global::System.Guid accountId, global::System.Guid ownerId, string filter = null, global::System.Collections.ArrayList parameters = null) {
      try {
        // Replacing a null argument here means the adapter below is always built on a real
        // connection object.
        if (connection == null) {
          connection = global::App.Data4.DbConnectionManager.Connection;
        }
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref connection);
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.EntriesTableName());
        global::System.Data.IDbCommand command;
        if (ownerId == global::System.Guid.Empty) {
          command = dataAccess.SelectByAccountCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        }
        else {
          command = dataAccess.DeleteCommand;
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        }
        ApplyFilter(command, filter, parameters);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        decimal runningTotal = 0;
        global::System.Collections.Hashtable totals = new global::System.Collections.Hashtable();
        foreach (global::CreditorRegistry.InternalDataSet.InternalDataRow row in data.Entries) {
          if (!totals.Contains(row.ProductId)) {
            totals.Add(row.ProductId, 0);
          }
          runningTotal = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(totals[row.ProductId]);
          row.Reference = KindLabels()[row.Count];
          row.Tax = decimal.Add(runningTotal, row.UnitPrice);
          totals[row.ProductId] = row.Tax;
        }
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadEntriesError(), ex);
      }
    }
    /// <summary>
    /// Merges rows that share a Location into one row per Location: each row's Price is written
    /// into the column named by its SessionId on the group's kept row, and every other row of that
    /// group is removed. Rows with a null Period stay as their own target.
    /// </summary>
    private static void SpreadAmountsToColumns(global::CreditorRegistry.InternalDataSet data) {
      global::System.Collections.Generic.Dictionary<global::System.Guid, global::CreditorRegistry.InternalDataSet.RecordRow> firstRows = new global::System.Collections.Generic.Dictionary<global::System.Guid, global::CreditorRegistry.InternalDataSet.RecordRow>();
      // Runs from the last row to the first so RemoveAt never shifts rows not yet visited.
      for (int index = data.Records.Rows.Count - 1; index >= 0; index = index + -1) {
        global::CreditorRegistry.InternalDataSet.RecordRow row = data.Records[index];
        global::CreditorRegistry.InternalDataSet.RecordRow target;
        // A row without a Period is not grouped; its price goes into its own column and it is kept
        // if such a column exists.
        if (row.IsPeriodNull()) {
          target = row;
        }
        else {
          // Location is parsed as a Guid; a value that does not parse throws FormatException.
          global::System.Guid key = new global::System.Guid(row.Location);
          if (firstRows.ContainsKey(key)) {
            target = firstRows[key];
          }
          else {
            // Because the scan runs backwards, the kept row of each group is the last one in table
            // order.
            target = row;
            firstRows.Add(key, target);
          }
        }
        // Columns are named by Guid strings as AddAccountColumns creates them; a SessionId without
        // a matching column gives null.
        global::System.Data.DataColumn column = data.Records.Columns[row.SessionId.ToString()];
        // A row whose SessionId has no column is removed, so its price is lost.
        if (column == null) {
          data.Records.Rows.RemoveAt(index);
        }
        else {
          // Example: rows A (Location X, session S1, price 10) and B (Location X, session S2,
          // price 20). B is visited first and kept with S2 = 20; A then writes 10 into B's S1
          // column and is removed.
          target[column] = row.Price;
          // The kept row itself stays; every other row of its group is removed once its price is
          // copied.
          if (!row.Equals(target)) {
            data.Records.Rows.RemoveAt(index);
          }
        }
      }
    }
    /// <summary>
    /// Sets each record's Code to the KindLabels entry at its Quantity; a Quantity outside 0 to 5
    /// throws IndexOutOfRangeException.
    /// </summary>
    private static void SetRecordCodes(global::CreditorRegistry.InternalDataSet data) {
      foreach (global::CreditorRegistry.InternalDataSet.RecordRow row in data.Records) {
        row.Code = KindLabels()[row.Quantity];
      }
    }
    /// <summary>
    /// Builds Description2 for each record from Description and Label, joined by the string-table
    /// separator, with the first character upper-cased.
    /// </summary>
    private static void BuildRecordDescriptions(global::CreditorRegistry.InternalDataSet data) {
      foreach (global::CreditorRegistry.InternalDataSet.RecordRow row in data.Records) {
        string text = string.Empty;
        // Description is only taken when the Reason column is non-null.
        if (!row.IsReasonNull()) {
          text = row.Description;
        }
        // Label is added only when the Currency column is non-null; it is joined with the
        // separator if text is already non-empty, otherwise used alone.
        if (!row.IsCurrencyNull()) {
          if (!string.IsNullOrEmpty(text)) {
            text = text + global::App.Resources.StringTable.Separator() + row.Label;
          }
          else {
            text = row.Label;
          }
        }
        if (!string.IsNullOrEmpty(text)) {
          // Upper-cases just the first character under the current culture; for example
          // description "rent" and label "march" give "Rent", the separator, then "march".
          text = text[0].ToString().ToUpper() + text.Substring(1);
        }
        row.Description2 = text;
      }
    }
    /// <summary>
    /// Replaces each record's Category with the text from TextUtils.ExpandAbbreviations, but only
    /// for rows whose Reference column is non-null.
    /// </summary>
    private static void ExpandCategoryAbbreviations(global::CreditorRegistry.InternalDataSet data) {
      foreach (global::CreditorRegistry.InternalDataSet.RecordRow row in data.Records) {
        if (!row.IsReferenceNull()) {
          row.Category = global::AmaCore.TextUtils.ExpandAbbreviations(row.Category);
        }
      }
    }
    public static global::DataSync.SummaryDataSet LoadSummary(global::System.Guid procedureId) {
      global::App.Data2.TransactionDataAccess dataAccess = null;
      try {
        dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::CreditorRegistry.InternalDataSet records = new global::CreditorRegistry.InternalDataSet();
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.RecordsTableName());
        // The parameter is added to the object that SelectSummaryCommand returns and
        // SelectSummaryCommand is called again below, so the bound procedure id only reaches Fill
        // if both calls return the same command object.
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.SelectSummaryCommand(), global::App.Resources.StringTable.LocalText649(), procedureId);
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectSummaryCommand();
        dataAccess.DataAdapter.Fill(records);
        global::DataSync.SummaryDataSet summary = new global::DataSync.SummaryDataSet();
        // Lines are added in order, so the indexes 0 and 1 used below must match the order of
        // these two AddSummaryRow calls.
        AddSummaryRow(summary, global::App.Resources.StringTable.SummaryFirstCaption());
        // Each SumByCategory call returns a new dictionary, so FillSummaryRow removing keys from
        // the first one does not affect the second.
        global::System.Collections.Generic.Dictionary<int, decimal> approvedTotals = SumByCategory(records, true);
        AddMortgageAmounts(approvedTotals, procedureId);
        FillSummaryRow(summary.Lines[0], approvedTotals);
        AddSummaryRow(summary, global::App.Resources.StringTable.SummarySecondCaption());
        // Second pass with approvedOnly false, so rows of Quantity 2 and 3 count whether or not
        // they are approved.
        global::System.Collections.Generic.Dictionary<int, decimal> allTotals = SumByCategory(records, false);
        AddMortgageAmounts(allTotals, procedureId);
        FillSummaryRow(summary.Lines[1], allTotals);
        return summary;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadSummaryError(), ex);
      }
    }
    /// <summary>
    /// When the totals already have a category 3 key, adds the non-null amounts of the procedure
    /// debtor's entries with code 3 to it; without that key nothing is loaded or added.
    /// </summary>
    private static void AddMortgageAmounts(global::System.Collections.Generic.Dictionary<int, decimal> totals, global::System.Guid procedureId) {
      if (totals.ContainsKey(3)) {
        // Takes the DebtorId of the first procedure row for the id; an empty Procedures table
        // throws IndexOutOfRangeException.
        global::CreditorRegistry.AccountSet entries = global::DataAccess.EntryRepository.LoadByIdAndCode(global::DataSync.ProcedureService.LoadByIdentifier(procedureId).Procedures[0].DebtorId, 3);
        foreach (global::CreditorRegistry.AccountSet.AccountEntry entry in entries.Entries) {
          if (!entry.IsAmountNull()) {
            // The running value goes through double and back to decimal on each step, so large or
            // finely fractional totals can lose decimal precision.
            totals[3] = new decimal(global::System.Convert.ToDouble(totals[3]) + entry.Amount);
          }
        }
      }
    }
    /// <summary>
    /// Loads rows whose owner id matches accountId into a new AccountDataSet.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByAccount(global::System.Guid accountId) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        // The parameter is bound to the object returned by SelectByAccountIdCommand, which is
        // called again on the next lines; it reaches Fill only if both calls return the same
        // command.
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.SelectByAccountIdCommand(), global::App.Resources.StringTable.OwnerIdParameter(), global::App.Data4.RecordHelper.ToDbValue(accountId));
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByAccountIdCommand();
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByAccountError(), ex);
      }
    }

    /// <summary>
    /// Copies the totals for codes 0 to 4 into the matching amount columns of row and removes each
    /// copied key from totals; keys absent from totals leave the zeros set by AddSummaryRow, and
    /// keys outside 0 to 4 remain in the dictionary.
    /// </summary>
    private static void FillSummaryRow(global::DataSync.SummaryDataSet.SummaryRow row, global::System.Collections.Generic.Dictionary<int, decimal> totals) {
      int baseCode = 0;
      int firstCode = 1;
      int secondCode = 2;
      int mortgageCode = 3;
      int otherCode = 4;
      // Removing after copying leaves only the codes this row has no column for, which the caller
      // can inspect afterwards.
      if (totals.ContainsKey(baseCode)) {
        row.BaseAmount = totals[baseCode];
        totals.Remove(baseCode);
      }
      if (totals.ContainsKey(firstCode)) {
        row.FirstAmount = totals[firstCode];
        totals.Remove(firstCode);
      }
      if (totals.ContainsKey(secondCode)) {
        row.SecondAmount = totals[secondCode];
        totals.Remove(secondCode);
      }
      if (totals.ContainsKey(mortgageCode)) {
        row.MortgageAmount = totals[mortgageCode];
        totals.Remove(mortgageCode);
      }
      if (totals.ContainsKey(otherCode)) {
        row.OtherAmount = totals[otherCode];
        totals.Remove(otherCode);
      }
    }
    /// <summary>
    /// Groups Price by the record's ByteCount, skipping rows with a null Source. With approvedOnly
    /// set, rows of Quantity 2 or 3 count only when Approved; other rows always count.
    /// </summary>
    public static global::System.Collections.Generic.Dictionary<int, decimal> SumByCategory(global::CreditorRegistry.InternalDataSet data, bool approvedOnly = false) {
      global::System.Collections.Generic.Dictionary<int, decimal> totals = new global::System.Collections.Generic.Dictionary<int, decimal>();
      foreach (global::CreditorRegistry.InternalDataSet.RecordRow row in data.Records) {
        if (!row.IsSourceNull()) {
          // && binds tighter than ||, so this reads: count when not approvedOnly, or when Quantity
          // is neither 2 nor 3, or when Approved. Example: Quantity 2 and not approved is skipped
          // only when approvedOnly is true.
          if (!approvedOnly || (row.Quantity != 2 && row.Quantity != 3 || row.Approved)) {
            // The checked cast throws OverflowException when ByteCount does not fit in an int.
            if (!totals.ContainsKey(checked((int)row.ByteCount))) {
              totals.Add(checked((int)row.ByteCount), global::System.Decimal.Zero);
            }
            totals[checked((int)row.ByteCount)] = decimal.Add(totals[checked((int)row.ByteCount)], row.Price);
          }
        }
      }
      return totals;
    }
    /// <summary>
    /// Appends a line with the given caption and all five amounts set to zero, so categories with
    /// no total still show 0.
    /// </summary>
    private static void AddSummaryRow(global::DataSync.SummaryDataSet summary, string caption) {
      global::DataSync.SummaryDataSet.SummaryRow row = summary.Lines.NewSummaryRow();
      row.Caption = caption;
      row.SecondAmount = global::System.Decimal.Zero;
      row.FirstAmount = global::System.Decimal.Zero;
      row.OtherAmount = global::System.Decimal.Zero;
      row.MortgageAmount = global::System.Decimal.Zero;
      row.BaseAmount = global::System.Decimal.Zero;
      summary.Lines.AddSummaryRow(row);
    }
    /// <summary>
    /// When filter is non-empty, inserts it into the command text at the string-table placeholder
    /// and binds the listed parameters; an empty or null filter leaves the command untouched and
    /// ignores parameters.
    /// </summary>
    private static void ApplyFilter(global::System.Data.IDbCommand command, string filter, global::System.Collections.ArrayList parameters) {
      if (!string.IsNullOrEmpty(filter)) {
        // The filter is inserted before a new copy of the placeholder, so the placeholder survives
        // and another filter could be inserted later. Quote characters in the filter are rewritten
        // first with the string-table pair.
        command.CommandText = command.CommandText.Replace(global::App.Resources.StringTable.FilterPlaceholder(), filter.Replace(global::App.Resources.StringTable.FilterQuoteFrom(), global::App.Resources.StringTable.FilterQuoteTo()) + global::App.Resources.StringTable.FilterPlaceholder());
        // parameters must be non-null whenever filter is non-empty; a null list throws
        // NullReferenceException here.
        foreach (global::System.Data.IDbDataParameter parameter in parameters) {
          // Each parameter name found in the text is replaced by the provider's parameter marker,
          // so markers appear in the order the names are listed.
          command.CommandText = command.CommandText.Replace(parameter.ParameterName, global::App.Resources.StringTable.ParameterMarker());
          // Values go through RecordHelper.ToDbValue and are added under the original name.
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, parameter.ParameterName, global::App.Data4.RecordHelper.ToDbValue(parameter.Value));
        }
      }
    }
    /// <summary>
    /// Loads entries through the connection-taking LoadRawRows, then copies them in the chosen sort
    /// order into a new dataset, so the returned Entries table is physically ordered.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadPostedRows(global::System.Guid accountId, global::System.Guid ownerId, bool sorted = true, global::System.Data.IDbConnection connection = null) {
      if (connection == null) {
        connection = global::App.Data4.DbConnectionManager.Connection;
      }
      new global::App.Data2.TransactionDataAccess(ref connection);
      try {
        // With sorted false the default sort order from the string table is used.
        string sortOrder = global::App.Resources.StringTable.DefaultSortOrder();
        if (sorted) {
          // With no owner, the sort order is picked from two application config flags, checked in
          // this order; with an owner the third order is always used.
          if (ownerId == global::System.Guid.Empty) {
            if (global::AmaCore.AppConfig.Instance().UseRoundedCorners) {
              sortOrder = global::App.Resources.StringTable.SortOrderFirst();
            }
            else if (global::AmaCore.AppConfig.Instance().UseCompression) {
              sortOrder = global::App.Resources.StringTable.SortOrderSecond();
            }
            else {
              sortOrder = global::App.Resources.StringTable.SortOrderThird();
            }
          }
          else {
            sortOrder = global::App.Resources.StringTable.SortOrderThird();
          }
        }
        // Select with an empty filter returns every row as an array in sortOrder; the source table
        // itself is not reordered, which is why the rows are copied.
        global::System.Data.DataRow[] rows = LoadRawRows(connection, accountId, ownerId).Entries.Select(global::App.Resources.StringTable.EmptyText(), sortOrder);
        global::CreditorRegistry.InternalDataSet result = new global::CreditorRegistry.InternalDataSet();
        // ImportRow copies each row, values and row state, into the new table.
        foreach (global::System.Data.DataRow row in rows) {
          result.Entries.ImportRow((global::CreditorRegistry.InternalDataSet.InternalDataRow)row);
        }
        // Marks the imported rows unchanged so the result carries no pending changes.
        result.AcceptChanges();
        return result;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadEntriesError(), ex);
      }
    }
    /// <summary>
    /// Same as LoadPostedRows but always on the shared connection and with filter text and
    /// parameters passed down to ApplyFilter.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadFilteredRows(global::System.Guid accountId, global::System.Guid ownerId, string filter, global::System.Collections.ArrayList parameters, bool sorted = true) {
      try {
        string sortOrder = global::App.Resources.StringTable.DefaultSortOrder();
        if (sorted) {
          if (ownerId == global::System.Guid.Empty) {
            if (global::AmaCore.AppConfig.Instance().UseRoundedCorners) {
              sortOrder = global::App.Resources.StringTable.SortOrderFirst();
            }
            else if (global::AmaCore.AppConfig.Instance().UseCompression) {
              sortOrder = global::App.Resources.StringTable.SortOrderSecond();
            }
            else {
              sortOrder = global::App.Resources.StringTable.SortOrderThird();
            }
          }
          else {
            sortOrder = global::App.Resources.StringTable.SortOrderThird();
          }
        }
        // A failure inside LoadRawRows arrives here already wrapped in DataAccessException and is
        // wrapped again below.
        global::System.Data.DataRow[] rows = LoadRawRows(accountId, ownerId, filter, parameters).Entries.Select(global::App.Resources.StringTable.EmptyText(), sortOrder);
        global::CreditorRegistry.InternalDataSet result = new global::CreditorRegistry.InternalDataSet();
        foreach (global::System.Data.DataRow row in rows) {
          result.Entries.ImportRow((global::CreditorRegistry.InternalDataSet.InternalDataRow)row);
        }
        result.AcceptChanges();
        return result;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadEntriesError(), ex);
      }
    }
    /// <summary>
    /// Fills the Records table from a summary command built from the account, the extra account ids
    /// and settings, then runs the record helpers in a fixed order before accepting all changes.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadSummaryRows(global::System.Guid accountId, global::System.Collections.Generic.IEnumerable<global::System.Guid> accountIds, global::GARTARO.Domain.AccountSummarySettings settings = null) {
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.RecordsTableName());
        dataAccess.DataAdapter.SelectCommand = dataAccess.BuildAccountSummaryCommand(accountId, accountIds, settings);
        dataAccess.DataAdapter.Fill(data);
        // Descriptions and notes are built first, while every original row is still present.
        BuildRecordDescriptions(data);
        BuildRecordNotes(data);
        // Codes are set before any rows are merged or removed; a Quantity outside 0 to 5 makes the
        // whole load fail.
        SetRecordCodes(data);
        // Drops the last row when it is the only one with its Location among rows that have a
        // Period, before columns are added and rows merged.
        RemoveOrphanLastRow(data);
        // Columns must exist before SpreadAmountsToColumns runs, because it removes every row
        // whose SessionId has no column of that name.
        AddAccountColumns(data, accountIds);
        SpreadAmountsToColumns(data);
        // Trimming happens after merging, so the 50-row limit counts merged rows; null settings
        // keep every row.
        if (settings != null && settings.ShowFirst50Rows) {
          KeepFirst50Rows(data);
        }
        ExpandCategoryAbbreviations(data);
        // Accepts all helper edits and removals so the caller receives a dataset with no pending
        // changes.
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadSummaryRowsError(), ex);
      }
    }
    /// <summary>
    /// Adds one decimal column per id, named by the id's string form; a repeated id or an existing
    /// column of that name makes Columns.Add throw DuplicateNameException.
    /// </summary>
    public static void AddAccountColumns(global::CreditorRegistry.InternalDataSet data, global::System.Collections.Generic.IEnumerable<global::System.Guid> accountIds) {
      foreach (global::System.Guid accountId in accountIds) {
        global::System.Data.DataColumn column = new global::System.Data.DataColumn(accountId.ToString(), typeof(decimal));
        data.Records.Columns.Add(column);
      }
    }
    /// <summary>
    /// Removes the last record when it has a Period and no other record with a Period shares its
    /// Location; an empty table is left alone.
    /// </summary>
    private static void RemoveOrphanLastRow(global::CreditorRegistry.InternalDataSet data) {
      if (data.Records.Count != 0) {
        global::CreditorRegistry.InternalDataSet.RecordRow lastRow = data.Records[data.Records.Count - 1];
        // The count includes the last row itself, so fewer than 2 means it is alone in its
        // Location group. Location is compared with string CompareTo.
        if (!lastRow.IsPeriodNull() && global::System.Linq.Enumerable.Count(global::System.Data.TypedTableBaseExtensions.Where(data.Records, new global::System.Func<global::CreditorRegistry.InternalDataSet.RecordRow, bool>(row => !row.IsPeriodNull() && row.Location.CompareTo(lastRow.Location) == 0))) < 2) {
          data.Records.RemoveRecordRow(lastRow);
        }
      }
    }
    /// <summary>
    /// Removes rows from the end until 50 remain; tables of 50 rows or fewer are untouched. For 53
    /// rows, indexes 52, 51 and 50 are removed.
    /// </summary>
    private static void KeepFirst50Rows(global::CreditorRegistry.InternalDataSet data) {
      if (data.Records.Count > 50) {
        // Each removal shortens the table by one, so stepping index down by one always points at
        // the current last row.
        int index = data.Records.Count - 1;
        while (data.Records.Count > 50) {
          global::CreditorRegistry.InternalDataSet.RecordRow row = data.Records[index];
          data.Records.RemoveRecordRow(row);
          index = checked(index - 1);
        }
      }
    }
    /// <summary>
    /// Rewrites each record's Notes: a numeric note becomes a formatted string of that number minus
    /// 10 plus a published mark, and a linked-records mark is appended when the row's order has
    /// records; a null note becomes just the published mark or empty text.
    /// </summary>
    private static void BuildRecordNotes(object data) {
      // data is typed as object, so the table is read through late binding using the string-table
      // property name; the object must expose a property of that name that enumerates RecordRow
      // items.
      foreach (global::CreditorRegistry.InternalDataSet.RecordRow row in (global::System.Collections.IEnumerable)global::Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(data, null, global::App.Resources.StringTable.RecordsTableName(), new object[] {}, null, null, null)) {
        if (!row.IsNotesNull()) {
          // Notes must parse as an int or int.Parse throws FormatException; for example "25" with
          // IsPublished false is formatted with 15 and the empty text.
          string notes = string.Format(global::App.Resources.StringTable.NotesFormat(), checked(int.Parse(row.Notes) - 10), row.IsPublished ? global::App.Resources.StringTable.PublishedMark() : global::App.Resources.StringTable.EmptyText());
          row.Notes = notes;
          // The mark is added only when OrderId is set and not empty, AmountQueries reports the
          // record exists, and the order has at least one record; the two queries run once per
          // such row.
          if (!row.IsOrderIdNull() && row.OrderId != global::System.Guid.Empty && global::DataAccess.AmountQueries.RecordExists(row.OrderId, row.TrackingId) && global::DataAccess.AmountQueries.CountRecords(row.OrderId) > 0) {
            if (!string.IsNullOrEmpty(row.Notes)) {
              row.Notes = row.Notes + global::App.Resources.StringTable.NotesSeparator();
            }
            row.Notes = row.Notes + global::App.Resources.StringTable.LinkedRecordsMark();
          }
        }
        else {
          // Rows with null Notes get no number and no linked mark.
          row.Notes = row.IsPublished ? global::App.Resources.StringTable.PublishedMark() : global::App.Resources.StringTable.EmptyText();
        }
      }
    }
    /// <summary>
    /// Returns a new six-entry array on each call, so valid indexes are 0 to 5 and index 0 is the
    /// empty text.
    /// </summary>
    private static string[] KindLabels() {
      return new string[] {global::App.Resources.StringTable.EmptyText(), global::App.Resources.StringTable.KindLabel1(), global::App.Resources.StringTable.KindLabel2(), global::App.Resources.StringTable.KindLabel3(), global::App.Resources.StringTable.KindLabel4(), global::App.Resources.StringTable.KindLabel5()};
    }
    /// <summary>
    /// Fills the Payments table with kind 1 rows, either for an account or, when ownerId is set,
    /// for an owner, with an optional filter applied first.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadEntriesOfType(global::System.Guid accountId, global::System.Guid ownerId, string filter = null, global::System.Collections.ArrayList parameters = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.PaymentsTableName());
        global::System.Data.IDbCommand command;
        // Guid.Empty selects the account command; otherwise the owner command is used and
        // accountId is not bound.
        if (ownerId == global::System.Guid.Empty) {
          command = dataAccess.SelectByKindCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
          // The kind is fixed at 1 in both branches; LoadTypedRows is the same query shape with
          // kind 2.
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 1);
        }
        else {
          command = dataAccess.SelectByOwnerKindCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 1);
        }
        ApplyFilter(command, filter, parameters);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRowsError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for one account into the Payments table using SelectRowsCommand, then accepts
    /// changes.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadRowsByGuid(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectRowsCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.PaymentsTableName());
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRowsError(), ex);
      }
    }
    /// <summary>
    /// Loads rows matching both owner and account into the Entries table; unlike LoadRawRows, no
    /// running totals or labels are added.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadRowsForAccount(global::System.Guid accountId, global::System.Guid ownerId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectForAccountCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.EntriesTableName());
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadAccountRowsError(), ex);
      }
    }
    /// <summary>
    /// Same shape as LoadRowsForAccount with the command from SelectForOwnerCommand.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadRowsForOwner(global::System.Guid accountId, global::System.Guid ownerId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectForOwnerCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.EntriesTableName());
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadAccountRowsError(), ex);
      }
    }
    /// <summary>
    /// Binds text, date, code and account id to the access object's SelectCommand and fills a new
    /// AccountDataSet.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByFilters(global::System.Guid accountId, string text, global::System.DateTime date, string code) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectCommand;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.TextParameter(), text);
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.DateParameter(), date);
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.CodeParameter(), code);
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRowsError(), ex);
      }
    }
    /// <summary>
    /// Fills the Flags table with kind 2 rows for an account or, when ownerId is set, for an owner;
    /// BalanceCalculator uses the account branch.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadTypedRows(global::System.Guid accountId, global::System.Guid ownerId, string filter = null, global::System.Collections.ArrayList parameters = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.FlagsTableName());
        global::System.Data.IDbCommand command;
        if (ownerId == global::System.Guid.Empty) {
          command = dataAccess.SelectByKindCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 2);
        }
        else {
          command = dataAccess.SelectByOwnerKindCommand();
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
          global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 2);
        }
        ApplyFilter(command, filter, parameters);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadTypedRowsError(), ex);
      }
    }
    /// <summary>
    /// Runs a query built from a string-table format on the given connection and loads the reader
    /// straight into the Flags table; command and reader are disposed by the using blocks even on
    /// failure.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadRowsFromReader(global::System.Data.IDbConnection connection, global::System.Guid accountId) {
      try {
        using (global::System.Data.IDbCommand command = connection.CreateCommand()) {
          command.CommandText = BuildReaderQuery();
          // The account id is bound with an explicit Guid DbType rather than one inferred from the
          // value.
          global::App.Data4.DbAdapterHelper.AddParameter(command, global::App.Resources.StringTable.LocalText649(), accountId, global::System.Data.DbType.Guid);
          using (global::System.Data.IDataReader reader = command.ExecuteReader()) {
            global::CreditorRegistry.InternalDataSet result = new global::CreditorRegistry.InternalDataSet();
            // DataTable.Load reads every row from the reader into Flags; no AcceptChanges follows
            // here.
            result.Flags.Load(reader);
            return result;
          }
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.ReadRowsError(), ex);
      }
    }
    /// <summary>
    /// Fills the two placeholders of the string-table query format with the numbers 2 and 3.
    /// </summary>
    private static string BuildReaderQuery() {
      return string.Format(global::App.Resources.StringTable.ReaderQueryFormat(), 2, 3);
    }
    /// <summary>
    /// Loads rows for an account and a report section; the section enum is bound by its int value.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByKind(global::System.Guid accountId, global::App.Data4.RecordHelper.ReportSection section) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByKindCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), accountId);
        global::App.Data4.DbAdapterHelper.AddParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.KindParameter(), (int)section, global::System.Data.DbType.Int32);
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByKindError(), ex);
      }
    }
    /// <summary>
    /// Same as LoadByKind but with SelectByKindTypedCommand and both parameters bound with explicit
    /// DbTypes.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByKindWithType(global::System.Guid accountId, global::App.Data4.RecordHelper.ReportSection section) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByKindTypedCommand();
        global::App.Data4.DbAdapterHelper.AddParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), accountId, global::System.Data.DbType.Guid);
        global::App.Data4.DbAdapterHelper.AddParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.KindParameter(), (int)section, global::System.Data.DbType.Int32);
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByKindError(), ex);
      }
    }
    /// <summary>
    /// Fills Flags with kind 2 rows for an account, also filtered by the status value from the
    /// string table.
    /// </summary>
    public static global::CreditorRegistry.InternalDataSet LoadRowsPosted(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::CreditorRegistry.InternalDataSet data = new global::CreditorRegistry.InternalDataSet();
        dataAccess.DataAdapter.TableMappings.Clear();
        dataAccess.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.SourceTableName(), global::App.Resources.StringTable.FlagsTableName());
        global::System.Data.IDbCommand command = dataAccess.SelectPostedCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 2);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.StatusParameter(), global::App.Resources.StringTable.StatusValue());
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadPostedError(), ex);
      }
    }
    /// <summary>
    /// Opens a ReadCommitted transaction on the shared connection, writes data through
    /// UpdateAndCollect and commits; any failure rolls back and is rethrown wrapped.
    /// </summary>
    public static void SaveChanges(global::DataSync.AccountDataSet data) {
      global::System.Data.IDbTransaction transaction = null;
      try {
        transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        UpdateAndCollect(data, transaction);
        transaction.Commit();
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        if (transaction != null) {
          transaction.Rollback();
        }
        // A failure from UpdateAndCollect is already a DataAccessException, so it ends up wrapped
        // twice.
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveError(), ex);
      }
    }
    /// <summary>
    /// Runs DataAdapter.Update over every changed row in data; the caller supplies the transaction
    /// and commits or rolls it back.
    /// </summary>
    public static void UpdateAndCollect(global::DataSync.AccountDataSet data, global::System.Data.IDbTransaction transaction) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        // Only the insert and update commands are given the transaction here.
        dataAccess.DataAdapter.InsertCommand.Transaction = transaction;
        dataAccess.DataAdapter.UpdateCommand.Transaction = transaction;
        dataAccess.DataAdapter.Update(data);
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveError(), ex);
      }
    }
    /// <summary>
    /// Like SaveChanges but writes only modified rows through UpdateModified, and rethrows the
    /// original exception unwrapped after rolling back.
    /// </summary>
    public static void SaveInTransaction(global::DataSync.AccountDataSet data) {
      global::System.Data.IDbTransaction transaction = null;
      try {
        transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        UpdateModified(data, transaction);
        transaction.Commit();
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        if (transaction != null) {
          transaction.Rollback();
        }
        // A bare throw keeps the original exception and stack trace.
        throw;
      }
    }
    /// <summary>
    /// Sends only rows in the Modified state, using the command from
    /// CreateSelectTransactionsCommand as the update command, inside the caller's transaction.
    /// </summary>
    public static void UpdateModified(global::DataSync.AccountDataSet data, global::System.Data.IDbTransaction transaction) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::System.Data.IDbCommand command = dataAccess.CreateSelectTransactionsCommand();
        command.Transaction = transaction;
        dataAccess.DataAdapter.UpdateCommand = command;
        // GetChanges returns a copy, or null when no row is modified; in that case nothing is
        // sent.
        global::DataSync.AccountDataSet changes = (global::DataSync.AccountDataSet)data.GetChanges(global::System.Data.DataRowState.Modified);
        if (changes != null) {
          // The update runs on the copy, so the rows in data keep their Modified state and the
          // caller decides when to accept them.
          dataAccess.DataAdapter.Update(changes);
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateModifiedError(), ex);
      }
    }
    /// <summary>
    /// Deletes each id by running the linked-delete command and then the delete command inside one
    /// transaction, either the caller's or one opened here.
    /// </summary>
    public static void DeleteGuids(global::System.Collections.Generic.IEnumerable<global::System.Guid> ids, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        // Without a caller transaction this method owns a new ReadCommitted transaction and
        // commits it or rolls it back itself.
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = ((global::DataSync.AdapterBase)dataAccess).Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        }
        else {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = transaction;
        }
        // Both parameters use the same id name, one for each command, typed as Guid.
        global::System.Data.IDbDataParameter deleteParameter = global::App.Data4.ProviderParameterFactory.CreateTypedParameter(global::App.Resources.StringTable.IdParameter(), global::System.Data.DbType.Guid);
        global::System.Data.IDbDataParameter linkedParameter = global::App.Data4.ProviderParameterFactory.CreateTypedParameter(global::App.Resources.StringTable.IdParameter(), global::System.Data.DbType.Guid);
        ((global::DataSync.AdapterBase)dataAccess).DeleteCommand.Parameters.Add(deleteParameter);
        ((global::DataSync.AdapterBase)dataAccess).DeleteCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        dataAccess.DeleteLinkedCommand().Parameters.Add(linkedParameter);
        dataAccess.DeleteLinkedCommand().Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        // An empty sequence runs no commands; an owned transaction is still opened and committed.
        foreach (global::System.Guid id in ids) {
          // The parameter's Value property is set through late binding, using the property name
          // from the string table.
          global::Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(dataAccess.DeleteLinkedCommand().Parameters[global::App.Resources.StringTable.IdParameter()], null, global::App.Resources.StringTable.ValuePropertyName(), new object[] {id}, null, null, false, true);
          // Linked rows are deleted before the main row for each id.
          dataAccess.DeleteLinkedCommand().ExecuteNonQuery();
          global::Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(((global::DataSync.AdapterBase)dataAccess).DeleteCommand.Parameters[global::App.Resources.StringTable.IdParameter()], null, global::App.Resources.StringTable.ValuePropertyName(), new object[] {id}, null, null, false, true);
          ((global::DataSync.AdapterBase)dataAccess).DeleteCommand.ExecuteNonQuery();
        }
        // A caller-supplied transaction is left open for the caller to commit.
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction.Commit();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        // Only an owned transaction is rolled back here; a caller's transaction is left for the
        // caller to roll back.
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction?.Rollback();
        }
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.DeleteError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for a parent id, running in the caller's transaction when given, otherwise in
    /// whatever transaction the access object holds.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByParentGuid(global::System.Guid parentId, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByParentCommand();
        // The ?? falls back to the access object's Transaction, which may be null, in which case
        // the command runs outside a transaction.
        dataAccess.DataAdapter.SelectCommand.Transaction = transaction ?? dataAccess.Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentParameter(), global::App.Data4.RecordHelper.ToDbValue(parentId));
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByParentError(), ex);
      }
    }

    /// <summary>
    /// Same pattern as LoadByParentGuid, keyed by owner id.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByOwnerGuid(global::System.Guid ownerId, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByOwnerGuidCommand();
        dataAccess.DataAdapter.SelectCommand.Transaction = transaction ?? dataAccess.Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.OwnerGuidParameter(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByOwnerError(), ex);
      }
    }
    /// <summary>
    /// Sets date, amount and text on the row with the given id in a single command, in the caller's
    /// transaction or one opened and committed here.
    /// </summary>
    public static void UpdateRecordValues(global::System.Guid id, global::System.DateTime date, double amount, string text, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        // Without a caller transaction this method opens and owns a ReadCommitted transaction on
        // the access object's connection.
        if (transaction == null) {
          dataAccess.Transaction = dataAccess.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        }
        else {
          dataAccess.Transaction = transaction;
        }
        dataAccess.DataAdapter.UpdateCommand = dataAccess.UpdateValuesCommand();
        dataAccess.DataAdapter.UpdateCommand.Transaction = dataAccess.Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.UpdateCommand, global::App.Resources.StringTable.DateValueParameter(), global::App.Data4.RecordHelper.ToDbValue(date));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.UpdateCommand, global::App.Resources.StringTable.AmountParameter(), global::App.Data4.RecordHelper.ToDbValue(amount));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.UpdateCommand, global::App.Resources.StringTable.TextValueParameter(), global::App.Data4.RecordHelper.ToDbValue(text));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParameter(), global::App.Data4.RecordHelper.ToDbValue(id));
        dataAccess.DataAdapter.UpdateCommand.ExecuteNonQuery();
        // A caller-supplied transaction is not committed here.
        if (transaction == null) {
          dataAccess.Transaction.Commit();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        // The rollback runs whether or not the transaction belongs to this method, so a failure
        // also rolls back a caller's transaction.
        dataAccess.Transaction.Rollback();
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateValuesError(), ex);
      }
    }
    /// <summary>
    /// Sets the flag column of one row by id, with the same transaction ownership rules as
    /// UpdateRecordValues, including the rollback on failure.
    /// </summary>
    public static void UpdateFlag(global::System.Guid id, bool flag, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = ((global::DataSync.AdapterBase)dataAccess).Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        }
        else {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = transaction;
        }
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand = dataAccess.UpdateFlagCommand();
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand, global::App.Resources.StringTable.FlagValueParameter(), global::App.Data4.RecordHelper.ToDbValue(flag));
        global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParameter(), global::App.Data4.RecordHelper.ToDbValue(id));
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand.ExecuteNonQuery();
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction.Commit();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        ((global::DataSync.AdapterBase)dataAccess).Transaction.Rollback();
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateFlagError(), ex);
      }
    }
    /// <summary>
    /// Runs ClearFlagsCommand with the flag parameter bound to false, always in its own transaction
    /// that it commits or rolls back.
    /// </summary>
    public static void ClearPendingFlags() {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        dataAccess.Transaction = dataAccess.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        dataAccess.DataAdapter.UpdateCommand = dataAccess.ClearFlagsCommand();
        dataAccess.DataAdapter.UpdateCommand.Transaction = dataAccess.Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.UpdateCommand, global::App.Resources.StringTable.FlagValueParameter(), global::App.Data4.RecordHelper.ToDbValue(false));
        dataAccess.DataAdapter.UpdateCommand.ExecuteNonQuery();
        dataAccess.Transaction.Commit();
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        dataAccess.Transaction.Rollback();
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateFlagError(), ex);
      }
    }
    /// <summary>
    /// Sets date and amount of one row by id, with the same transaction handling as
    /// UpdateRecordValues.
    /// </summary>
    public static void UpdateAmount(global::System.Guid id, global::System.DateTime date, double amount, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = ((global::DataSync.AdapterBase)dataAccess).Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        }
        else {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = transaction;
        }
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand = dataAccess.UpdateAmountCommand();
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand, global::App.Resources.StringTable.DateValueParameter(), global::App.Data4.RecordHelper.ToDbValue(date));
        global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand, global::App.Resources.StringTable.AmountParameter(), global::App.Data4.RecordHelper.ToDbValue(amount));
        global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParameter(), global::App.Data4.RecordHelper.ToDbValue(id));
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand.ExecuteNonQuery();
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction.Commit();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        ((global::DataSync.AdapterBase)dataAccess).Transaction.Rollback();
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateAmountError(), ex);
      }
    }
    /// <summary>
    /// Returns the Owner text when present, with separators inserted if it has none; otherwise
    /// builds a description from label, category, path or description, code and order date through
    /// BuildDescription. A null row throws ArgumentNullException.
    /// </summary>
    public static string FormatDescription(global::CreditorRegistry.InternalDataSet.InternalDataRow row, bool compact = false) {
      if (row == null) {
        throw new global::System.ArgumentNullException(global::App.Resources.StringTable.RowParameterName());
      }
      string text;
      string result;
      if (!row.IsOwnerNull()) {
        text = row.Owner;
        // An Owner that already contains the separator is returned unchanged.
        if (text.IndexOf(global::App.Resources.StringTable.Separator()) > -1) {
          result = text;
        }
        else {
          // Inserts a separator at position 25 and then every 26 characters, up to the Owner's
          // original length; a 60-character Owner gets inserts at 25 and 51, and one shorter than
          // 25 characters is unchanged.
          for (int length = text.Length, position = 25; position <= length; position = checked(position + 1), position = checked(position + 25)) {
            text = text.Insert(position, global::App.Resources.StringTable.Separator());
          }
          result = text;
        }
      }
      else {
        string label = global::App.Resources.StringTable.EmptyText();
        if (!row.IsLabelNull()) {
          label = row.Label;
        }
        string category = global::App.Resources.StringTable.EmptyText();
        if (!row.IsCategoryNull()) {
          category = row.Category;
        }
        string description = global::App.Resources.StringTable.EmptyText();
        // A non-empty Path takes precedence over Description.
        if (row.IsPathNull() || string.IsNullOrEmpty(row.Path)) {
          if (!row.IsDescriptionNull()) {
            description = row.Description;
          }
        }
        else {
          description = row.Path;
        }
        string date = global::App.Resources.StringTable.EmptyText();
        // The date text comes from OrderDate in the current culture's short date format, but only
        // when the Priority column is non-null.
        if (!row.IsPriorityNull()) {
          date = row.OrderDate.ToShortDateString();
        }
        result = BuildDescription(label, category, description, row.Code, date, compact);
      }
      return result;
    }
    /// <summary>
    /// Joins the non-blank parts into one line: the full form uses category, date and label, the
    /// compact form only label with its category; then description and code are appended and long
    /// words are hyphenated at 15 characters.
    /// </summary>
    public static string BuildDescription(string label, string category, string description, string code, string date, bool compact = false) {
      string text = global::App.Resources.StringTable.EmptyText();
      // The full form adds each of category, date and label only when it is not blank, each after
      // its own string-table prefix; category and label are trimmed, date is not.
      if (!compact) {
        if (category != null && category.Trim().Length > 0) {
          text = text + category.Trim();
        }
        if (date != null && date.Trim().Length > 0) {
          text = text + global::App.Resources.StringTable.DatePrefix() + date;
        }
        if (label != null && label.Trim().Length > 0) {
          text = text + global::App.Resources.StringTable.LabelPrefix() + label.Trim();
        }
      }
      else if (label != null && label.Trim().Length > 0) {
        // In compact form a non-null category is added, trimmed, with a separator even when it is
        // blank; without a label nothing is added here.
        if (category != null) {
          text = text + category.Trim() + global::App.Resources.StringTable.Separator();
        }
        text = text + global::App.Resources.StringTable.LabelPrefix() + label.Trim();
      }
      if (description != null && description.Trim().Length > 0) {
        // The joiner from the string table, and in compact form the description prefix, go in only
        // when earlier parts exist, so a lone description has no leading joiner. The description
        // itself is appended untrimmed.
        if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(text, string.Empty, false) != 0) {
          text = text + global::App.Resources.StringTable.LocalText487();
          if (compact) {
            text = text + global::App.Resources.StringTable.DescriptionPrefix();
          }
        }
        text = text + description;
      }
      // A code that is blank after trimming is left out; otherwise it is trimmed and wrapped in
      // the code prefix and suffix.
      if (code != null && global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(code.Trim(), string.Empty, false) != 0) {
        text = text + global::App.Resources.StringTable.CodePrefix() + code.Trim() + global::App.Resources.StringTable.CodeSuffix();
      }
      // Hyphenation runs last, so it also covers prefixes and the code.
      text = global::AmaCore.TextUtils.HyphenateLongWords(text, 15);
      return text;
    }
    /// <summary>
    /// Loads rows for an owner id, binding number to the kind parameter.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByGuidAndNumber(global::System.Guid ownerId, int number) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByNumberCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.OwnerIdParameter(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.KindParameter(), global::App.Data4.RecordHelper.ToDbValue(number));
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadError(), ex);
      }
    }
    /// <summary>
    /// Walks Entries in table order, and for rows dated on or before the start of date's day writes
    /// a running Tax total that restarts whenever ProductId changes; returns the total of the last
    /// such group.
    /// </summary>
    public static decimal SumUpTo(global::CreditorRegistry.InternalDataSet data, global::System.DateTime date) {
      global::System.Guid currentId = global::System.Guid.Empty;
      decimal total;
      total = 0;
      foreach (global::CreditorRegistry.InternalDataSet.InternalDataRow row in data.Entries) {
        // Compares against date.Date, midnight of that day, so a row stamped at 09:00 on the same
        // day is excluded while one at exactly midnight is included.
        if (global::System.DateTime.Compare(date.Date, row.OrderDate) >= 0) {
          // The total restarts on any change of product from the previous counted row, so rows
          // must be grouped by product; for P1 10, P1 5, P2 3 the Tax values are 10, 15 and 3 and
          // the method returns 3.
          if (currentId != row.ProductId) {
            currentId = row.ProductId;
            total = 0;
          }
          row.Tax = decimal.Add(total, row.UnitPrice);
          total = row.Tax;
        }
      }
      return total;
    }
    /// <summary>
    /// Loads kind 1 rows for an account with SelectOpeningCommand.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadOpeningRows(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectOpeningCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 1);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRowsError(), ex);
      }
    }
    /// <summary>
    /// Loads kind 2 rows for an account with SelectClosingCommand.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadClosingRows(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectClosingCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 2);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadClosingError(), ex);
      }
    }
    /// <summary>
    /// Loads kind 1 rows for an account with the parent id bound to Guid.Empty; ownerId is not
    /// used.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadRowsWithEmpty(global::System.Guid accountId, global::System.Guid ownerId) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        global::System.Data.IDbCommand command = dataAccess.SelectWithEmptyCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.LocalText649(), accountId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.KindParameter(), 1);
        global::App.Data4.DbAdapterHelper.AddValueParameter(command, global::App.Resources.StringTable.ParentIdParameter(), global::System.Guid.Empty);
        dataAccess.DataAdapter.SelectCommand = command;
        dataAccess.DataAdapter.Fill(data);
        data.AcceptChanges();
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRowsError(), ex);
      }
    }
    /// <summary>
    /// Reads id and label pairs from SelectLookupCommand into a list; null labels become empty
    /// strings.
    /// </summary>
    public static global::System.Collections.Generic.List<TrackedItem> LoadLookupList(global::System.Data.IDbTransaction transaction = null) {
      global::System.Collections.Generic.List<TrackedItem> items = new global::System.Collections.Generic.List<TrackedItem>();
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        // The transaction is set on the object that SelectLookupCommand returns and the command is
        // fetched again to execute, so it only applies if both calls return the same command.
        dataAccess.SelectLookupCommand().Transaction = transaction;
        global::System.Data.IDataReader reader = dataAccess.SelectLookupCommand().ExecuteReader();
        using (reader) {
          while (reader.Read()) {
            TrackedItem item = new TrackedItem();
            item.Id = reader.GetInt32(reader.GetOrdinal(global::App.Resources.StringTable.IdColumnName()));
            item.Label = string.Empty;
            // GetOrdinal is looked up by column name for each row, so column order in the result
            // does not matter.
            if (!reader.IsDBNull(reader.GetOrdinal(global::App.Resources.StringTable.LabelColumnName()))) {
              item.Label = reader.GetString(reader.GetOrdinal(global::App.Resources.StringTable.LabelColumnName()));
            }
            items.Add(item);
          }
        }
        if (reader != null && !reader.IsClosed) {
          reader.Close();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadLookupError(), ex);
      }
      return items;
    }
    /// <summary>
    /// Loads rows for one account id with SelectByIdentifierCommand.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByIdentifier(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = null;
      try {
        dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByIdentifierCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByIdentifierError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for one account id with GetAmountsCommand.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadRowsByKey(global::System.Guid accountId) {
      global::App.Data2.TransactionDataAccess dataAccess = null;
      try {
        dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.GetAmountsCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), accountId);
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByKeyError(), ex);
      }
    }
    /// <summary>
    /// Builds one unsaved transaction row for amount, posted to the procedure's first DebtorsFounds
    /// account, or to its first Mortgage account when useMortgage is set and the debtor has code 3
    /// entries, and tied to the party as creditor or debtor.
    /// </summary>
    public static global::DataSync.AccountDataSet CreateDebitEntry(global::System.Guid procedureId, global::System.Guid debtorId, double amount, string description, global::System.Guid partyId, bool isCreditor, bool useMortgage = false) {
      global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
      global::DataSync.AccountDataSet.TransactionRow row = NewEntry(data);
      row.Fee = new decimal(amount);
      // Accounts[0] throws IndexOutOfRangeException when the procedure has no account in that
      // group.
      global::System.Guid accountId = AccountRepository.LoadAccountDataByGroup(procedureId, global::GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds, null).Accounts[0].Id;
      // The mortgage group is loaded whenever useMortgage is true; its first account is used only
      // if the debtor has at least one code 3 entry.
      if (useMortgage) {
        global::DataSync.AccountDataSet mortgageAccounts = AccountRepository.LoadAccountDataByGroup(procedureId, global::GARTARO.Domain.AccountingGroupsEnum.Mortgage, null);
        if (global::DataAccess.EntryRepository.LoadByIdAndCode(debtorId, 3).Entries.Count > 0) {
          accountId = mortgageAccounts.Accounts[0].Id;
        }
      }
      row.AccountId = accountId;
      row.UpdatedAt = global::System.DateTime.Now;
      row.IsPosted = false;
      row.Date = global::System.DateTime.Now;
      row.Description = description;
      // Replaces the TransactionId that NewEntry set with another new one.
      row.TransactionId = global::System.Guid.NewGuid();
      // Amount is set to 1 here, while CreateCreditEntry uses 3 for its paired rows.
      row.Amount = 1;
      row.Comment = string.Empty;
      // Only one of CreditorId and DebtorId is set; the other stays null.
      if (isCreditor) {
        row.CreditorId = partyId;
      }
      else {
        row.DebtorId = partyId;
      }
      // The row is added to the dataset but nothing is written to the database; the caller saves
      // it.
      data.Transactions.AddTransactionRow(row);
      return data;
    }
    /// <summary>
    /// Builds unsaved rows for a credit of amount: a single row when the debtor has no code 2
    /// entries, otherwise a pair linked by a shared LinkId where a counter row on the first Makings
    /// account carries the negated fee.
    /// </summary>
    public static global::DataSync.AccountDataSet CreateCreditEntry(global::System.Guid procedureId, global::System.Guid debtorId, double amount, global::System.Guid partyId, bool isCreditor, string suffix, bool useMortgage = false) {
      global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
      // Both texts end with suffix; the mortgage case below swaps in mortgage prefixes.
      string debitText = global::App.Resources.StringTable.DebitDescriptionPrefix() + suffix;
      string transferText = global::App.Resources.StringTable.TransferDescriptionPrefix() + suffix;
      global::DataSync.AccountDataSet.TransactionRow row = NewEntry(data);
      row.Fee = new decimal(amount);
      global::System.Guid accountId = AccountRepository.LoadAccountDataByGroup(procedureId, global::GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds, null).Accounts[0].Id;
      global::DataSync.AccountDataSet mortgageAccounts;
      // Account and texts switch to the mortgage variants only when useMortgage is set and the
      // debtor has code 3 entries.
      if (useMortgage) {
        mortgageAccounts = AccountRepository.LoadAccountDataByGroup(procedureId, global::GARTARO.Domain.AccountingGroupsEnum.Mortgage, null);
        if (global::DataAccess.EntryRepository.LoadByIdAndCode(debtorId, 3).Entries.Count > 0) {
          accountId = mortgageAccounts.Accounts[0].Id;
          debitText = global::App.Resources.StringTable.MortgageDebitDescriptionPrefix() + suffix;
          transferText = global::App.Resources.StringTable.MortgageTransferDescriptionPrefix() + suffix;
        }
      }
      row.AccountId = accountId;
      row.UpdatedAt = global::System.DateTime.Now;
      row.IsPosted = false;
      row.Date = global::System.DateTime.Now;
      row.TransactionId = global::System.Guid.NewGuid();
      row.Amount = 3;
      row.Comment = string.Empty;
      if (isCreditor) {
        row.CreditorId = partyId;
      }
      else {
        row.DebtorId = partyId;
      }
      // The Makings group is loaded in both branches, but its account is only used for the counter
      // row.
      global::DataSync.AccountDataSet makingsAccounts = AccountRepository.LoadAccountDataByGroup(procedureId, global::GARTARO.Domain.AccountingGroupsEnum.Makings, null);
      // With no code 2 entries the single row gets Amount 1 and the debit text, the same Amount
      // CreateDebitEntry uses.
      if (global::DataAccess.EntryRepository.LoadByIdAndCode(debtorId, 2).Entries.Count == 0) {
        row.Amount = 1;
        row.Description = debitText;
      }
      else {
        global::DataSync.AccountDataSet.TransactionRow counterRow = NewEntry(data);
        // For amount 100 the main row's Fee is 100 and the counter row's Fee is -100, so the pair
        // sums to zero.
        counterRow.Fee = new decimal(-1 * amount);
        counterRow.AccountId = makingsAccounts.Accounts[0].Id;
        counterRow.UpdatedAt = global::System.DateTime.Now;
        // One new LinkId is shared by both rows; LoadByGuid follows this link to load the other
        // row of the pair.
        row.LinkId = global::System.Guid.NewGuid();
        counterRow.LinkId = row.LinkId;
        counterRow.IsPosted = false;
        counterRow.Date = global::System.DateTime.Now;
        counterRow.TransactionId = global::System.Guid.NewGuid();
        counterRow.Amount = 3;
        row.Amount = 3;
        row.Description = transferText;
        counterRow.Description = transferText;
        counterRow.Comment = string.Empty;
        if (isCreditor) {
          counterRow.CreditorId = partyId;
        }
        else {
          counterRow.DebtorId = partyId;
        }
        counterRow.IsCounterEntry = true;
        // The counter row is added before the main row, so it comes first in the Transactions
        // table.
        data.Transactions.AddTransactionRow(counterRow);
      }
      data.Transactions.AddTransactionRow(row);
      return data;
    }
    /// <summary>
    /// Runs HasRowsCommand for an owner and converts the scalar with the Visual Basic ToBoolean
    /// rules, so a non-zero number or a "True" string gives true.
    /// </summary>
    public static bool HasRows(global::System.Guid ownerId) {
      global::App.Data2.TransactionDataAccess dataAccess = null;
      try {
        dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        dataAccess.DataAdapter.SelectCommand = dataAccess.HasRowsCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(dataAccess.DataAdapter.SelectCommand.ExecuteScalar());
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.HasRowsError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for a customer id, optionally inside the caller's transaction.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByCustomer(global::System.Guid customerId, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = null;
      try {
        dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByCustomerCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.CustomerParameter(), customerId);
        if (transaction != null) {
          dataAccess.DataAdapter.SelectCommand.Transaction = transaction;
        }
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        // Without a caller transaction, any transaction held by the access object is rolled back
        // before rethrowing.
        if (transaction == null) {
          dataAccess.Transaction?.Rollback();
        }
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByCustomerError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for an item id, optionally inside the caller's transaction.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByItem(global::System.Guid itemId, global::System.Data.IDbTransaction transaction = null) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByItemCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.ItemParameter(), itemId);
        if (transaction != null) {
          dataAccess.DataAdapter.SelectCommand.Transaction = transaction;
        }
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByItemError(), ex);
      }
    }
    /// <summary>
    /// Loads rows for an owner id with SelectBySourceCommand, optionally inside the caller's
    /// transaction.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadBySource(global::System.Guid ownerId, global::System.Data.IDbTransaction transaction = null) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectBySourceCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.OwnerIdParameter(), ownerId);
        if (transaction != null) {
          dataAccess.DataAdapter.SelectCommand.Transaction = transaction;
        }
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadBySourceError(), ex);
      }
    }
    /// <summary>
    /// Loads an account's rows between two dates; how the bounds are compared is set by
    /// SelectByDateRangeCommand.
    /// </summary>
    public static global::DataSync.AccountDataSet LoadByDateRange(global::System.Guid accountId, global::System.DateTime dateFrom, global::System.DateTime dateTo) {
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::DataSync.AccountDataSet data = new global::DataSync.AccountDataSet();
        dataAccess.DataAdapter.SelectCommand = dataAccess.SelectByDateRangeCommand();
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(accountId));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.DateFromParameter(), global::App.Data4.RecordHelper.ToDbValue(dateFrom));
        global::App.Data4.DbAdapterHelper.AddValueParameter(dataAccess.DataAdapter.SelectCommand, global::App.Resources.StringTable.DateToParameter(), global::App.Data4.RecordHelper.ToDbValue(dateTo));
        dataAccess.DataAdapter.Fill(data);
        return data;
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByDateRangeError(), ex);
      }
    }
    /// <summary>
    /// Writes the pending inserts, then updates, then deletes of the Transactions table in separate
    /// passes, in the caller's transaction or one owned, committed and rolled back here.
    /// </summary>
    public static void SaveChangesBatch(global::DataSync.AccountDataSet data, global::System.Data.IDbTransaction transaction = null) {
      global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      try {
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = ((global::DataSync.AdapterBase)dataAccess).Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
        }
        else {
          ((global::DataSync.AdapterBase)dataAccess).Transaction = transaction;
        }
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.InsertCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.UpdateCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        ((global::DataSync.AdapterBase)dataAccess).DataAdapter.DeleteCommand.Transaction = ((global::DataSync.AdapterBase)dataAccess).Transaction;
        // The delete command gets a Guid id parameter tied to the id source column, so each
        // deleted row supplies its own key.
        global::App.Data4.DbAdapterHelper.AddSizedParameter(((global::DataSync.AdapterBase)dataAccess).DataAdapter.DeleteCommand, global::App.Resources.StringTable.IdParameter(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.IdColumnSource());
        // Each GetChanges call builds a fresh copy, or null when no row is in that state; only
        // copies are passed to UpdateTable, so row states in data are left for the caller to
        // accept.
        if (data.Transactions.GetChanges(global::System.Data.DataRowState.Added) != null) {
          global::App.Data4.DbAdapterHelper.UpdateTable(((global::DataSync.AdapterBase)dataAccess).DataAdapter, data.Transactions.GetChanges(global::System.Data.DataRowState.Added));
        }
        if (data.Transactions.GetChanges(global::System.Data.DataRowState.Modified) != null) {
          global::App.Data4.DbAdapterHelper.UpdateTable(((global::DataSync.AdapterBase)dataAccess).DataAdapter, data.Transactions.GetChanges(global::System.Data.DataRowState.Modified));
        }
        if (data.Transactions.GetChanges(global::System.Data.DataRowState.Deleted) != null) {
          global::App.Data4.DbAdapterHelper.UpdateTable(((global::DataSync.AdapterBase)dataAccess).DataAdapter, data.Transactions.GetChanges(global::System.Data.DataRowState.Deleted));
        }
        // A caller-supplied transaction is left open; the caller commits it.
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction.Commit();
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        if (transaction == null) {
          ((global::DataSync.AdapterBase)dataAccess).Transaction?.Rollback();
        }
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveBatchError(), ex);
      }
    }
    /// <summary>
    /// Runs an account search with the string-table search text and returns a map from the first
    /// column's Guid to the second column's boolean.
    /// </summary>
    public static global::System.Collections.Generic.Dictionary<global::System.Guid, bool> LoadFlags(global::System.Guid accountId) {
      global::System.Collections.Generic.Dictionary<global::System.Guid, bool> flags = new global::System.Collections.Generic.Dictionary<global::System.Guid, bool>();
      try {
        global::App.Data2.TransactionDataAccess dataAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        string searchText = global::App.Resources.StringTable.FlagsSearchText();
        global::System.Data.IDbCommand command = dataAccess.CreateAccountSearchCommand(accountId, searchText);
        using (command) {
          using (global::System.Data.IDataReader reader = command.ExecuteReader()) {
            while (reader.Read()) {
              global::System.Guid id = reader.GetGuid(0);
              bool flag = reader.GetBoolean(1);
              // Dictionary.Add throws ArgumentException on a repeated Guid, which is wrapped and
              // rethrown like any other failure.
              flags.Add(id, flag);
            }
          }
        }
      } catch (global::System.Exception caught) {
        global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
        global::System.Exception ex = caught;
        throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadFlagsError(), ex);
      }
      return flags;
    }
    /// <summary>
    /// Class-level logger, used by LoadByGuid for its warning; the nested calculators declare their
    /// own loggers.
    /// </summary>
    private static readonly log4net.ILog log = global::AmaCore.LogFactory.GetLogger();
  }
}
