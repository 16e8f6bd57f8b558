/*
 * Declares the calls for a debtor accounts tab that list, add, edit, delete, block and import
 * accounts and show context menus.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalDebtorAccountsTab
    {
        string GetViewContent();

        string AddNewDebtorAccount();

        string EditDebtorAccount(string debtorAccountId);

        /// <summary>
        /// Deleting and blocking take an array of ids packed into one string, so one call can act
        /// on several accounts.
        /// </summary>
        string DeleteDebtorAccount(string jsonDebtorAccountIdArray);

        void ShowDebtorBankCards();

        string BlockDebtorAccount(string jsonDebtorAccountIdArray);

        string ImportDebtorAccounts();

        /// <summary>
        /// The menu calls take integer x and y coordinates for where the menu appears.
        /// </summary>
        void ShowPrintDocMenu(int x, int y);

        void ShowAssignMenu(int x, int y, string debtorAccountId);

        void ShowCopyRequisitesMenu(int x, int y, string jsonDebtorAccountIds);
    }
}
