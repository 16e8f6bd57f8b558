/*
 * Declares several small contracts for the browser side of an assembly, each covering one concern:
 * debtor and manager details, document generation, message sending, procedure details, meeting
 * notification reports and folder handling for saved PDFs. Every member passes data as strings or
 * booleans, and most document members return void.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    public interface IExternalDebtorInfo
    {
        string GetDebtorName();
        string GetDebtorAddress();
    }

    public interface IExternalManagerInfo
    {
        string GetManagerWorkAddress();
    }

    public interface IExternalDocuments
    {
        void GenerateBulletinPackage(string memberList, bool isNew);

        /// <summary>
        /// The setter and GetDocumentsGenerationType below read and write the same boolean choice.
        /// </summary>
        void SetDocumentsGenerationType(bool generatePackage);

        bool GetDocumentsGenerationType();

        void PrintEnvelope(string printEnveloperList);

        void GenerateNotify(string notifyList);

        void GenerateTemplateById(string templateId, string actionId);

        void GenerateVoteList();

        void GenerateNotifyPackage(string notifyList, bool printPack);

        string GetFoldersForNotificationDocs();

        /// <summary>
        /// The saveAsOne flag chooses between one combined output and separate documents, and
        /// infoAboutSaveDocuments carries extra text as a third string.
        /// </summary>
        void SaveNotificationAsPDF(string notifyList, bool saveAsOne, string infoAboutSaveDocuments);

        void CommandNotImplemented(bool isWorkerMeeting, bool isDeveloperMeeting);

        string ShowDigitalSignatureDialog(string pathToSave);
    }

    public interface IExternalElrolorSub
    {
        /// <summary>
        /// Each send member returns a string, and the matching GetLink member after it returns the
        /// link text for that same send.
        /// </summary>
        string ElrolorSendAboutAssembly(string json);
        string GetLinkEfrsbMessageText();

        string ElrolorSendAboutResults(string json);
        string GetLinkEfrsbMessageResultText();
        void OpenRequestContractKommersant();
    }

    public interface IExternalProcedureInfo
    {
        string GetJudgeInfo();
        string GetProcedureId();
    }

    public interface IExternalMeetingNotification
    {
        string GetContentData();

        string GetLastMailOutNumber();

        void GenerateReport(string docName, string content, string listCreditor);

        void GenerateReportForIndividualDocuments(string nameDocuments, string content, string listCreditor);
    }

    public interface IPdfForm
    {
        string OpenFolderDialog(string pathSave);

        /// <summary>
        /// In this contract AskAndCreateDirectory returns a string, whereas the same-named member
        /// in IExternalPacketRequest returns a bool.
        /// </summary>
        bool ValidatePath(string pathSave);
        void OpenFolder(string pathSave);
        string AskAndCreateDirectory(string pathSave);
    }
}
