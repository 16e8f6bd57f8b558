/*
 * Declares the calls for a debt register form: loading the debtor model and contacts, adding
 * debts, cancelling, and reading search options.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt
{
    public interface IExternalBankruptyDebtRegister
    {
        string GetDebitorModel();

        void AddDebtorDebts(string json);
        void CancelCreate();

        string LoadContacts();
        /// <summary>
        /// Both the contact data and the extra info are strings, and the result is a string.
        /// </summary>
        string SetContactId(string contact_data, string info);

        string GetSearchOptions();
    }
}
