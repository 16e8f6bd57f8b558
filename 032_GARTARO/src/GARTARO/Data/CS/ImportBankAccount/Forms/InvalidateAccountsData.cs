using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;

namespace GARTARO.Data.CS.ImportBankAccount.Forms
{
    /// <summary>
    /// What the check of the imported accounts found, as the invalid-data dialog shows it: the bank names no bank
    /// was found for, the accounts that lack their close date, those the debtor has already and how many are ready.
    /// DebtorAccountValidationHelper fills it and reads the dialog's answer back.
    /// </summary>
    public class InvalidateAccountsData
    {
        public NotFoundBankNameInfo[] NotFoundBanks { get; set; } = new NotFoundBankNameInfo[0];

        public ImportedDebtorAccount[] AccountsWithMissingCloseDate { get; set; } = new ImportedDebtorAccount[0];

        public ImportedDebtorAccount[] AddedEarlyAccounts { get; set; } = new ImportedDebtorAccount[0];

        public int SuccessCount { get; set; }
    }

    /// <summary>A bank name of the pasted rows that no bank was found for: its lines, and the account whose banks the dialog sets.</summary>
    public class NotFoundBankNameInfo
    {
        public string LineNumber { get; set; }

        public string ImportBankName { get; set; }

        public ImportedDebtorAccount AccountInfo { get; set; }
    }
}
