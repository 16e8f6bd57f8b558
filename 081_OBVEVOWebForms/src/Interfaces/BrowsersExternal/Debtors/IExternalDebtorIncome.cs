/*
 * Declares the calls that read, save and close a debtor income form and that search contacts.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalDebtorIncome
    {
        /// <summary>
        /// The isPerson flag chooses which kind of contact to search.
        /// </summary>
        string FindContact(string inputtext, bool isPerson);

        void CloseDebtorIncomeExternal();

        void SaveDebtorIncomeExternal(string debtorIncomeContent);

        string GetDebtorIncomeExternal();
    }
}
