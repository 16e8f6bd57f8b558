/*
 * Declares the income calls for a repayment form; SaveSelectedIncome takes both the selected list
 * and the full list as strings.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt
{
    public interface IExternalAddRepayment
    {
        string AddIncome();
        string GetDebitorName();
        string GetAllIncomeForDebtorDebtId();
        string SaveSelectedIncome(string incomeList, string allIncomeList);
    }
}
