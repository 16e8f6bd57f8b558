/*
 * Declares repayment list calls for reading data and incomes, adding a repayment, opening or
 * deleting one by its income id, saving a total, and a final save-and-close.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt
{
    public interface IExternalRepaymentDebtorDebt
    {
        string GetData();
        string AddRepaynment(bool openFormOnLink);
        string GetIncomeForDebtorDebtId();
        void OpenIncomeProps(string idIncome);
        string SaveItogo(string itogo);
        bool DeleteRepayment(string idIncome);

        void SaveAndCloseForm(string json);
    }
}
