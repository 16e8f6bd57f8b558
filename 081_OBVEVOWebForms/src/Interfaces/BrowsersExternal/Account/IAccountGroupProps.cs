using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
{
    /// <summary>
    /// Интерфейс получения данных формы группы счета от должника
    /// </summary>
    public interface IAccountGroupProps
    {
        /// <summary>
        /// The page reads the account data, then returns the result as JSON through OkForm.
        /// </summary>
        string GetAccountInfoData();

        string CreateDebtorBankAccount();

        void OkForm(string json);

        void CloseForm();
    }
}
