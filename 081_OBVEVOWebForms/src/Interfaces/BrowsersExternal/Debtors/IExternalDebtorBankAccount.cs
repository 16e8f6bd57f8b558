/*
 * Declares bank-account form calls that load data and settings, search banks and branches, open
 * bank contact forms, and confirm or cancel the form.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalDebtorBankAccount
    {
        string GetDebtorBankAccountData();

        string GetFormSettings();

        string GetRbnkBankOptions();

        string FindBanks(string inputText);

        string FindBanksFromRbnk(string inputText);

        /// <summary>
        /// excludedBank is a third string that the two-argument FindBranchFromRbnk does not take.
        /// </summary>
        string FindBranch(string inputText, string inn, string excludedBank);

        string FindBranchFromRbnk(string inputText, string inn);

        string OpenBankContactProps(string bankContactIdJson);

        string CreateOrSelectBankContactProps();

        /// <summary>
        /// isContinue defaults to false. In C#, a call made through this interface uses the default
        /// written here, not one written on the implementing method.
        /// </summary>
        void OkForm(string json, bool isContinue = false);

        void CancelForm();

        void OnSelectBlockedStatus();

        /// <summary>
        /// Unlike the other Get flag members in this contract, this one returns a string.
        /// </summary>
        string GetCanContinue();

        bool GetStartFromBlockDebtorAccount();

        bool GetIsRDRI();
    }
}
