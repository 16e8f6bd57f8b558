/*
 * Declares bank request-packet calls that read the view, number mail-out, print, save PDF or DOC,
 * check folders, search banks, and open support actions.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalPacketRequestBank
    {
        void LogDebug(string message);

        string GetViewName();
        string GetViewContent();

        string LoadPacketRequestBankForm();

        string GetMaskMailOut();

        string GetLastMailOutNumber();
        void PrintBank(string content);
        void AddToMailOut(string mailInfo);
        string GetDataFromLookup(string organizationType);
        /// <summary>
        /// typeAddress defaults to -1 when omitted.
        /// </summary>
        void PrintEnvelopes(string envelopeData, int typeAddress = -1);
        string Ajax(string url);
        string OpenFolderDialog(string path);

        /// <summary>
        /// The PDF save takes manager passport and court document flags, while the DOC save below
        /// takes a signature flag instead.
        /// </summary>
        void SaveAsPDF(string documentList, string content, string pathToSave, bool openAfterSave, bool saveAsOne, bool addManagerPassport, bool addCourtDoc);
        void SaveAsDoc(string documentList, string content, string pathToSave, bool openAfterSave, bool saveAsOne, bool isAttachSign);

        bool ValidatePath(string path);

        string GetOutcomesFolder();

        void OpenFolder(string path);

        bool AskAndCreateDirectory(string path);

        string GetMajorBanks();

        string FindBank(string term);

        string FindRbnkBank(string query);

        string GetBankMimelioOptions();

        string OpenSite(string urlText);

        void MailToSupport();

        void ShowActivateSupport();

        bool GetIsTrial();

        void AlertInfo(string message);

        void OnAddManagerSign();
    }
}
