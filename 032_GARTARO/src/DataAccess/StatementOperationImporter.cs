/*
 * Imports the rows of a bank statement into the database inside one transaction, handling each row
 * by its selected action. A row marked to be added becomes a new account operation; an outgoing
 * row with a nonzero queue also gets a creditor registry entry, a claim and a claim history row. A
 * confirmed row is first checked against its linked outcome and then either updates that outcome
 * in place or splits a part of it off as a new operation. A claim-payment row creates an outcome
 * and a history row against an existing claim. ImportOperations begins the transaction on the
 * given connection and passes it to every data-access call through CreateObjects, while two
 * per-import dictionaries carry remaining outcome amounts and contact names from row to row.
 */
using GARTARO.Data.CS.ImportBankStatement.DataModels;
using GARTARO.Data.CS.ImportBankStatement.Model;
using App.Contacts;
using App.Reporting.Meetings;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace DataAccess
{
    /// <summary>
    /// Holds one connection and one data-access object built on it. The manproc identifier is
    /// stamped into created registries and log records, and the author identifier into created
    /// operations, claims and log records.
    /// </summary>
    internal class StatementOperationImporter
    {
        /// <summary>
        /// Static logger shared by all instances; only WriteConnectedOutcomeWarning writes to it.
        /// Several methods declare a local also named log that holds a DataLog record, and inside
        /// those methods that local hides this field.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(StatementOperationImporter));

        /// <summary>
        /// ImportOperations begins its transaction directly on this connection and never opens it,
        /// so the caller has to hand over a connection that is already usable.
        /// </summary>
        private IDbConnection _conn;
        private readonly Guid _manprocId;
        private readonly Guid _authorId;
        /// <summary>
        /// When false, no DataLog audit rows are built or inserted, and UpdateAccountTransaction
        /// skips reading the old records that serve only the before-and-after comparison.
        /// </summary>
        private readonly bool _isSaveLog;
        /// <summary>
        /// Data-access object built on the same connection; every read and write in this class goes
        /// through it, with the current transaction passed explicitly on each call.
        /// </summary>
        private BankStatementDao _da;

        /// <summary>
        /// Only stores its arguments and builds the data-access object; it does not check or open
        /// the connection, and it starts no transaction.
        /// </summary>
        public StatementOperationImporter(IDbConnection conn, Guid manprocId, Guid authorId, bool isSaveLog)
        {
            this._conn = conn;
            this._manprocId = manprocId;
            this._authorId = authorId;
            this._isSaveLog = isSaveLog;
            this._da = new BankStatementDao(conn);
        }

        /// <summary>
        /// Создает расходы на счете должника.
        /// </summary>
        /// <param name="statementRows">Выписка по счету должника.</param>
        /// <param name="bankAccount">Счет должника в БД.</param>
        public void ImportOperations(IEnumerable<BankStatementRow> statementRows, BankAccountInfo bankAccount)
        {
            // Declared outside the try block so that the catch block can still reach it when a
            // later step fails.
            IDbTransaction transaction = null;
            try
            {
                // Every row of the statement is handled inside this single ReadCommitted
                // transaction, so an exception on any row also undoes the writes already made for
                // earlier rows of the same import.
                transaction = this._conn.BeginTransaction(IsolationLevel.ReadCommitted);

                // Rows that fail a check are only logged and skipped without throwing, so they do
                // not abort the import; only exceptions reach the rollback below.
                this.CreateObjects(statementRows, bankAccount, transaction);

                transaction.Commit();
            }
            catch (Exception)
            {
                // The transaction stays null when BeginTransaction itself threw, and in that case
                // there is nothing to roll back.
                if (transaction != null)
                {
                    transaction.Rollback();
                }

                // A bare throw keeps the original exception and its stack trace for the caller
                // once the rollback has run.
                throw;
            }
        }

        /// <summary>
        /// Создает и связывает объекты в БД.
        /// </summary>
        /// <param name="bankAccount">Классификационное дерево.</param>
        /// <param name="transaction">Транзакция.</param>
        private void CreateObjects(IEnumerable<BankStatementRow> statementRows, BankAccountInfo bankAccount, IDbTransaction transaction)
        {
            // Keyed by linked outcome id. It holds the amount of that outcome still available to
            // later rows. It is filled from the database the first time a row refers to the
            // outcome, and SetConnectedOutcome lowers it each time a part is split off.
            Dictionary<Guid, decimal> creditorContactsInfo = new Dictionary<Guid, decimal>();
            // Cache of creditor names keyed by contact id, so that each contact is looked up at
            // most once during one import.
            Dictionary<Guid, string> contactNamesInfo = new Dictionary<Guid, string>();
            // Rows are handled in the order they are enumerated. That order matters for confirmed
            // rows that share a linked outcome, because the remaining amount in
            // creditorContactsInfo falls as each of them is handled. Any action value other than
            // the three cases below matches no case, and the row is left untouched.
            foreach (BankStatementRow statementRow in statementRows)
            {
                switch (statementRow.SelectedAction)
                {
                    case OperationActions.AddNewOperation:
                        this.CreateAccountTransaction(statementRow, bankAccount, transaction);
                        break;

                    case OperationActions.Confirmed:
                        // Every link check runs before anything is written for the row; a false
                        // result means a warning has been logged and the row is skipped.
                        bool isSuccess = this.CheckAllConnectedLinks(statementRow, transaction);
                        if (isSuccess)
                        {
                            // Picks every row of the statement, whatever its action and including
                            // the current row, that points to the same linked outcome. The query
                            // is deferred, so statementRows is enumerated again each time
                            // SetConnectedOutcome reads this sequence.
                            IEnumerable<BankStatementRow> columnCommitments = statementRows.Where(other => (other.ConnectedOutcomeId == statementRow.ConnectedOutcomeId));
                            this.SetConnectedOutcome(statementRow, bankAccount, columnCommitments, creditorContactsInfo, contactNamesInfo, transaction);
                        }
                        break;
                    // Creates a payment outcome against the row's current claim; this path does
                    // not run the link checks used by confirmed rows.
                    case OperationActions.CreateCurClaimPayment:
                        this.CreateCurClaimPayment(statementRow, bankAccount, transaction);

                        break;
                }
            }
        }

        /// <summary>
        /// Создает новую операцию по счету.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        /// <param name="transaction">Транзакция.</param>
        private void CreateAccountTransaction(BankStatementRow statementRow, BankAccountInfo bankAccount, IDbTransaction transaction)
        {
            // The entity gets a fresh id and a signed amount; the claim link it copies from the
            // row is cleared on the next line because the claim created below is linked later,
            // once it exists.
            DataAccountTransaction transactionOut = this.CreateAccountTransactionEntity(statementRow, bankAccount);
            transactionOut.CurClaimId = null; // Не нужно.
            // The operation is inserted first, because the claim and the history row built below
            // refer to its id.
            this._da.InsertAccountTransaction(transactionOut, transaction);

            DataLog log = null;

            // The audit log for the new operation is written only when logging was requested at
            // construction.
            if (this._isSaveLog)
            {
                log = this.GetAccountTransactionLog(transactionOut, bankAccount);
                this._da.InsertLog(log, transaction);
            }

            // Only outgoing rows with a nonzero queue get a current claim; incoming rows and rows
            // with queue 0 stop after the operation. A queue outside 1 to 5 makes
            // TransformMoveSortOld throw, and that rolls back the whole import.
            if (statementRow.IsIncome == false && statementRow.Queue != 0)
            {
                // Converts the statement queue to the stored queue number, for example 3 to 13;
                // the registry and claim lookups below use the converted value.
                int queue = this.TransformMoveSortOld(statementRow.Queue);
                // An existing registry entry for this contact, converted queue and manproc is
                // reused; a new one is created only when none is found.
                var registryId = this._da.FindCreditorRegistryId(statementRow.ContactId, queue, this._manprocId, transaction);
                if (registryId.HasValue == false)
                {
                    int lineNum = this._da.GetMaxRegistryLineNumber(queue, this._manprocId, transaction);
                    lineNum++;
                    var registry = this.CreateCreditorRegistryEntity(statementRow, lineNum);
                    this._da.InsertCreditorRegistry(registry, transaction);
                    // After this assignment registryId has a value on both paths, which the Value
                    // access when building the claim relies on.
                    registryId = registry.RegistryId;
                }

                // Claim line numbers are counted apart from registry line numbers: the last claim
                // number for the queue plus one, so a last number of 4 gives 5.
                int claimLineNum = this.GetManprocQueue(queue, transaction);
                claimLineNum++;
                // The claim refers to both the registry entry and the operation inserted above,
                // and its sum is the full row sum.
                var claim = this.CreateCreditorClaimEntity(statementRow, registryId.Value, transactionOut.TransactionId, claimLineNum);
                this._da.InsertCreditorClaim(claim, transaction);

                if (this._isSaveLog)
                {
                    // The event text uses the raw statement queue, for example 3, not the
                    // converted value 13.
                    log = this.GetCreditorClaimLog(claim, statementRow.Queue, statementRow.ContactName);
                    this._da.InsertLog(log, transaction);
                }

                // The history row records the full row sum as paid, with nothing left to pay, and
                // points to the new operation.
                var history = CreateCreditorClaimHistoryEntity(statementRow, claim.ClaimId, transactionOut.TransactionId);
                this._da.InsertCreditorClaimHistory(history, transaction);

                // The operation was inserted without a claim link; this step fills it in now that
                // the claim exists, so the operation and the claim refer to each other.
                this._da.UpdateAccountTransactionClaimId(transactionOut.TransactionId, claim.ClaimId, transaction);
            }
        }

        /// <summary>
        /// Устанавливает связанный расход.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        /// <param name="columnCommitments">Назначения платежа.</param>
        /// <param name="creditorContactsInfo">Информация о контактах кредитора.</param>
        /// <param name="transaction">Транзакция.</param>
        private void SetConnectedOutcome(BankStatementRow statementRow, BankAccountInfo bankAccount, IEnumerable<BankStatementRow> columnCommitments, Dictionary<Guid, decimal> creditorContactsInfo, Dictionary<Guid, string> contactNamesInfo, IDbTransaction transaction)
        {
            // Total of every statement row that points to this linked outcome, including the
            // current row; the lambda parameter named log is a statement row, not a log record.
            decimal openSum = columnCommitments.Sum(log => log.Sum);

            // columnCommitments is already filtered on the same outcome id, so this counts the
            // rows that share the outcome.
            int openClaimCount = columnCommitments.Count(log => log.ConnectedOutcomeId == statementRow.ConnectedOutcomeId);

            decimal? outcomeSum = null;
            // The first row for an outcome reads its amount from the database and caches it; later
            // rows read the cached value, which earlier split-offs have lowered.
            if (creditorContactsInfo.ContainsKey(statementRow.ConnectedOutcomeId))
            {
                outcomeSum = creditorContactsInfo[statementRow.ConnectedOutcomeId];
            }
            else
            {
                // When no amount comes back, nothing is cached and the row falls through to the
                // warning branch below.
                outcomeSum = this._da.GetTransactionAmount(statementRow.ConnectedOutcomeId, transaction);
                if (outcomeSum.HasValue)
                {
                    creditorContactsInfo.Add(statementRow.ConnectedOutcomeId, outcomeSum.Value);
                }
            }

            // Exact match by a single row: the existing outcome is confirmed in place and keeps
            // its id. For example a stored 1000 against one row of 1000 takes this branch.
            if (outcomeSum.HasValue && outcomeSum.Value == openSum && openClaimCount == 1)
            {
                this.UpdateAccountTransaction(statementRow, bankAccount, contactNamesInfo, transaction);
            }
            else if (outcomeSum.HasValue && outcomeSum.Value >= openSum)
            {
                this.UpdateAccountTransactionOutcome(statementRow, bankAccount, contactNamesInfo, transaction);
                // Lowers the cached remaining amount by the part just split off, so that later
                // rows for this outcome compare against what is left: 1500 minus 600 leaves 900.
                creditorContactsInfo[statementRow.ConnectedOutcomeId] -= statementRow.Sum;
            }
            else
            {
                // The amount is missing or smaller than what the rows claim; the row is skipped
                // with a warning and nothing is written for it.
                WriteConnectedOutcomeWarning(statementRow, "сумма связанного расхода изменилась");
            }
        }

        /// <summary>
        /// Проверяет все связи.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="transaction">Транзакция.</param>
        /// <returns>Признак успешного прохождения проверки.</returns>
        private bool CheckAllConnectedLinks(BankStatementRow statementRow, IDbTransaction transaction)
        {
            // A confirmed row must name a linked outcome; an empty id rejects it at once.
            if (statementRow.ConnectedOutcomeId == Guid.Empty)
            {
                WriteConnectedOutcomeWarning(statementRow, "связанный расход не указан");
                return false;
            }

            DataCreditorClaim curClaim = null;
            // When the row names a current claim, that claim must exist, any operation it already
            // points to must be this outcome, and the history rows of the claim and of the outcome
            // must agree.
            if (statementRow.CurClaimId != Guid.Empty)
            {
                // A null result means no claim with that id exists, and the row is rejected.
                curClaim = this._da.GetCreditorClaim(statementRow.CurClaimId, transaction);
                if (curClaim == null)
                {
                    WriteConnectedOutcomeWarning(statementRow, "связанный расход не является текущим требованием");
                    return false;
                }

                if (curClaim != null)
                {
                    // A claim that points to no operation passes this step and goes on to the
                    // history comparison.
                    if (curClaim.TransactionId.HasValue == true)
                    {
                        if (curClaim.TransactionId.Value != statementRow.ConnectedOutcomeId)
                        {
                            WriteConnectedOutcomeWarning(statementRow, "связанное текущее требование ссылается на другой расход");
                            return false;
                        }
                    }
                }

                // History ids recorded for the claim; the outcome's history ids must be among
                // these.
                IEnumerable<Guid> outcomes1Ids = this._da.GetHistoryIdsByClaim(curClaim.ClaimId, transaction);

                var outcome1Count = outcomes1Ids.Count();

                IEnumerable<Guid> outcome2Ids = null;
                // History ids recorded for the linked outcome; more than one rejects the row.
                outcome2Ids = this._da.GetHistoryIdsByOutcome(statementRow.ConnectedOutcomeId, transaction);
                if (outcome2Ids.Count() > 1)
                {
                    WriteConnectedOutcomeWarning(statementRow, "у связанного расхода более чем одно погашение текущего требования");
                    return false;
                }

                // Each outcome history, at most one by now, must also belong to the claim; an
                // outcome with no history rows passes.
                foreach (var id in outcome2Ids)
                {
                    if (!outcomes1Ids.Contains(id))
                    {
                        WriteConnectedOutcomeWarning(statementRow, "у связанного расхода и связанного текущего требования связи с разными погашениями текущего требований");
                        return false;
                    }
                }
            }
            else
            {
                // Without a claim id, the outcome must have no history rows at all, since any such
                // row would mark it as paying off a current claim.
                var outcomeIds = this._da.GetHistoryIdsByOutcome(statementRow.ConnectedOutcomeId, transaction);
                if (outcomeIds.Any())
                {
                    WriteConnectedOutcomeWarning(statementRow, "связанный расход не ссылается на текущее требование, но при этом является расходом на погашение текущего требования");
                    return false;
                }
            }

            // Reached only when every check for the chosen branch has passed.
            return true;
        }

        /// <summary>
        /// Выводит сообщение о неуспешной связи расходов.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="reason">Причина неуспешной сверки данных.</param>
        private static void WriteConnectedOutcomeWarning(BankStatementRow statementRow, string reason)
        {
            // Builds one warning line with the row number, the payment date as dd.MM.yyyy, the sum
            // with two decimals, the outcome id and the reason; it writes nothing to the database.
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("Импорт банковской выписки - подтверждение расхода номер: \"{0}\"", statementRow.Number);
            sb.AppendFormat(", дата платежа: {0:dd.MM.yyyy},", statementRow.PaymentDate);
            sb.AppendFormat(", сумма: {0:N2}", statementRow.Sum);
            sb.AppendFormat(", идентификатор: {0}", statementRow.ConnectedOutcomeId);
            sb.AppendFormat(" отменено, так как {0}.", reason);

            log.Warn(sb.ToString());
        }

        /// <summary>
        /// Обновляет расход.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        /// <param name="contactNamesInfo">Информация о контактах кредитора.</param>
        /// <param name="transaction">Транзакция.</param>
        private void UpdateAccountTransaction(BankStatementRow statementRow, BankAccountInfo bankAccount, Dictionary<Guid, string> contactNamesInfo, IDbTransaction transaction)
        {
            // The stored record is read only when logging, because its sole use is the
            // before-and-after comparison for the change log.
            DataAccountTransaction oldOut = null;
            if (this._isSaveLog)
            {
                oldOut = this._da.GetAccountTransaction(statementRow.ConnectedOutcomeId, transaction);
            }

            // The new record reuses the linked outcome's id, so the update targets the existing
            // row instead of creating a new one.
            DataAccountTransaction newOut = new DataAccountTransaction();
            newOut.TransactionId = statementRow.ConnectedOutcomeId;
            newOut.PaymentDate = statementRow.PaymentDate.Date;
            newOut.DocDate = statementRow.DocDate.Date;
            newOut.Docnum = statementRow.Number;
            newOut.Doctype = statementRow.DocumentSection;
            // TransactionDate keeps the time part of the document date, while DocDate and
            // PaymentDate above are cut to the date alone.
            newOut.TransactionDate = statementRow.DocDate;
            newOut.DateCreated = DateTime.Now;
            newOut.OutcomeIsConfirmed = true;
            newOut.IncomeIsConfirmed = true;

            // Stored as negative, matching the sign of outgoing operations built by
            // CreateAccountTransactionEntity; a row sum of 250 gives -250.
            newOut.Amount = -1M * statementRow.Sum;

            this._da.UpdateAccountTransaction(newOut, transaction);

            if (this._isSaveLog)
            {
                // IfChange compares absolute amounts, so a change of sign alone produces no change
                // log.
                if (oldOut != null && IfChange(oldOut, newOut))
                {
                    var log = this.GetAccountTransactionChangeLog(newOut, bankAccount);
                    log.Description = this.GetLogMessage(oldOut, newOut, bankAccount);
                    this._da.InsertLog(log, transaction);
                }
            }

            DataCreditorClaim oldClaim = null;
            DataCreditorClaim newClaim = null;
            // UpdateClaimDate is the left operand of the &&, so it runs whether or not logging is
            // on; the claim is read for the log only when it reports success and logging is
            // enabled.
            if (this._da.UpdateClaimDate(statementRow.CurClaimId, newOut.TransactionId, statementRow.PaymentDate.Date, transaction) && this._isSaveLog)
            {
                // Старое требование.
                oldClaim = this._da.GetCreditorClaim(statementRow.CurClaimId, transaction);

                // Новое требование
                newClaim = new DataCreditorClaim();
                // The new claim copies sum, commitment and basis from the old one and takes the
                // payment date as its claim date, so the comparison below can differ only by date.
                newClaim.ClaimSum = oldClaim.ClaimSum;
                newClaim.Commitment = oldClaim.Commitment;
                newClaim.Claim = oldClaim.Claim;
                newClaim.ClaimDate = statementRow.PaymentDate.Date;

                // The row's own contact name is used when present; otherwise the shared cache or a
                // database lookup supplies it, and with an empty contact id the name stays as the
                // row gave it.
                var contactName = statementRow.ContactName;
                if (string.IsNullOrEmpty(contactName) && statementRow.ContactId != Guid.Empty)
                {
                    if (contactNamesInfo.ContainsKey(statementRow.ContactId))
                    {
                        contactName = contactNamesInfo[statementRow.ContactId];
                    }
                    else
                    {
                        contactName = this._da.GetContactName(statementRow.ContactId, transaction);
                        // Whatever the lookup returns is cached, so later rows for the same
                        // contact skip the query.
                        contactNamesInfo.Add(statementRow.ContactId, contactName);
                    }
                }

                // A claim change log is written only when some compared field differs.
                if (this.IfChange(oldClaim, newClaim))
                {
                    var log = this.GetCreditorClaimLog(newClaim);
                    log.Description = this.GetLogMessage(oldClaim, newClaim, contactName);

                    this._da.InsertLog(log, transaction);
                }
            }

            // The paid date of the outcome's history row is moved to the payment date only when
            // exactly one such row exists; with none or several, nothing is changed.
            var outcomeIds = this._da.GetHistoryIdsByOutcome(statementRow.ConnectedOutcomeId, transaction);
            if (outcomeIds.Count() == 1)
            {
                this._da.UpdateHistoryDatePaid(outcomeIds.First(), statementRow.PaymentDate.Date, transaction);
            }
        }

        /// <summary>
        /// Обновляет расход в случае погашения требования расходом.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        /// <param name="contactNamesInfo">Информация о контактах кредитора.</param>
        /// <param name="transaction">Транзакция.</param>
        private void UpdateAccountTransactionOutcome(BankStatementRow statementRow, BankAccountInfo bankAccount, Dictionary<Guid, string> contactNamesInfo, IDbTransaction transaction)
        {
            // Resolves the creditor name the same way as UpdateAccountTransaction, through the
            // shared cache first and the database second.
            var contactName = statementRow.ContactName;
            if (string.IsNullOrEmpty(contactName) && statementRow.ContactId != Guid.Empty)
            {
                if (contactNamesInfo.ContainsKey(statementRow.ContactId))
                {
                    contactName = contactNamesInfo[statementRow.ContactId];
                }
                else
                {
                    contactName = this._da.GetContactName(statementRow.ContactId, transaction);
                    contactNamesInfo.Add(statementRow.ContactId, contactName);
                }
            }

            // The row becomes a separate new operation with its own id, the row's signed sum and
            // the row's claim id.
            var outcome = CreateAccountTransactionEntity(statementRow, bankAccount);
            this._da.InsertAccountTransaction(outcome, transaction);
            if (this._isSaveLog)
            {
                var log = this.GetAccountTransactionLog(outcome, bankAccount);
                this._da.InsertLog(log, transaction);
            }

            // Старый расход.
            var old = this._da.GetAccountTransaction(statementRow.ConnectedOutcomeId, transaction);

            // Новый расход.
            var @new = old.Clone();
            // Adds the row sum to the stored amount. For a stored amount of -1500 and a row of 600
            // the result is -900, so the 600 carried by the new operation is taken off the
            // original.
            @new.Amount += statementRow.Sum;

            // Writes the new amount for the linked outcome's id; old still holds the previous
            // amount for the log below.
            this._da.UpdateTransactionAmount(@new.Amount, @new.TransactionId, transaction);

            if (this._isSaveLog)
            {
                var log = this.GetAccountTransactionChangeLog(@new, bankAccount);

                StringBuilder sb = new StringBuilder();
                // This change log has only the title and the amount part, since the amount is the
                // only value changed here.
                this.GetTittleLogSb(sb, @new.TransactionType, bankAccount);
                this.GetAmountLogSb(sb, old.Amount, @new.Amount);
                log.Description = sb.ToString();

                this._da.InsertLog(log, transaction);
            }

            // Редактируем связанное текушее требование.
            if (old.CurClaimId.HasValue) // Иначе порожденный расход - не трогаем.
            {
                // The claim history of the original outcome is split only when exactly one history
                // row exists; otherwise the history rows are left as they are.
                var oldHists = this._da.GetHistoriesByOutcome(old.TransactionId, transaction);
                if (oldHists.Count() == 1)
                {
                    var oldHist = oldHists.First();
                    // The new history row points to the same claim but to the new operation, with
                    // the row sum recorded as paid.
                    var newHist = this.CreateCreditorClaimHistoryEntity(statementRow, oldHist.ClaimId, outcome.TransactionId);
                    // Overrides the default rest of 0 with the old row's rest, taken before the
                    // old row is adjusted.
                    newHist.SumRest = oldHist.SumRest;
                    this._da.InsertCreditorClaimHistory(newHist, transaction);

                    oldHist.SumPaid -= statementRow.Sum;
                    // The old history row is reduced by the part now recorded on the new history
                    // row, and its rest grows by that same part; for example SumPaid 500, SumRest
                    // 500 and a row sum of 200 give SumPaid 300 and SumRest 700.
                    oldHist.SumRest += statementRow.Sum;
                    // Writes both adjusted sums of the old history row by its id.
                    this._da.UpdateHistorySums(oldHist.SumPaid, oldHist.SumRest, oldHist.HistId, transaction);

                    // Removes the claim's link to a single operation, since after the split the
                    // claim has history rows pointing at two operations.
                    this._da.ClearClaimTransactionId(oldHist.ClaimId, transaction);
                }
            }
        }

        /// <summary>
        /// Создает расход для погашения текущего требования.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        /// <param name="transaction">Транзакция.</param>
        private void CreateCurClaimPayment(BankStatementRow statementRow, BankAccountInfo bankAccount, IDbTransaction transaction)
        {
            // The claim and the sum already paid on it are both read inside the import
            // transaction, so payments inserted earlier in the same import are included.
            var claim = this._da.GetCreditorClaim(statementRow.CurClaimId, transaction);
            decimal payments = this._da.GetPaidSumByClaim(statementRow.CurClaimId, transaction);
            // Remaining = claim sum - already paid - row sum must not be negative. For example a
            // claim of 1000 with 700 paid allows a row of 300, which leaves 0, but rejects a row
            // of 301, which leaves -1.
            if (claim.ClaimSum - payments - statementRow.Sum >= 0)
            {
                // The new operation keeps the row's claim id, unlike CreateAccountTransaction,
                // which clears it.
                var outcome = CreateAccountTransactionEntity(statementRow, bankAccount);
                this._da.InsertAccountTransaction(outcome, transaction);

                // The history row records the full row sum as paid against the claim and links it
                // to the operation just inserted.
                var history = CreateCreditorClaimHistoryEntity(statementRow, claim.ClaimId, outcome.TransactionId);
                this._da.InsertCreditorClaimHistory(history, transaction);

                if (this._isSaveLog)
                {
                    var log = this.GetAccountTransactionLog(outcome, bankAccount);
                    this._da.InsertLog(log, transaction);
                }
            }
            else
            {
                // Nothing is inserted for this row; the warning is logged and the import goes on
                // with the next row.
                WriteConnectedOutcomeWarning(statementRow, "Оставшая сумма для погашения требования меньше чем сумма расхода из выписки.");
                return;
            }
        }

        /// <summary>
        /// Преобразует номер очереди реестра в номер, используемый в функциональности METP олдскульный.
        /// </summary>
        /// <param name="queue">Номер очереди реестра.</param>
        /// <returns>Номер очереди в системе.</returns>
        private short TransformMoveSortOld(int queue)
        {
            // Narrows the value to short and hands it to the short overload for the actual
            // mapping.
            short ms = (short)queue;

            // The argument is a short, so overload resolution picks the short overload here rather
            // than calling this method again.
            return this.TransformMoveSortOld(ms);
        }

        /// <summary>
        /// Преобразует номер очереди реестра в номер, используемый в функциональности METP.
        /// </summary>
        /// <param name="queue">Номер очереди реестра.</param>
        /// <returns>Номер очереди в системе.</returns>
        private short TransformMoveSortOld(short queue)
        {
            // Maps statement queues 1 to 5 to 11 to 15, for example 2 to 12. Any other value, 0
            // included, throws an ArgumentException that names it; CreateAccountTransaction only
            // calls this for a nonzero queue.
            switch (queue)
            {
                case 1:
                    return 11;

                case 2:
                    return 12;

                case 3:
                    return 13;

                case 4:
                    return 14;

                case 5:
                    return 15;

                default:
                    throw new ArgumentException($"Неверный номер очереди реестра текущих требований (очередь: {queue}).");
            }
        }

        /// <summary>
        /// Инициализирует сущность Счет дебитора.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="bankAccount">Класификационное дерево.</param>
        private DataAccountTransaction CreateAccountTransactionEntity(BankStatementRow statementRow, BankAccountInfo bankAccount)
        {
            // The local named transaction is an account operation entity, not a database
            // transaction.
            var transaction = new DataAccountTransaction()
            {
                AccountId = bankAccount.AccountId,
                DebtorAccountId = bankAccount.DebtorAccountId
            };

            decimal sum = statementRow.Sum;
            // Incoming rows keep a positive amount and outgoing rows get a negative one; a sum of
            // 250 becomes 250 or -250.
            transaction.Amount = statementRow.IsIncome ? sum : -1M * sum;
            transaction.Category = statementRow.Category;
            transaction.SubCategory = statementRow.SubCategory;
            // Each call yields a new id, so every entity built here is a distinct operation.
            transaction.TransactionId = Guid.NewGuid();
            transaction.TransactionType = statementRow.IsIncome ? DataAccountTransactionType.Income : DataAccountTransactionType.Outcome;
            transaction.TransactionDate = statementRow.DocDate;
            transaction.DateCreated = DateTime.Now;
            transaction.PaymentDate = statementRow.PaymentDate;
            transaction.PaymentBasing = statementRow.PaymentBasing;
            transaction.OutcomeIsConfirmed = true;
            transaction.IncomeIsConfirmed = true;
            transaction.Author = this._authorId;
            transaction.Docnum = statementRow.Number;
            transaction.Doctype = statementRow.DocumentSection;
            transaction.IsOutcomeOnProcedure = statementRow.IsOutcomeOnProcedure;
            transaction.Payer = statementRow.ContactName;
            transaction.DocDate = statementRow.DocDate.Date;
            // The claim link is copied from the row, and callers that must not link yet clear it
            // afterwards.
            transaction.CurClaimId = statementRow.CurClaimId;
            transaction.PayerInn = statementRow.ContactINN;

            StringBuilder sb = new StringBuilder();
            // Joins notes and payment purpose with ". " when notes are present; notes "A" and
            // purpose "B" give "A. B", and empty notes give the purpose alone.
            sb.Append(statementRow.Notes);
            if (sb.Length > 0)
            {
                sb.AppendFormat(". {0}", statementRow.PaymentPurpose);
            }
            else
            {
                sb.Append(statementRow.PaymentPurpose);
            }

            transaction.Notes = sb.ToString();

            return transaction;
        }

        /// <summary>
        /// Инициализирует сущность Реестр текущих требований.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="numberLine">Номер строки.</param>
        private DataCreditorRegistry CreateCreditorRegistryEntity(BankStatementRow statementRow, int numberLine)
        {
            // A new registry entry is its own root and has part 0; its queue is converted again
            // from the raw statement queue.
            var registry = new DataCreditorRegistry()
            {
                RegistryId = Guid.NewGuid(),
                ContactId = statementRow.ContactId,
                Queue = this.TransformMoveSortOld(statementRow.Queue),
                Part = 0
            };
            // The root id equals the entry's own id, so the entry starts its own chain.
            registry.RootId = registry.RegistryId;

            registry.ManprocId = this._manprocId;
            registry.DateIn = statementRow.PaymentDate.Date;
            registry.Note = statementRow.Notes;
            registry.NumberLine = numberLine;

            return registry;
        }

        /// <summary>
        /// Инициализирует сущность Текущее требование.
        /// </summary>
        /// <param name="statementRow">Информация о выбранном аккаунте.</param>
        /// <param name="registryId">Идентификатор записи.</param>
        /// <param name="transactionId">Идентификатор счета.</param>
        /// <param name="numberLine">Номер строки.</param>
        private DataCreditorClaim CreateCreditorClaimEntity(BankStatementRow statementRow, Guid registryId, Guid? transactionId, int numberLine)
        {
            // The claim amount is the full row sum, and the claim is created as included, dated by
            // the payment date.
            var claim = new DataCreditorClaim()
            {
                RegistryId = registryId,
                ClaimId = Guid.NewGuid(),
                ClaimDate = statementRow.PaymentDate.Date,
                ClaimSum = statementRow.Sum,
                DateIn = statementRow.PaymentDate.Date,
                Include = true
            };
            // Like the registry entry, the claim is its own root.
            claim.RootId = claim.ClaimId;

            claim.Commitment = statementRow.Category;
            // The basis text is the Russian prefix, then the payment date as dd.MM.yyyy, a comma
            // and the row's subcategory.
            claim.Claim = $"от {statementRow.PaymentDate.ToString("dd.MM.yyyy")}, {statementRow.SubCategory}";
            claim.NumberLine = numberLine;
            claim.TransactionId = transactionId;
            claim.Author = this._authorId;

            return claim;
        }

        private DataCreditorClaimHistory CreateCreditorClaimHistoryEntity(BankStatementRow statementRow, Guid claimId, Guid? outcomeId)
        {
            var hist = new DataCreditorClaimHistory()
            {
                HistId = Guid.NewGuid(),
                ClaimId = claimId,
                DateIn = statementRow.PaymentDate.Date,
                DatePaid = statementRow.PaymentDate.Date,
                Comment = null
            };

            hist.SumPaid = statementRow.Sum;
            hist.Note = null;
            hist.SumRest = 0m;
            hist.LinkToNext = null;
            hist.RootId = hist.HistId;
            hist.OutcomeId = outcomeId;
            hist.NumberLine = 1;

            return hist;
        }

        /// <summary>
        /// Создает запись лога по о расходах/доходах.
        /// </summary>
        /// <param name="accountTransaction">Счет дебитора.</param>
        /// <param name="bankAccount">Классифкационное дерево.</param>
        /// <returns>Запись лога.</returns>
        private DataLog GetAccountTransactionLog(DataAccountTransaction accountTransaction, BankAccountInfo bankAccount)
        {
            // Creation log for an operation: the event text depends on income or outcome, section
            // and table names are fixed, and the description comes from the single-record
            // GetLogMessage overload.
            DataLog logEntry = new DataLog();
            logEntry.LogsId = Guid.NewGuid();
            logEntry.DateChange = DateTime.Now;

            if (accountTransaction.TransactionType == DataAccountTransactionType.Income)
            {
                logEntry.ActEvent = "Создана запись Доход";
            }
            else
            {
                logEntry.ActEvent = "Создана запись Расход";
            }

            logEntry.Author = this._authorId;
            logEntry.ManprocId = this._manprocId;
            logEntry.NameSection = "Доходы/Расходы";
            logEntry.IdRecord = accountTransaction.TransactionId;
            logEntry.NameTable = "AccountTransaction";
            logEntry.Description = this.GetLogMessage(accountTransaction, bankAccount);

            return logEntry;
        }

        /// <summary>
        /// Формирует сообщение для записи лога о расходах/доходах.
        /// </summary>
        /// <param name="accountTransaction">Счет дебитора.</param>
        /// <param name="bankAccount">Классифкационное дерево.</param>
        /// <returns>Сообщение для лога.</returns>
        private string GetLogMessage(DataAccountTransaction accountTransaction, BankAccountInfo bankAccount)
        {
            // Describes one operation. The amount is shown as an absolute value with two decimals,
            // so -250 prints as 250.00, and an account type other than the three named ones adds
            // no account name.
            StringBuilder sb = new StringBuilder();
            if (accountTransaction.TransactionType == DataAccountTransactionType.Income)
            {
                sb.Append("Доход со счета ");
            }
            else
            {
                sb.Append("Расход со счета ");
            }

            if (bankAccount.AccountType == AccountTypeEnum.Primary)
            {
                sb.Append("Основной");
            }
            else if (bankAccount.AccountType == AccountTypeEnum.Makings)
            {
                sb.Append("Задатки");
            }
            else if (bankAccount.AccountType == AccountTypeEnum.Mortgage)
            {
                sb.Append("Залоговый");
            }

            sb.AppendFormat(", сумма: {0:N2}", Math.Abs(accountTransaction.Amount));
            sb.AppendFormat(", номер документа: \"{0}\"", accountTransaction.Docnum);
            sb.AppendFormat(", тип документа: \"{0}\"", accountTransaction.Doctype);
            sb.AppendFormat(", категория: \"{0}\"", accountTransaction.Category);
            sb.AppendFormat(", дата оплаты: {0}", accountTransaction.PaymentDate.ToString("dd.MM.yyyy"));
            sb.AppendFormat(", плательщик: \"{0}\"", accountTransaction.Payer);
            sb.AppendFormat(", \"{0}\"", accountTransaction.Notes);

            return sb.ToString();
        }

        /// <summary>
        /// Проверяет изменились ли изменились ли поля отч выбранной записи.
        /// </summary>
        /// <param name="old">Старый Счет дебитора.</param>
        /// <param name="updated">Новый Счет дебитора.</param>
        /// <returns>Признак "изменились ли поля выбранной записи".</returns>
        private bool IfChange(DataAccountTransaction old, DataAccountTransaction updated)
        {
            // Returns true at the first difference in absolute amount, document date, number, type
            // or payment date; any other field is ignored.
            decimal sum = Math.Abs(old.Amount);
            decimal sum2 = Math.Abs(updated.Amount);

            if (sum != sum2)
            {
                return true;
            }

            if (old.DocDate != updated.DocDate)
            {
                return true;
            }

            if (old.Docnum != updated.Docnum)
            {
                return true;
            }

            if (old.Doctype != updated.Doctype)
            {
                return true;
            }

            if (old.PaymentDate != updated.PaymentDate)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Создает запись лога по о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="accountTransaction">Счет дебитора.</param>
        /// <param name="bankAccount">Классифкационное дерево.</param>
        /// <returns>Запись лога.</returns>
        private DataLog GetAccountTransactionChangeLog(DataAccountTransaction accountTransaction, BankAccountInfo bankAccount)
        {
            // Change log for an operation without a description; every caller fills it in
            // afterwards.
            DataLog logEntry = new DataLog();
            logEntry.LogsId = Guid.NewGuid();
            logEntry.DateChange = DateTime.Now;

            if (accountTransaction.TransactionType == DataAccountTransactionType.Income)
            {
                logEntry.ActEvent = "Изменена запись Доход";
            }
            else
            {
                logEntry.ActEvent = "Изменена запись Расход";
            }

            logEntry.Author = this._authorId;
            logEntry.ManprocId = this._manprocId;
            logEntry.NameSection = "Доходы/Расходы";
            logEntry.IdRecord = accountTransaction.TransactionId;
            logEntry.NameTable = "AccountTransaction";
            return logEntry;
        }

        /// <summary>
        /// Формирует сообщение для записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="old">Старый счет дебитора.</param>
        /// <param name="updated">Новый счет дебитора.</param>
        /// <param name="bankAccount">Классифкационное дерево.</param>
        /// <returns>Сообщение для лога.</returns>
        private string GetLogMessage(DataAccountTransaction old, DataAccountTransaction updated, BankAccountInfo bankAccount)
        {
            // Starts with the title, then adds a part only for each field whose old and new values
            // differ.
            StringBuilder sb = new StringBuilder();

            this.GetTittleLogSb(sb, updated.TransactionType, bankAccount);
            this.GetAmountLogSb(sb, old.Amount, updated.Amount);
            this.GetDocDateLogSb(sb, old.DocDate, updated.DocDate);
            this.GetDocnumLogSb(sb, old.Docnum, updated.Docnum);
            this.GetDoctypeLogSb(sb, old.Doctype, updated.Doctype);
            this.GetPaymentDateLogSb(sb, old.PaymentDate, updated.PaymentDate);

            return sb.ToString();
        }

        /// <summary>
        /// Формирует часть сообщения для записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="transactionType">Тип операции: доход/расход.</param>
        /// <param name="bankAccount">Информация о расчетном счете.</param>
        private void GetTittleLogSb(StringBuilder sb, DataAccountTransactionType transactionType, BankAccountInfo bankAccount)
        {
            // Writes the same heading as the creation message; an unknown account type leaves the
            // text ending in "со счета ".
            if (transactionType == DataAccountTransactionType.Income)
            {
                sb.Append("Доход со счета ");
            }
            else
            {
                sb.Append("Расход со счета ");
            }

            if (bankAccount.AccountType == AccountTypeEnum.Primary)
            {
                sb.Append("Основной");
                return;
            }
            else if (bankAccount.AccountType == AccountTypeEnum.Makings)
            {
                sb.Append("Задатки");
                return;
            }
            else if (bankAccount.AccountType == AccountTypeEnum.Mortgage)
            {
                sb.Append("Залоговый");
                return;
            }
        }

        /// <summary>
        /// Формирует часть сообщения изменении суммы в записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="oldValue">Старое значение "Сумма операции".</param>
        /// <param name="newValue">Новое значение "Сумма операции".</param>
        private void GetAmountLogSb(StringBuilder sb, decimal oldValue, decimal newValue)
        {
            // Compares absolute values but prints the signed ones, so -1500 against -900 prints
            // both negative numbers, while -250 against 250 prints nothing.
            if (Math.Abs(oldValue) != Math.Abs(newValue))
            {
                sb.AppendFormat(", изменили сумму {0:N2} на {1:N2}", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения изменении даты документа в записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="oldValue">Старое значение "Дата документа".</param>
        /// <param name="newValue">Новое значение "Дата документа".</param>
        private void GetDocDateLogSb(StringBuilder sb, DateTime oldValue, DateTime newValue)
        {
            // DateTime.MinValue prints as two double quotes. p_NewVal carries the old date and
            // p_OldVal the new one, so the text still reads old value first, new value second.
            if (oldValue != newValue)
            {
                string p_NewVal = "\"\"";
                string p_OldVal = "\"\"";
                if (oldValue != DateTime.MinValue)
                {
                    p_NewVal = oldValue.ToString("dd.MM.yyyy");
                }

                if (newValue != DateTime.MinValue)
                {
                    p_OldVal = newValue.ToString("dd.MM.yyyy");
                }

                sb.AppendFormat(", изменили дату документа {0} на {1}", p_NewVal, p_OldVal);
            }
        }

        /// <summary>
        /// Формирует часть сообщения изменении "Номера документа" в записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="oldValue">Старое значение "Номер документа".</param>
        /// <param name="newValue">Новое значение "Номер документа".</param>
        private void GetDocnumLogSb(StringBuilder sb, string oldValue, string newValue)
        {
            // Compares strings by value, so null and an empty string count as different and
            // produce a message.
            if (oldValue != newValue)
            {
                sb.AppendFormat(", изменили номер документа \"{0}\" на \"{1}\"", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения "Тип документа" в записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="oldValue">Старое значение "Тип документа".</param>
        /// <param name="newValue">Новое значение "Тип документа".</param>
        private void GetDoctypeLogSb(StringBuilder sb, string oldValue, string newValue)
        {
            if (oldValue != newValue)
            {
                sb.AppendFormat(", изменили тип документа \"{0}\" на \"{1}\"", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения об изменении даты оплаты в записи лога о изменении записи расходах/доходах.
        /// </summary>
        /// <param name="sb">Сообщение для лога.</param>
        /// <param name="oldValue">Старое значение "Дата платежа".</param>
        /// <param name="newValue">Новое значение "Дата платежа".</param>
        private void GetPaymentDateLogSb(StringBuilder sb, DateTime oldValue, DateTime newValue)
        {
            // Same pattern as the document date: MinValue prints as two double quotes, and the
            // first placeholder gets the old value.
            if (oldValue != newValue)
            {
                string p_NewVal = "\"\"";
                string p_OldVal = "\"\"";
                if (oldValue != DateTime.MinValue)
                {
                    p_NewVal = oldValue.ToString("dd.MM.yyyy");
                }

                if (newValue != DateTime.MinValue)
                {
                    p_OldVal = newValue.ToString("dd.MM.yyyy");
                }

                sb.AppendFormat(", изменили дату платежа {0} на {1}", p_NewVal, p_OldVal);
            }
        }

        /// <summary>
        /// Инициализирует запись лога по требованиям кредиторов.
        /// </summary>
        /// <param name="claim">Текущее требование кредитора.</param>
        /// <param name="queue">Номер очереди.</param>
        /// <param name="contactName">Кредитор.</param>
        /// <returns>Запись лога.</returns>
        private DataLog GetCreditorClaimLog(DataCreditorClaim claim, int queue, string contactName)
        {
            // The event text embeds the queue number exactly as passed; 3 gives "Требование 3-й
            // очереди".
            DataLog logEntry = new DataLog()
            {
                LogsId = Guid.NewGuid(),
                DateChange = DateTime.Now,
                ActEvent = $"Создана запись Требование {queue}-й очереди",
                Author = this._authorId,
                ManprocId = this._manprocId,
                NameSection = "Текущие требования",
                IdRecord = claim.ClaimId,
                NameTable = "CreditorClaim",
                Description = this.GetLogMessage(claim, contactName)
            };

            return logEntry;
        }

        /// <summary>
        /// Формирует текст сообщения для записи лога.
        /// </summary>
        /// <param name="claim">Текущее требование кредитора.</param>
        /// <param name="contactName">Кредитор.</param>
        /// <returns>Текст сообщения для записи лога.</returns>
        private string GetLogMessage(DataCreditorClaim claim, string contactName)
        {
            // Describes one claim: creditor name, date, amount with two decimals, commitment and
            // basis.
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("Требование кредитора {0}", contactName);
            sb.AppendFormat(", дата возникновения: {0}", claim.ClaimDate.ToString("dd.MM.yyyy"));
            sb.AppendFormat(", размер: {0:N2}", claim.ClaimSum);
            sb.AppendFormat(", назначение: {0}", claim.Commitment);
            sb.AppendFormat(", основание возникновения: {0}", claim.Claim);

            return sb.ToString();
        }

        /// <summary>
        /// Проверяет изменились ли изменились ли поля отч выбранной записи.
        /// </summary>
        /// <param name="old">Старое требование кредитора очереди.</param>
        /// <param name="updated">Новое требование кредитора очереди.</param>
        /// <returns>Признак "изменились ли поля выбранной записи".</returns>
        private bool IfChange(DataCreditorClaim old, DataCreditorClaim updated)
        {
            // Cuts the old claim date to the date part but compares the updated one as it is;
            // callers build the updated date with .Date already applied.
            if (old.ClaimDate.Date != updated.ClaimDate)
            {
                return true;
            }

            if (old.ClaimSum != updated.ClaimSum)
            {
                return true;
            }

            if (old.Commitment != updated.Commitment)
            {
                return true;
            }

            if (old.Claim != updated.Claim)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Создает запись лога по о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="claim">Текущее требование кредитора.</param>
        /// <returns>Запись лога.</returns>
        private DataLog GetCreditorClaimLog(DataCreditorClaim claim)
        {
            // Change log for a claim without a description; UpdateAccountTransaction fills it in
            // with the diff message.
            DataLog logEntry = new DataLog()
            {
                LogsId = Guid.NewGuid(),
                DateChange = DateTime.Now,
                ActEvent = "Изменена запись",
                Author = this._authorId,
                ManprocId = this._manprocId,
                NameSection = "Текущие требования",
                IdRecord = claim.ClaimId,
                NameTable = "CreditorClaim"
            };

            return logEntry;
        }

        /// <summary>
        /// Формирует сообщение для записи лога о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="old">Старое требование кредитора.</param>
        /// <param name="updated">Новое требование кредитора.</param>
        /// <param name="contactName">Кредитор.</param>
        /// <returns>Сообщение для лога.</returns>
        private string GetLogMessage(DataCreditorClaim old, DataCreditorClaim updated, string contactName)
        {
            // Starts with the creditor name, then adds a part only for each claim field that
            // differs.
            StringBuilder sb = new StringBuilder();

            this.GetTittleLogSb(sb, contactName);
            this.GetClaimDateLogSb(sb, old.ClaimDate, updated.ClaimDate);
            this.GetClaimSumLogSb(sb, old.ClaimSum, updated.ClaimSum);
            this.GetCommitmentLogSb(sb, old.Commitment, updated.Commitment);
            this.GetClaimLogSb(sb, old.Claim, updated.Claim);

            return sb.ToString();
        }

        /// <summary>
        /// Формирует часть сообщения в записи лога по о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="sb">Тело сообщения.</param>
        /// <param name="contactName">Кредитор.</param>
        private void GetTittleLogSb(StringBuilder sb, string contactName)
        {
            sb.AppendFormat("Требование кредитора {0}", contactName);
        }

        /// <summary>
        /// Формирует часть сообщения "о дате возникновения" в записи лога о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="sb">Тело сообщения.</param>
        /// <param name="oldValue">Старое значение "Дата возникновения".</param>
        /// <param name="newValue">Новое значение "Дата возникновения".</param>
        private void GetClaimDateLogSb(StringBuilder sb, DateTime oldValue, DateTime newValue)
        {
            // Compares date parts only, so a change in time alone is not reported.
            if (oldValue.Date != newValue.Date)
            {
                sb.AppendFormat(", изменили дату возникновения {0:dd.MM.yyyy} на {1:dd.MM.yyyy}", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения "о размере" в записи лога о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="sb">Тело сообщения.</param>
        /// <param name="oldValue">Старое значение размера.</param>
        /// <param name="newValue">Новое значение размера.</param>
        private void GetClaimSumLogSb(StringBuilder sb, decimal oldValue, decimal newValue)
        {
            if (oldValue != newValue)
            {
                sb.AppendFormat(", изменили сумму требования {0:N2} на {1:N2}", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения "о назначении" в записи лога о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="sb">Тело сообщения.</param>
        /// <param name="oldValue">Старое назначение</param>
        /// <param name="newValue">Новое назначение.</param>
        private void GetCommitmentLogSb(StringBuilder sb, string oldValue, string newValue)
        {
            if (oldValue != newValue)
            {
                sb.AppendFormat(", изменили назначение: {0} на {1}", oldValue, newValue);
            }
        }

        /// <summary>
        /// Формирует часть сообщения "основании возникновения" в записи лога о изменении записи состояния расчетов с кредиторами.
        /// </summary>
        /// <param name="sb">Тело сообщения.</param>
        /// <param name="oldValue">Старое основание.</param>
        /// <param name="newValue">Новое основание.</param>
        private void GetClaimLogSb(StringBuilder sb, string oldValue, string newValue)
        {
            if (oldValue != newValue)
            {
                sb.AppendFormat(", изменили основание возникновения {0} на {1}", oldValue, newValue);
            }
        }

        /// <summary>
        /// Получает номер очереди по номеру.
        /// </summary>
        /// <param name="queue">Номер очереди.</param>
        /// <param name="transaction">Транзакция.</param>
        /// <returns>Номер в системе.</returns>
        private int GetManprocQueue(int queue, IDbTransaction transaction)
        {
            // Passes the manproc id first and the converted queue second; the caller adds one to
            // the returned last claim number.
            return this._da.GetLastClaimNumber(this._manprocId, queue, transaction);
        }
    }
}
