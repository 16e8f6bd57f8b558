/*
 * Main procedure-properties tab calls: tab name, content and ready signal, opening the debtor,
 * manager, history and status forms or a court case by number, warnings, and name searches for
 * declarants, judges and courts.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedurePropsMainTabExternal <T>
    {
        string GetTabName();

        string GetContentForTab();

        string OpenDebtorProps();

        string OpenManagerProps();

        string OpenManagerList();

        void OpenKadArbitrCase(string caseNumber);

        void TabReady();

        string OpenProcedureContinueHistoryForm();

        string OpenProcedureStatusForm();

        void ShowWarningError(string message);

        string FindDeclarantsByName(string query);

        string FindJudgesByName(string query);

        string FindCourtsByName(string query);
    }
}
