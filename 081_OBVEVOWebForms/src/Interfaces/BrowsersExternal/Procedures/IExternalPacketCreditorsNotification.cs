/*
 * Declares calls for a creditor notification packet that read the view and mail-out number, print
 * requests and envelopes, save PDFs, log, search contacts and update debtor details.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalPacketCreditorsNotification
    {
        string GetViewContent();

        string GetLastMailOutNumber();

        void AddToMailOut(string data);

        string GetDataFromLookup();

        string GetOutcomesFolder();

        void OnAttachSign();

        bool PrintRequest(string content, bool isAttachSign);

        bool OpenRequestWord(string content, bool isAttachSign, string creditors);

        /// <summary>
        /// typeAddress defaults to -1 when a call through this interface leaves it out.
        /// </summary>
        void PrintEnvelopes(string envelopeDataJson, int typeAddress = -1);

        /// <summary>
        /// One call saves all content into one PDF and the next saves an array of creditor contents
        /// as many PDFs; both take a target path and two flags.
        /// </summary>
        bool SaveAsOnePDF(string content, string pathToSave, bool openAfterSave, bool isAttachSign, string creditors);

        bool SaveAsManyPDF(string creditorContentArray, string pathToSave, bool openAfterSave, bool isAttachSign);

        void LogDebug(string message);

        void LogError(string message);

        string SearchContacts(string query);

        string GetSearchOptions();

        void OpenProcedureDocCopy();

        void CloseWithoutMessage();
        string UpdateDebtorPropsInfo(string debtorJson);

        bool IsEnableToEditDebtorInn();
    }
}
