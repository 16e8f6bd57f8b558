/*
 * Updates account data for each manager procedure inside the caller's transaction. Update logs and
 * calls StartUpdate, which reads the procedures and, for each one, loads its accounts into one
 * AccountDS. It sets the accounting group on accounts with three specific names and writes those
 * rows back. It then adds two new accounts, and each gets a zero-amount transaction. All steps
 * share the same connection, the same transaction and that per-procedure dataset, so the row state
 * left by each adapter call decides what the next call writes. Database errors are rethrown as
 * BOException with a message for the step that failed.
 */
using log4net;
using System;
using System.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data;
using System.Text;

namespace OBVEVO.DBUpdate.AccountUpdate
{
    public class Update31201To3130
    {
        #region Log
        private readonly ILog log = LogManager.GetLogger(typeof(Update31201To3130));

        #endregion
        /// <summary>
        /// Public entry point. Nothing in this class commits or rolls back updateTrans, so the
        /// caller decides whether the whole pass is kept.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update json verson {0}", "3.120.1 -- 3.130");

            StartUpdate(connection, updateTrans);
        }

        #region Methods

        private void StartUpdate(IDbConnection dbConnection, IDbTransaction updateTrans)
        {
            // Only procedures that match a row in all four joined tables come back, so accounts of
            // any other procedure are not touched by this pass.
            ManagerProcedureDS manProcedures = getAccountProcedures(dbConnection, updateTrans);
            for (int i = 0; i < manProcedures.ManagerProcedure.Count; i++)
            {
                ManagerProcedureDS.ManagerProcedureRow manProcedure = manProcedures.ManagerProcedure[i];
                // A fresh dataset is loaded for each procedure. The same instance is then passed
                // to UpdateAccounts and to both create methods, so new rows land in the table that
                // already holds this procedure's accounts.
                AccountDS accountDS = getAccounts(dbConnection, updateTrans, manProcedure.manproc_id);
                for (int j = 0; j < accountDS.Account.Count; j++)
                {
                    AccountDS.AccountRow accountRow = accountDS.Account[j];
                    // Matching is exact and case-sensitive. An account whose name matches none of
                    // the three keeps its group, and the row is left as Fill loaded it, so
                    // UpdateAccounts does not write it.
                    if (accountRow.account_name == "Собственные средства АУ")
                        accountRow.account_group = (int)GARTARO.Domain.AccountingGroupsEnum.OwnFoundsAU;
                    else if (accountRow.account_name == "Основной")
                        accountRow.account_group = (int)GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds;
                    else if (accountRow.account_name == "Касса")
                        accountRow.account_group = (int)GARTARO.Domain.AccountingGroupsEnum.Cashbox;
                }

            // This must run before the two create calls. DataAdapter.Update accepts the changes on
            // rows it writes, so afterwards only the new Added rows are pending. If the creates
            // ran first, their insert-only adapters would meet Modified rows with no UpdateCommand
            // and fail.
            UpdateAccounts(dbConnection, updateTrans, accountDS);

            // Claims are created before pledge. When the pledge insert runs, the claims row has
            // already been accepted, so it is not inserted twice. Both accounts are added for
            // every procedure the outer loop visits.
            this.CreateClaimsAccount(dbConnection, updateTrans, manProcedure.manproc_id, accountDS);
            this.CreatePledgeAccount(dbConnection, updateTrans, manProcedure.manproc_id, accountDS);
            }
        }
        /// <summary>
        /// Loads every procedure together with manager, procedure type, debtor and contact name
        /// columns into a typed ManagerProcedureDS.
        /// </summary>
        private ManagerProcedureDS getAccountProcedures(IDbConnection dbConnection, IDbTransaction updateTrans)
        {
            // The comma-separated FROM list with WHERE equalities acts as an inner join.
            // procedure_stop is procedure_continue when that is set; for example, if
            // procedure_continue is null and procedure_finish holds a date, procedure_stop takes
            // that date.
            string commandText = @"SELECT MP.*, iif(procedure_continue is null, procedure_finish, procedure_continue) as procedure_stop,
                M.firstname as m_firstname, M.lastname as m_lastname, M.middlename as m_middlename,
                P.name as p_name, P.readablename as p_readablename, P.shortname as p_shortname, P.parent_id as p_parent_id,
                D.name as d_name,
                C.firstname as c_firstname, C.lastname as c_lastname, C.middlename as c_middlename
                FROM ManagerProcedure as MP, Manager as M, Deptor as D, ProcedureList as P, Contact as C 
                WHERE M.manager_id = MP.manager_id AND P.procedure_id = MP.procedure_id AND
                D.deptor_id = MP.deptor_id AND C.contact_id = MP.contact_id";

            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = commandText;
                    command.Transaction = updateTrans;
                    ManagerProcedureDS manProcedures = new ManagerProcedureDS();

                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(dbConnection);
                    adapter.SelectCommand = command;
                    // The adapter's default result table is named "Table". Mapping it sends the
                    // rows into the typed ManagerProcedure table instead of a new untyped one.
                    adapter.TableMappings.Add("Table", "ManagerProcedure");
                    adapter.Fill(manProcedures);

                    return manProcedures;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении процедур", ex);
            }
        }

        /// <summary>
        /// Returns all accounts of one procedure, ordered by name. If the procedure has none, the
        /// Account table comes back empty, the inner loop does nothing and only the two new
        /// accounts are added.
        /// </summary>
        private AccountDS getAccounts(IDbConnection dbConnection, IDbTransaction updateTrans, Guid manprocId)
        {
            string commandText = @"SELECT A.* FROM Account A 
                                                WHERE A.manproc_id=@manproc_id ORDER BY A.account_name";

            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = commandText;
                    command.Transaction = updateTrans;
                    // The procedure id goes in as a parameter rather than as text inside the SQL.
                    command.AddWithValue("@manproc_id", manprocId);
                    AccountDS ds = new AccountDS();

                    IDbDataAdapter adapter = DBUpdateFactory.GetAdapter(dbConnection);
                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add("Table", "Account");
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении всех учётных групп по процедуре", ex);
            }
        }
        /// <summary>
        /// Builds the new row through AccountBO.NewAccountRow and sets the procedure, the report
        /// flag, the name and the group. It adds the row to the shared dataset and has
        /// InsertAccount write it. Columns not set here keep whatever NewAccountRow gave them.
        /// </summary>
        private void CreateClaimsAccount(IDbConnection dbConnection, IDbTransaction updateTrans, Guid manprocId, AccountDS accountDS)
        {
            AccountDS.AccountRow newAccountRow = AccountBO.NewAccountRow(accountDS);
            newAccountRow.manproc_id = manprocId;
            newAccountRow.inreport = true;
            newAccountRow.account_name = "Задатки";
            newAccountRow.account_group = (int)GARTARO.Domain.AccountingGroupsEnum.Makings;
            accountDS.Account.AddAccountRow(newAccountRow);

            this.InsertAccount(dbConnection, updateTrans, accountDS);
        }
        /// <summary>
        /// Same pattern as CreateClaimsAccount, with its own name and the Mortgage group. It
        /// depends on the claims row having been accepted by the earlier insert, so that only this
        /// row is Added.
        /// </summary>
        private void CreatePledgeAccount(IDbConnection dbConnection, IDbTransaction updateTrans, Guid manprocId, AccountDS accountDS)
        {
            AccountDS.AccountRow newAccountRow = AccountBO.NewAccountRow(accountDS);
            newAccountRow.manproc_id = manprocId;
            newAccountRow.inreport = true;
            newAccountRow.account_name = "Залоговый";
            newAccountRow.account_group = (int)GARTARO.Domain.AccountingGroupsEnum.Mortgage;
            accountDS.Account.AddAccountRow(newAccountRow);

            this.InsertAccount(dbConnection, updateTrans, accountDS);
        }

        /// <summary>
        /// Runs two steps in order: write the pending account row, then write one transaction for
        /// it. The account must be inserted first because the transaction row carries its id. An
        /// error from InsertAccountRow is already a BOException, so here it ends up wrapped a
        /// second time.
        /// </summary>
        private void InsertAccount(IDbConnection dbConnection, IDbTransaction updateTrans, AccountDS accountDS)
        {
            try
            {
                this.InsertAccountRow(dbConnection, updateTrans, accountDS);
                // The last row in the table is the row added just before.
                AccountDS newAccountTransDS = this.addTransaction(accountDS.Account[accountDS.Account.Count - 1].account_id);
                this.addNewTransaction(dbConnection, updateTrans, newAccountTransDS);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании учётной группы", ex);
            }
        }

        /// <summary>
        /// The adapter has only an InsertCommand. Update sends every Added row of the mapped
        /// Account table through it and takes each parameter's value from the source column named
        /// last in each call. Unchanged rows are skipped.
        /// </summary>
        private void InsertAccountRow(IDbConnection dbConnection, IDbTransaction updateTrans, AccountDS accountDS)
        {
            /*
            account_id,         ruid
            manproc_id,         ruid
            account_name,       varchar(100)
            notes,              varchar(255)
            inreport,           boolean
            account_group       int
            author              ruid
            is_main             boolean 
             */

            StringBuilder initCommand = new StringBuilder();
            initCommand.Append("INSERT INTO Account (account_id, manproc_id, account_name, notes, inreport, author, is_main, account_group) ");
            initCommand.Append("VALUES (@account_id, @manproc_id, @account_name, ");
            initCommand.Append("@notes, @inreport, @author, ");
            initCommand.Append("@is_main, @account_group)");

            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {

                    command.CommandText = initCommand.ToString();

                    // Size 0 is used for the fixed-width types. The two text parameters are sized
                    // 100 and 255 to match the column widths listed above.
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_id", DbType.Guid, 0, "account_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@manproc_id", DbType.Guid, 0, "manproc_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_name", DbType.String, 100, "account_name");
                    DbCommandExtension.AddParameterWithoutValue(command, "@notes", DbType.String, 255, "notes");
                    DbCommandExtension.AddParameterWithoutValue(command, "@inreport", DbType.Boolean, 0, "inreport");
                    DbCommandExtension.AddParameterWithoutValue(command, "@author", DbType.Guid, 0, "author");
                    DbCommandExtension.AddParameterWithoutValue(command, "@is_main", DbType.Boolean, 0, "is_main");
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_group", DbType.Int32, 0, "account_group");
                    command.Transaction = updateTrans;

                    IDbDataAdapter adp = DbCommandExtension.GetAdapter(dbConnection);
                    adp.TableMappings.Add("Table", "Account");
                    adp.InsertCommand = command;
                    // After a successful insert the row is accepted and becomes Unchanged. A later
                    // call on the same dataset therefore does not insert it again.
                    adp.Update(accountDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании учётной группы", ex);
            }
        }
        /// <summary>
        /// The adapter has only an UpdateCommand, so it writes every Modified row. Every listed
        /// column is rewritten from the row's current values, not just account_group.
        /// </summary>
        private void UpdateAccounts(IDbConnection dbConnection, IDbTransaction updateTrans, AccountDS accountDS)
        {
            /*
            account_id,         ruid
            manproc_id,         ruid
            account_name,       varchar(100)
            notes,              varchar(255)
            inreport,           boolean
            account_group       int
            author              ruid
            is_main             boolean 
             */
            StringBuilder initCommand = new StringBuilder();
            // The placeholders are unnamed question marks, so the parameters below must be added
            // in the same order as they appear. That is why the key parameter is added last, to
            // fill the WHERE placeholder.
            initCommand.Append("UPDATE Account SET manproc_id=?, account_name=?, notes=? , inreport=?, ");
            initCommand.Append("author=?, is_main=?, account_group=? ");
            initCommand.Append("WHERE account_id=?");

            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {
                    command.CommandText = initCommand.ToString();

                    DbCommandExtension.AddParameterWithoutValue(command, "@manproc_id", DbType.Guid, 0, "manproc_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_name", DbType.String, 100, "account_name");
                    DbCommandExtension.AddParameterWithoutValue(command, "@notes", DbType.String, 255, "notes");
                    DbCommandExtension.AddParameterWithoutValue(command, "@inreport", DbType.Boolean, 0, "inreport");
                    DbCommandExtension.AddParameterWithoutValue(command, "@author", DbType.Guid, 0, "author");
                    DbCommandExtension.AddParameterWithoutValue(command, "@is_main", DbType.Boolean, 0, "is_main");
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_group", DbType.Int32, 0, "account_group");
                    // Added last so that it binds to the final placeholder in WHERE. Its value
                    // comes from the row's account_id column.
                    DbCommandExtension.AddParameterWithoutValue(command, "Original_account_id", DbType.Guid, 0, "account_id");

                    IDbDataAdapter adp = DbCommandExtension.GetAdapter(dbConnection);
                    adp.TableMappings.Add("Table", "Account");
                    adp.UpdateCommand = command;
                    command.Transaction = updateTrans;
                    // Rows that were not modified in StartUpdate are skipped. If no account name
                    // matched, this call writes nothing.
                    adp.Update(accountDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении данных учётной группы", ex);
            }
        }
        /// <summary>
        /// Builds a separate dataset holding a single AccountTransaction row rather than adding to
        /// the account dataset. For example, a new account id X gives one row with account X,
        /// amount 0, type Zero, a new random transaction id, and transaction, payment and creation
        /// dates all set to the current local time. All other columns are left unset.
        /// </summary>
        private AccountDS addTransaction(Guid accountId)
        {
            AccountDS retDS = new AccountDS();
            AccountDS.AccountTransactionRow newRow = retDS.AccountTransaction.NewAccountTransactionRow();
            newRow.account_id = accountId;
            newRow.amount = 0;
            newRow.transaction_date = DateTime.Now;
            newRow.payment_date = DateTime.Now;
            newRow.transaction_type = (int)DBCommon.AccountingTypeEnum.Zero;
            newRow.transaction_id = Guid.NewGuid();
            newRow.date_created = DateTime.Now;
            retDS.AccountTransaction.AddAccountTransactionRow(newRow);
            return retDS;
        }

        /// <summary>
        /// Inserts every Added row of the dataset's AccountTransaction table. InsertAccount always
        /// passes a dataset built by addTransaction, so each call writes exactly one row.
        /// </summary>
        private void addNewTransaction(IDbConnection dbConnection, IDbTransaction updateTrans, AccountDS accountDS)
        {
            /*
            transaction_id,            ruid
            account_id,                ruid
            transaction_type,          int
            transaction_date,          date
            date_created,              date
            amount,                    double
            category,                  string(255)
            subcategory,               string(255)
            notes,                     string
            deptor_account_id,         ruid
            merge_id,                  ruid        
            docnum,                    string(255)
            docdate,                   date  
            doctype,                   string(255)
            payer,                     string(255) 
            payment_date,              date
            payment_basing,            string(255)
            author,                    ruid    
            cur_claim_id,              ruid        
            is_outcome_on_procedure,   boolean
            outcome_is_confirmed       boolean
            */

            StringBuilder initCommand = new StringBuilder();
            initCommand.Append("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, ");
            initCommand.Append("transaction_date, date_created, amount, ");
            initCommand.Append("category, subcategory, notes, ");
            initCommand.Append("deptor_account_id, merge_id, docnum, ");
            initCommand.Append("docdate, doctype, payer, ");
            initCommand.Append("payment_date, payment_basing, author, ");
            initCommand.Append("cur_claim_id, is_outcome_on_procedure, outcome_is_confirmed) ");
            initCommand.Append("VALUES (@transaction_id, @account_id, @transaction_type, ");
            initCommand.Append("@transaction_date, @date_created, @amount, @category, ");
            initCommand.Append("@subcategory, @notes, @deptor_account_id, ");
            initCommand.Append("@merge_id, @docnum, @docdate, ");
            initCommand.Append("@doctype, @payer, @payment_date, ");
            initCommand.Append("@payment_basing, @author, ");
            initCommand.Append("@cur_claim_id, @is_outcome_on_procedure, @outcome_is_confirmed)");

            try
            {
                using (IDbCommand command = dbConnection.CreateCommand())
                {

                    command.CommandText = initCommand.ToString();

                    DbCommandExtension.AddParameterWithoutValue(command, "@transaction_id", DbType.Guid, 0, "transaction_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@account_id", DbType.Guid, 0, "account_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@transaction_type", DbType.Int32, 0, "transaction_type");
                    // The date columns are bound as DbType.Date, while addTransaction fills them
                    // from DateTime.Now.
                    DbCommandExtension.AddParameterWithoutValue(command, "@transaction_date", DbType.Date, 0, "transaction_date");
                    DbCommandExtension.AddParameterWithoutValue(command, "@date_created", DbType.Date, 0, "date_created");
                    // amount is bound as Currency. The only value written from this code is 0.
                    DbCommandExtension.AddParameterWithoutValue(command, "@amount", DbType.Currency, 0, "amount");
                    DbCommandExtension.AddParameterWithoutValue(command, "@category", DbType.String, 255, "category");
                    DbCommandExtension.AddParameterWithoutValue(command, "@subcategory", DbType.String, 255, "subcategory");
                    // notes is given size 0 because its column has no length in the list above,
                    // unlike the 255-character text columns.
                    DbCommandExtension.AddParameterWithoutValue(command, "@notes", DbType.String, 0, "notes");
                    DbCommandExtension.AddParameterWithoutValue(command, "@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@merge_id", DbType.Guid, 0, "merge_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@docnum", DbType.String, 255, "docnum");
                    DbCommandExtension.AddParameterWithoutValue(command, "@docdate", DbType.Date, 0, "docdate");
                    DbCommandExtension.AddParameterWithoutValue(command, "@doctype", DbType.String, 255, "doctype");
                    DbCommandExtension.AddParameterWithoutValue(command, "@payer", DbType.String, 255, "payer");
                    DbCommandExtension.AddParameterWithoutValue(command, "@payment_date", DbType.Date, 0, "payment_date");
                    DbCommandExtension.AddParameterWithoutValue(command, "@payment_basing", DbType.String, 255, "payment_basing");
                    DbCommandExtension.AddParameterWithoutValue(command, "@author", DbType.Guid, 0, "author");
                    DbCommandExtension.AddParameterWithoutValue(command, "@cur_claim_id", DbType.Guid, 0, "cur_claim_id");
                    DbCommandExtension.AddParameterWithoutValue(command, "@is_outcome_on_procedure", DbType.Boolean, 0, "is_outcome_on_procedure");
                    DbCommandExtension.AddParameterWithoutValue(command, "@outcome_is_confirmed", DbType.Boolean, 0, "outcome_is_confirmed");
                    command.Transaction = updateTrans;


                    IDbDataAdapter adp = DbCommandExtension.GetAdapter(dbConnection);
                    // The mapping makes Update read the AccountTransaction table of the dataset.
                    // Without it, the adapter would look for a table named "Table".
                    adp.TableMappings.Add("Table", "AccountTransaction");
                    adp.InsertCommand = command;
                    adp.Update(accountDS);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании денежной операции", ex);
            }
		}

        #endregion
    }
}
