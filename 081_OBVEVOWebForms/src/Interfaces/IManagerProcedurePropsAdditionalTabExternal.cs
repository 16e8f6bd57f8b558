/*
 * Calls of the additional procedure-properties tab: tab name, content and ready signal, a registry
 * holder lookup and a registry search by text, deleting the procedure, recreating actions,
 * options, two preview preparations, the owner info form with a clear warning, and the deposit and
 * financial analysis forms.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedurePropsAdditionalTabExternal<T>
    {
        string GetTabName();

        string GetContentForTab();

        string OpenCreditorRegistryHolderLookup();

        string FindRosReestr(string queryText);

        void DeleteProcedure();

        void RecreateActions();

        void TabReady();

        void OpenNumberingInstructions();

        string GetMimelioOptions();

        void OpenFormFormationRegisterOfCreditorsClaims();

        string OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor();

        void PrepareDataForPreview();

        void PrepareDataForPreviewNew();

        string OpenOwnerInfoForm(string ownerInfoJson);

        bool ShowOwnerInfoWillClear(string ownerTitle);

        string OpenInfoAboutDeposit();
    }
}
