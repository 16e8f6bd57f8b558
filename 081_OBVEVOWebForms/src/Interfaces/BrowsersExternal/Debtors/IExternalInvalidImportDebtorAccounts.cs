/*
 * Declares calls for a form that lists invalid imported accounts, with save, confirm, open and
 * lookup actions.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalInvalidImportDebtorAccounts
    {
        void CloseForm();

        void OkForm();

        void Save(string content);

        void OpenAccountProps(string accountId);

        string GetBankFromLookup();

        string GetContent();

        /// <summary>
        /// Here a yes/no prompt returns a bool, whereas IExternalSpouseProps returns a string for
        /// its prompt.
        /// </summary>
        bool ShowYesNo(string message);
    }
}
