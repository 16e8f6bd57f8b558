/*
 * Inserts account groups and gives each new group an opening money operation with a zero amount.
 * InsertAccounts writes the rows of the AccountDS Account table through a data adapter. Then, for
 * each row, it builds a one-row AccountTransaction set with CreateInitialZeroTransaction and
 * writes it with InsertAccountTransactions. Every command runs on the DAO's shared connection
 * inside the caller's transaction, so committing or rolling back is left to the caller. Failures
 * are rethrown as a plain Exception that carries a message and keeps the original as its inner
 * exception.
 */
using System;
using System.Data;
using System.Text;
using OBVEVO.SharpUtils.Actions;
using OBVEVO.Domain.Procedures;
using GARTARO.Domain;
using Newtonsoft.Json;
using OBVEVO.Data;
using Npgsql;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS;

namespace AccountCreation
{
    /// <summary>
    /// Представляет набор процедур для регистрации учетных групп.
    /// </summary>
    internal class AccountRegisterDao : RegisterDAO
    {
        /// <summary>
        /// Основной.
        /// </summary>
        public const string MainAccountGroup = "Основной";
        
        /// <summary>
        /// Задатки.
        /// </summary>
        public const string DepositAccountGroup = "Задатки";

        /// <summary>
        /// Залоговый.
        /// </summary>
        public const string CollateralAccountGroup = "Залоговый";

        /// <summary>
        /// Собственные средства АУ.
        /// </summary>
        public const string OwnFundsAccountGroup = "Собственные средства АУ";

        /// <summary>
        /// Касса.
        /// </summary>
        public const string CashAccountGroup = "Касса";

        /// <summary>
        /// Тип денежной операции на создание начального нуля.
        /// </summary>
        private const int InitialZeroTransactionType = 5;

        /// <summary>
        /// Инициализирует экземпляр <see cref="AccountRegisterDao"/>.
        /// </summary>
        /// <param name="conn">Соединение с источником данных, которое будет использовано 
        /// для выполнения процедур</param>
        public AccountRegisterDao(IDbConnection conn) : base(conn) { }

