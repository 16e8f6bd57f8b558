/*
 * Declares the calls of a completed-procedures analysis view. Data is queried with JSON, and
 * groups of procedures are acted on through JSON id arrays: marking them received, opening them in
 * Word and saving them as PDF. Further calls pick, validate, create and open folders, import
 * deposits from a selected Excel file, and show warning and yes/no prompts.
 */
using System.Security.Permissions;
using OBVEVO.WebForms.Interfaces.BrowsersExternal;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.AnalyseOfCompletedProcedures
{
    public interface IAnalyseOfCompletedProceduresExternal
    {
        string GetData(string queryJson);

        string OpenDepositProps(string manProcIdStr);

        string SetIsReceivedToTrue(string manProcIdArrayJson);

        string OpenDocumentInWord(string manprocIdArrayJson);

        string OpenFolderDialog(string path);

        string GetFolderForPetitionDocs();

        void OpenFolder(string path);

        bool ValidatePath(string path);

        string CreateDirectoryAndOpenFolder(string path);

        string SaveDocumentAsPDF(string manProcIdArrayJson, string genParamsJson);

        string SelectFileForImportDeposites();
        string StartImportDepositesFromExcel(string escapedFilePath, bool isSaveToDb);
        bool IsImportDepositsAvailable();
        string ShowWarning(string message);
        string OpenImportDepositsExampleFile();
        string ShowYesNo(string message);

        void CloseForm();
    }
}
