/*
 * Plain holder for a group of debtor bank accounts, a note, and a flag for report inclusion.
 */
using System.Collections.Generic;
using GARTARO.Domain.Debtor.BankAccount;


namespace GARTARO.Domain.Accounts
{
    public class AccountGroupInfo
    {
        #region Данные группы счетов

        public List<DebtorBankAccount> Accounts { get; set; }
        public string Notes { get; set; }
        public bool InReport { get; set; }
        #endregion
    }
}
