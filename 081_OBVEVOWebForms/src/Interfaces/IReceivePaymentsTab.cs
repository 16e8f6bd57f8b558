/*
 * Receive payments tab calls: view content, search options and the debtor as receiver; searches
 * for persons, banks and branches, where branch searches also take inn and Rbnk variants exist;
 * editors for receiver, bank and branch; the mass repayment form, a yes/no prompt and
 * instructions.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IReceivePaymentsTab
    {
        string GetViewContent();
        string GetSearchOptions();
        string GetDebtorAsReceiver();

        /// <summary>
        /// Метод поиска сущностей
        /// </summary>
        /// <param name="query">Поисковый запрос</param>
        string FindPerson(string query);
        string FindBank(string query);
        string FindBranch(string query, string inn, string bankId);
        string FindBankFromRbnk(string query);
        string FindBranchFromRbnk(string query, string inn);

        string EditReceiver(string receiverId);
        string EditBank(string bankJson);
        string EditBranch(string branchJson);
        void OpenMassRepaymentForm();
        bool ShowYesNo(string message);

        /// <summary>
        /// Открыть инструкцию
        /// </summary>
        void OpenReceivingPaymentsInstruction();
    }
}
