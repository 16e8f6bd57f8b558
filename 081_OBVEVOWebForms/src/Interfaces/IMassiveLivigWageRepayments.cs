/*
 * Mass living-wage repayment calls: view content, a debtor list fetched page by page with a query
 * and manager id, debtor props and living wage forms opened with JSON, receiver lookup and
 * repayment creation, folder selection, document generation to a path, preamble parameters from
 * string ids, and mail-out creation.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IMassiveLivigWageRepayments
    {
        string GetViewContent();

        string GetDebtorsListPage(int page, string query, string managerId);

        string OpenDebtorProps(string debtorLivingWageInfoJson,string tabName);

        string OpenMinimumLivingWages(string debtorLivingWageInfoJson);

        string LoadReceiverInfoForRepayment(string debtorId);

        string CreateRepayment(string debtorRepaymentInfo);

        string OpenFolderDialog(string folderName);
        
        void OpenFolder(string folderName);

        string GetDefaultPath(string manprocId);

        string GeneratePermissonFundDoc(string documentHtml, string saveToPathJson);
        string GetPreambleParams(string manprocIdstr, string managerIdstr, string debtorIdstr);

        void CreateMailOut(string bankReceiverJson);
    }
}
