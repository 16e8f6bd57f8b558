/*
 * Deals list calls: reading content and search options, generating and saving reports, reacting to
 * creating, editing, deleting and settling deals, opening a document by id, and checking for a
 * physical procedure.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IDealsExternal
    {
        string GetContent();

        void Trace(string message);

        void GenerateReportContent(string reportContent, int docId);

        /// <summary>
        /// Сохранить отчет и в БД (работает только с несколькими расчетами)
        /// </summary>
        void SaveReportToDb(string model);

        void OnCreateNewDeal();

        void OnEditDeal();

        void OnDeleteDeal();

        void OnDeleteDeals(int count);

        void OnSettlementsForDeal();

        void OpenFictiousBankruptcyDoc(int docId);

        bool IsPhysicsProcedure();
        string GetSearchOptions();
    }
}
