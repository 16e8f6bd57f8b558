/*
 * Posts payments against claims in a procedure. Claim records are loaded into ClaimInfoModel lines
 * carrying their already-paid sums and multi-record flags, totalled into an InfoForClaimPaidModel,
 * and confirmed by the user in a modal form. The unpaid remainder of each line is then written
 * inside one database transaction. LoadPostingLines, ToPostingLine and JournalLineToPostingLine
 * build lines, while BuildTotals and RecalculateTotals keep the summary totals in step with its
 * line list. PostLines writes ledger entries and, when records are requested, account
 * transactions, and commits both together or rolls both back. Every member is static, and the only
 * shared state is the logger.
 */
using GARTARO.Domain;
using AmaCore;
using App.Data4;
using App.Resources;
using App.Shared;
using App.Views2;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;

using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using log4net;

using EntityBase = Accounting.EntityBase;
using RecordRepository2 = Accounting.RecordRepository2;

namespace App.Audit
{
    public class PostingService
    {
        /// <summary>
        /// Used only by the catch block of PostLines to record failures.
        /// </summary>
        private static readonly ILog log =
            LogManager.GetLogger(typeof(PostingService));

        /// <summary>
        /// Shows the expenses form modally and returns the form's summary only when it was closed
        /// with OK, otherwise null, so a null result means the user cancelled. The form is disposed
        /// when the using block ends, after its result has been read.
        /// </summary>
        public static InfoForClaimPaidModel ShowPostingDialog(Guid procedureId,
            Guid creditorId, InfoForClaimPaidModel summary, IRecordDialogService dialogService, string title,
            DateTime date, IBankLookup bankLookup, Guid accountId, Guid recordId, IWin32Window owner = null)
        {
            using (ExpensesForm form = new ExpensesForm(procedureId, creditorId, summary, dialogService, title, date, bankLookup, accountId, recordId))
            {
                form.ShowDialog(owner);
                bool confirmed = form.DialogResult == DialogResult.OK;
                return confirmed ? form.GetSummary() : null;
            }
        }

        /// <summary>
        /// Builds one line per record returned by FindAll. ToPostingLine already sets
        /// IsMultiCollaterals and HistPaid, but the loop overwrites both: the flag comes from a
        /// fresh count, and HistPaid becomes the SumByOwner total for the record instead of the
        /// item's own total. An empty result gives an empty list.
        /// </summary>
        public static IEnumerable<ClaimInfoModel> LoadPostingLines(Guid procedureId)
        {
            List<ClaimInfoModel> lines = new List<ClaimInfoModel>();

            IEnumerable<ReportItem> items = RecordRepository2.FindAll(procedureId);

            foreach (ReportItem item in items)
            {
                long count = RecordRepository2.CountByOwner(((EntityBase)item).GetEntityId());
                ClaimInfoModel line = ToPostingLine(item);
                // True only when the owner has more than one record, e.g. count 2 gives true while
                // 1 or 0 gives false.
                line.IsMultiCollaterals = count > 1L;
                line.HistPaid = RecordRepository2.SumByOwner(((EntityBase)item).GetEntityId());
                lines.Add(line);
            }

            return lines;
        }

        /// <summary>
        /// Sums HistPaid and Amount over the lines and stores the list itself in ClaimList. Later
        /// edits to those line objects therefore show through the summary, although the totals stay
        /// stale until RecalculateTotals runs. Example: amounts 100 and 50 with paid 30 and 50 give
        /// TotalAmount 150 and TotalHistPaid 80, and an empty list gives zeros.
        /// </summary>
        public static InfoForClaimPaidModel BuildTotals(List<ClaimInfoModel> items)
        {
            InfoForClaimPaidModel summary = new InfoForClaimPaidModel();
            decimal amount;
            amount = 0;
            decimal paid;
            paid = 0;

            foreach (ClaimInfoModel item in items)
            {
                paid += item.HistPaid;
                amount += item.Amount;
            }

            summary.ClaimList = items;
            summary.TotalHistPaid = paid;
            summary.TotalAmount = amount;
            return summary;
        }

