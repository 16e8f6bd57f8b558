/*
 * Declares procedure-creation calls that read the view, parse a PDF, select the manager, debtor,
 * court and judge, query procedure type facts, and move between forms.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalCreateProcedure
    {
        string GetViewName();

        string GetViewContent();

        string GetProceduresType();

        string ParsePdf();

        string SelectManager();

        /// <summary>
        /// Debtor selection depends on the procedure type passed in.
        /// </summary>
        string SelectDebtor(string procedureType);

        string SelectCourt();

        string SelectJudgeName();

        bool CheckProcedureForDebtor(string jsonString);

        bool IsEnterprise();

        void StandartProcedureCreate();

        void ShowPDF(string fileName);

        void ShowAndMovePDF();

        string GetCurrentManager();

        bool IsProcedureForPhysical(string procedureID);

        string GetProcedureCost(string procedureType);

        bool IsProcedureWithPacketRequest(string procedureID);

        string CheckAndGetProcedureInfo();

        void BackToSelectForm();

        void UpdateProcedureInfo(string json);

        bool IsCreateWithDataExchange();

        string ParseLoadedDocument(string docId);

        void CloseForm();

        /// <summary>
        /// Despite its name, this member returns a string directly, just as
        /// CheckAndGetProcedureInfo does.
        /// </summary>
        string AsyncCheckAndGetProcedureInfo();

        string GetAvailableProjectGroup();

        bool IsTrial();

        /// <summary>
        /// Cancelling the parse returns a bool.
        /// </summary>
        bool CancelParsePdf();

        string GetCourtsForAforemention();
    }
}
