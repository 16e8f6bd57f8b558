/*
 * Brings every bankruptcy procedure up to the fixed set of five account groups and gives each
 * account a debt transaction of type 5. Update stores the connection and transaction in fields,
 * and every later command uses them. UpdateAccounts loads procedures, accounts and the existing
 * type-5 transactions into datasets. CreateDepositAccounts then adds the missing groups, clears
 * stray main flags and saves the accounts. SetMainAccounts then adds a zero-amount type-5
 * transaction for each account lacking one and saves those rows. Accounts are saved before
 * transactions, so the new transactions refer to account rows that have already been written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;

namespace OBVEVO.DBUpdate.AccountUpdate
{
   public class AccountUpdate32001to32100
    {
       /// <summary>
       /// Set only by Update; each loader, saver and command builder reads it, so Update must run
       /// first.
       /// </summary>
       private IDbConnection connection;

       /// <summary>
       /// Attached to every command created here, so all reads and writes share the caller's
       /// transaction.
       /// </summary>
       private IDbTransaction updateTrans;

       private readonly ILog log = LogManager.GetLogger(typeof(AccountUpdate32001to32100));

       //основная учетная группа
       private const int mainAccountGroup = 1;

       //значения учетных групп по умолчанию
       private string[] accountsNames = new string[] { "Собственные средства АУ", "Основной", "Касса", "Залоговый", "Задатки" };

       /// <summary>
       /// Position in accountsNames is the account_group code: 0 "Собственные средства АУ", 1
       /// "Основной", 2 "Касса", 3 "Залоговый", 4 "Задатки".
       /// </summary>
       public void Update(IDbConnection connection, IDbTransaction updateTrans)
       {
           this.connection = connection;
           this.updateTrans = updateTrans;
           log.InfoFormat("Start update account verson {0}", "3.200.1 -- 3.210.0");
           UpdateAccounts();
       }

       private void UpdateAccounts()
       {
           try
           {
               ManagerProcedureDS manProcDS = new ManagerProcedureDS();
               AccountDS accDS = new AccountDS();

               //загружаем данные по процедурам банкротства
               LoadProceduresData(manProcDS);
               //загружаем данные по учётным группам
               LoadAccountData(accDS);
               //загружаем данные по транзакциям
               LoadTransactionData(accDS);

               //дополняем учетными группами процедуры банкротства
               CreateDepositAccounts(manProcDS, accDS);

               //создаем транзакции по задолженности
               SetMainAccounts(accDS);
           }
           catch (Exception ex)
           {
               // Any failure in loading, building or saving is wrapped with a message naming
               // version 3.21 and rethrown, so the caller's transaction can be abandoned.
               throw new Exception(@"Ошибка при обновлении данных учетных групп до версии 3.21", ex);
           }
       }

       /// <summary>
       /// Works per procedure on the accounts already loaded for it. Every new row and every flag
       /// change stays in accDS until the single save at the end.
       /// </summary>
       private void CreateDepositAccounts(ManagerProcedureDS manProcDS, AccountDS accDS)
       {
           foreach (ManagerProcedureDS.ManagerProcedureRow manProc in manProcDS.ManagerProcedure)
           {
               //получим учетные группы которые входят в процедуру банкротства
               List<AccountDS.AccountRow> accountsOfManProc =
                        accDS.Account.Where(x => x.manproc_id == manProc.manproc_id).ToList();

               // Each group code from 0 to 4 is checked. For example, a procedure whose accounts
               // have groups 1 and 3 gets new rows for 0, 2 and 4.
               for (int i = 0; i < accountsNames.Length; i++)
               { 
                   //проверяем какие учетные группы обязательны       
                   int index = accountsOfManProc.FindIndex(x => !x.Isaccount_groupNull() && x.account_group == i);                  
                   // An account whose account_group is null matches no code, so it never stands in
                   // for a required group.
                   if (index == -1)
                   {
                       //если учетная группа отсутствует, создаём её
                       AccountDS.AccountRow ar = AccountBO.NewAccountRow(accDS);
                       ar.manproc_id = manProc.manproc_id;
                       ar.account_name = accountsNames[i];
                       ar.inreport = true;
                       // Only a newly created group-1 row is marked main; the other new rows get
                       // false.
                       ar.is_main = i == 1 ? true : false;
                       ar.account_group = i;
                       accDS.Account.AddAccountRow(ar);
                   }
               }

               //снимаем признак основной с учетных групп, не входящих в основную группу
               foreach (var acc in accountsOfManProc.Where(x => x.manproc_id == manProc.manproc_id))
               {
                   // Among accounts that already existed, only those in group 1 keep is_main. A
                   // main account with another group or a null group is cleared, and the change
                   // leaves the row Modified for SaveAccountData.
                   if (acc.is_main && (acc.Isaccount_groupNull() || acc.account_group != mainAccountGroup))
                   {
                       acc.is_main = false;
                   }
               }
           }
           // Saves once after all procedures. Added rows go through the insert command and rows
           // with cleared flags through the update command.
           SaveAccountData(accDS);
       }

       /// <summary>
       /// Runs after CreateDepositAccounts, so the newly added accounts in accDS.Account also get a
       /// debt transaction.
       /// </summary>
       private void SetMainAccounts(AccountDS accDS)
       {
           //список транзакций
           List<AccountDS.AccountTransactionRow> transactions = accDS.AccountTransaction.ToList();

           foreach(var acc in accDS.Account)
           {
               // Because LoadTransactionData loads only type 5, this list is exactly the existing
               // debt transactions. It is built before the loop, so rows added here are not
               // searched, and each account is visited once.
               int transIndex = transactions.FindIndex(x => x.transaction_type == 5 && x.account_id == acc.account_id);

               if (transIndex == -1)
               {
                   //если на счете не было транзакции по задолжности, создаем её
                   AccountDS.AccountTransactionRow atr = AccountTransactionBO.NewAccountTransactionRow(accDS);
                   atr.account_id = acc.account_id;
                   atr.transaction_type = 5;
                   // One timestamp is shared by transaction_date, date_created and payment_date,
                   // so the three are equal on each new row.
                   var time = DateTime.Now;
                   atr.transaction_date = time;
                   atr.date_created = time;
                   // new decimal() is zero, so each created debt transaction carries no amount.
                   atr.amount = new decimal();
                   atr.payment_date = time;
                   atr.is_outcome_on_procedure = false;
                   atr.outcome_is_confirmed = false;
                   atr.has_pinned_file = false;
                   accDS.AccountTransaction.AddAccountTransactionRow(atr);
               }
           }
           // The new transaction rows are inserted only after SaveAccountData has written the
           // accounts they point to.
           SaveTransactionData(accDS);
       }

       private void LoadProceduresData(ManagerProcedureDS manProcDS)
       {
           try
           {
               using (IDbCommand cmd = this.connection.CreateCommand())
               {
                   cmd.Transaction = this.updateTrans;
                   cmd.CommandText = @"SELECT * FROM ManagerProcedure";
                   IDbDataAdapter da = this.connection.GetAdapter();
                   // Maps the default result set onto the ManagerProcedure table so that Fill
                   // fills manProcDS.ManagerProcedure.
                   da.TableMappings.Add("Table", "ManagerProcedure");
                   da.SelectCommand = cmd;
                   da.Fill(manProcDS);
               }
           }
           catch (Exception ex)
           {
               throw new BOException(@"Произошла ошибка при получении списка процедур", ex);
           }
       }

       private void LoadAccountData(AccountDS accDS)
       {
           try
           {
               using (IDbCommand cmd = this.connection.CreateCommand())
               {
                   cmd.Transaction = this.updateTrans;
                   cmd.CommandText = @"SELECT * FROM Account";
                   IDbDataAdapter da = this.connection.GetAdapter();
                   da.TableMappings.Add("Table", "Account");
                   da.SelectCommand = cmd;
                   da.Fill(accDS);
               }
           }
           catch (Exception ex)
           {
               throw new BOException(@"Произошла ошибка при получении списка учётных групп", ex);
           }
       }

       private void LoadTransactionData(AccountDS tranDS)
       {
           try
           {
               using (IDbCommand cmd = this.connection.CreateCommand())
               {
                   cmd.Transaction = this.updateTrans;
                   // Only debt transactions are loaded. SetMainAccounts treats this table as the
                   // complete list of existing type-5 rows.
                   cmd.CommandText = @"SELECT * FROM AccountTransaction WHERE transaction_type = 5";
                   IDbDataAdapter da = this.connection.GetAdapter();
                   da.TableMappings.Add("Table", "AccountTransaction");
                   da.SelectCommand = cmd;
                   da.Fill(tranDS);
               }
           }
           catch (Exception ex)
           {
               throw new BOException(@"Произошла ошибка при получении списка транзакций", ex);
           }
       }

       /// <summary>
       /// Сохраняет таблицу транзакций
       /// </summary>
       /// <param name="tranDS">таблица транзакций</param>
       private void SaveTransactionData(AccountDS tranDS)
       {
           try
           {
               IDbDataAdapter da = this.connection.GetAdapter();
               da.TableMappings.Add("Table", "AccountTransaction");
               da.InsertCommand = this.GetAccountTransactionInsertCommand();
               // Only an insert command is set. Rows loaded by Fill are unchanged, so only the
               // rows added in SetMainAccounts are sent.
               da.Update(tranDS);
           }
           catch (Exception ex)
           {
               throw new BOException(@"Произошла ошибка при создании транзакции", ex);
           }
       }

       /// <summary>
       /// Сохраняет таблицу учётных групп
       /// </summary>
       /// <param name="accDS">таблица учётных групп</param>
       private void SaveAccountData(AccountDS accDS)
       {
           try
           {
               IDbDataAdapter da = this.connection.GetAdapter();
               da.TableMappings.Add("Table", "Account");
               da.InsertCommand = this.GetAccountInsertCommand();
               // Added rows use the insert command and Modified rows, those whose is_main was
               // cleared, use the update command.
               da.UpdateCommand = this.GetAccountUpdateCommand();
               da.Update(accDS);
           }
           catch (Exception ex)
           {
               throw new BOException(@"Произошла ошибка при обновлении учетной группы", ex);
           }
       }

       private IDbCommand GetAccountUpdateCommand()
       {
           IDbCommand cmdUpdate = this.connection.CreateCommand();
           cmdUpdate.Transaction = this.updateTrans;
           // Every listed column is written back from the row's current values, not just is_main.
           // Each parameter takes its value from the source column named in the last argument.
           cmdUpdate.CommandText = @"UPDATE Account SET manproc_id = @manproc_id, account_name = @account_name, notes = @notes , inreport = @inreport, author = @author, is_main = @is_main, account_group = @account_group WHERE account_id = @account_id";
           cmdUpdate.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
           cmdUpdate.AddParameterWithoutValue("@account_name", DbType.String, 100, "account_name");
           cmdUpdate.AddParameterWithoutValue("@notes", DbType.String, 255, "notes");
           cmdUpdate.AddParameterWithoutValue("@inreport", DbType.Boolean, 0, "inreport");
           cmdUpdate.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
           cmdUpdate.AddParameterWithoutValue("@is_main", DbType.Boolean, 0, "is_main");
           cmdUpdate.AddParameterWithoutValue("@account_group", DbType.Int32, 0, "account_group");
           cmdUpdate.AddParameterWithoutValue("@account_id", DbType.Guid, 0, "account_id");

           return cmdUpdate;
       }
       private IDbCommand GetAccountInsertCommand()
       {
           IDbCommand cmdInsert = this.connection.CreateCommand();
           cmdInsert.Transaction = this.updateTrans;
           // account_id is inserted from the row itself, so each new row must already hold its id
           // when saved.
           cmdInsert.CommandText = @"INSERT INTO Account (account_id, manproc_id, account_name, notes, inreport, author, is_main, account_group) VALUES (@account_id, @manproc_id, @account_name, @notes, @inreport, @author, @is_main, @account_group)";

           cmdInsert.AddParameterWithoutValue("@account_id", DbType.Guid, 0, "account_id");
           cmdInsert.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id");
           cmdInsert.AddParameterWithoutValue("@account_name", DbType.String, 100, "account_name");
           cmdInsert.AddParameterWithoutValue("@notes", DbType.String, 255, "notes");
           cmdInsert.AddParameterWithoutValue("@inreport", DbType.Boolean, 0, "inreport");
           cmdInsert.AddParameterWithoutValue("@author", DbType.Guid, 0, "author");
           cmdInsert.AddParameterWithoutValue("@is_main", DbType.Boolean, 0, "is_main");
           cmdInsert.AddParameterWithoutValue("@account_group", DbType.Int32, 0, "account_group");

           return cmdInsert;
       }

       private IDbCommand GetAccountTransactionInsertCommand()
       {
           IDbCommand cmdInsert = this.connection.CreateCommand();
           cmdInsert.Transaction = this.updateTrans;
           cmdInsert.CommandText = @"INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, date_created, amount, payment_date, is_outcome_on_procedure, outcome_is_confirmed, has_pinned_file) VALUES (@transaction_id, @account_id, @transaction_type, @transaction_date, @date_created, @amount, @payment_date, @is_outcome_on_procedure, @outcome_is_confirmed, @has_pinned_file)";

           cmdInsert.AddParameterWithoutValue("@transaction_id", DbType.Guid, 0, "transaction_id");
           cmdInsert.AddParameterWithoutValue("@account_id", DbType.Guid, 0, "account_id");
           cmdInsert.AddParameterWithoutValue("@transaction_type", DbType.Int32, 0, "transaction_type");
           // The three date parameters use DbType.Date, which describes a date without a time of
           // day.
           cmdInsert.AddParameterWithoutValue("@transaction_date", DbType.Date, 0, "transaction_date");
           cmdInsert.AddParameterWithoutValue("@date_created", DbType.Date, 0, "date_created");
           // amount is sent as DbType.Currency, matching the decimal value set in SetMainAccounts.
           cmdInsert.AddParameterWithoutValue("@amount", DbType.Currency, 0, "amount");
           cmdInsert.AddParameterWithoutValue("@payment_date", DbType.Date, 0, "payment_date");
           cmdInsert.AddParameterWithoutValue("@is_outcome_on_procedure", DbType.Boolean, 0, "is_outcome_on_procedure");
           cmdInsert.AddParameterWithoutValue("@outcome_is_confirmed", DbType.Boolean, 0, "outcome_is_confirmed");
           cmdInsert.AddParameterWithoutValue("@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");

           return cmdInsert;
       }
   }
}
