/*
 * Declares three calls that list debts by name, read the debtor name and save the selected item.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt
{
    public interface IExternalistDebtorsDebtForIncome
    {
        string GetAllDebtorDebtForName();
        string GetDebitorName();
        void SaveDebtorDebts(string selectedItem);
    }
}
