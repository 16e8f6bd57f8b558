using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain.Accounts;
using GARTARO.Domain.Debtor.BankAccount;
using Accounting;
using AmaCore;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Audit
{
    public static class AccountGroupMapper
    {
        #region Public methods

        /// <summary>
        /// создает контейнер для передачи данных и формирует список счетов должника
        /// </summary>
        public static AccountGroupInfo BuildAccountGroup(AccountDataSet.AccountRow group, AccountSet accounts)
        {
            // Posted rows for the whole group are loaded once here, then scanned again for each
            // account by FormatRemainder.
            InternalDataSet operations = AccountRepository2.LoadPostedRows(group.Name, group.AccountId, true, null);

            AccountGroupInfo info = new AccountGroupInfo();
            info.Accounts = new List<DebtorBankAccount>();

            //создаем контейнер с нужными нам счетами. фильтр по Признаку "Счёт для зачисления" == По умолчанию (3)
            if(accounts.A.M > 0)
            {
                foreach(AccountSet.AccountEntry entry in accounts.A)
                {
                    if(entry.I == 3)
                    {
                        DebtorBankAccount account = new DebtorBankAccount();

                        //реквизиты счета
                        account.DebtorBankAccountId = entry.A.ToString();
                        account.BankName = entry.c;
                        account.BankAccountNumber = entry.B;
                        account.IsBankAccountClosed = entry.F;
                        account.IsBankAccountBlocked = entry.L;

                        account.Remainder = FormatRemainder(entry.A, operations);
                        if(entry.aG())
                            account.StartingBalance = StringTable.bGV();
                        else
                            account.StartingBalance = TextUtils.FormatDouble(entry.K);

                        // When aH() is true the current moment is shown instead, and
                        // ApplyAccountGroup stores whatever date comes back into k, so saving
                        // without an edit fixes k to that day.
                        if(entry.aH())
                            account.BalanceOnDate = DateTime.Now.ToString(StringTable.ci());
                        else
                            account.BalanceOnDate = entry.k.ToString(StringTable.ci());
                        info.Accounts.Add(account);
                    }
                }
            }

            //Комментарий
            info.Notes = group.g() ? string.Empty : group.b;
            //В выводить в отчёт
            info.InReport = group.h() || group.Active;

            return info;
        }
        /// <summary>
        /// Sums UnitPrice over rows whose Token matches the account and that are locked or have a
        /// Count other than 2 and 3 (&amp;&amp; binds before ||), then formats the sum with BQa().
        /// For example, rows of 100 (Count 1), 50 (Count 2, not locked) and 30 (Count 3, locked)
        /// give 130.
        /// </summary>
        private static string FormatRemainder(Guid accountId, InternalDataSet operations)
        {
            string format = StringTable.BQa();
            decimal total = default(decimal);

            //собираем операции по счёту        
            foreach(InternalDataSet.InternalDataRow row in operations.D)
            {
                if(row.IsTokenNull())
                    continue;

                if(row.Token == accountId)
                {
                    if(row.IsLocked || row.Count != 2 && row.Count != 3)
                    {
                        total += row.UnitPrice;
                    }
                }
            }

            string result = string.Format(format, total);
            return result;
        }

        /// <summary>
        /// Изменяет параметры банковского счета: "начальное сальдо", "на дату", "вывести в отчет", "комментарий"
        /// </summary>
        public static void ApplyAccountGroup(AccountGroupInfo info, AccountDataSet.AccountRow group, AccountSet accounts)
        {
            //в отчет
            group.Active = info.InReport;

            //комментарий
            group.b = info.Notes;

            foreach(DebtorBankAccount account in info.Accounts)
            {
                // First throws if no entry has this id text, so every account in info must come
                // from BuildAccountGroup on this same set.
                AccountSet.AccountEntry entry = accounts.A.Where(item => item.A.ToString() == account.DebtorBankAccountId).First();

                entry.K = Convert.ToDouble(account.StartingBalance);

                entry.k = TextUtils.ParseExactDate(account.BalanceOnDate);
            }
        }
        /// <summary>
        /// Sums K over entries where aG() is false. For example, K values of 100 and 250 plus one
        /// entry with aG() true give 350. The procedure found by procedureId must have a row in A,
        /// because A[0].B selects the entries.
        /// </summary>
        public static double GetTotalBalance(Guid procedureId, ItemKind kind)
        {
            //счета
            AccountSet accounts = EntryRepository.LoadByIdAndCode(ProcedureService.LoadByIdentifier(procedureId).A[0].B, (int)kind);
            double total = 0;

            //осталось перед взысканием
            foreach(AccountSet.AccountEntry entry in accounts.A)
                if(entry.aG() == false)
                    total += entry.K;

            return total;
        }
        #endregion Public methods
    }
}
