/*
 * Declares court-document calls that list, read, create, update and delete documents, open them as
 * PDF or in a folder, and look up procedures.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.CourtDocuments
{
    public interface IExternalCourtDocuments
    {
        string GetCourtDocList();

        string GetCourtDocById(string id);

        /// <summary>
        /// The isSaveInFM flag here matches the isInFM flag of CheckDocumentExist, so both calls
        /// should be given the same choice for one document.
        /// </summary>
        string CreateCourtDoc(string json, bool isSaveInFM);

        string UpdateCourtDoc(string json);

        string DeleteCourtDoc(string json);

        string ShowCourtDocInFolder(string id);

        /// <summary>
        /// Opening by id returns a string, while OpenCourtDocPdfByPath takes a full file name and
        /// returns nothing.
        /// </summary>
        string OpenCourtDocPDF(string id);

        string GetHtmlFileFromPDF(string id);
        string SelectDocument();

        string CaseOpenSite();

        string GetProcedureInfo(string manProcID);

        string CheckDocumentExist(string filePath, bool isInFM);

        void OpenCourtDocPdfByPath(string fullFileName);

        string GetProcedureList();
    }
}