        /// <summary>
        /// Регистрация учетной группы.
        /// </summary>
        /// <param name="ds">Данные для регистрации.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        public void InsertAccounts(AccountDS ds, IDbTransaction transaction)
        {
            // Each @ placeholder in this statement must have a parameter of the same name added
            // below, or the insert cannot run.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO Account (");
            sql.Append("manproc_id, account_id, inreport, is_main, ");
            sql.Append("account_name, account_group, is_show_in_accounting_summary");
            sql.Append(") VALUES (");
            sql.Append("@manproc_id, @account_id, @inreport, @is_main, ");
            sql.Append("@account_name, @account_group, @is_show_in_accounting_summary");
            sql.Append(")");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql.ToString();
                    // Enlisting in the caller's transaction lets the group inserts and the zero
                    // operations written after them commit or roll back together.
                    command.Transaction = transaction;

                    // Заполняем параметры запроса
                    Common.AddParameterWithSize(command, "@manproc_id", DbType.Guid, 0, "manproc_id");
                    Common.AddParameterWithSize(command, "@account_id", DbType.Guid, 0, "account_id");
                    Common.AddParameterWithSize(command, "@inreport", DbType.Boolean, 0, "inreport");
                    Common.AddParameterWithSize(command, "@is_main", DbType.Boolean, 0, "is_main");
                    Common.AddParameterWithSize(command, "@account_name", DbType.String, 0, "account_name");
                    Common.AddParameterWithSize(command, "@account_group", DbType.Int32, 0, "account_group");
                    Common.AddParameterWithSize(command, "@is_show_in_accounting_summary", DbType.Boolean, 0, "is_show_in_accounting_summary");

                    // Выполняем запрос к БД
                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    adapter.InsertCommand = command;
                    // Update(DataSet) looks for a source table named "Table"; this mapping points
                    // it at the set's Account table, without which the adapter would not find the
                    // rows to write.
                    adapter.TableMappings.Add("Table", "Account");
                    // Rows in the Added state are each sent through InsertCommand, one execution
                    // per row.
                    adapter.Update(ds);

                    // Добавляем в учетные группы 0 сумму денежных операций
                    foreach (AccountDS.AccountRow row in ds.Account)
                    {
                        AccountDS transactionDs = CreateInitialZeroTransaction(row.account_id);
                        InsertAccountTransactions(transactionDs, transaction);
                    }
                }
            }
            catch (Exception ex)
            {
                // This catch also wraps failures from InsertAccountTransactions, which arrive
                // already wrapped once, so the root error sits two InnerException levels down.
                throw new Exception("Произошла ошибка при создании записи об учётной группе в денежных операциях.", ex);
            }
        }

        /// <summary>
        /// Создает DataSet для записи начального нуля. 
        /// </summary>
        /// <param name="accountId">Идентификатор учетной группы.</param>
        /// <returns>DataSet с данными для создания начального нуля.</returns>
        private AccountDS CreateInitialZeroTransaction(Guid accountId)
        {
            // Each call builds a fresh AccountDS holding only this one AccountTransaction row,
            // added to the table so the adapter sees it as a row to insert.
            AccountDS ds = new AccountDS();
            AccountDS.AccountTransactionRow row = null;

            // Создаем строку
            row = ds.AccountTransaction.NewAccountTransactionRow();
            row.account_id = accountId;
            row.amount = decimal.Zero;
            // DateTime.Now is read separately for each of the three date fields, so their values
            // can differ by a few ticks.
            row.transaction_date = DateTime.Now;
            row.payment_date = DateTime.Now;
            // The value 5 equals InitialZeroTransactionType, the operation type used for the
            // initial zero.
            row.transaction_type = 5;
            row.date_created = DateTime.Now;
            // A new Guid on every call keeps the transaction_id of each zero operation distinct.
            row.transaction_id = Guid.NewGuid();

            // Добавляем строку в таблицу
            ds.AccountTransaction.AddAccountTransactionRow(row);

            return ds;
        }

        /// <summary>
        /// Создает денежную операцию.
        /// </summary>
        /// <param name="ds">Данные для записи в БД.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        private void InsertAccountTransactions(AccountDS ds, IDbTransaction transaction)
        {
            // This follows the same adapter pattern as InsertAccounts, against AccountTransaction:
            // seven placeholders, each needing a parameter of the same name below.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO AccountTransaction (");
            sql.Append("transaction_id,account_id, amount, transaction_date, ");
            sql.Append("payment_date, transaction_type, date_created");
            sql.Append(") VALUES (");
            sql.Append("@transaction_id, @account_id, @amount, @transaction_date, ");
            sql.Append("@payment_date, @transaction_type, @date_created");
            sql.Append(")");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    // Заполняем параметры запроса
                    Common.AddParameterWithSize(command, "@transaction_id", DbType.Guid, 0, "transaction_id");
                    Common.AddParameterWithSize(command, "@account_id", DbType.Guid, 0, "account_id");
                    // The decimal amount is sent as DbType.Currency.
                    Common.AddParameterWithSize(command, "@amount", DbType.Currency, 0, "amount");
                    Common.AddParameterWithSize(command, "@transaction_date", DbType.DateTime, 0, "transaction_date");
                    Common.AddParameterWithSize(command, "@payment_date", DbType.DateTime, 0, "payment_date");
                    Common.AddParameterWithSize(command, "@transaction_type", DbType.Int32, 0, "transaction_type");
                    Common.AddParameterWithSize(command, "@date_created", DbType.DateTime, 0, "date_created");

                    // Выполняем запрос к БД
                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    // Maps the adapter's default source table to AccountTransaction; without it
                    // Update(ds) would not find the rows, and the set's Account table is not
                    // touched by this call.
                    adapter.TableMappings.Add("Table", "AccountTransaction");
                    adapter.InsertCommand = command;
                    adapter.Update(ds);
                }
            }
            catch (Exception ex)
            {
                // When this is called from InsertAccounts, the outer catch wraps this exception a
                // second time.
                throw new Exception("Произошла ошибка при создании денежной операции", ex);
            }
        }
    }
}
