/*
 * Declares the contract for a personal property page. It covers adding, updating and deleting
 * items, groups, sale data, mortgagee claims, printing, accounts, attached files, banks and
 * contacts, and expenses claims. Items travel as strings in both directions.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem
{
    public interface IExternalPersonalItem
    {
        string AddNewPersonalPropertyItem(string personalProprtyItemJson);

        string GetPersonalPropertyList();

        /// <summary>
        /// The old item defaults to an empty string, so a call through this interface that omits it
        /// passes "", and the implementation has to handle that case.
        /// </summary>
        bool UpdatePersonalPropertyItem(string personalProprtyItemJson, string oldPersonalProprtyItemJson = "");

        bool DeletePersonalPropertyItem(string personalProprtyItemJson);

        /// <summary>
        /// The five arguments include an amount passed as a string and an inMortgagee flag.
        /// </summary>
        void CreateIncomeForIG(string summSate, string itemIdText, bool inMortgagee, string nameObject, string documentInfo);

        string GetTransactionForPPItem(string id);

        void OpenEntryProperties(string info);

        string OpenReasonForExcluded(string reason);

        bool AskAboutDeleteItem(string personalProprtyItemJson);

        string GetPersonalPropertyGroups();

        /// <summary>
        /// The new and old sale flags and prices come in pairs, so the implementation can compare
        /// before and after.
        /// </summary>
        void UpdateInfoAboutSale(bool newIsSale, bool oldIsSale, string newPriceSold, string oldPriceSold);

        bool UpdateIsSaleObject();

        string GetMortgageeClaims();

        string GetCreditorInfo(string registryId);

        void PrintDocument(string documentId);

        string GetProcedureType();

        bool IsVisiblePrintDocument();

        string AddNewGroup(string json);

        void LogAjaxError(string textError, string errJson);

        string GetDeptorAccounts();

        string OpenAddingAccountForm();

        void ExportToExcel(string htmlTable);

        string GetAttachedFiles(string itemId);

        /// <summary>
        /// Adding a file returns a string, removing one by filename returns a bool, and printing
        /// and opening return nothing.
        /// </summary>
        string AddAttachedFile();

        bool RemoveAttachedFile(string filename);

        void OpenAttachedFileFolder();

        void PrintAttachedFile(string filename);

        /// <summary>
        /// The check is keyed by the item id and returns a bool.
        /// </summary>
        bool CheckPinnedFiles(string itemId);

        string GetBanks();

        string GetContacts(string inputText);

        string GetSearchOptions();

        string GetExpensesClaimList();
        string CheckAvailableForThisProcedure();

        string OpenFormExpensesClaim(string infoForExClaimJson);
    }
}
