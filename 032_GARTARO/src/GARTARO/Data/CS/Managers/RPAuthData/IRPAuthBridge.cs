namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// What the Russian Post credentials page needs from the main program (its ResultDocsBridge):
    /// the results folder, the result-documents request, the support state, the info e-mail, the
    /// support activation form and opening a site.
    /// </summary>
    public interface IRPAuthBridge
    {
        string GetFolderPathToResultDocs();
        string ResultDocsRequest(string login, string password, DateTime dateFrom, DateTime dateTo);
        bool GetSupportIsActive();
        string GetInfoEmail();
        void ShowActivateSupportForm();
        void OpenSite(string url);
    }

    /// <summary>
    /// The credentials window as its page object sees it.
    /// </summary>
    public interface IFormRPAuthData
    {
        DialogResult DialogResult { get; set; }
        object Invoke(Delegate method);
        void InvokeScript(string functionName, params object[] args);
    }

    /// <summary>
    /// The page object of the credentials window; the window hands itself in as View.
    /// </summary>
    public interface IRPAuthDataExternal
    {
        IFormRPAuthData View { get; set; }
    }
}
