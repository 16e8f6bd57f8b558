/*
 * Declares calls for the exchange step of a new procedure: the case number, back and skip actions,
 * starting the exchange with options, and support and site links.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalNewProcedureExchange
    {
        string GetCaseNumber();

        void BackToProcedureSelect();

        void SkipExchange();

        void StartExchangeForNewProcedure(string dataExchangeOptions);
        bool GetSupportIsActive();
        string GetManagerAcceptOffertsData();
        void ShowActivateSupportForm();
        /// <summary>
        /// This OpenSite takes a type and returns void, whereas other contracts' OpenSite takes a
        /// url text and returns a string.
        /// </summary>
        void OpenSite(string type);
        void MailToSupport();
        string OpenDordadorSite();
        string OpenDordadorProfile();
        string GetUserDataExchangeSettings();
        bool GetIsTrial();

    }
}