        /// <summary>
        /// Recomputes both totals from the summary's current ClaimList in the same way as
        /// BuildTotals. Call it after any line's Amount or HistPaid changes, for instance after
        /// PostLines sets HistPaid to Amount.
        /// </summary>
        public static void RecalculateTotals(InfoForClaimPaidModel summary)
        {
            decimal paid;
            paid = 0;
            decimal amount;
            amount = 0;
            foreach (ClaimInfoModel item in summary.ClaimList)
            {
                amount += item.Amount;
                paid += item.HistPaid;
            }

            summary.TotalHistPaid = paid;
            summary.TotalAmount = amount;
        }

        /// <summary>
        /// Maps a report item to a line and counts the owner's records to set the multi-record
        /// flag. HistPaid is taken from the item's own total here.
        /// </summary>
        public static ClaimInfoModel ToPostingLine(ReportItem item)
        {
            long count = RecordRepository2.CountByOwner(((EntityBase)item).GetEntityId());
            return new ClaimInfoModel
            {
                Id = ((EntityBase)item).GetEntityId(),
                Queue = item.GetEntityId(),
                Creditor = item.GetParentId(),
                Appointment = item.GetTitle(),
                Amount = item.GetAmount(),
                Date = item.GetIssuedOn(),
                IsMultiCollaterals = count > 1L,
                HistPaid = item.GetTotal()
            };
        }

        /// <summary>
        /// Maps a registry row to a line. Queue falls back to 0, and Creditor and Appointment fall
        /// back to an empty string, whenever their guarding null checks report a null column.
        /// HistPaid is the SumByOwner total for the row's identifier.
        /// </summary>
        public static ClaimInfoModel JournalLineToPostingLine(CreditorRegistryDataSet.CreditorRegistryRow line)
        {
            long count = RecordRepository2.CountByOwner(line.Identifier);
            ClaimInfoModel item = new ClaimInfoModel
            {
                Id = line.Identifier,
                Queue = (line.IsColumn03Null() ? 0 : line.StatusCode),
                Creditor = (line.IsFlagNull() ? string.Empty : line.CreditorCode),
                Appointment = (line.IsKindNull() ? string.Empty : line.Title2),
                Amount = line.Fee2,
                Date = line.EndDate,
                IsMultiCollaterals = count > 1L,
                HistPaid = RecordRepository2.SumByOwner(line.Identifier)
            };
            return item;
        }

