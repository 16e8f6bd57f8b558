/*
 * Declares the calls of the manager search screen. Covers connection checks and proxy settings,
 * and sending and verifying confirmation and blocking codes by login and login type. Also covers
 * trial manager data, contract registration steps that return success flags, workplace transfer,
 * edition and version, support and info emails, links, logging and exiting the app.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    public interface IBridgeManagerSearch
    {
        string VerifyConnection();

        string saveProxySettings(string json);

        void openPublicLink(string url);

        void closeForm();

        void saveManagerInfo(string json);

        string sendConfirmCode(string account_login, string type_login);

        string sendConfirmCodeTrial(string phone);

        string verifyConfirmCode(string login, string code, string type);

        string getEdition();

        string getDataOfTrialManager();

        void openLink(string link);

        string getAccountLogin();

        string sendBlockingCode(string account_login, string type_login);

        string verifyBlockingCode(string account_login, string type_login, string code);

        void exitApp();

        bool transferWorkplace(string transfer_code);

        void log(string message);

        bool isNeedConfirmData();

        void openProxySettings();

        void OpenSupportLink(string articleId);

        /// <summary>
        /// Возвращает адрес электронной почты для обратной связи с техподдержкой
        /// </summary>
        string GetSupportEmail();

        string GetInfoEmail();

        bool ContractStart(string jsonManagerData);

        bool ContractReg(string code);

        bool ContractRegEmail(string email);

        bool ContractRegConfirm(string jsonManagerData);

        bool IsWindowsServer();

        /// <summary>
        /// An implementing class must match this spelling exactly, and the same holds for the
        /// lower-case member names above.
        /// </summary>
        string GetVarsionPAU();
    }
}
