/*
 * Loads the accounts of one accounting group and every AccountTransaction row into one AccountDS,
 * changes them in memory, and writes them back through data adapters at the end. Transactions
 * without a deptor_account_id are linked to a type-3 DeptorAccount of the account's procedure. The
 * amount of each account's first Zero-type transaction is added to that DeptorAccount's starting
 * balance and then set to zero. If no type-3 DeptorAccount exists, a placeholder is inserted that
 * points at a bank contact created once per instance. Update must run first, because it stores the
 * connection and transaction that every helper reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GARTARO.Domain;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.AccountTransaction
{
    /// <summary>
    /// Upgrade step that works on accounts of the pledge group (sale proceeds of pledged property). It runs on a
    /// connection and transaction owned by the caller, and it never commits or rolls back itself.
    /// </summary>
    public class AccountTransactionUpdate3200to3210
    {
        private readonly ILog log =
            LogManager.GetLogger(typeof(AccountTransactionUpdate3200to3210));

        /// <summary>
        /// Set by Update and read by every query, insert and update helper, so no helper works
        /// before Update has run.
        /// </summary>
        private IDbConnection dbConnection;

        /// <summary>
        /// Attached to every command this class builds, so all reads and writes run inside the
        /// caller's transaction and see each other's uncommitted rows.
        /// </summary>
        private IDbTransaction dbTransaction;

        /// <summary>
        /// Cache for the placeholder bank contact: null until the first placeholder DeptorAccount
        /// is needed, then reused for every later one in the same instance.
        /// </summary>
        private ContactDS.ContactRow bankContact;


        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update account transaction verson {0}",
                          "3.200.1 -- 3.210.0");
            // The fields are assigned before UpdateTransactions because all of its helpers read
            // them instead of taking parameters.
            dbConnection = connection;
            dbTransaction = updateTrans;
            UpdateTransactions();
        }

        /// <summary>
        /// Runs the whole pass in a fixed order; any failure in a step is rethrown as a plain
        /// Exception with the original as its inner exception.
        /// </summary>
        private void UpdateTransactions()
        {
            try
            {
                AccountDS accountDS = new AccountDS();
                // Accounts are restricted to the group here; transactions are not, so the later
                // per-account LINQ queries do the matching by account_id.
                this.FillAccounts(accountDS, AccountingGroupsEnum.Mortgage);
                this.FillTransactions(accountDS);
                // Linking runs before the balance move and skips Zero-type rows, so the
                // opening-amount transactions never receive a deptor_account_id in this pass.
                LinkTransactionsToDeptorAccounts(accountDS);
                MoveManagementAmountsToStartingBalance(accountDS);
                // Saved last so the deptor_account_id links and the zeroed amounts both go to the
                // database in one adapter update.
                SaveTransactions(accountDS);
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при обновлении данных денежных операций до версии 3.21", e);
            }
        }

        /// <summary>
        /// For each loaded account, finds its non-Zero transactions that have no deptor_account_id
        /// and points them all at one type-3 DeptorAccount of the account's procedure. The change
        /// is made only in memory; SaveTransactions writes it later.
        /// </summary>
        private void LinkTransactionsToDeptorAccounts(AccountDS accountDS)
        {
            using (IEnumerator<AccountDS.AccountRow> enumerator = accountDS.Account.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    AccountDS.AccountRow account = enumerator.Current;
                    List<AccountDS.AccountTransactionRow> list =
                        (from row in accountDS.AccountTransaction
                         where row.account_id == account.account_id
                            && row.transaction_type != (int) DBCommon.AccountingTypeEnum.Zero
                            && row.Isdeptor_account_idNull()
                         select row
                            ).ToList<AccountDS.AccountTransactionRow>();
                    // Accounts with nothing left to link cause no DeptorAccount lookup and no
                    // placeholder creation.
                    if (list.Count > 0)
                    {
                        // Queried again for each account; a placeholder inserted for an earlier
                        // account of the same procedure is found here because the insert ran in
                        // the same transaction.
                        DeptorAccountDS deptorAccounts = GetDeptorAccounts(account.manproc_id);
                        DeptorAccountDS.DeptorAccountRow deptorAccount = null;
                        if (deptorAccounts.DeptorAccount.Count > 0)
                        {
                            deptorAccount = deptorAccounts.DeptorAccount[0];
                        }
                        if (deptorAccount == null)
                        {
                            // The placeholder is inserted at once, so its deptor_account_id exists
                            // in the table before transactions refer to it and later lookups find
                            // it.
                            deptorAccount = CreateDeptorAccountRow(deptorAccounts, account);
                            InsertDeptorAccounts(deptorAccounts);
                        }
                        using (List<AccountDS.AccountTransactionRow>.Enumerator enumerator2 = list.GetEnumerator())
                        {
                            while (enumerator2.MoveNext())
                            {
                                AccountDS.AccountTransactionRow transaction = enumerator2.Current;
                                transaction.deptor_account_id = deptorAccount.deptor_account_id;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds an inactive, unclosed type-3 DeptorAccount for the account's deptor, with a
        /// 20-character all-zero account number, no dates and the shared bank contact, and adds it
        /// to the given dataset as an added row for InsertDeptorAccounts to write.
        /// </summary>
        private DeptorAccountDS.DeptorAccountRow CreateDeptorAccountRow(DeptorAccountDS deptorAccountDS,
                                                   AccountDS.AccountRow account)
        {
            // Guid.Empty here means the procedure's deptor_id is NULL; the row is still created
            // with that value.
            Guid guid = GetDeptorId(account.manproc_id);
            DeptorAccountDS.DeptorAccountRow deptorAccountRow =
                DeptorAccountBO.NewDeptorAccountRow(deptorAccountDS);
            ContactDS.ContactRow bank = GetBankContact();
            deptorAccountRow.deptor_id = guid;
            deptorAccountRow.account_contact_id = bank.contact_id;
            deptorAccountRow.bank_fullname = bank.bank_name;
            deptorAccountRow.account = new string('0', 20);
            deptorAccountRow.account_form = string.Empty;
            deptorAccountRow.is_close = false;
            deptorAccountRow.Setopen_dateNull();
            deptorAccountRow.Setclose_dateNull();
            // Type 3 matches the filter in GetDeptorAccounts, so this placeholder is what later
            // lookups for the same procedure return.
            deptorAccountRow.account_type = 3L;
            deptorAccountRow.is_active = false;
            deptorAccountRow.account_note = "Создан автоматически при обновлении.";
            deptorAccountDS.DeptorAccount.AddDeptorAccountRow(deptorAccountRow);
            return deptorAccountRow;
        }

        /// <summary>
        /// For each account, takes only the first Zero-type transaction and, if its amount is
        /// non-zero, adds that amount to the type-3 DeptorAccount's starting balance, dates the
        /// balance with the transaction date, and sets the transaction amount to zero in memory.
        /// </summary>
        private void MoveManagementAmountsToStartingBalance(AccountDS accountDS)
        {
            using (IEnumerator<AccountDS.AccountRow> enumerator = accountDS.Account.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    AccountDS.AccountRow account = enumerator.Current;
                    AccountDS.AccountTransactionRow accountTransactionRow =
                        (from row in accountDS.AccountTransaction
                         where row.account_id == account.account_id
                         where row.transaction_type == (int)DBCommon.AccountingTypeEnum.Zero
                         select row
                        ).FirstOrDefault<AccountDS.AccountTransactionRow>();
                    // Accounts with no Zero-type transaction or a zero amount leave every balance
                    // untouched.
                    if (accountTransactionRow != null 
                        && accountTransactionRow.amount != 0m)
                    {
                        DeptorAccountDS deptorAccounts = GetDeptorAccounts(account.manproc_id);
                        DeptorAccountDS.DeptorAccountRow deptorAccount = null;
                        if (deptorAccounts.DeptorAccount.Count > 0)
                        {
                            deptorAccount = deptorAccounts.DeptorAccount[0];
                        }
                        // When the procedure has no type-3 account, a placeholder is created and
                        // inserted first, so the amount is always added to a balance.
                        if (deptorAccount == null)
                        {
                            deptorAccount = CreateDeptorAccountRow(deptorAccounts, account);
                            InsertDeptorAccounts(deptorAccounts);
                        }
                        if (deptorAccount != null)
                        {
                            // A NULL starting balance is replaced by the amount rather than added
                            // to; for example 100.0 plus an amount of 25.50m gives 125.5. The
                            // decimal amount is converted to double to match the column.
                            deptorAccount.starting_balance = deptorAccount.Isstarting_balanceNull()
                                                      ? (double) accountTransactionRow.amount
                                                      : (deptorAccount.starting_balance 
                                                         + (double) accountTransactionRow.amount);
                            // balance_on_date is overwritten with this transaction's date, even
                            // when an existing balance was added to.
                            deptorAccount.balance_on_date = accountTransactionRow.transaction_date;
                            UpdateDeptorAccounts(deptorAccounts);
                        }
                        // Zeroing the amount after it moves into the starting balance keeps the
                        // sum from being counted twice; the change is written by SaveTransactions.
                        accountTransactionRow.amount = 0m;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the single placeholder bank contact for this instance, inserting it into Contact
        /// on the first call only.
        /// </summary>
        private ContactDS.ContactRow GetBankContact()
        {
            // Create bank's row once, if it is not created yet.
            if (bankContact == null)
            {
                var contacts = new ContactDS();
                bankContact = ContactBO.NewContactRow(contacts);
                // The type comes from DBCommon's Bank contact type, so the contact is stored as a
                // bank.
                bankContact.type_id = 
                    DBCommon.GetGuid(DBCommon.ContactType.Bank);
                bankContact.lastname = "НЕИЗВЕСТНЫЙ БАНК";
                bankContact.firstname = new string('0', 9);
                contacts.Contact.AddContactRow(bankContact);
                InsertContacts(contacts);
            }
            return bankContact;
        }

        /// <summary>
        /// Inserts the added rows of the given ContactDS with four columns; the parameters are
        /// bound to source columns, so the adapter takes their values from each row.
        /// </summary>
        private void InsertContacts(ContactDS contactDS)
        {
            var stringBuilder = new StringBuilder();
            stringBuilder.Append("INSERT INTO Contact (contact_id,type_id,lastname,firstname) VALUES (");
            stringBuilder.Append("@contact_id,@type_id,@lastname,@firstname)");
            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = stringBuilder.ToString();
                    command.Transaction = dbTransaction;
                    command.AddParameterWithoutValue("@contact_id", DbType.Guid, 0, "contact_id");
                    command.AddParameterWithoutValue("@type_id", DbType.Guid, 0, "type_id");
                    command.AddParameterWithoutValue("@lastname", DbType.String, 255, "lastname");
                    command.AddParameterWithoutValue("@firstname", DbType.String, 50, "firstname");
                    IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                    // Maps the adapter's default source table name onto the Contact table of the
                    // dataset, so Update processes that table.
                    idataAdapter.TableMappings.Add("Table", "Contact");
                    idataAdapter.InsertCommand = command;
                    idataAdapter.Update(contactDS);
                }
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при создании контрагента", innerException);
            }
        }

        /// <summary>
        /// Fills the Account table of the dataset with the rows of one account group, passed as the
        /// enum's integer value.
        /// </summary>
        private void FillAccounts(AccountDS accountDS, AccountingGroupsEnum accountGroup)
        {
            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = "SELECT * FROM Account WHERE account_group=@account_group";
                    command.Transaction = dbTransaction;
                    IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                    idataAdapter.TableMappings.Add("Table", "Account");
                    idataAdapter.SelectCommand = command;
                    idataAdapter.SelectCommand.AddWithValue("@account_group", (int) accountGroup);
                    idataAdapter.Fill(accountDS);
                }
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при получении списка учётных групп", innerException);
            }
        }

        /// <summary>
        /// Loads the whole AccountTransaction table, not just the rows of the filled accounts.
        /// </summary>
        private void FillTransactions(AccountDS accountDS)
        {
            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.Transaction = dbTransaction;
                    command.CommandText = "SELECT * FROM AccountTransaction";
                    IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                    idataAdapter.TableMappings.Add("Table", "AccountTransaction");
                    idataAdapter.SelectCommand = command;
                    idataAdapter.Fill(accountDS);
                }
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при получении списка транзакций", innerException);
            }
        }

        /// <summary>
        /// Only an UpdateCommand is set, so this write relies on the dataset holding modified
        /// transaction rows only. The mapping makes the adapter write just the AccountTransaction
        /// table, not the Account rows.
        /// </summary>
        private void SaveTransactions(AccountDS accountDS)
        {
            try
            {
                IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                idataAdapter.TableMappings.Add("Table", "AccountTransaction");
                idataAdapter.UpdateCommand = CreateTransactionUpdateCommand();
                idataAdapter.UpdateCommand.Transaction = dbTransaction;
                idataAdapter.Update(accountDS);
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при обновлении транзакции", innerException);
            }
        }

        /// <summary>
        /// Writes changed DeptorAccount rows back with the full update command, keyed by
        /// deptor_account_id.
        /// </summary>
        private void UpdateDeptorAccounts(DeptorAccountDS deptorAccountDS)
        {
            try
            {
                IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                idataAdapter.TableMappings.Add("Table", "DeptorAccount");
                idataAdapter.UpdateCommand = CreateDeptorAccountUpdateCommand();
                idataAdapter.UpdateCommand.Transaction = dbTransaction;
                idataAdapter.Update(deptorAccountDS);
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при обновлении счета должника", innerException);
            }
        }

        /// <summary>
        /// Writes the added DeptorAccount rows of the given dataset with the insert command.
        /// </summary>
        private void InsertDeptorAccounts(DeptorAccountDS deptorAccountDS)
        {
            try
            {
                IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                idataAdapter.TableMappings.Add("Table", "DeptorAccount");
                idataAdapter.InsertCommand = CreateDeptorAccountInsertCommand();
                idataAdapter.InsertCommand.Transaction = dbTransaction;
                idataAdapter.Update(deptorAccountDS);
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при создании счета должника", innerException);
            }
        }

        /// <summary>
        /// Update command for transactions: only amount and deptor_account_id are written, matching
        /// the two fields this pass changes, keyed by transaction_id.
        /// </summary>
        private IDbCommand CreateTransactionUpdateCommand()
        {
            IDbCommand dbCommand = dbConnection.CreateCommand();
            dbCommand.CommandText = "UPDATE AccountTransaction SET amount = @amount, deptor_account_id = @deptor_account_id WHERE transaction_id = @transaction_id";
            // Each parameter is bound to a source column of the same name, so the adapter supplies
            // the values from each modified row.
            dbCommand.AddParameterWithoutValue("@amount", DbType.Currency, 0, "amount");
            dbCommand.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
            dbCommand.AddParameterWithoutValue("@transaction_id", DbType.Guid, 0, "transaction_id");
            return dbCommand;
        }

        /// <summary>
        /// Insert command covering all fourteen DeptorAccount columns that this class sets or
        /// leaves NULL; values come from each added row through the column bindings.
        /// </summary>
        private IDbCommand CreateDeptorAccountInsertCommand()
        {
            IDbCommand dbCommand = dbConnection.CreateCommand();
            dbCommand.CommandText = "INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account, account_contact_id, is_active, is_close, close_date, open_date, account_note, account_form, account_type, currency_value, starting_balance, balance_on_date) VALUES (@deptor_account_id, @deptor_id, @account, @account_contact_id, @is_active, @is_close, @close_date, @open_date, @account_note, @account_form, @account_type, @currency_value, @starting_balance, @balance_on_date)";
            dbCommand.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
            dbCommand.AddParameterWithoutValue("@deptor_id", DbType.Guid, 0, "deptor_id");
            dbCommand.AddParameterWithoutValue("@account", DbType.String, 50, "account");
            dbCommand.AddParameterWithoutValue("@account_contact_id", DbType.Guid, 0, "account_contact_id");
            dbCommand.AddParameterWithoutValue("@is_active", DbType.Boolean, 0, "is_active");
            dbCommand.AddParameterWithoutValue("@is_close", DbType.Boolean, 0, "is_close");
            dbCommand.AddParameterWithoutValue("@close_date", DbType.DateTime, 0, "close_date");
            dbCommand.AddParameterWithoutValue("@open_date", DbType.DateTime, 0, "open_date");
            dbCommand.AddParameterWithoutValue("@account_note", DbType.String, 0, "account_note");
            dbCommand.AddParameterWithoutValue("@account_form", DbType.String, 50, "account_form");
            dbCommand.AddParameterWithoutValue("@account_type", DbType.Int32, 0, "account_type");
            dbCommand.AddParameterWithoutValue("@currency_value", DbType.Int32, 0, "currency_value");
            dbCommand.AddParameterWithoutValue("@starting_balance", DbType.Double, 0, "starting_balance");
            dbCommand.AddParameterWithoutValue("@balance_on_date", DbType.Date, 0, "balance_on_date");
            return dbCommand;
        }

        /// <summary>
        /// Update command that rewrites every DeptorAccount column from the row, so the whole row
        /// is written, not only the balance fields.
        /// </summary>
        private IDbCommand CreateDeptorAccountUpdateCommand()
        {
            IDbCommand dbCommand = dbConnection.CreateCommand();
            dbCommand.CommandText = "UPDATE DeptorAccount SET deptor_id = @deptor_id, account = @account, account_contact_id = @account_contact_id, is_active = @is_active, is_close = @is_close, close_date = @close_date, open_date = @open_date, account_note = @account_note, account_form = @account_form, account_type = @account_type, currency_value = @currency_value, starting_balance = @starting_balance, balance_on_date = @balance_on_date WHERE deptor_account_id = @deptor_account_id";
            dbCommand.AddParameterWithoutValue("@deptor_id", DbType.Guid, 0, "deptor_id");
            dbCommand.AddParameterWithoutValue("@account", DbType.String, 50, "account");
            dbCommand.AddParameterWithoutValue("@account_contact_id", DbType.Guid, 0, "account_contact_id");
            dbCommand.AddParameterWithoutValue("@is_active", DbType.Boolean, 0, "is_active");
            dbCommand.AddParameterWithoutValue("@is_close", DbType.Boolean, 0, "is_close");
            dbCommand.AddParameterWithoutValue("@close_date", DbType.DateTime, 0, "close_date");
            dbCommand.AddParameterWithoutValue("@open_date", DbType.DateTime, 0, "open_date");
            dbCommand.AddParameterWithoutValue("@account_note", DbType.String, 0, "account_note");
            dbCommand.AddParameterWithoutValue("@account_form", DbType.String, 50, "account_form");
            dbCommand.AddParameterWithoutValue("@account_type", DbType.Int32, 0, "account_type");
            dbCommand.AddParameterWithoutValue("@currency_value", DbType.Int32, 0, "currency_value");
            dbCommand.AddParameterWithoutValue("@starting_balance", DbType.Double, 0, "starting_balance");
            dbCommand.AddParameterWithoutValue("@balance_on_date", DbType.Date, 0, "balance_on_date");
            dbCommand.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
            return dbCommand;
        }

        /// <summary>
        /// Reads the deptor_id of a ManagerProcedure row; a NULL deptor_id gives Guid.Empty.
        /// </summary>
        private Guid GetDeptorId(Guid manprocId)
        {
            string text = "SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @manproc_id";
            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = text;
                    command.Transaction = dbTransaction;
                    command.AddWithValue("@manproc_id", manprocId);
                    object obj = command.ExecuteScalar();
                    if (!(obj == DBNull.Value))
                    {
                        //явно приводим к типу Guid, для решения проблемы 28780
                        return (Guid)obj;
                    }
                    return Guid.Empty;
                }
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при получении идентификатора должника по процедуре", innerException);
            }
        }

        /// <summary>
        /// Returns a new dataset with the type-3 DeptorAccount rows of the procedure's deptor,
        /// found through the ManagerProcedure join; callers use only the first row.
        /// </summary>
        private DeptorAccountDS GetDeptorAccounts(Guid manprocId)
        {
            var stringBuilder = new StringBuilder();
            stringBuilder.Append("SELECT DA.* FROM ManagerProcedure MP ");
            stringBuilder.Append("INNER JOIN DeptorAccount DA ");
            stringBuilder.Append("ON DA.deptor_id = MP.deptor_id ");
            stringBuilder.Append("WHERE MP.manproc_id = @manproc_id AND account_type = @account_type");
            try
            {
                using (IDbCommand dbCommand = dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    dbCommand.Transaction = dbTransaction;
                    dbCommand.AddWithValue("@manproc_id", manprocId);
                    dbCommand.AddParameterWithValue("@account_type", 3, DbType.Int32);
                    IDbDataAdapter idataAdapter = dbConnection.GetAdapter();
                    idataAdapter.SelectCommand = dbCommand;
                    var deptorAccountDS = new DeptorAccountDS();
                    idataAdapter.TableMappings.Add("Table", "DeptorAccount");
                    idataAdapter.Fill(deptorAccountDS);
                    return deptorAccountDS;
                }
            }
            catch (Exception innerException)
            {
                throw new BOException("Произошла ошибка при получении залогового счета должника", innerException);
            }
        }
    }
}
