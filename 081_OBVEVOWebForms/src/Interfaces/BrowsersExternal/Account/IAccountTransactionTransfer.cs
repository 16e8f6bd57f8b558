namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
{
    /// <summary>
    /// Marks the form that hosts the account-transaction transfer page; the page's calls go to the form itself.
    /// </summary>
    public interface IAccountTransactionTransfer
    {
    }
}
