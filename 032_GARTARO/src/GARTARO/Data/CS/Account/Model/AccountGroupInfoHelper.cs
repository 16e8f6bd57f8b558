/*
 * Moves data between an account row with its debtor-account rows and an AccountGroupInfo model,
 * and totals starting balances. GetAccountGroupInfo loads the account's transactions once. It then
 * builds one DebtorBankAccount for each debtor-account row of type 3 and works out each remainder
 * from those transactions. FillAccountGroupInfo writes the edited model values back into the same
 * rows, matching accounts by their id string. GetBalanceSumByType looks up the procedure's debtor
 * and adds up the starting balances of that debtor's accounts of the given type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain.Debtor.BankAccount;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.Domain.Accounts;

namespace GARTARO.Data.CS.Account.Model
{
    public static class AccountGroupInfoHelper
    {
        public static AccountGroupInfo GetAccountGroupInfo(AccountDS.AccountRow accountRow, DeptorAccountDS debtorAccountDS)
		{
			// Loaded once and reused for every account in the loop below, instead of being queried
			// per account.
			InternalDS transactions = AccountTransactionBO.GetAll(accountRow.manproc_id, accountRow.account_id, true, null);

			var result = new AccountGroupInfo();
            
			result.Accounts = new List<DebtorBankAccount>();
            if (debtorAccountDS.DeptorAccount.Count > 0)
            {
                foreach (var rowDebtorAccount in debtorAccountDS.DeptorAccount)
                {
                    // Only rows with account_type 3 become model entries, so FillAccountGroupInfo
                    // later gets back only those accounts.
                    if (rowDebtorAccount.account_type == 3)
                    {
                        var debtorBankAccount = new DebtorBankAccount();
                        debtorBankAccount.DebtorBankAccountId = rowDebtorAccount.deptor_account_id.ToString();
                        debtorBankAccount.BankName = rowDebtorAccount.bank_fullname;
                        debtorBankAccount.BankAccountNumber = rowDebtorAccount.account;
                        debtorBankAccount.IsBankAccountClosed = rowDebtorAccount.is_close;
                        debtorBankAccount.IsBankAccountBlocked = rowDebtorAccount.is_blocked;
                        debtorBankAccount.Remainder = GetAccountBalance(rowDebtorAccount.deptor_account_id, transactions);
                        // A null starting balance becomes the literal "0,00", and a null date
                        // shows today's date. The model therefore never holds empty values for
                        // these fields.
                        debtorBankAccount.StartingBalance = rowDebtorAccount.Isstarting_balanceNull()
                            ? "0,00"
                            : StringUtils.FormatCurrency(rowDebtorAccount.starting_balance);
                        debtorBankAccount.BalanceOnDate = rowDebtorAccount.Isbalance_on_dateNull()
                            ? DateTime.Now.ToString("dd.MM.yyyy")
                            : rowDebtorAccount.balance_on_date.ToString("dd.MM.yyyy");
                        result.Accounts.Add(debtorBankAccount);
                    }
                }
            }

			result.Notes = accountRow.IsnotesNull() ? string.Empty : accountRow.notes;

            // A null inreport flag counts as included.
            result.InReport = accountRow.IsinreportNull() || accountRow.inreport;

            return result;
        }

        /// <summary>
        /// Adds up the amounts of every transaction tied to accountId. For transaction types 2 and
        /// 3 a row counts only when outcome_is_confirmed is set. For example, 100 of type 1, 50 of
        /// unconfirmed type 2 and 30 of confirmed type 2 sum to 130, shown with two decimals in the
        /// current culture.
        /// </summary>
        private static string GetAccountBalance(Guid accountId, InternalDS accountingTransaction)
        {
            string resultFormat = "{0:0.00}";
            decimal balanceValue = 0;
            foreach (var accountingTransactionRow in accountingTransaction.AccountingAll)
            {
                if (!accountingTransactionRow.Isdeptor_account_idNull() && accountingTransactionRow.deptor_account_id == accountId)
                {
                    //зачисления - подтвержденные, списания - все
                    if (accountingTransactionRow.outcome_is_confirmed ||
                        (accountingTransactionRow.transaction_type != 2 && accountingTransactionRow.transaction_type != 3))
                    {
                        balanceValue += accountingTransactionRow.amount;
                    }
                }
            }
            return string.Format(resultFormat, balanceValue);

        }
        public static void FillAccountGroupInfo(AccountGroupInfo accountGroupInfo, AccountDS.AccountRow accountRow, DeptorAccountDS debtorAccountDS)
        {
            accountRow.inreport = accountGroupInfo.InReport;
            accountRow.notes = accountGroupInfo.Notes;
            foreach (var debtorBankAccount in accountGroupInfo.Accounts)
            {
                // First throws if no row has this id, so every account in the model must come from
                // debtorAccountDS.
                DeptorAccountDS.DeptorAccountRow debtorAccountRow = debtorAccountDS.DeptorAccount.Where(row => row.deptor_account_id.ToString() == debtorBankAccount.DebtorBankAccountId).First();
                debtorAccountRow.starting_balance = Convert.ToDouble(debtorBankAccount.StartingBalance);
                debtorAccountRow.balance_on_date = StringUtils.GetDateFromString(debtorBankAccount.BalanceOnDate);
            }
        }


        /// <summary>
        /// Takes the first row of the procedure lookup as the source of the debtor id. Accounts
        /// whose starting balance is null add nothing to the total.
        /// </summary>
        public static double GetBalanceSumByType(Guid manProcId, ImportBankStatement.Model.AccountTypeEnum accountType)
        {
            double totalBalance = 0;
            var debtorAccountsDs = DeptorAccountBO.GetByDeptorIdAndAccountType(
                ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0].deptor_id, (int)accountType);
            foreach (var debtorAccount in debtorAccountsDs.DeptorAccount)
            {
                if (!debtorAccount.Isstarting_balanceNull())
                {
                    totalBalance += debtorAccount.starting_balance;
                }
            }

            return totalBalance;

        }

    }
}
