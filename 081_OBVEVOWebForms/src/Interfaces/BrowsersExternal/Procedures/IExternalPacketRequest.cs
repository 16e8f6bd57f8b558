/*
 * Declares the largest request-packet contract. It covers view reads, mail-out numbering, printing
 * and Word output, envelopes, lookups and searches, manager, debtor and SRO updates, PDF saving
 * with folder checks, and alerts.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalPacketRequest
    {
        void LogDebug(string message);

        string GetViewName();
        string GetViewContent();

        string LoadPacketRequestForm();

        string GetLastMailOutNumber();
        void PrintRequest(string content);
        /// <summary>
        /// Each Args variant adds a document list; OpenRequestWordArgs below takes all its
        /// arguments as one string.
        /// </summary>
        void PrintRequestArgs(string documentList, string content);
        void AddToMailOut(string mailInfo);
        void OpenRequrestWord(string content);
        void OpenRequestWordArgs(string jsonArgs);

        string GetDataFromLookup(string organizationType);

        /// <summary>
        /// typeAddress defaults to -1 when omitted.
        /// </summary>
        void PrintEnvelopes(string envelopeData, int typeAddress = -1);

        string Ajax(string url);

        void OpenTemplateInfoPage(string url);

        void OpenProcedureDocCopy();

        string MorphSpouseName(string fullName);

        string UpdateManagerParametrs(string json);

        string GetSroJson();

        string GetSroNameToPadezh(string sroName);

        string LoadContacts();

        /// <summary>
        /// isPhysical defaults to false, so a plain search covers the non-physical case.
        /// </summary>
        string SearchContacts(string inputText, bool isPhysical = false);

        string UpdateDebtorParameters(string json);

        string GetSearchOptions();

        string OpenFolderDialog(string path);

        /// <summary>
        /// spouseFIO defaults to an empty string.
        /// </summary>
        void SaveAsPDF(string documentList, string content, string pathToSave, bool openAfterSave, bool saveAsOne, string spouseFIO = "");

        bool ValidatePath(string path);

        string GetOutcomesFolder();

        void OpenFolder(string path);

        /// <summary>
        /// This AskAndCreateDirectory returns a bool, whereas the one in IPdfForm returns a string.
        /// </summary>
        bool AskAndCreateDirectory(string path);
        void OnAttachSign();
        void OnAddCopyOfMarriageCertificate();

        void OpenRegulationContactInstruction();


        void AlertInfo(string message);

        string GetKO(string debtor);

        string GetKOByType(string debtor, string type);

        string GetDateCourtDateTime(string modelProcedure);

        bool IsEnableToEditDebtorInn();
    }
}
