/*
 * Static helpers that read and write account rows and their transaction rows in an AccountDataSet,
 * all over the shared DbConnectionManager.Connection. Each method builds a fresh AccountAdapter or
 * TransactionDataAccess. It then either points that adapter's DataAdapter.SelectCommand at one of
 * the adapter's prepared commands and fills a new data set, or runs a prepared command directly.
 * Writes that take an optional IDbTransaction join it when it is given. Otherwise they open their
 * own ReadCommitted transaction and commit only that one. Failures inside the try blocks are
 * recorded with ProjectData.SetProjectError and rethrown as a DataAccessException carrying a
 * StringTable message and the original exception. DeleteAccount chains three private commands
 * inside one transaction that it owns.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using GARTARO.Domain;
using AmaCore;
using App.Resources;
using DataSync;
using App.Data4;
using App.Data2;

namespace AppointmentSync
{
    /// <summary>
    /// Every member is static, and every adapter receives the shared connection by ref, so all
    /// calls here run on that single connection.
    /// </summary>
    [ComVisible(true)]
    public class AccountRepository
    {
        /// <summary>
        /// Logger taken once in the static constructor.
        /// </summary>
        private static ILog Log;

        static AccountRepository()
        {
            AccountRepository.Log = LogFactory.GetLogger();
        }

        /// <summary>
        /// Loads the account with this id and, only when it exists, its transaction rows into the
        /// same data set. An account with no transaction rows gets one starting row added in
        /// memory. That row is in the Added state and reaches the database only if the data set is
        /// saved later, for example through SaveAccountSet.
        /// </summary>
        public static AccountDataSet LoadAccountData(Guid accountId)
        {
            AccountAdapter accountAdapter = new AccountAdapter(ref DbConnectionManager.Connection);
            TransactionDataAccess transactionAccess = new TransactionDataAccess(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                // The account query fills the Accounts table, and the count check below decides
                // whether transactions are loaded at all. An unknown id therefore returns an empty
                // data set instead of throwing.
                accountAdapter.DataAdapter.SelectCommand = ((AdapterBase)accountAdapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(accountAdapter.DataAdapter.SelectCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                accountAdapter.DataAdapter.Fill(dataSet);
                if (dataSet.Accounts.Count > 0)
                {
                    // The transaction query is the command TransactionDataAccess exposes as
                    // UpdateCommand. It runs through the data adapter's select slot with the same
                    // account id parameter.
                    transactionAccess.DataAdapter.SelectCommand = transactionAccess.UpdateCommand;
                    DbAdapterHelper.AddValueParameter(transactionAccess.DataAdapter.SelectCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                    transactionAccess.DataAdapter.Fill(dataSet);
                    // With zero stored transactions, the caller still sees one row for an existing
                    // account.
                    if (dataSet.Transactions.Count == 0)
                    {
                        // Amount is set to 5 and Fee to 0 on this placeholder, which is the same
                        // Amount that InsertAccountWithBalance gives its opening entry.
                        AccountDataSet.TransactionRow entry = AccountRepository2.NewEntry(dataSet);
                        entry.AccountId = dataSet.Accounts[0].AccountId;
                        entry.Amount = 5;
                        // Both dates are taken with the time cut off, so a call at 14:30 stores
                        // midnight of that day. InsertAccountWithBalance, by contrast, keeps the
                        // full time.
                        entry.Date = DateTime.Now.Date;
                        entry.RecordedDate = DateTime.Now.Date;
                        entry.Fee = 0m;
                        dataSet.Transactions.AddTransactionRow(entry);
                    }
                }
            }
            catch (Exception caught)
            {
                // SetProjectError records the exception in the Visual Basic Err state before it is
                // wrapped. The same step appears in every catch in this file.
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Runs the same account query as LoadAccountData but loads no transaction rows and adds no
        /// placeholder. When a transaction is passed, the read runs inside it and sees that
        /// transaction's own uncommitted writes.
        /// </summary>
        public static AccountDataSet LoadAccountDataInTransaction(Guid accountId, IDbTransaction transaction=null)
        {
            AccountAdapter adapter = null;
            try
            {
                // The adapter is created inside the try, so a failure while building it is also
                // wrapped in DataAccessException.
                adapter = new AccountAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                AccountDataSet dataSet = new AccountDataSet();
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountInTransactionError(), error);
            }
        }

        /// <summary>
        /// Loads an owner's accounts in one accounting group. It uses the adapter's DeleteCommand
        /// as the select, with the owner id under the LocalText649 parameter name and the group as
        /// a second parameter.
        /// </summary>
        public static AccountDataSet LoadAccountDataByGroup(Guid ownerId, AccountingGroupsEnum group, IDbTransaction transaction=null)
        {
            AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.AccountingGroupParameter(), RecordHelper.ToDbValue(group));
                // The transaction only has to be attached before Fill, so setting it after the
                // parameters makes no difference.
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountsByGroupError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Loads an owner's accounts through the adapter's SecondaryCommand. The caller may pass
        /// its own connection, and a null connection falls back to the shared one.
        /// </summary>
        public static AccountDataSet LoadAccountDataOnConnection(Guid ownerId, IDbTransaction transaction=null, IDbConnection connection=null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            // The constructor receives a ref to the local variable only, so any reassignment it
            // makes cannot change DbConnectionManager.Connection.
            AccountAdapter adapter = new AccountAdapter(ref connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountsError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Fills every row that the adapter's InsertCommand returns when it is used as a select. No
        /// filter parameter is added.
        /// </summary>
        public static AccountDataSet LoadAllAccounts()
        {
            AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountsError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Writes the flag for one account using the SQL text from SetAccountFlagSql, with typed
        /// Boolean and Guid parameters. When no transaction is passed, it opens one and commits it
        /// itself. The command is disposed by the using block in every case.
        /// </summary>
        public static void SetAccountFlag(Guid accountId, bool flag, IDbTransaction transaction=null)
        {
            using (IDbCommand command = DbConnectionManager.Connection.CreateCommand())
            {
                try
                {
                    if (transaction == null)
                    {
                        command.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        command.Transaction = transaction;
                    }
                    command.CommandText = StringTable.SetAccountFlagSql();
                    DbAdapterHelper.AddParameter(command, StringTable.FlagParameter(), flag, DbType.Boolean);
                    DbAdapterHelper.AddParameter(command, StringTable.AccountIdParameter(), accountId, DbType.Guid);
                    command.ExecuteNonQuery();
                    if (transaction == null)
                    {
                        command.Transaction.Commit();
                    }
                }
                catch (Exception caught)
                {
                    ProjectData.SetProjectError(caught);
                    Exception error = caught;
                    // Only a transaction opened here is rolled back, and a caller's transaction is
                    // left for the caller to handle. The ?. covers a BeginTransaction that threw
                    // before anything was assigned.
                    if (transaction == null)
                    {
                        command.Transaction?.Rollback();
                    }
                    throw new DataAccessException(StringTable.SetAccountFlagError(), error);
                }
            }
        }

        /// <summary>
        /// Runs the adapter's SelectCommand directly as a scalar query for one account up to the
        /// given date. A DBNull result gives 0.
        /// </summary>
        public static decimal GetBalanceAsOf(Guid accountId, DateTime date)
        {
            AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
            object value;
            decimal balance;
            try
            {
                // Parameters are added to the adapter's own SelectCommand rather than the
                // DataAdapter's select slot, because the command is executed here rather than
                // filled.
                DbAdapterHelper.AddParameter(adapter.SelectCommand, StringTable.AccountIdParameter(), accountId, DbType.Guid);
                DbAdapterHelper.AddParameter(adapter.SelectCommand, StringTable.DateParameter(), date, DbType.DateTime);
                value = adapter.SelectCommand.ExecuteScalar();
                // Conversion failures are swallowed and the Err state is cleared. A scalar of
                // 12.50 returns 12.50, while a value that cannot become a decimal returns 0
                // instead of raising an error.
                try
                {
                    if (Information.IsDBNull(value))
                    {
                        balance = 0m;
                    }
                    else
                    {
                        balance = Conversions.ToDecimal(value);
                    }
                }
                catch (Exception conversionError)
                {
                    ProjectData.SetProjectError(conversionError);
                    balance = 0m;
                    ProjectData.ClearProjectError();
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.BalanceError(), error);
            }
            return balance;
        }

        /// <summary>
        /// Builds a detached row with a fresh AccountId. The caller must still add it to
        /// dataSet.Accounts, as CloneRowForAccount does.
        /// </summary>
        public static AccountDataSet.AccountRow CreateAccountRow(AccountDataSet dataSet)
        {
            AccountDataSet.AccountRow row = dataSet.Accounts.NewAccountRow();
            row.AccountId = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Copies an account for another owner and gives the copy the source account's current
        /// balance. The read and the insert run as separate steps, not in one transaction.
        /// </summary>
        public static void CloneRowForAccount(AccountDataSet.AccountRow source, Guid ownerId)
        {
            AccountDataSet dataSet = new AccountDataSet();
            AccountDataSet.AccountRow row = AccountRepository.CreateAccountRow(dataSet);
            // ItemArray copies every column, which includes the source's AccountId and overwrites
            // the id that CreateAccountRow set.
            row.ItemArray = source.ItemArray;
            // A new id is needed again here; without it, the copy would carry the source account's
            // id.
            row.AccountId = Guid.NewGuid();
            // The owner id is stored in the Name column, which is the same column DeleteAccount
            // reads the owner back from.
            row.Name = ownerId;
            row.ShowInAccountingSummary = source.ShowInAccountingSummary;
            dataSet.Accounts.AddAccountRow(row);
            // The balance is taken as of DateTime.MaxValue.Date, the latest date DateTime can
            // hold, so no entry is left out by date. That amount becomes the opening entry's Fee.
            AccountRepository.InsertAccountWithBalance(dataSet, AccountRepository.GetBalanceAsOf(source.AccountId, DateTime.MaxValue.Date));
        }

        /// <summary>
        /// Inserts the data set's new account and an opening transaction row for it, with balance
        /// stored in Fee, Amount set to 5 and the current date and time. Both adapters share one
        /// transaction, which is either the caller's or one opened here and committed here.
        /// </summary>
        public static void InsertAccountWithBalance(AccountDataSet dataSet, decimal balance=0m, IDbTransaction transaction=null)
        {
            AccountAdapter accountAdapter = new AccountAdapter(ref DbConnectionManager.Connection);
            TransactionDataAccess transactionAccess = new TransactionDataAccess(ref DbConnectionManager.Connection);
            try
            {
                if (transaction != null)
                {
                    accountAdapter.Transaction = transaction;
                }
                else
                {
                    accountAdapter.Transaction = accountAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                // The transaction adapter is given the same transaction, so the account insert and
                // the entry insert succeed or fail together.
                transactionAccess.Transaction = accountAdapter.Transaction;
                accountAdapter.DataAdapter.InsertCommand.Transaction = accountAdapter.Transaction;
                // GetChanges returns null when no rows are Added. In that case nothing is written,
                // and a transaction opened here is rolled back before returning.
                DataTable added = dataSet.Accounts.GetChanges(DataRowState.Added);
                if (added == null || added.Rows.Count == 0)
                {
                    if (transaction == null)
                    {
                        accountAdapter.Transaction.Rollback();
                    }
                    return;
                }
                // Only the first added account gets an opening entry. With two new accounts in the
                // data set, only the first receives one.
                AccountDataSet.AccountRow account = (AccountDataSet.AccountRow)added.Rows[0];
                accountAdapter.DataAdapter.Update(dataSet);
                // The entry lives in its own data set, so the update below sees this single new
                // row and no other pending changes.
                AccountDataSet entries = new AccountDataSet();
                AccountDataSet.TransactionRow entry = AccountRepository2.NewEntry(entries);
                entry.AccountId = account.AccountId;
                entry.Fee = balance;
                entry.Date = DateTime.Now;
                entry.RecordedDate = DateTime.Now;
                entry.Amount = 5;
                entries.Transactions.AddTransactionRow(entry);
                // The insert command must carry the shared transaction before Update runs, or it
                // would execute outside the transaction.
                transactionAccess.DataAdapter.InsertCommand.Transaction = accountAdapter.Transaction;
                transactionAccess.DataAdapter.Update(entries);
                if (transaction == null)
                {
                    accountAdapter.Transaction.Commit();
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                // This rollback runs even when the caller supplied the transaction, so the
                // caller's earlier work in that transaction is undone too.
                accountAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.InsertAccountError(), error);
            }
        }

        /// <summary>
        /// Saves a data set's pending account changes and then its transaction rows, both in one
        /// transaction opened and committed here. Saving accounts first means new accounts are
        /// written before the transaction rows that carry their AccountId. This includes a starting
        /// row added by LoadAccountData.
        /// </summary>
        public static void SaveAccountSet(AccountDataSet dataSet)
        {
            AccountAdapter accountAdapter = new AccountAdapter(ref DbConnectionManager.Connection);
            TransactionDataAccess transactionAccess = new TransactionDataAccess(ref DbConnectionManager.Connection);
            try
            {
                accountAdapter.Transaction = accountAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                transactionAccess.Transaction = accountAdapter.Transaction;
                // Only the insert and update commands are given the transaction for each adapter.
                accountAdapter.DataAdapter.InsertCommand.Transaction = accountAdapter.Transaction;
                accountAdapter.DataAdapter.UpdateCommand.Transaction = accountAdapter.Transaction;
                accountAdapter.DataAdapter.Update(dataSet);
                transactionAccess.DataAdapter.InsertCommand.Transaction = accountAdapter.Transaction;
                transactionAccess.DataAdapter.UpdateCommand.Transaction = accountAdapter.Transaction;
                transactionAccess.DataAdapter.Update(dataSet);
                accountAdapter.Transaction.Commit();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                accountAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveAccountSetError(), error);
            }
        }

        /// <summary>
        /// Reads the owner id from the account's Name column before the transaction starts. It then
        /// runs three commands in one transaction: the main-account command for the owner, the
        /// debtor-group command for the owner, and UpdateCommand for the account.
        /// </summary>
        public static void DeleteAccount(Guid accountId)
        {
            IDbTransaction transaction = null;
            try
            {
                // An unknown id makes Accounts[0] throw before any transaction exists, so the
                // transaction is still null and no rollback is attempted.
                Guid ownerId = AccountRepository.LoadAccountData(accountId).Accounts[0].Name;
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The helpers throw their own DataAccessException. That exception is wrapped again
                // below, so a caller sees DeleteAccountError with the helper's error as its inner
                // exception.
                AccountRepository.SetOffMainAccount(ownerId, transaction);
                AccountRepository.SetOffDebtorAccountGroups(ownerId, transaction);
                AccountRepository.UpdateAccount(accountId, transaction);
                transaction.Commit();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.DeleteAccountError(), error);
            }
        }

        /// <summary>
        /// Runs SetOffMainAccountByManprocIdCommand for the owner inside the caller's transaction,
        /// which the caller commits or rolls back. A new adapter is built each time, so the
        /// parameter is added to a fresh command.
        /// </summary>
        private static void SetOffMainAccount(Guid ownerId, IDbTransaction transaction)
        {
            try
            {
                AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
                adapter.SetOffMainAccountByManprocIdCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(adapter.SetOffMainAccountByManprocIdCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                adapter.SetOffMainAccountByManprocIdCommand.ExecuteNonQuery();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.SetOffMainAccountError(), error);
            }
        }

        /// <summary>
        /// Same pattern as SetOffMainAccount, using SetOffDebtorAccountGroupsByManProcIdCommand.
        /// </summary>
        private static void SetOffDebtorAccountGroups(Guid ownerId, IDbTransaction transaction)
        {
            try
            {
                AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
                adapter.SetOffDebtorAccountGroupsByManProcIdCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(adapter.SetOffDebtorAccountGroupsByManProcIdCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                adapter.SetOffDebtorAccountGroupsByManProcIdCommand.ExecuteNonQuery();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.SetOffDebtorGroupsError(), error);
            }
        }

        /// <summary>
        /// Executes the adapter's UpdateCommand directly, with only the account id as a parameter,
        /// inside the caller's transaction.
        /// </summary>
        private static void UpdateAccount(Guid accountId, IDbTransaction transaction)
        {
            try
            {
                AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
                adapter.UpdateCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                adapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.UpdateAccountError(), error);
            }
        }

        /// <summary>
        /// Runs the adapter's DeleteCommand for the account and then the transaction cleanup
        /// command, both in one transaction opened and committed here. The cleanup command is given
        /// no account id parameter.
        /// </summary>
        public static void DeleteAccountRecords(Guid accountId)
        {
            AccountAdapter accountAdapter = new AccountAdapter(ref DbConnectionManager.Connection);
            TransactionDataAccess transactionAccess = new TransactionDataAccess(ref DbConnectionManager.Connection);
            try
            {
                accountAdapter.Transaction = accountAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)accountAdapter).DeleteCommand.Transaction = accountAdapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)accountAdapter).DeleteCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                ((AdapterBase)accountAdapter).DeleteCommand.ExecuteNonQuery();
                transactionAccess.GetCleanupCommand().Transaction = accountAdapter.Transaction;
                transactionAccess.GetCleanupCommand().ExecuteNonQuery();
                accountAdapter.Transaction.Commit();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                accountAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteAccountRecordsError(), error);
            }
        }

        /// <summary>
        /// Writes row.ShowInAccountingSummary for row.AccountId using the same own-or-caller
        /// transaction pattern as SetAccountFlag. The values are read when the call runs, and the
        /// row's own state is left unchanged.
        /// </summary>
        public static void SetAccountRowFlag(AccountDataSet.AccountRow row, IDbTransaction transaction=null)
        {
            using (IDbCommand command = DbConnectionManager.Connection.CreateCommand())
            {
                try
                {
                    if (transaction == null)
                    {
                        command.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        command.Transaction = transaction;
                    }
                    command.CommandText = StringTable.SetShowInSummarySql();
                    DbAdapterHelper.AddParameter(command, StringTable.ShowInSummaryParameter(), row.ShowInAccountingSummary, DbType.Boolean);
                    DbAdapterHelper.AddParameter(command, StringTable.AccountIdParameter(), row.AccountId, DbType.Guid);
                    command.ExecuteNonQuery();
                    if (transaction == null)
                    {
                        command.Transaction.Commit();
                    }
                }
                catch (Exception caught)
                {
                    ProjectData.SetProjectError(caught);
                    Exception error = caught;
                    if (transaction == null)
                    {
                        command.Transaction?.Rollback();
                    }
                    throw new DataAccessException(StringTable.SetShowInSummaryError(), error);
                }
            }
        }

        /// <summary>
        /// Loads an owner's accounts whose show-in-summary flag equals showInSummary.
        /// </summary>
        public static AccountDataSet LoadAccountRowsByFlag(Guid ownerId, bool showInSummary, IDbTransaction transaction=null)
        {
            AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.GetAccountsByManProcIdAndShowInAccountingSummaryCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.ShowInSummaryParameter(), showInSummary, DbType.Boolean);
                DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), ownerId, DbType.Guid);
                // Without a caller transaction, the select takes whatever adapter.Transaction
                // holds on a newly built adapter.
                if (transaction == null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                }
                dataSet = new AccountDataSet();
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadAccountsByFlagError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Applies the Accounts table's pending changes in three passes, Added then Modified then
        /// Deleted, using either the caller's transaction or one opened and committed here. For
        /// example, one new row and one deleted row produce two UpdateTable calls, with the insert
        /// first.
        /// </summary>
        public static void SaveAccountChanges(AccountDataSet dataSet, IDbTransaction transaction=null)
        {
            AccountAdapter adapter = new AccountAdapter(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                // Binds the delete command's account id parameter to the AccountIdColumn source
                // column, so each deleted row supplies its own id. The size is given as 0 for the
                // fixed-size Guid.
                DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.DeleteCommand, StringTable.AccountIdParameter(), DbType.Guid, 0, StringTable.AccountIdColumn());
                if (dataSet.Accounts.GetChanges(DataRowState.Added) != null)
                {
                    // GetChanges returns copies, so any changes accepted during the update apply
                    // to those copies and not to dataSet's own rows.
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Accounts.GetChanges(DataRowState.Added));
                }
                if (dataSet.Accounts.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Accounts.GetChanges(DataRowState.Modified));
                }
                if (dataSet.Accounts.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Accounts.GetChanges(DataRowState.Deleted));
                }
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.SaveAccountsError(), error);
            }
        }
    }
}
