/*
 * Posts accounting entries for one procedure's debtor, either from the debtor-funds account or
 * from the own-funds account. PostAccountingEntries loads the procedure, debtor, manager and
 * accounts, then opens one ReadCommitted transaction on the shared DbConnectionManager.Connection
 * and passes it to every helper that writes. For each extracted item whose trimmed D parses as a
 * number not yet in the tracked lookup, it builds and inserts a transaction row, flags the item as
 * extracted, inserts a claim under one shared registry entry, links the transaction to that claim
 * and, for debtor funds only, records a payment. Items already tracked only raise ItemProcessed,
 * and each posted item raises EntryPosted. Any failure inside the loop rolls back all of this work
 * and is rethrown as DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using GARTARO.Domain;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
  /// <summary>
  /// Exposed to COM. Instances hold only a logger and two event lists, so one processor can run
  /// PostAccountingEntries repeatedly, with each call opening and ending its own transaction.
  /// </summary>
  [ComVisible(true)]
  public class PostingProcessor
  {
    /// <summary>
    /// Used for a debug line per already-tracked item and an error line when posting fails.
    /// </summary>
    private readonly log4net.ILog log;

    public PostingProcessor() => this.log = log4net.LogManager.GetLogger(typeof (PostingProcessor));

    /// <summary>
    /// Raised once per newly posted item, after all of its rows have been written but before the
    /// transaction commits, so a later failure can still undo what a handler was told about.
    /// </summary>
    public event EntryPostedHandler EntryPosted;

    /// <summary>
    /// Raised for an item whose number already exists in the tracked lookup; such an item gets no
    /// new rows and is not flagged again.
    /// </summary>
    public event ItemProcessedHandler ItemProcessed;

    /// <summary>
    /// fromDebtorFunds selects the account group, whether the transaction gets a Reference, the
    /// claim text and whether a payment is written. parentId is stored on every claim, and
    /// flagValue overwrites the L flag on every new transaction row.
    /// </summary>
    public void PostAccountingEntries(Guid procedureId, bool fromDebtorFunds, Guid parentId, bool flagValue)
    {
      global::CreditorRegistry.ManagerProcedureDataSet procedure = global::DataSync.ProcedureService.LoadByIdentifier(procedureId);
      // Debtor and manager ids come from the first procedure row, so a procedure without rows
      // fails here, before any transaction exists.
      Guid debtorId = procedure.A[0].B;
      Guid managerId = procedure.A[0].A;
      global::DataSync.DebtorTable debtor = PersonRecordLoader.LoadByGuid(debtorId);
      global::CreditorRegistry.ManagerDataSet manager = global::DataAccess.DebtorRepository2.B(managerId);
      // Fixed lower date for the item query; LoadExtractedItems passes only its date part.
      DateTime startDate = new DateTime(2019, 9, 16);
      // Loaded with no transaction or connection, so this read happens outside the posting
      // transaction.
      global::DataSync.AccountDataSet accounts = AccountRepository.LoadAccountDataOnConnection(procedureId, (IDbTransaction) null, (IDbConnection) null);
      global::DataSync.AccountDataSet.AccountRow debtorFundsAccount = (global::DataSync.AccountDataSet.AccountRow) null;
      global::CreditorRegistry.AccountSet entries = (global::CreditorRegistry.AccountSet) null;
      global::DataSync.AccountDataSet.AccountRow ownFundsAccount = (global::DataSync.AccountDataSet.AccountRow) null;
      if (fromDebtorFunds)
      {
        debtorFundsAccount = this.FindAccount(accounts, AccountingGroupsEnum.DebtorsFounds);
        if (debtorFundsAccount == null)
          throw new Exception(StringTable.XF());
        // The first row of these entries supplies the Reference for every debtor-funds transaction
        // later on.
        entries = global::DataAccess.EntryRepository.LoadByIdAndCode(debtorId, 1);
        // Guards the later read of entries.A[0], which would fail if M were zero. The exceptions
        // thrown before the try block are plain Exceptions with no rollback, because nothing has
        // been written yet.
        if (entries.A.M == 0 && fromDebtorFunds)
          throw new Exception(StringTable.Xf());
      }
      else
      {
        ownFundsAccount = this.FindAccount(accounts, AccountingGroupsEnum.OwnFoundsAU);
        if (ownFundsAccount == null)
          throw new Exception(StringTable.XG());
      }
      // Runs before the transaction begins, so an address record it inserts is not undone by a
      // later rollback.
      global::CreditorRegistry.BankContactCollection addresses = this.GetManagerAddresses(manager);
      // Every later helper builds its adapter over this same connection and sets this transaction
      // on its command, so all inserts and updates commit or roll back together.
      IDbTransaction transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
      global::DataSync.IdDataSet extracted = (global::DataSync.IdDataSet) null;
      // Kept outside the loop so the catch block can log the key of the item that was being
      // handled when the failure happened.
      global::DataSync.IdDataSet.IdRow item = (global::DataSync.IdDataSet.IdRow) null;
      try
      {
        extracted = this.LoadExtractedItems(debtorId, startDate, transaction);
        // Called once per run, so every claim created below points to the same registry entry. The
        // contact id comes from the first address row.
        Guid registryEntryId = this.GetOrCreateRegistryEntry(addresses.A[0].A, procedureId, transaction);
        // Grouping by Id and keeping the first of each group removes duplicate ids, which
        // ToDictionary would otherwise reject with an exception. For example, two tracked items
        // with Id 7 become a single key 7 that holds the earlier one.
        Dictionary<long, TrackedItem> processed = AccountRepository2.LoadLookupList(transaction).GroupBy<TrackedItem, long>((Func<TrackedItem, long>) (tracked => tracked.Id)).Select<IGrouping<long, TrackedItem>, TrackedItem>((Func<IGrouping<long, TrackedItem>, TrackedItem>) (group => group.First<TrackedItem>())).ToDictionary<TrackedItem, long, TrackedItem>((Func<TrackedItem, long>) (tracked => tracked.Id), (Func<TrackedItem, TrackedItem>) (tracked => tracked));
        foreach (DataRow row in extracted.A.Rows)
        {
          item = (global::DataSync.IdDataSet.IdRow) row;
          long number = 0;
          // An item whose D does not parse as a long after trimming is skipped silently. It raises
          // no event and is not flagged as extracted, so a later run reads it again.
          if (long.TryParse(item.D.Trim(), out number))
          {
            TrackedItem trackedItem = (TrackedItem) null;
            processed.TryGetValue(number, out trackedItem);
            if (trackedItem != null)
            {
              ItemProcessedHandler itemProcessed = this.ItemProcessed;
              if (itemProcessed != null)
                itemProcessed(trackedItem);
              this.log.DebugFormat(StringTable.Xg(), (object) number);
            }
            else
            {
              global::DataSync.AccountDataSet transactionSet;
              if (fromDebtorFunds)
              {
                Guid entryId = entries.A[0].A;
                Guid accountId = debtorFundsAccount.AccountId;
                // The four-argument overload also sets Reference to the entry id. The own-funds
                // branch uses the overload without it.
                transactionSet = this.CreateTransaction(item, debtor.A[0], entryId, accountId);
              }
              else
              {
                Guid accountId = ownFundsAccount.AccountId;
                transactionSet = this.CreateTransaction(item, debtor.A[0], accountId);
              }
              // Captured before insertion. The Amount in it is the positive cost, because the Fee
              // was stored as a negative.
              PostingInfo info = this.CreatePostingInfo(transactionSet);
              // These two fields are written after the row is built so they reach the database in
              // the insert. L replaces the false value that FillTransaction set.
              transactionSet.Transactions[0].l = number;
              transactionSet.Transactions[0].L = flagValue;
              this.InsertTransactions(transactionSet, transaction);
              bool isExtracted = true;
              // The flag is written inside the transaction, so a failure later in this iteration
              // or in a later one also clears it again.
              this.SetExtracted(item, isExtracted, transaction);
              global::CreditorRegistry.CreditorRegistryDataSet claim = this.CreateClaim(info.Date, registryEntryId, info.Amount, info.Id, procedureId, parentId, fromDebtorFunds, transaction);
              // Inserting returns the claim's Identifier. Linking and the payment both need that
              // value, so they must come after this step.
              Guid claimId = this.InsertClaim(claim, transaction);
              this.LinkTransaction(info.Id, claimId, transaction);
              if (fromDebtorFunds)
              {
                global::CreditorRegistry.CreditorRegistryDataSet payment = this.CreatePayment(claimId, info.Date, info.Amount, procedureId, transaction);
                this.InsertPayment(payment, transaction);
              }
              EntryPostedHandler entryPosted = this.EntryPosted;
              if (entryPosted != null)
              {
                TimedAmountEventArgs args = new TimedAmountEventArgs(info.Date, info.Amount);
                entryPosted((object) this, args);
              }
            }
          }
        }
        // Reached only when every item succeeded; a single failing item undoes the whole run.
        transaction.Commit();
      }
      catch (Exception ex)
      {
        // Rolls back only while the connection is still open, because a closed connection can no
        // longer roll back.
        if (transaction != null && transaction.Connection.State != ConnectionState.Closed)
          transaction.Rollback();
        // item is null when the failure happens before the first row is read, for example while
        // loading items or the registry entry, so nothing item-specific is logged then.
        if (item != null)
          this.log.Error((object) string.Format(StringTable.XH(), (object) item.A), ex);
        throw new global::DataSync.DataAccessException(StringTable.Xh(), ex);
      }
    }

    private PostingInfo CreatePostingInfo(global::DataSync.AccountDataSet transactionSet)
    {
      return new PostingInfo()
      {
        Id = transactionSet.Transactions[0].TransactionId,
        Date = transactionSet.Transactions[0].I,
        Amount = Decimal.Multiply(Decimal.MinusOne, transactionSet.Transactions[0].Fee)
      };
    }

    /// <summary>
    /// Only InsertCommand is attached, so this relies on the set holding just the newly Added row
    /// built by CreateTransaction. It has no try block, so errors reach the main catch unwrapped.
    /// </summary>
    private void InsertTransactions(global::DataSync.AccountDataSet transactionSet, IDbTransaction transaction)
    {
      global::App.Data2.TransactionDataAccess transactionAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
      transactionAccess.DataAdapter.InsertCommand = ((global::DataSync.AdapterBase) transactionAccess).InsertCommand;
      transactionAccess.DataAdapter.InsertCommand.Transaction = transaction;
      transactionAccess.DataAdapter.Update(transactionSet);
    }

    /// <summary>
    /// Returns the first account row where k() is false and d equals the numeric value of the
    /// group, or null when there is none; the caller turns null into an exception.
    /// </summary>
    private global::DataSync.AccountDataSet.AccountRow FindAccount(global::DataSync.AccountDataSet accounts, AccountingGroupsEnum group)
    {
      foreach (DataRow row in accounts.Accounts.Rows)
      {
        global::DataSync.AccountDataSet.AccountRow account = (global::DataSync.AccountDataSet.AccountRow) row;
        if (!account.k() && account.d == (int) group)
          return account;
      }
      return (global::DataSync.AccountDataSet.AccountRow) null;
    }

    /// <summary>
    /// Builds a set with exactly one transaction row; callers read Transactions[0] and rely on that
    /// single row. FillTransaction must run before ApplyCost because ApplyCost looks up the cost by
    /// row.Date.
    /// </summary>
    private global::DataSync.AccountDataSet CreateTransaction(global::DataSync.IdDataSet.IdRow item, global::DataSync.DebtorTable.DebtorRow debtor)
    {
      global::DataSync.AccountDataSet transactionSet = new global::DataSync.AccountDataSet();
      global::DataSync.AccountDataSet.TransactionRow row = transactionSet.Transactions.T();
      this.FillTransaction(row, item);
      this.ApplyCost(row, debtor);
      transactionSet.Transactions.A(row);
      return transactionSet;
    }

    /// <summary>
    /// Used for own-funds posting: the base row plus the target account.
    /// </summary>
    private global::DataSync.AccountDataSet CreateTransaction(global::DataSync.IdDataSet.IdRow item, global::DataSync.DebtorTable.DebtorRow debtor, Guid accountId)
    {
      global::DataSync.AccountDataSet transactionSet = this.CreateTransaction(item, debtor);
      transactionSet.Transactions[0].AccountId = accountId;
      return transactionSet;
    }

    /// <summary>
    /// Used for debtor-funds posting: the base row, the target account and the entry id as
    /// Reference.
    /// </summary>
    private global::DataSync.AccountDataSet CreateTransaction(
      global::DataSync.IdDataSet.IdRow item,
      global::DataSync.DebtorTable.DebtorRow debtor,
      Guid entryId,
      Guid accountId)
    {
      global::DataSync.AccountDataSet transactionSet = this.CreateTransaction(item, debtor);
      transactionSet.Transactions[0].AccountId = accountId;
      transactionSet.Transactions[0].Reference = entryId;
      return transactionSet;
    }

    /// <summary>
    /// Reads the transaction by id through the caller's transaction, so it finds the row that
    /// InsertTransactions inserted earlier in the same run.
    /// </summary>
    private global::DataSync.AccountDataSet LoadTransaction(Guid transactionId, IDbTransaction transaction)
    {
      global::DataSync.AccountDataSet transactionSet = new global::DataSync.AccountDataSet();
      try
      {
        global::App.Data2.TransactionDataAccess transactionAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        transactionAccess.DataAdapter.SelectCommand = ((global::DataSync.AdapterBase) transactionAccess).SelectCommand;
        transactionAccess.DataAdapter.SelectCommand.Transaction = transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(transactionAccess.DataAdapter.SelectCommand, StringTable.uF(), (object) transactionId);
        transactionAccess.DataAdapter.Fill(transactionSet);
        return transactionSet;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.XI(), ex);
      }
    }

    /// <summary>
    /// The row is reloaded rather than reused. Fill returns it as Unchanged, so setting K marks it
    /// Modified, and Update then sends it through the UpdateCommand.
    /// </summary>
    private void LinkTransaction(Guid transactionId, Guid claimId, IDbTransaction transaction)
    {
      global::DataSync.AccountDataSet transactionSet = this.LoadTransaction(transactionId, transaction);
      // Unless r on the reloaded table is positive, the method returns without linking and without
      // raising an error.
      if (transactionSet.Transactions.r <= 0L)
        return;
      transactionSet.Transactions[0].K = claimId;
      try
      {
        global::App.Data2.TransactionDataAccess transactionAccess = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        transactionAccess.DataAdapter.UpdateCommand = ((global::DataSync.AdapterBase) transactionAccess).UpdateCommand;
        transactionAccess.DataAdapter.UpdateCommand.Transaction = transaction;
        transactionAccess.DataAdapter.Update(transactionSet);
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.Xi(), ex);
      }
    }

    private void FillTransaction(global::DataSync.AccountDataSet.TransactionRow row, global::DataSync.IdDataSet.IdRow item)
    {
      row.k = true;
      row.L = false;
      row.h = StringTable.XJ();
      row.o = StringTable.Xj();
      // The creation timestamp j keeps the current time of day, unlike the posting dates set
      // below.
      row.j = DateTime.Now;
      DateTime dateTime = new DateTime(item.C.Year, item.C.Month, item.C.Day, 0, 0, 0, DateTimeKind.Local);
      row.I = dateTime;
      row.Date = dateTime;
      // A fresh id for each row. CreatePostingInfo and LinkTransaction later find this exact row
      // by this id.
      row.TransactionId = Guid.NewGuid();
      row.Amount = (byte) 2;
      string description = this.BuildDescription(item);
      row.d = description;
      row.c = StringTable.XK();
      row.D = StringTable.Xk();
    }

    /// <summary>
    /// Builds the row text from the place, the day number, the month name and an optional suffix.
    /// The place is the XL text when i() is true; otherwise it is item.c translated, with a prefix
    /// removed, then lowercased.
    /// </summary>
    private string BuildDescription(global::DataSync.IdDataSet.IdRow item)
    {
      string str = !item.i() ? this.TranslatePlaceName(item.c) : StringTable.XL();
      string place = this.StripPlacePrefix(str).ToLower();
      // Twelve names indexed by month minus one; for example, a month of 3 reads index 2.
      string[] months = new string[12]
      {
        StringTable.Xl(),
        StringTable.XM(),
        StringTable.Xm(),
        StringTable.XN(),
        StringTable.Xn(),
        StringTable.XO(),
        StringTable.Xo(),
        StringTable.XP(),
        StringTable.Xp(),
        StringTable.XQ(),
        StringTable.Xq(),
        StringTable.XR()
      };
      DateTime date = item.C;
      int day = date.Day;
      date = item.C;
      int index = date.Month - 1;
      string month = months[index];
      string suffix = string.Empty;
      // The suffix is D unless j() is true, in which case it stays empty.
      if (!item.j())
        suffix = item.D;
      return string.Format(StringTable.Xr(), new object[4]
      {
        (object) place,
        (object) day,
        (object) month,
        (object) suffix
      });
    }

    /// <summary>
    /// The cost is looked up by the row's date. When the settings return null for that date, the
    /// cost stays zero and the Fee becomes zero. Otherwise the person or company cost is chosen by
    /// the debtor type and stored negated.
    /// </summary>
    private void ApplyCost(global::DataSync.AccountDataSet.TransactionRow row, global::DataSync.DebtorTable.DebtorRow debtor)
    {
      Decimal cost = new Decimal();
      global::GARTARO.Settings.Model.ElrolorPairCost elrolorOutcomesCost = ((global::GARTARO.Settings.Interfaces.IAMAPSettings) global::GARTARO.Settings.CommonSettings.AMASettings).ElrolorOutcomesCost[row.Date];
      if (elrolorOutcomesCost != null)
        cost = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor) ? elrolorOutcomesCost.PersonCost : elrolorOutcomesCost.CompanyCost;
      row.Fee = Decimal.Multiply(Decimal.MinusOne, cost);
    }

    /// <summary>
    /// Compares the name against a fixed chain of texts in order; the first equal text wins. Any
    /// name that matches nothing, including null, falls through to yi(), and several matches also
    /// map to yi().
    /// </summary>
    private string TranslatePlaceName(string name)
    {
      if (name == StringTable.XS())
        return StringTable.YB();
      if (name == StringTable.ws())
        return StringTable.Yb();
      if (name == StringTable.wt())
        return StringTable.YC();
      if (name == StringTable.Xs())
        return StringTable.Yc();
      if (name == StringTable.XT())
        return StringTable.YD();
      if (name == StringTable.Xt())
        return StringTable.Yd();
      if (name == StringTable.XU())
        return StringTable.YE();
      if (name == StringTable.Xu())
        return StringTable.Ye();
      if (name == StringTable.XV())
        return StringTable.YF();
      if (name == StringTable.Xv())
        return StringTable.Yf();
      if (name == StringTable.XW())
        return StringTable.YG();
      if (name == StringTable.Xw())
        return StringTable.Yg();
      if (name == StringTable.XX())
        return StringTable.YH();
      if (name == StringTable.Xx())
        return StringTable.yi();
      if (name == StringTable.XY())
        return StringTable.Yh();
      if (name == StringTable.wU())
        return StringTable.YI();
      if (name == StringTable.Xy())
        return StringTable.LocalText619();
      if (name == StringTable.XZ())
        return StringTable.Yi();
      if (name == StringTable.Xz())
        return StringTable.YJ();
      if (name == StringTable.xA())
        return StringTable.Yj();
      if (name == StringTable.xa())
        return StringTable.YK();
      if (name == StringTable.xB())
        return StringTable.Yk();
      if (name == StringTable.xb())
        return StringTable.YL();
      if (name == StringTable.xC())
        return StringTable.Yl();
      if (name == StringTable.xc())
        return StringTable.YM();
      if (name == StringTable.xD())
        return StringTable.Ym();
      if (name == StringTable.xd())
        return StringTable.YN();
      if (name == StringTable.xE())
        return StringTable.Yn();
      if (name == StringTable.xe())
        return StringTable.YO();
      if (name == StringTable.xF())
        return StringTable.Yo();
      if (name == StringTable.xf())
        return StringTable.YP();
      if (name == StringTable.xG())
        return StringTable.Yp();
      if (name == StringTable.xg())
        return StringTable.yi();
      if (name == StringTable.xH())
        return StringTable.YQ();
      if (name == StringTable.xh())
        return StringTable.yi();
      if (name == StringTable.xI())
        return StringTable.Yq();
      if (name == StringTable.xi())
        return StringTable.YR();
      if (name == StringTable.xJ())
        return StringTable.Yr();
      if (name == StringTable.xj())
        return StringTable.YS();
      if (name == StringTable.wu())
        return StringTable.Ys();
      if (name == StringTable.xK())
        return StringTable.YT();
      if (name == StringTable.xk())
        return StringTable.Yt();
      if (name == StringTable.xL())
        return StringTable.YU();
      if (name == StringTable.xl())
        return StringTable.Yu();
      if (name == StringTable.xM())
        return StringTable.YV();
      if (name == StringTable.xm())
        return StringTable.Yv();
      if (name == StringTable.xN())
        return StringTable.YW();
      if (name == StringTable.xn())
        return StringTable.Yw();
      if (name == StringTable.xO())
        return StringTable.YX();
      if (name == StringTable.xo())
        return StringTable.Yx();
      if (name == StringTable.xP())
        return StringTable.YY();
      if (name == StringTable.xp())
        return StringTable.Yy();
      if (name == StringTable.xQ())
        return StringTable.YZ();
      if (name == StringTable.xq())
        return StringTable.Yz();
      if (name == StringTable.xR())
        return StringTable.yA();
      if (name == StringTable.xr())
        return StringTable.ya();
      if (name == StringTable.xS())
        return StringTable.yB();
      if (name == StringTable.xs())
        return StringTable.yb();
      if (name == StringTable.xT())
        return StringTable.yC();
      if (name == StringTable.xt())
        return StringTable.yc();
      if (name == StringTable.xU())
        return StringTable.yD();
      if (name == StringTable.xu())
        return StringTable.yd();
      if (name == StringTable.xV())
        return StringTable.yE();
      if (name == StringTable.wV())
        return StringTable.LocalText622();
      if (name == StringTable.xv())
        return StringTable.LocalText623();
      if (name == StringTable.xW())
        return StringTable.ye();
      if (name == StringTable.xw())
        return StringTable.yF();
      if (name == StringTable.xX())
        return StringTable.yf();
      if (name == StringTable.xx())
        return StringTable.yG();
      if (name == StringTable.xY())
        return StringTable.yg();
      if (name == StringTable.xy())
        return StringTable.yH();
      if (name == StringTable.xZ())
        return StringTable.yi();
      if (name == StringTable.xz())
        return StringTable.yh();
      if (name == StringTable.YA())
        return StringTable.yI();
      if (name == StringTable.Ya())
        return StringTable.yi();
      // A yi() result makes StripPlacePrefix return the XL text, so unmatched names end up with
      // the same place as items where i() is true.
      return StringTable.yi();
    }

    /// <summary>
    /// Compares with yi() using a case-sensitive binary comparison, since the text-compare flag is
    /// false, before trimming. Otherwise it removes at most one prefix: the first one in array
    /// order that the lowercased name starts with. The removal works on the trimmed name in its
    /// original case, cutting as many characters as the prefix has, and the result is trimmed
    /// again.
    /// </summary>
    private string StripPlacePrefix(string name)
    {
      if (Operators.CompareString(name, StringTable.yi(), false) == 0)
        return StringTable.XL();
      name = name.Trim();
      string lower = name.ToLower();
      string[] prefixes = new string[9]
      {
        StringTable.yJ(),
        StringTable.LocalText610(),
        StringTable.yj(),
        StringTable.yK(),
        StringTable.yk(),
        StringTable.yL(),
        StringTable.yl(),
        StringTable.yM(),
        StringTable.ym()
      };
      for (int index = 0; index < prefixes.Length; ++index)
      {
        string prefix = prefixes[index];
        if (lower.StartsWith(prefix))
        {
          name = this.RemovePrefix(name, prefix);
          break;
        }
      }
      return name.Trim();
    }

    private string RemovePrefix(string text, string prefix) => text.Remove(0, prefix.Length);

    /// <summary>
    /// Selects the debtor's items with the date parameter set to midnight of the given day, inside
    /// the posting transaction. Any error is replaced by a plain Exception carrying the yn text,
    /// and the original exception is not attached.
    /// </summary>
    private global::DataSync.IdDataSet LoadExtractedItems(Guid debtorId, DateTime date, IDbTransaction transaction)
    {
      global::App.Data2.ExchangeCommandAdapter adapter = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
      try
      {
        global::DataSync.IdDataSet items = new global::DataSync.IdDataSet();
        adapter.DataAdapter.SelectCommand = adapter.SelectRevisionCommand;
        global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText680(), global::App.Data4.RecordHelper.ToDbValue((object) debtorId));
        global::App.Data4.DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.yN(), (object) date.Date, DbType.DateTime);
        adapter.DataAdapter.SelectCommand.Transaction = transaction;
        adapter.DataAdapter.Fill(items);
        return items;
      }
      catch (Exception)
      {
        throw new Exception(StringTable.yn());
      }
    }

    /// <summary>
    /// Sets d on the in-memory row, then writes the flag for the row's key A with a direct
    /// non-query command in the caller's transaction; the DataAdapter itself is never run here.
    /// </summary>
    private void SetExtracted(global::DataSync.IdDataSet.IdRow item, bool extracted, IDbTransaction transaction)
    {
      item.d = extracted;
      try
      {
        global::App.Data2.ExchangeCommandAdapter adapter = new global::App.Data2.ExchangeCommandAdapter(ref global::App.Data4.DbConnectionManager.Connection);
        adapter.DataAdapter.UpdateCommand = adapter.SelectAllDebtsCommand;
        adapter.SelectAllDebtsCommand.Transaction = transaction;
        global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectAllDebtsCommand, StringTable.yO(), (object) extracted);
        global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectAllDebtsCommand, StringTable.Xb(), (object) item.A);
        adapter.SelectAllDebtsCommand.ExecuteNonQuery();
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yo(), ex);
      }
    }

    /// <summary>
    /// Throws when BO() is true on the first manager row. Otherwise it looks up contacts by the
    /// manager's o value; when none exist it inserts one with no transaction and looks them up
    /// again. The caller then reads the first row of the result.
    /// </summary>
    private global::CreditorRegistry.BankContactCollection GetManagerAddresses(global::CreditorRegistry.ManagerDataSet manager)
    {
      if (manager.Managers[0].BO())
        throw new Exception(StringTable.yP());
      global::CreditorRegistry.BankContactCollection addresses = global::DataAccess.AddressRepository.LoadByEmail(manager.Managers[0].o, new Guid());
      global::CreditorRegistry.BankContactCollection result;
      if (addresses.A.ab > 0L)
      {
        result = addresses;
      }
      else
      {
        global::DataAccess.AddressRepository.InsertRecord(manager.Managers[0], (IDbTransaction) null);
        addresses = global::DataAccess.AddressRepository.LoadByEmail(manager.Managers[0].o, new Guid());
        result = addresses;
      }
      return result;
    }

    /// <summary>
    /// Reuses the first registry entry for this procedure and contact that matches codes 11 and 0.
    /// Only when none is found does it create and insert one, inside the posting transaction.
    /// </summary>
    private Guid GetOrCreateRegistryEntry(Guid contactId, Guid procedureId, IDbTransaction transaction)
    {
      global::CreditorRegistry.CreditorRegistryDataSet registry = new global::CreditorRegistry.CreditorRegistryDataSet();
      global::DataAccess.DataSetLoader2.LinkEntriesByType(procedureId, (byte) 11, (byte) 0, contactId, registry, false, transaction);
      Guid entryId;
      if (registry.A.am > 0L)
      {
        entryId = registry.A[0].A;
      }
      else
      {
        registry = this.CreateRegistryEntry(contactId, procedureId, transaction);
        entryId = this.InsertRegistryEntry(registry, transaction);
      }
      return entryId;
    }

    /// <summary>
    /// A and SessionId share one new id. b and C each take the matching query result plus one; a
    /// result of 4 gives 5, and an empty result, read as 0, gives 1.
    /// </summary>
    private global::CreditorRegistry.CreditorRegistryDataSet CreateRegistryEntry(Guid contactId, Guid procedureId, IDbTransaction transaction)
    {
      global::CreditorRegistry.CreditorRegistryDataSet registry = new global::CreditorRegistry.CreditorRegistryDataSet();
      global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow entry = registry.A.aO();
      entry.A = Guid.NewGuid();
      entry.SessionId = entry.A;
      entry.a = contactId;
      entry.RecordId = procedureId;
      entry.d = (byte) 0;
      entry.D = (byte) 11;
      entry.b = (long) (this.GetCreditorNumber(procedureId, contactId, transaction) + 1);
      entry.C = (long) (this.GetNextNumberLine(procedureId, transaction) + 1);
      registry.A.A(entry);
      return registry;
    }

    /// <summary>
    /// Runs inside the posting transaction. A DBNull result counts as 0, and any failure is wrapped
    /// in DataAccessException.
    /// </summary>
    private int GetCreditorNumber(Guid procedureId, Guid contactId, IDbTransaction transaction)
    {
      try
      {
        global::App.Data.ClaimRegistryDataAccess claims = new global::App.Data.ClaimRegistryDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.SelectCreditorNumberCommand, StringTable.LocalText649(), (object) procedureId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.SelectCreditorNumberCommand, StringTable.wK(), (object) contactId);
        claims.SelectCreditorNumberCommand.Transaction = transaction;
        object obj = RuntimeHelpers.GetObjectValue(claims.SelectCreditorNumberCommand.ExecuteScalar());
        if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
          return Conversions.ToInteger(obj);
        return 0;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yp(), ex);
      }
    }

    /// <summary>
    /// Uses the same procedure and codes 11 and 0 as the registry lookup. A DBNull result yields 0,
    /// so the first line number becomes 1.
    /// </summary>
    private int GetNextNumberLine(Guid procedureId, IDbTransaction transaction)
    {
      try
      {
        global::App.Data.ClaimRegistryDataAccess claims = new global::App.Data.ClaimRegistryDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.SelectNextNumberLineCommand, StringTable.LocalText649(), (object) procedureId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.SelectNextNumberLineCommand, StringTable.yQ(), (object) 11);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.SelectNextNumberLineCommand, StringTable.yq(), (object) 0);
        claims.SelectNextNumberLineCommand.Transaction = transaction;
        object obj = RuntimeHelpers.GetObjectValue(claims.SelectNextNumberLineCommand.ExecuteScalar());
        if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
          return Conversions.ToInteger(obj);
        return 0;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yR(), ex);
      }
    }

    /// <summary>
    /// Inserts the single Added row and returns its A, which the caller uses as the registry entry
    /// id for every claim in this run.
    /// </summary>
    private Guid InsertRegistryEntry(global::CreditorRegistry.CreditorRegistryDataSet registry, IDbTransaction transaction)
    {
      try
      {
        global::App.Data.ClaimRegistryDataAccess claims = new global::App.Data.ClaimRegistryDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
        claims.DataAdapter.InsertCommand = ((global::DataSync.AdapterBase) claims).InsertCommand;
        claims.DataAdapter.InsertCommand.Transaction = transaction;
        claims.DataAdapter.Update(registry);
        return registry.A[0].A;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yr(), ex);
      }
    }

    /// <summary>
    /// The claim's dates are the posting date, while ModifiedDate2 is the current time formatted
    /// with the ci() pattern and parsed back, so it keeps only what that pattern prints. The text
    /// in Address uses the same pattern and a wording chosen by fromDebtorFunds. OwnerId ties the
    /// claim to the transaction just inserted.
    /// </summary>
    private global::CreditorRegistry.CreditorRegistryDataSet CreateClaim(
      DateTime date,
      Guid registryEntryId,
      Decimal amount,
      Guid transactionId,
      Guid procedureId,
      Guid parentId,
      bool fromDebtorFunds,
      IDbTransaction transaction)
    {
      global::CreditorRegistry.CreditorRegistryDataSet registry = new global::CreditorRegistry.CreditorRegistryDataSet();
      global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow claim = registry.a.Ba();
      claim.Identifier = Guid.NewGuid();
      claim.ProfileId = claim.Identifier;
      claim.EndDate = date;
      claim.StartDate2 = date;
      claim.Address = string.Format(StringTable.yS(), (object) date.ToString(StringTable.ci()), RuntimeHelpers.GetObjectValue(Interaction.IIf(fromDebtorFunds, (object) StringTable.ys(), (object) StringTable.cp())));
      claim.Title2 = StringTable.XK();
      claim.Fee2 = amount;
      claim.ModifiedDate2 = Conversions.ToDate(DateTime.Now.ToString(StringTable.ci()));
      claim.OwnerId = transactionId;
      claim.IsActive = true;
      // The next number is read inside the transaction, so claims inserted earlier in the same run
      // are visible to the query.
      claim.Count = (long) (this.GetNextClaimNumber(procedureId, transaction) + 1);
      claim.CreditorId = registryEntryId;
      claim.ParentId = parentId;
      registry.a.A(claim);
      return registry;
    }

    /// <summary>
    /// Same pattern as the other number queries: the procedure and codes 11 and 0 are passed as
    /// parameters, and DBNull becomes 0.
    /// </summary>
    private int GetNextClaimNumber(Guid procedureId, IDbTransaction transaction)
    {
      try
      {
        global::App.Data2.ekr claims = new global::App.Data2.ekr(ref global::App.Data4.DbConnectionManager.Connection);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.N(), StringTable.LocalText649(), (object) procedureId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.N(), StringTable.yQ(), (object) 11);
        global::App.Data4.DbAdapterHelper.AddValueParameter(claims.N(), StringTable.yq(), (object) 0);
        claims.N().Transaction = transaction;
        object obj = RuntimeHelpers.GetObjectValue(claims.N().ExecuteScalar());
        if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
          return Conversions.ToInteger(obj);
        return 0;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yT(), ex);
      }
    }

    /// <summary>
    /// Returns the Identifier set in CreateClaim; the database does not supply it.
    /// </summary>
    private Guid InsertClaim(global::CreditorRegistry.CreditorRegistryDataSet registry, IDbTransaction transaction)
    {
      try
      {
        global::App.Data2.ekr claims = new global::App.Data2.ekr(ref global::App.Data4.DbConnectionManager.Connection);
        claims.DataAdapter.InsertCommand = ((global::DataSync.AdapterBase) claims).InsertCommand;
        claims.DataAdapter.InsertCommand.Transaction = transaction;
        claims.DataAdapter.Update(registry);
        return registry.a[0].Identifier;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yt(), ex);
      }
    }

    /// <summary>
    /// Written only for debtor-funds posting. The payment carries the claim's amount and date, a
    /// zero Balance and the claim id in AltId, and its Number is the next payment number plus one.
    /// </summary>
    private global::CreditorRegistry.CreditorRegistryDataSet CreatePayment(Guid claimId, DateTime date, Decimal amount, Guid procedureId, IDbTransaction transaction)
    {
      global::CreditorRegistry.CreditorRegistryDataSet registry = new global::CreditorRegistry.CreditorRegistryDataSet();
      global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 payment = registry.B.o();
      payment.RegistryId = Guid.NewGuid();
      payment.ParentId = payment.RegistryId;
      payment.CreatedDate = date;
      payment.ModifiedDate = date;
      payment.Amount = amount;
      payment.Balance = Decimal.Zero;
      payment.AltId = claimId;
      payment.Number = (long) (this.GetNextPaymentNumber(procedureId, transaction) + 1);
      registry.B.A(payment);
      return registry;
    }

    /// <summary>
    /// Reads the current payment number for the procedure inside the transaction; DBNull becomes 0,
    /// so the first payment gets Number 1.
    /// </summary>
    private int GetNextPaymentNumber(Guid procedureId, IDbTransaction transaction)
    {
      try
      {
        global::App.Data2.HistoryStore history = new global::App.Data2.HistoryStore(ref global::App.Data4.DbConnectionManager.Connection);
        global::App.Data4.DbAdapterHelper.AddValueParameter(history.SelectTransfers, StringTable.LocalText649(), (object) procedureId);
        global::App.Data4.DbAdapterHelper.AddValueParameter(history.SelectTransfers, StringTable.yQ(), (object) 11);
        global::App.Data4.DbAdapterHelper.AddValueParameter(history.SelectTransfers, StringTable.yq(), (object) 0);
        history.SelectTransfers.Transaction = transaction;
        object obj = RuntimeHelpers.GetObjectValue(history.SelectTransfers.ExecuteScalar());
        if (!Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
          return Conversions.ToInteger(obj);
        return 0;
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yU(), ex);
      }
    }

    /// <summary>
    /// Inserts the single payment row; a failure is wrapped in DataAccessException and rolls back
    /// the whole run.
    /// </summary>
    private void InsertPayment(global::CreditorRegistry.CreditorRegistryDataSet registry, IDbTransaction transaction)
    {
      try
      {
        global::App.Data2.HistoryStore history = new global::App.Data2.HistoryStore(ref global::App.Data4.DbConnectionManager.Connection);
        history.DataAdapter.InsertCommand = ((global::DataSync.AdapterBase) history).InsertCommand;
        history.DataAdapter.InsertCommand.Transaction = transaction;
        history.DataAdapter.Update(registry);
      }
      catch (Exception ex)
      {
        throw new global::DataSync.DataAccessException(StringTable.yu(), ex);
      }
    }

    /// <summary>
    /// Receives the posting date and positive amount of each newly posted item.
    /// </summary>
    public delegate void EntryPostedHandler(object sender, TimedAmountEventArgs e);

    /// <summary>
    /// Receives the tracked entry that caused an item to be skipped.
    /// </summary>
    public delegate void ItemProcessedHandler(TrackedItem item);

    /// <summary>
    /// Holds the values the claim, the link and the event need, read from the transaction row
    /// before it is inserted.
    /// </summary>
    private class PostingInfo
    {
      public Guid Id;
      public Decimal Amount;
      public DateTime Date;
    }
  }
}
