/*
 * Declares spouse-form calls that read and save details, edit the address, show prompts, and
 * manage attached documents by type.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalSpouseProps
    {
        string GetViewContent();

        void Save(string spouseInfoJSON);

        string EditAddress(string addressJSON);

        void CloseForm();

        /// <summary>
        /// Both prompts return a string rather than a bool.
        /// </summary>
        string ShowYesNo(string messageText);

        string ShowWarning(string messageText);

        string SelectDocument();

        /// <summary>
        /// A Can member precedes each document change, with the same arguments, so the page can
        /// check before it adds.
        /// </summary>
        string CanAddDocument(string selectedPathBase64, string docType);

        string AddDocument(string selectedPathBase64, string docType);

        /// <summary>
        /// The check takes a filename and a docType, but DeleteDocument takes only the docType.
        /// </summary>
        string CanDeleteDocument(string filename, string docType);

        string DeleteDocument(string docType);

        void OpenDocument(string docFileName);

        string GetPassportScanLinkSettings();
    }
}
