/*
 * Reads and writes money operations in AccountTransaction, creditor registry rows in
 * CreditorRegistry, claims in CreditorClaim and their repayment rows in CreditorClaimHistory, and
 * also writes action-journal entries to Logs and reads contact names from Contact. Each public
 * method builds its SQL, creates a command on the shared connection, attaches the caller's
 * transaction, binds parameters and runs it. Any failure is rethrown as DAOException with the
 * original exception inside. The class never opens, commits or closes anything, so the caller owns
 * the connection and the transaction. Some statements vary by provider, and private reader helpers
 * map result columns to data objects by name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using GARTARO.Data.CS;
using GARTARO.Data.CS.ImportBankStatement.DataModels;

namespace App.Reporting.Meetings
{
    /// <summary>
    /// Вспомогательный класс для работы с банком
    /// </summary>
    class BankStatementDao
    {
        /// <summary>
        /// Compared with the contact's type_id in GetContactName. When they match, the three name
        /// parts are joined; otherwise only the last name is returned. No other member reads this
        /// value.
        /// </summary>
        private readonly Guid organizationType = new Guid("00000001-0000-0000-0000-000000000000");
        /// <summary>
        /// Shared by every method. Each call creates its own command from it but never opens,
        /// closes or disposes it, so it must already be open and stay alive as long as this object
        /// is used.
        /// </summary>
        private IDbConnection conn;

        /// <summary>
        /// Инициализирует новый экземпляр класса BankStatementDao
        /// </summary>
        public BankStatementDao(IDbConnection conn)
        {
            // Stored without a null check. A null connection shows up only later, when a method
            // calls CreateCommand inside its try block, and it then arrives as a DAOException.
            this.conn = conn;
        }

        /// <summary>
        /// Создает запись в таблице доходов и расходов по ДС
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertAccountTransaction(DataAccountTransaction column, IDbTransaction transaction)
        {
            // The column list and the placeholder list are built in the same order, 22 entries
            // each. Parameters are added in that same order below. Keep all three in step when
            // editing, because OleDb providers bind parameters by position rather than by name.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO AccountTransaction (");
            sb.Append("transaction_id, transaction_type, account_id, doctype,");
            sb.Append("docdate, docnum, amount, payer, ");
            sb.Append("payment_basing, category, subcategory, is_outcome_on_procedure, ");
            sb.Append("outcome_is_confirmed, cur_claim_id, notes, deptor_account_id, ");
            sb.Append("transaction_date, date_created, payment_date, author, ");
            sb.Append("income_is_confirmed, payer_inn");
            sb.Append(") VALUES (");
            sb.Append("@transaction_id, @transaction_type, @account_id, @doctype,");
            sb.Append("@docdate, @docnum, @amount, @payer,");
            sb.Append("@payment_basing, @category, @subcategory, @is_outcome_on_procedure, ");
            sb.Append("@outcome_is_confirmed, @cur_claim_id, @notes, @deptor_account_id, ");
            sb.Append("@transaction_date, @date_created, @payment_date, @author, ");
            sb.Append("@income_is_confirmed, @payer_inn");
            sb.Append(")");

            // Everything from command creation to execution sits inside the try. A null column
            // object, a type mismatch or a database constraint error therefore all leave as
            // DAOException, with the original exception as the inner one.
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    // The command is enlisted in the caller's transaction. All inserts, updates
                    // and reads made through one transaction object commit or roll back together,
                    // and that decision belongs to the caller.
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, column.TransactionId);
                    // The enum is stored as its integer value. CreateTransactionFromReader casts
                    // the integer back to the enum, so renumbering enum members would change the
                    // meaning of rows already stored.
                    Common.AddTypedParameter(cmd, "@transaction_type", DbType.Int32, (int)column.TransactionType);
                    Common.AddTypedParameter(cmd, "@account_id", DbType.Guid, column.AccountId);
                    // Text fields pass through StringToMaxLen: doctype, payment_basing, category
                    // and subcategory to 255 characters, docnum to 50 and payer_inn to 12. Blank
                    // values become NULL instead of an empty string.
                    Common.AddTypedParameter(cmd, "@doctype", DbType.String, StringToMaxLen(column.Doctype, 255));
                    Common.AddTypedParameter(cmd, "@docdate", DbType.DateTime, column.DocDate);
                    Common.AddTypedParameter(cmd, "@docnum", DbType.String, StringToMaxLen(column.Docnum, 50));
                    // The amount is written with its sign as given. GetTransactionAmount later
                    // reads back only the absolute value.
                    Common.AddTypedParameter(cmd, "@amount", DbType.Currency, column.Amount);
                    // Payer and notes go through Common.DbValue instead of StringToMaxLen. They
                    // are not shortened here, so any length limit on those columns is left to the
                    // database.
                    Common.AddTypedParameter(cmd, "@payer", DbType.String, Common.DbValue(column.Payer));
                    Common.AddTypedParameter(cmd, "@payment_basing", DbType.String, StringToMaxLen(column.PaymentBasing, 255));
                    Common.AddTypedParameter(cmd, "@category", DbType.String, StringToMaxLen(column.Category, 255));
                    Common.AddTypedParameter(cmd, "@subcategory", DbType.String, StringToMaxLen(column.SubCategory, 255));
                    Common.AddTypedParameter(cmd, "@is_outcome_on_procedure", DbType.Boolean, column.IsOutcomeOnProcedure);
                    Common.AddTypedParameter(cmd, "@outcome_is_confirmed", DbType.Boolean, column.OutcomeIsConfirmed);
                    // The optional links use Common.DbValue: the current claim, the debtor account
                    // and the author. A transaction can therefore be inserted before any claim
                    // exists and be linked later by UpdateAccountTransactionClaimId.
                    Common.AddTypedParameter(cmd, "@cur_claim_id", DbType.Guid, Common.DbValue(column.CurClaimId));
                    Common.AddTypedParameter(cmd, "@notes", DbType.String, Common.DbValue(column.Notes));
                    Common.AddTypedParameter(cmd, "@deptor_account_id", DbType.Guid, Common.DbValue(column.DebtorAccountId));
                    Common.AddTypedParameter(cmd, "@transaction_date", DbType.DateTime, column.TransactionDate);
                    Common.AddTypedParameter(cmd, "@date_created", DbType.DateTime, column.DateCreated);
                    Common.AddTypedParameter(cmd, "@payment_date", DbType.DateTime, column.PaymentDate);
                    Common.AddTypedParameter(cmd, "@author", DbType.Guid, Common.DbValue(column.Author));
                    Common.AddTypedParameter(cmd, "@income_is_confirmed", DbType.Boolean, column.IncomeIsConfirmed);
                    // Cut to at most 12 characters. For example, a 13-character value
                    // "ABCDEFGHIJKLM" is stored as "ABCDEFGHIJKL". A whitespace-only value is
                    // stored as NULL.
                    Common.AddTypedParameter(cmd, "@payer_inn", DbType.String, StringToMaxLen(column.PayerInn, 12));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при создании денежных операций", ex);
            }
        }

        /// <summary>
        /// Возвращает строковое значение с необходимой длиной
        /// </summary>
        private object StringToMaxLen(string value, int maxLen)
        {
            // Null, empty and whitespace-only strings all map to DBNull, so blank text never
            // reaches the table as ''. The return type is object so that both DBNull and a string
            // can go straight into a parameter.
            if (string.IsNullOrWhiteSpace(value))
                return DBNull.Value;
            // A value no longer than the limit is returned unchanged. Surrounding spaces are not
            // trimmed, so "ab " with a limit of 3 stays "ab ".
            if (value.Length <= maxLen)
                return value;

            // Keeps the first maxLen characters and drops the rest. For example, "abcdef" with
            // maxLen 4 gives "abcd", and " abc" with maxLen 2 gives " a", because leading spaces
            // count toward the limit.
            return value.Substring(0, maxLen);
        }

        /// <summary>
        /// Возвращает идентификатор кредитора по номеру очереди и идентификатору дела о банкротстве
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента</param>
        /// <param name="queue">Номер очереди</param>
        /// <param name="manprocId">Идентификатор дела</param>
        /// <param name="transaction">Транзакция</param>
        public Guid? FindCreditorRegistryId(Guid contactId, int queue, Guid manprocId, IDbTransaction transaction)
        {
            // Finds a registry row by the exact triple of contact, queue and case. It returns null
            // when none exists, which lets a caller decide whether to create one with
            // InsertCreditorRegistry.
            var sb = new StringBuilder();
            sb.Append("SELECT registry_id FROM CreditorRegistry ");
            sb.Append("WHERE contact_id = @contact_id AND queue = @queue AND manproc_id = @manproc_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@contact_id", DbType.Guid, contactId);
                    // The queue number is bound as Int16 even though it arrives as int. The same
                    // binding is used in GetMaxRegistryLineNumber and InsertCreditorRegistry.
                    Common.AddTypedParameter(cmd, "@queue", DbType.Int16, queue);
                    Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, manprocId);
                    // ExecuteScalar yields the first column of the first row. If several registry
                    // rows match the triple, only one id comes back, and the query sets no
                    // ordering.
                    var obj = cmd.ExecuteScalar();
                    // Both null (no row) and DBNull (a row with a NULL registry_id) produce a null
                    // result instead of a cast error.
                    if (obj != DBNull.Value && obj != null)
                        return (Guid)obj;
                    else
                        return null;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении идентификатора кредитора.", ex);
            }
        }

        /// <summary>
        /// Возвращает максимальный номер кредитора п/п по номеру очереди и идентификатору дела банкротства
        /// </summary>
        /// <param name="queue">Номер очереди</param>
        /// <param name="manprocId">Идентификатор дела о банкротстве</param>
        /// <param name="transaction">Транзакция</param>
        public int GetMaxRegistryLineNumber(int queue, Guid manprocId, IDbTransaction transaction)
        {
            // Returns the highest number_line for one queue of one case, or 0 when the queue has
            // no rows. The SQL differs by provider so that the scalar comes back in a form the int
            // cast below can handle.
            var sb = new StringBuilder();

            // On OleDb, IIF turns NULL line numbers into 0 inside MAX. On other providers the
            // result is cast with ::int4, and MAX already ignores NULLs. For example, line numbers
            // 3, 7 and NULL give 7 on either path.
            if (Common.IsOleDbConnection(conn))
                sb.Append("SELECT MAX(IIF(number_line IS NULL,0,number_line)) FROM CreditorRegistry ");
            else
                sb.Append("SELECT MAX(number_line)::int4 FROM CreditorRegistry ");

            // The filter is appended after the provider-specific SELECT, so both variants share
            // the same WHERE clause and the same two parameters.
            sb.Append("WHERE queue = @queue AND manproc_id = @manproc_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@queue", DbType.Int16, queue);
                    Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, manprocId);
                    var result = cmd.ExecuteScalar();
                    // MAX over zero rows returns NULL, which is reported as 0. An empty queue and
                    // a queue whose only line numbers are 0 therefore look the same to the caller.
                    if (result != DBNull.Value && result != null)
                        return (int)result;
                    else
                        return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении максимального номера кредитора п/п.", ex);
            }
        }

        /// <summary>
        /// Создает запись в реестре кредиторов
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertCreditorRegistry(DataCreditorRegistry column, IDbTransaction transaction)
        {
            // Writes one registry row. The note column is bracket-quoted only on OleDb; any other
            // provider receives it bare.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO CreditorRegistry (");
            sb.Append("registry_id, contact_id, date_in, queue, ");
            if (Common.IsOleDbConnection(conn))
                sb.Append("part, root_id, manproc_id, [note]");
            else
                sb.Append("part, root_id, manproc_id, note");
            sb.Append(") VALUES (");
            sb.Append("@registry_id, @contact_id, @date_in, @queue, ");
            sb.Append("@part, @root_id, @manproc_id, @note");
            sb.Append(")");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@registry_id", DbType.Guid, column.RegistryId);
                    Common.AddTypedParameter(cmd, "@contact_id", DbType.Guid, column.ContactId);
                    // date_in is bound as DbType.Date here, while the CreditorClaim insert binds
                    // its date_in as DateTime.
                    Common.AddTypedParameter(cmd, "@date_in", DbType.Date, column.DateIn);
                    // Queue and part are bound as Int16. GetLastClaimNumber counts only claims
                    // under registry rows whose part equals 0.
                    Common.AddTypedParameter(cmd, "@queue", DbType.Int16, column.Queue);
                    Common.AddTypedParameter(cmd, "@part", DbType.Int16, column.Part);
                    Common.AddTypedParameter(cmd, "@root_id", DbType.Guid, column.RootId);
                    Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, column.ManprocId);
                    // Only the note passes through Common.DbValue. The ids and the date go in
                    // exactly as held by the data object.
                    Common.AddTypedParameter(cmd, "@note", DbType.String, Common.DbValue(column.Note));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при добавлении записей кредитора", ex);
            }
        }

        /// <summary>
        /// Возвращает максимальный номер п/п использованый в таблице CreditorClaim
        /// </summary>
        /// <param name="manprocId">Идентификатор дела о банкротстве</param>
        /// <param name="queue">Номер очереди</param>
        /// <param name="transaction">Транзакция</param>
        public int GetLastClaimNumber(Guid manprocId, int queue, IDbTransaction transaction)
        {
            // Finds the highest claim line number within one case and queue. It follows each claim
            // to its registry row and counts only registry rows with part = 0. Claims under other
            // parts are ignored.
            var sb = "SELECT MAX(CC.number_line) FROM CreditorClaim CC INNER JOIN CreditorRegistry CR ON CC.registry_id=CR.registry_id WHERE CR.manproc_id=@manproc_id AND CR.queue=@queue AND CR.part=0";

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb;
                    cmd.Transaction = transaction;

                    // Unlike most methods here, parameters are added without an explicit DbType,
                    // so the provider infers the types from the Guid and the int values.
                    Common.AddParameter(cmd, "@manproc_id", manprocId);
                    Common.AddParameter(cmd, "@queue", queue);
                    var obj = cmd.ExecuteScalar();
                    // No matching claims, or only NULL line numbers, give NULL from MAX, which is
                    // returned as 0.
                    if (obj != null && obj != DBNull.Value)
                        return (int)obj;
                    else
                        return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении номера последнего требования", ex);
            }
        }

        /// <summary>
        /// Создает запись в таблице внесения текущих требований
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertCreditorClaim(DataCreditorClaim column, IDbTransaction transaction)
        {
            // Inserts a claim. The column list, the placeholders and the parameters below follow
            // the same 13-item order.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO CreditorClaim ");
            sb.Append("(claim_id, date_in, include, claim_date, ");
            sb.Append("claim_sum, root_id, registry_id, commitment, ");
            sb.Append("claim, number_line, datetime_added, transaction_id, ");
            sb.Append("author) ");
            sb.Append("VALUES (");
            sb.Append("@claim_id, @date_in, @include, @claim_date, ");
            sb.Append("@claim_sum, @root_id, @registry_id, @commitment, ");
            sb.Append("@claim, @number_line, @datetime_added, @transaction_id, ");
            sb.Append("@author)");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, column.ClaimId);
                    Common.AddTypedParameter(cmd, "@date_in", DbType.DateTime, column.DateIn);
                    Common.AddTypedParameter(cmd, "@include", DbType.Boolean, column.Include);
                    Common.AddTypedParameter(cmd, "@claim_date", DbType.DateTime, column.ClaimDate);
                    // The claim sum uses Currency, matching amount in AccountTransaction and the
                    // sums in CreditorClaimHistory.
                    Common.AddTypedParameter(cmd, "@claim_sum", DbType.Currency, column.ClaimSum);
                    Common.AddTypedParameter(cmd, "@root_id", DbType.Guid, column.RootId);
                    Common.AddTypedParameter(cmd, "@registry_id", DbType.Guid, column.RegistryId);
                    Common.AddTypedParameter(cmd, "@commitment", DbType.String, Common.DbValue(column.Commitment));
                    Common.AddTypedParameter(cmd, "@claim", DbType.String, Common.DbValue(column.Claim));
                    // number_line is bound as Int64 here, while CreditorClaimHistory binds its
                    // number_line as Int32.
                    Common.AddTypedParameter(cmd, "@number_line", DbType.Int64, column.NumberLine);
                    Common.AddTypedParameter(cmd, "@datetime_added", DbType.DateTime, column.DatetimeAdded);
                    // The linked money operation is optional through Common.DbValue.
                    // ClearClaimTransactionId can later reset it to NULL, and UpdateClaimDate
                    // matches on it.
                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, Common.DbValue(column.TransactionId));
                    Common.AddTypedParameter(cmd, "@author", DbType.Guid, Common.DbValue(column.Author));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при добавлении текущего требования", ex);
            }
        }

        /// <summary>
        /// Создает запись в таблице погашений требований
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertCreditorClaimHistory(DataCreditorClaimHistory column, IDbTransaction transaction)
        {
            // Inserts one repayment row for a claim. Column quoting depends on the provider, and
            // the two checks below are separate but test the same condition.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO CreditorClaimHistory");
            sb.Append(" (hist_id, claim_id, date_in,");
            // Npgsql gets comment and note bare. Every other provider, OleDb included, gets them
            // in square brackets. This is the reverse of InsertCreditorRegistry, which brackets
            // only when the provider is OleDb.
            if (Common.IsNpgsqlConnection(conn))
                sb.Append(" date_paid, comment, sum_paid,");
            else
                sb.Append(" date_paid, [comment], sum_paid,");
            if (Common.IsNpgsqlConnection(conn))
                sb.Append(" note, sum_rest, link_to_next,");
            else
                sb.Append(" [note], sum_rest, link_to_next,");
            // The percent column is not written here, although CreateObjectFromReader reads it
            // when present.
            sb.Append(" root_id, outcome_id, number_line)");
            sb.Append(" VALUES (");
            sb.Append("@hist_id, @claim_id, @date_in,");
            sb.Append(" @date_paid, @comment, @sum_paid,");
            sb.Append(" @note, @sum_rest, @link_to_next,");
            sb.Append(" @root_id, @outcome_id, @number_line)");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@hist_id", DbType.Guid, column.HistId);
                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, column.ClaimId);
                    // Both date_in and date_paid are bound as DbType.Date. UpdateHistoryDatePaid
                    // later rebinds date_paid without a declared type.
                    Common.AddTypedParameter(cmd, "@date_in", DbType.Date, column.DateIn);
                    Common.AddTypedParameter(cmd, "@date_paid", DbType.Date, column.DatePaid);
                    Common.AddTypedParameter(cmd, "@comment", DbType.String, Common.DbValue(column.Comment));
                    Common.AddTypedParameter(cmd, "@sum_paid", DbType.Currency, column.SumPaid);
                    Common.AddTypedParameter(cmd, "@note", DbType.String, Common.DbValue(column.Note));
                    Common.AddTypedParameter(cmd, "@sum_rest", DbType.Currency, column.SumRest);
                    Common.AddTypedParameter(cmd, "@link_to_next", DbType.String, Common.DbValue(column.LinkToNext));
                    Common.AddTypedParameter(cmd, "@root_id", DbType.Guid, column.RootId);
                    // outcome_id is optional through Common.DbValue. GetHistoryIdsByOutcome and
                    // GetHistoriesByOutcome find rows through this column.
                    Common.AddTypedParameter(cmd, "@outcome_id", DbType.Guid, Common.DbValue(column.OutcomeId));
                    Common.AddTypedParameter(cmd, "@number_line", DbType.Int32, column.NumberLine);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при добавлении погашения требования", ex);
            }
        }

        /// <summary>
        /// Обновляет идентификатор связанного текущего требования
        /// </summary>
        /// <param name="transactionId">Идентификатор ДС</param>
        /// <param name="claimId">Идентификатор текущего требования</param>
        /// <param name="transaction">Транзакция</param>
        public void UpdateAccountTransactionClaimId(Guid transactionId, Guid claimId, IDbTransaction transaction)
        {
            // Links a money operation to a claim by setting its cur_claim_id. No row count is
            // checked, so an unknown transactionId silently updates nothing.
            var sb = new StringBuilder();
            sb.Append("UPDATE AccountTransaction ");
            sb.Append("SET cur_claim_id = @cur_claim_id ");
            sb.Append("WHERE transaction_id = @transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@cur_claim_id", DbType.Guid, claimId);
                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, transactionId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при обновлении идентификатора связанного текущего требования.", ex);
            }
        }

        /// <summary>
        /// Возвращает модуль суммы денежной операции по идентификатору
        /// </summary>
        /// <param name="transactionId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public decimal? GetTransactionAmount(Guid transactionId, IDbTransaction transaction)
        {
            // Reads the stored amount of one money operation and returns its absolute value.
            var sb = new StringBuilder();
            sb.Append("SELECT amount FROM AccountTransaction ");
            sb.Append("WHERE transaction_id = @transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, transactionId);
                    var obj = cmd.ExecuteScalar();
                    // No row, or a NULL amount, gives null. Otherwise the sign is dropped, so
                    // -1500.00 and 1500.00 both return 1500.00.
                    if (obj != null && obj != DBNull.Value)
                        return Math.Abs((decimal)obj);
                    else
                        return null;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении суммы денежной операции по идентификатору.", ex);
            }
        }

        /// <summary>
        /// Обновляет данные о подтверждении операции
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void UpdateAccountTransaction(DataAccountTransaction column, IDbTransaction transaction)
        {
            // Updates only the confirmation flags, the payment, document, transaction and creation
            // dates, and the document number and type. The amount, account, category, payer and
            // claim link are left untouched. The amount is changed separately through
            // UpdateTransactionAmount.
            var sb = new StringBuilder();
            sb.Append("UPDATE AccountTransaction ");
            sb.Append("SET outcome_is_confirmed = @outcome_is_confirmed, ");
            sb.Append("income_is_confirmed = @income_is_confirmed, ");
            sb.Append("payment_date = @payment_date, ");
            sb.Append("docdate = @docdate, ");
            sb.Append("docnum = @docnum, ");
            sb.Append("doctype = @doctype, ");
            sb.Append("transaction_date = @transaction_date, ");
            sb.Append("date_created = @date_created ");
            sb.Append("WHERE transaction_id = @transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@outcome_is_confirmed", DbType.Boolean, column.OutcomeIsConfirmed);
                    Common.AddTypedParameter(cmd, "@income_is_confirmed", DbType.Boolean, column.IncomeIsConfirmed);
                    Common.AddTypedParameter(cmd, "@payment_date", DbType.DateTime, column.PaymentDate);
                    Common.AddTypedParameter(cmd, "@docdate", DbType.DateTime, column.DocDate);
                    // The same truncation limits as InsertAccountTransaction are applied, 50 and
                    // 255 characters, so an update cannot store a longer value than an insert
                    // could.
                    Common.AddTypedParameter(cmd, "@docnum", DbType.String, StringToMaxLen(column.Docnum, 50));
                    Common.AddTypedParameter(cmd, "@doctype", DbType.String, StringToMaxLen(column.Doctype, 255));
                    Common.AddTypedParameter(cmd, "@transaction_date", DbType.DateTime, column.TransactionDate);
                    Common.AddTypedParameter(cmd, "@date_created", DbType.DateTime, column.DateCreated);
                    // TransactionId is the row key and is bound last to match its placeholder
                    // position in the WHERE clause.
                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, column.TransactionId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при подтверждении денежной операции.", ex);
            }
        }

        /// <summary>
        /// Обновляет дату возникновения текущего требования
        /// </summary>
        /// <param name="claimId">Идентификатор текущего требования</param>
        /// <param name="transactionId">Идентификатор ДС</param>
        /// <param name="claimDate">Дата возникновения</param>
        /// <param name="transaction">Транзакция</param>
        public bool UpdateClaimDate(Guid claimId, Guid transactionId, DateTime claimDate, IDbTransaction transaction)
        {
            // Changes the claim date only when the claim is still linked to the given money
            // operation. Both ids must match the same row.
            var sb = new StringBuilder();
            sb.Append("UPDATE CreditorClaim ");
            sb.Append("SET claim_date = @claim_date ");
            sb.Append("WHERE claim_id = @claim_id AND transaction_id = @transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_date", DbType.DateTime, claimDate);
                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, claimId);
                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, transactionId);
                    // Returns true when at least one row matched. It returns false if the claim is
                    // missing, or if its transaction_id is NULL or points to a different
                    // operation.
                    return cmd.ExecuteNonQuery() > 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при обновлении даты возникновения текущего требования.", ex);
            }
        }

        /// <summary>
        /// Возвращает список идентификаторов погашений по идентификатору расхода
        /// </summary>
        /// <param name="outcomeId">Идентификатор расхода</param>
        /// <param name="transaction">Транзакция</param>
        public IEnumerable<Guid> GetHistoryIdsByOutcome(Guid outcomeId, IDbTransaction transaction)
        {
            // Collects the ids of all repayment rows tied to one outcome. The list is empty when
            // there are none.
            var sb = new StringBuilder();
            sb.Append("SELECT hist_id FROM CreditorClaimHistory ");
            sb.Append("WHERE outcome_id = @outcome_id");

            var histList = new List<Guid>();
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@outcome_id", DbType.Guid, outcomeId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        // Column 0 is hist_id. The list is filled while the reader is open and
                        // returned after both reader and command are disposed, so callers get a
                        // complete list.
                        while (reader.Read())
                            histList.Add(reader.GetGuid(0));
                    }
                }

                return histList;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка получении списка идентификаторов погашений по идентификатору расхода.", ex);
            }
        }

        /// <summary>
        /// Возвращает список погашений по идентификатору расхода
        /// </summary>
        /// <param name="outcomeId">Идентификатор расхода</param>
        /// <param name="transaction">Транзакция</param>
        public IEnumerable<DataCreditorClaimHistory> GetHistoriesByOutcome(Guid outcomeId, IDbTransaction transaction)
        {
            var sb = new StringBuilder();
            // SELECT * is used, so the mapping depends entirely on the column names recognised by
            // CreateObjectFromReader. Columns it does not know are read but ignored.
            sb.Append("SELECT * FROM CreditorClaimHistory ");
            sb.Append("WHERE outcome_id = @outcome_id");

            var histList = new List<DataCreditorClaimHistory>();
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@outcome_id", DbType.Guid, outcomeId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var data = CreateObjectFromReader(reader);
                            histList.Add(data);
                        }
                    }
                }

                return histList;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка получении списка погашений по идентификатору расхода.", ex);
            }
        }

        /// <summary>
        /// Создает объект DataCreditorClaimHistory по данным считанным из таблицы CreditorClaimHistory
        /// </summary>
        /// <param name="reader">Объект со считанными данными</param>
        private DataCreditorClaimHistory CreateObjectFromReader(IDataReader reader)
        {
            // Builds a repayment object from the current reader row by matching each column name.
            // Missing or unknown columns leave the matching property at its default.
            var data = new DataCreditorClaimHistory();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                // A NULL value skips the column, so the property keeps its default. For example, a
                // row with a NULL comment yields a Comment that was never assigned.
                if (reader.IsDBNull(i))
                    continue;

                // The string switch is case-sensitive. A provider that reports column names in a
                // different case would leave every field unset without an error.
                switch (reader.GetName(i))
                {
                    case "hist_id":
                        {
                            data.HistId = reader.GetGuid(i);
                        } break;
                    case "claim_id":
                        {
                            data.ClaimId = reader.GetGuid(i);
                        } break;
                    case "outcome_id":
                        {
                            data.OutcomeId = reader.GetGuid(i);
                        } break;
                    case "number_line":
                        {
                            // GetInt32 is used for number_line, which matches the Int32 binding in
                            // InsertCreditorClaimHistory.
                            data.NumberLine = reader.GetInt32(i);
                        } break;
                    case "date_in":
                        {
                            data.DateIn = reader.GetDateTime(i);
                        } break;
                    case "date_paid":
                        {
                            data.DatePaid = reader.GetDateTime(i);
                        } break;
                    case "comment":
                        {
                            data.Comment = reader.GetString(i);
                        } break;
                    case "sum_paid":
                        {
                            data.SumPaid = reader.GetDecimal(i);
                        } break;
                    case "note":
                        {
                            data.Note = reader.GetString(i);
                        } break;
                    // percent is mapped when the column exists, although this class never writes
                    // it.
                    case "percent":
                        {
                            data.Percent = reader.GetDecimal(i);
                        } break;
                    case "sum_rest":
                        {
                            data.SumRest = reader.GetDecimal(i);
                        } break;
                    case "link_to_next":
                        {
                            data.LinkToNext = reader.GetString(i);
                        } break;
                    case "root_id":
                        {
                            data.RootId = reader.GetGuid(i);
                        } break;
                }
            }

            return data;
        }

        /// <summary>
        /// Возвращает список идентификаторов погашений по идентификатору текущего требования
        /// </summary>
        /// <param name="claimId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public IEnumerable<Guid> GetHistoryIdsByClaim(Guid claimId, IDbTransaction transaction)
        {
            // Same shape as GetHistoryIdsByOutcome, but filtered by claim. It gathers every
            // repayment row of a claim, whether or not the row is its own root.
            var sb = new StringBuilder();
            sb.Append("SELECT hist_id FROM CreditorClaimHistory ");
            sb.Append("WHERE claim_id = @claim_id");

            var histList = new List<Guid>();
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, claimId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                            histList.Add(reader.GetGuid(0));
                    }
                }

                return histList;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка получении списка погашений по идентификатору требования.", ex);
            }
        }

        /// <summary>
        /// Обновляет дату погашения
        /// </summary>
        /// <param name="histId">Идентификатор</param>
        /// <param name="datePaid">Дата погашения</param>
        /// <param name="transaction">Транзакция</param>
        public void UpdateHistoryDatePaid(Guid histId, DateTime datePaid, IDbTransaction transaction)
        {
            // Sets the payment date of one repayment row. A histId that matches nothing updates no
            // rows and raises no error.
            var sb = new StringBuilder();
            sb.Append("UPDATE CreditorClaimHistory ");
            sb.Append("SET date_paid = @date_paid ");
            sb.Append("WHERE hist_id = @hist_id ");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    // These parameters carry no explicit DbType, so the provider infers types from
                    // the DateTime and Guid values. InsertCreditorClaimHistory binds the same
                    // column as Date.
                    Common.AddParameter(cmd, "@date_paid", datePaid);
                    Common.AddParameter(cmd, "@hist_id", histId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при обновлении даты погашения.", ex);
            }
        }

        /// <summary>
        /// Создает запись в таблице "Журнал действий"
        /// </summary>
        /// <param name="column">Входные данные</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertLog(DataLog column, IDbTransaction transaction)
        {
            // Writes one action-journal entry, with the nine columns listed in the same order as
            // their parameters.
            var sb = new StringBuilder();
            sb.Append("INSERT INTO Logs (");
            sb.Append("logs_id, date_change, act_event, author, ");
            sb.Append("manproc_id, description, name_section, id_record, ");
            sb.Append("name_table) ");
            sb.Append("VALUES (");
            sb.Append("@logs_id, @date_change, @act_event, @author, ");
            sb.Append("@manproc_id, @description, @name_section, @id_record, ");
            sb.Append("@name_table)");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@logs_id", DbType.Guid, column.LogsId);
                    Common.AddTypedParameter(cmd, "@date_change", DbType.DateTime, column.DateChange);
                    // act_event and name_table are passed directly without Common.DbValue. Author,
                    // case, description and section may be absent.
                    Common.AddTypedParameter(cmd, "@act_event", DbType.String, column.ActEvent);
                    Common.AddTypedParameter(cmd, "@author", DbType.Guid, Common.DbValue(column.Author));
                    Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, Common.DbValue(column.ManprocId));
                    Common.AddTypedParameter(cmd, "@description", DbType.String, Common.DbValue(column.Description));
                    Common.AddTypedParameter(cmd, "@name_section", DbType.String, Common.DbValue(column.NameSection));
                    Common.AddTypedParameter(cmd, "@id_record", DbType.Guid, column.IdRecord);
                    Common.AddTypedParameter(cmd, "@name_table", DbType.String, column.NameTable);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при добавлении записи в журнал действий пользователя.", ex);
            }
        }

        /// <summary>
        /// Возвращает название контрагента (ФИО или название организации) по его идентификатору
        /// </summary>
        /// <param name="contactId">Индентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public string GetContactName(Guid contactId, IDbTransaction transaction)
        {
            // Reads the contact's name parts and type, then returns either the three parts joined
            // or only the last name, depending on how the type compares with organizationType.
            var sb = new StringBuilder();
            sb.Append("SELECT lastname, firstname, middlename, type_id FROM Contact ");
            sb.Append("WHERE contact_id = @contact_id");

            try
            {
                // These defaults cover a missing row and NULL columns. With no matching contact,
                // typeId stays Guid.Empty and the method returns "".
                string lastname = "";
                string firstname = "";
                string middlename = "";
                Guid typeId = Guid.Empty;
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@contact_id", DbType.Guid, contactId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        // Only the first row is read. contact_id is expected to identify at most
                        // one contact.
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                                lastname = reader.GetString(0);

                            if (!reader.IsDBNull(1))
                                firstname = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                middlename = reader.GetString(2);

                            if (!reader.IsDBNull(3))
                                typeId = reader.GetGuid(3);
                        }
                        // The explicit Close runs before the using block disposes the reader, so
                        // the reader is finished before the name is assembled.
                        reader.Close();
                    }
                }

                // Trim removes only outer spaces. For example, "A", "" and "C" become "A  C" with
                // two inner spaces, and "A", "" and "" become "A".
                if (typeId == organizationType)
                    return string.Format("{0} {1} {2}", lastname, firstname, middlename).Trim();
                else
                    return lastname ?? string.Empty;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении наименования контрагента", ex);
            }
        }

        /// <summary>
        /// Возвращает денежную операцию по идентификатору
        /// </summary>
        /// <param name="transactionId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public DataAccountTransaction GetAccountTransaction(Guid transactionId, IDbTransaction transaction)
        {
            // SELECT * feeds CreateTransactionFromReader, which maps columns by name. The method
            // returns null when no row has this id.
            var sb = "SELECT * FROM AccountTransaction WHERE transaction_id = @transaction_id";

            try
            {
                DataAccountTransaction transactionInfo = null;
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb;
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, transactionId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                            transactionInfo = CreateTransactionFromReader(reader);
                        reader.Close();
                    }
                }
                return transactionInfo;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при загрузке денежной операции по идентификатору.", ex);
            }
        }

        /// <summary>
        /// Maps the current row to a money-operation object by column name, skipping NULL values so
        /// those properties keep their defaults. payer_inn is not among the handled names, so it
        /// stays unset even though the column is selected.
        /// </summary>
        private DataAccountTransaction CreateTransactionFromReader(IDataReader reader)
        {
            var column = new DataAccountTransaction();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                    continue;

                switch (reader.GetName(i))
                {
                    case "account_id":
                        {
                            column.AccountId = reader.GetGuid(i);
                            break;
                        }
                    case "transaction_id":
                        {
                            column.TransactionId=reader.GetGuid(i);
                            break;
                        }
                    case "deptor_account_id":
                        {
                            column.DebtorAccountId = reader.GetGuid(i);
                            break;
                        }
                    case "amount":
                        {
                            column.Amount = reader.GetDecimal(i);
                            break;
                        }
                    case "category":
                        {
                            column.Category = reader.GetString(i);
                            break;
                        }
                    case "subcategory":
                        {
                            column.SubCategory = reader.GetString(i);
                            break;
                        }
                    case "transaction_type":
                        {
                            // The stored integer is cast back to the enum, mirroring the (int)
                            // cast in InsertAccountTransaction.
                            column.TransactionType = (DataAccountTransactionType)reader.GetInt32(i);
                            break;
                        }
                    case "transaction_date":
                        {
                            column.TransactionDate = reader.GetDateTime(i);
                            break;
                        }
                    case "date_created":
                        {
                            column.DateCreated=reader.GetDateTime(i);
                            break;
                        }
                    case "payment_date":
                        {
                            column.PaymentDate = reader.GetDateTime(i);
                            break;
                        }
                    case "docdate":
                        {
                            column.DocDate=reader.GetDateTime(i);
                            break;
                        }
                    case "payment_basing":
                        {
                            column.PaymentBasing=reader.GetString(i);
                            break;
                        }
                    case "outcome_is_confirmed":
                        {
                            column.OutcomeIsConfirmed = reader.GetBoolean(i);
                            break;
                        }
                    case "income_is_confirmed":
                        {
                            column.IncomeIsConfirmed = reader.GetBoolean(i);
                            break;
                        }
                    case "author":
                        {
                            column.Author = reader.GetGuid(i);
                            break;
                        }
                    case "cur_claim_id":
                        {
                            column.CurClaimId = reader.GetGuid(i);
                            break;
                        }
                    case "docnum":
                        {
                            column.Docnum = reader.GetString(i);
                            break;
                        }
                    case "doctype":
                        {
                            column.Doctype = reader.GetString(i);
                            break;
                        }
                    case "is_outcome_on_procedure":
                        {
                            column.IsOutcomeOnProcedure = reader.GetBoolean(i);
                            break;
                        }
                    case "payer":
                        {
                            column.Payer = reader.GetString(i);
                            break;
                        }
                    case "notes":
                        {
                            column.Notes = reader.GetString(i);
                        } break;
                }
            }

            return column;
        }

        /// <summary>
        /// Возвращает текущее требование по идентификатору
        /// </summary>
        /// <param name="claimId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public DataCreditorClaim GetCreditorClaim(Guid claimId, IDbTransaction transaction)
        {
            // Loads one claim, but only when its registry row is in queue 11, 12, 13, 14 or 15. A
            // claim under any other queue returns null, the same as a missing one.
            var sb = new StringBuilder();
            // Only these seven columns are selected. CreateClaimFromReader fills just these, and
            // every other claim property stays at its default.
            sb.Append("SELECT CC.registry_id, CC.claim_date, CC.claim_sum, CC.commitment, CC.claim, CC.transaction_id, CC.claim_id ");
            sb.Append("FROM CreditorClaim CC ");
            sb.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
            sb.Append("WHERE CC.claim_id = @claim_id AND CR.queue IN (11,12,13,14,15)");

            try
            {
                DataCreditorClaim column = null;
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, claimId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                            column = CreateClaimFromReader(reader);
                        reader.Close();
                    }
                }
                return column;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при загрузке текущего требования по идентификатору.", ex);
            }
        }

        /// <summary>
        /// Возвращает сумму погашений по идентификатору требования
        /// </summary>
        /// <param name="claimId">Идентификатор требования</param>
        /// <param name="transaction">Транзакция</param>
        public decimal GetPaidSumByClaim(Guid claimId, IDbTransaction transaction)
        {
            // Sums sum_paid only over rows whose root_id equals their own hist_id. Rows that point
            // to a different root are excluded. For example, roots paying 100 and 50 plus one
            // non-root row paying 30 give 150.
            var sb = new StringBuilder();
            sb.Append("SELECT SUM(sum_paid) FROM CreditorClaimHistory ");
            sb.Append("WHERE claim_id = @claim_id AND root_id = hist_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, claimId);
                    var obj = cmd.ExecuteScalar();
                    // With no qualifying rows SUM returns NULL, reported as 0. Convert.ToDecimal
                    // accepts whatever numeric type the provider returns.
                    if (obj != null && obj != DBNull.Value)
                        return Convert.ToDecimal(obj);
                    else
                        return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при загрузке суммы погашений по идентификатору требования.", ex);
            }
        }

        /// <summary>
        /// Создает объект DataCreditorClaim по данным считанным из таблицы CreditorClaim
        /// </summary>
        /// <param name="reader">Объект со считанными данными</param>
        private DataCreditorClaim CreateClaimFromReader(IDataReader reader)
        {
            // Fills a claim object by column name from the row read in GetCreditorClaim. NULL
            // columns are skipped, and unlisted columns are ignored.
            var column = new DataCreditorClaim();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                    continue;

                switch (reader.GetName(i))
                {
                    case "registry_id":
                        {
                            column.RegistryId = reader.GetGuid(i);
                            break;
                        }
                    case "claim_date":
                        {
                            column.ClaimDate = reader.GetDateTime(i);
                            break;
                        }
                    case "claim_sum":
                        {
                            column.ClaimSum = reader.GetDecimal(i);
                            break;
                        }
                    case "commitment":
                        {
                            column.Commitment = reader.GetString(i);
                            break;
                        }
                    case "claim":
                        {
                            column.Claim = reader.GetString(i);
                            break;
                        }
                    case "claim_id":
                        {
                            column.ClaimId = reader.GetGuid(i);
                            break;
                        }
                    case "transaction_id":
                        {
                            column.TransactionId = reader.GetGuid(i);
                            break;
                        }
                }
            }

            return column;
        }

        /// <summary>
        /// Обновляет сумму денежной операции
        /// </summary>
        /// <param name="amount">Сумма</param>
        /// <param name="transactionId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public void UpdateTransactionAmount(decimal amount, Guid transactionId, IDbTransaction transaction)
        {
            // Overwrites the amount with the value given, sign included. GetTransactionAmount
            // reads back only the absolute value.
            var sb = new StringBuilder();
            sb.Append("UPDATE AccountTransaction ");
            sb.Append("SET amount = @amount ");
            sb.Append("WHERE transaction_id = @transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@amount", DbType.Currency, amount);
                    Common.AddTypedParameter(cmd, "@transaction_id", DbType.Guid, transactionId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при изменении суммы денежной операции.", ex);
            }
        }

        /// <summary>
        /// Обновляет сумму и остаток долга по погашению
        /// </summary>
        /// <param name="sumPaid">Сумма приходной ДС</param>
        /// <param name="sumRest">Остаток долга</param>
        /// <param name="histId">Идентификатор погашения</param>
        /// <param name="transaction">Транзакция</param>
        public void UpdateHistorySums(decimal sumPaid, decimal sumRest, Guid histId, IDbTransaction transaction)
        {
            // Overwrites both the paid amount and the remaining debt of one repayment row in a
            // single statement, so the two values change together.
            var sb = new StringBuilder();
            sb.Append("UPDATE CreditorClaimHistory ");
            sb.Append("SET sum_paid = @sum_paid, ");
            sb.Append("sum_rest = @sum_rest ");
            sb.Append("WHERE hist_id = @hist_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@sum_paid", DbType.Currency, sumPaid);
                    Common.AddTypedParameter(cmd, "@sum_rest", DbType.Currency, sumRest);
                    Common.AddTypedParameter(cmd, "@hist_id", DbType.Guid, histId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при изменении суммы погашения.", ex);
            }
        }

        /// <summary>
        /// Удаляет у записи в таблице CreditorClaim идентификатор связанной ДС по идентификатору текущего требования
        /// </summary>
        /// <param name="claimId">Идентификатор</param>
        /// <param name="transaction">Транзакция</param>
        public void ClearClaimTransactionId(Guid claimId, IDbTransaction transaction)
        {
            // Breaks the claim's link to its money operation by setting transaction_id to NULL,
            // with no further condition. The operation's own cur_claim_id is not changed here.
            // After this call, UpdateClaimDate can no longer match the claim to that operation.
            var sb = new StringBuilder();
            sb.Append("UPDATE CreditorClaim ");
            sb.Append("SET transaction_id = NULL ");
            sb.Append("WHERE claim_id = @claim_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = transaction;

                    Common.AddTypedParameter(cmd, "@claim_id", DbType.Guid, claimId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при удалении идентификатора денежной операции из текущего требования.", ex);
            }
        }
    }
}
