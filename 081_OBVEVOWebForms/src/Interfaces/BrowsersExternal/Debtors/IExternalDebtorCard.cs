/*
 * Declares debtor-card calls that read, save and close the card, load contacts and measures, check
 * access, log errors, and report a state change.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalDebtorCard
    {
        string GetDebtorCardExternal();

        void SaveDebtorCardExternal(string debtorCardContent);

        void CloseDebtorCardExternal();

        string LoadContacts();

        string LoadMeasures();

        bool GetAccessGranted();

        /// <summary>
        /// The error text and the exception text both arrive as strings.
        /// </summary>
        void LogError(string message, string exeption);

        string GetSearchOptions();

        void OnCardStateChanged();
    }
}
