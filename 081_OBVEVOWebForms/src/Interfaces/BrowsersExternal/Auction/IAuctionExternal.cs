/*
 * Declares two contracts for auction pages: one that saves and loads biddings and opens documents
 * and links, and one that inherits the five-string ajax call from IAjax_external and adds trial,
 * contact, purchase and duplicate-debtor calls.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
{
    public interface IAuctionExternal
    {
        void global_external_AMA_SaveBiddings(string json);

        string global_external_AMA_LoadBiddings();

        string global_external_AMA_GetKMObjects();

        string global_external_AMA_GetProcedureData();

        /// <summary>
        /// This ajax takes one object, unlike the five-string ajax that IAuctionRETPExternal
        /// inherits.
        /// </summary>
        void ajax(object options);

        void openBiddingProposalToWord(string content, string title);
        void messageToEfrsb(string content);
        void deleteLot(string content);
        void OnCreateNewAuction();

        void OpenUrl(string url);

        /// <summary>
        /// A nullable bool gives three outcomes, so callers have to treat null separately from
        /// false.
        /// </summary>
        bool? AskAboutNewAuction();

        bool GetBiddingOldDisable();
    }

    public interface IAuctionRETPExternal : IAjax_external
    {
        bool GetIsTrial();
        string GetInfoEmail();
        string GetSupportPhonenumbers();
        string OpenDordadorSite();
        string OpenDordadorProfile();
        string MailToInfoMail();
        string BuyProgram();
        void ReconnectToRetp();
        string GetSupportEmail();
        string MailToSupport();

        string GetDuplicateDebtorsData(string inn);

        string DoDebtorEditAction(string duplicateDebtorJson);
    }
}
