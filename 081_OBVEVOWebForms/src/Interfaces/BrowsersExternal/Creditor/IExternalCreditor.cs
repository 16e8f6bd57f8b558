/*
 * Declares creditor-form calls: loading the creditor, linking a contact, tab and state queries,
 * lookups for contacts, persons, banks and branches, option reads for search services, and address
 * forms.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
{
    public interface IExternalCreditor
    {
        string LoadCreditor();

        void ajax(object options);

        string SetContactId(string contact_data);

        void SelectNextTab();

        bool IsNewClaim();
        bool IsReadOnly();

        string FindContact(string inputText);
        string FindPerson(string inputText);
        string FindBank(string inputText);
        /// <summary>
        /// The inn argument narrows the branch search; the bank-account form's FindBranch adds a
        /// third excludedBank argument.
        /// </summary>
        string FindBranch(string inputText, string inn);

        string GetBankRequisites(string inn);

        string SearchPersonMimelio(string searchQuery);

        string GetMimelioEgripOptions();
        string GetMimelioCounterpartyOptions();
        string GetRbnkBankOptions();
        string GetRbnkBranchOptions();

        /// <summary>
        /// Both address forms take the current address as a string and return a string.
        /// </summary>
        string OpenFactAddressForm(string addressJson);

        string OpenPostAddressForm(string addressJson);

        string ParseMimelioAddress(string fullAddressJson);
    }
}