        public static void PostLines(Guid procedureId,
            IEnumerable<ClaimInfoModel> items, ForClaimPaidInfoModel outcome, IWin32Window owner = null)
        {
            // Every read and write below passes this ReadCommitted transaction, so the ledger
            // entries and account transactions are committed or rolled back together.
            IDbTransaction transaction =
                DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
                // First account row where k() is false and d equals 0, or null if there is none.
                // It matters only when a line's owner transaction sits on this account.
                AccountDataSet.AccountRow unsettledAccount =
                    AccountRepository.LoadAccountDataOnConnection(procedureId, transaction, null).Accounts.FirstOrDefault(
                        (AccountDataSet.AccountRow row) => !row.k() && row.d.Equals(0)
                    );

                // Debtor name used further down to test whether a line's creditor text contains
                // it.
                string debtorName = DebtorRepository2.A(ProcedureService.LoadByIdentifierInTransaction(procedureId, transaction).A[0].A, false, null, false, transaction);


                AccountDataSet operations = new AccountDataSet();

                // DatePaid must have a value before posting, because it dates every entry and
                // transaction created below.
                DateTime datePaid = outcome.DatePaid.Value;

                Guid selectedAccountId = Guid.Empty;

                bool createRecord = outcome.IsCreateRecordOutcome;
                // selectedAccountId stays Guid.Empty unless records are requested and the selected
                // id differs from StringTable.ao(). The Guid constructor throws a FormatException
                // on non-GUID text, and that exception lands in the catch.
                if (createRecord && outcome.SelectedAccountId != StringTable.ao())
                {
                    selectedAccountId = new Guid(outcome.SelectedAccountId);
                }

                AccountSet.AccountEntry accountEntry = EntryRepository.LoadWithTransaction(selectedAccountId, transaction).A.FirstOrDefault();
                AccountingGroupsEnum group = AccountingGroupsEnum.Mortgage;
                if (accountEntry != null && accountEntry.I == 1L)
                {
                    group = AccountingGroupsEnum.DebtorsFounds;
                }

                AccountDataSet.AccountRow settlementAccount = AccountRepository.LoadAccountDataByGroup(procedureId, group, transaction).Accounts.FirstOrDefault();

                // When records are requested but the chosen group has no account, the user is
                // informed and the transaction is rolled back, so nothing at all is written.
                if (settlementAccount == null & createRecord)
                {
                    createRecord = false;
                    MessageDisplay.ShowInformation(owner, StringTable.cfE());
                    transaction?.Rollback();
                    return;
                }

                foreach (ClaimInfoModel item in items)
                {
                    // Only the unpaid remainder is posted, e.g. Amount 100 with HistPaid 40 gives
                    // an entry of 60. Lines that are already fully paid are skipped.
                    decimal rest = item.Amount - item.HistPaid;
                    if (rest == decimal.Zero)
                    {
                        continue;
                    }

                    // Fills the registry for this claim inside the transaction, and the
                    // journal-line lookup below searches that registry.
                    AmountQueries.FillLogged(item.Id, registry, transaction, null);
                    CreditorRegistryDataSet.CreditorRow2 entry = LedgerRepository.CreateEntry(registry);
                    entry.AltId = item.Id;
                    entry.Amount = rest;
                    entry.Balance = decimal.Zero;
                    entry.ModifiedDate = datePaid;
                    entry.CreatedDate = datePaid;
                    // The line is marked fully paid in memory, so RecalculateTotals afterwards
                    // reports TotalHistPaid equal to TotalAmount for every posted line.
                    item.HistPaid = item.Amount;
                    if (!createRecord)
                    {
                        registry.B.A(entry);
                        continue;
                    }

                    CreditorRegistryDataSet.CreditorRegistryRow journalLine =
                        registry.a.FirstOrDefault(line => line.Identifier == item.Id);
                    AccountDataSet.TransactionRow operation = AccountRepository2.NewEntry(operations);
                    RecordHelper.SetRowValue(operation, StringTable.bgJ(), StringTable.CW() + rest.ToString(), RecordHelper.h.b);
                    operation.I = datePaid;
                    operation.TransactionId = Guid.NewGuid();
                    // Links the ledger entry to the account transaction. This must happen before
                    // the entry is added to the registry.
                    entry.ParentId2 = operation.TransactionId;
                    registry.B.A(entry);
                    // Status codes 11 to 15 use the extended format and are shifted down by 10,
                    // e.g. 13 becomes FormatQueue(3, true), which reads names[2]. Codes 1 to 3 use
                    // the plain format unshifted. Any other code leaves c and D unset.
                    bool isExtendedQueue = journalLine.StatusCode >= 11 && !(journalLine.StatusCode > 15);
                    if (isExtendedQueue)
                    {
                        if (!string.IsNullOrEmpty(journalLine.Title2))
                        {
                            operation.c = journalLine.Title2;
                        }
                        else
                        {
                            operation.c = FormatQueue(journalLine.StatusCode - 10, isExtendedQueue);
                        }
                        operation.D = FormatQueue(journalLine.StatusCode - 10, isExtendedQueue);
                    }
                    else if (journalLine.StatusCode >= 1 && journalLine.StatusCode <= 3)
                    {
                        operation.c = FormatQueue((int)journalLine.StatusCode, isExtendedQueue);
                        operation.D = FormatQueue((int)journalLine.StatusCode, isExtendedQueue);
                    }

                    // A journal line without an owner gets a kind-2 transaction on the settlement
                    // account for the creditor, and Reference is set when an account was selected.
                    if (journalLine.IsColumn53Null() || journalLine.OwnerId.Equals(Guid.Empty))
                    {
                        operation.Amount = 2;
                        operation.h = item.Creditor;
                        operation.AccountId = settlementAccount.AccountId;
                        if (!string.IsNullOrEmpty(outcome.SelectedAccountId))
                        {
                            operation.Reference = new Guid(outcome.SelectedAccountId);
                        }
                    }

                    operation.K = item.Id;
                    // L is true only when IsComfirmed equals StringTable.cfe().
                    operation.L = outcome.IsComfirmed == StringTable.cfe();
                    operation.Date = datePaid;
                    operations.Transactions.A(operation);

                    if (journalLine.IsColumn53Null())
                    {
                        continue;
                    }

                    if (journalLine.OwnerId.Equals(Guid.Empty))
                    {
                        continue;
                    }

                    // When the owner's first transaction is on the unsettled account and the
                    // creditor text contains the debtor name, a counter transaction is added. Both
                    // rows get kind 3 and share e, the dates and the texts. The counter row goes
                    // to the settlement account, while this row moves to the unsettled account
                    // with its value reset to the full Amount.
                    if (AccountRepository2.LoadByGuid(journalLine.OwnerId, transaction).Transactions.Any())
                    {
                        AccountDataSet.TransactionRow ownerOperation = AccountRepository2.LoadByGuid(journalLine.OwnerId, transaction).Transactions[0];
                        bool mentionsDebtor = item.Creditor.Contains(debtorName);
                        if (unsettledAccount != null && ownerOperation.AccountId.Equals(unsettledAccount.AccountId) && mentionsDebtor)
                        {
                            operation.e = Guid.NewGuid();
                            AccountDataSet.TransactionRow counterOperation = operations.Transactions.T();
                            counterOperation.TransactionId = Guid.NewGuid();
                            if (operation.X() && operation.d.Equals(string.Empty))
                            {
                                operation.d += StringTable.cfF();
                            }
                            else
                            {
                                operation.d = StringTable.cff();
                            }

                            counterOperation.Date = operation.Date;
                            counterOperation.Fee = operation.Fee;
                            counterOperation.I = operation.I;
                            counterOperation.j = operation.j;
                            counterOperation.e = operation.e;
                            counterOperation.c = operation.c;
                            counterOperation.D = operation.D;
                            counterOperation.d = operation.d;
                            counterOperation.Amount = 3;
                            operation.Amount = 3;
                            counterOperation.K = item.Id;
                            counterOperation.AccountId = settlementAccount.AccountId;
                            RecordHelper.SetRowValue(operation, StringTable.bgJ(), item.Amount.ToString(), RecordHelper.h.b);
                            if (unsettledAccount != null)
                            {
                                operation.AccountId = unsettledAccount.AccountId;
                            }
                            operations.Transactions.A(counterOperation);
                        }
                    }

                    // When S() holds, the transaction is set back to kind 2 on the settlement
                    // account whatever the branches above did, and it takes the selected entry's A
                    // as Reference.
                    if (!operation.S())
                    {
                        continue;
                    }

                    operation.Amount = 2;
                    operation.AccountId = settlementAccount.AccountId;
                    if (accountEntry != null)
                    {
                        operation.Reference = accountEntry.A;
                    }
                }

                // Account transactions are saved before the ledger entries, and each batch is
                // written only when it is non-empty.
                if (operations.Transactions.r > 0)
                {
                    AccountRepository2.SaveChangesBatch(operations, transaction);
                }

                if (registry.B.N > 0)
                {
                    LedgerRepository.InsertEntries(registry, transaction);
                }

                transaction.Commit();
                // Clearing the variable after commit makes any later rollback in the catch a
                // no-op.
                transaction = null;
            }
            catch (Exception ex)
            {
                // Errors are rolled back, logged and shown, but not rethrown, so the caller cannot
                // tell a failure from a success.
                transaction?.Rollback();
                log.Error(StringTable.cfG(), ex);

                MessageDisplay.ShowExceptionDialog(StringTable.cfG(), ex, (IWin32Window)null);
            }
        }


        /// <summary>
        /// Maps a queue number to one of five names, so queue must be between 1 and 5 or the array
        /// index throws. The extended flag only chooses which of the two format strings wraps the
        /// name.
        /// </summary>
        private static string FormatQueue(int queue, bool isExtended)
        {
            string[] names = new string[]{StringTable.cfg(),
                StringTable.cfH(), StringTable.cfh(),
                StringTable.cfI(), StringTable.cfi()};

            if (isExtended)
            {
                return string.Format(StringTable.cfJ(), names[queue - 1]);
            }
            return string.Format(StringTable.cfj(), names[queue - 1]);
        }
    }
}
