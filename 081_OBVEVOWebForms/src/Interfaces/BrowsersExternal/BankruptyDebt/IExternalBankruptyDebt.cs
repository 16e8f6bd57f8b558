/*
 * Declares the calls a debtor-debt page makes into its host. These cover property forms for
 * repayment, claim, court, executive documents, bankruptcy and sale; saving and adding debts;
 * attached images; and lists used to prepare biddings. Each OpenForm member takes one section as a
 * string and returns a string.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt
{
    public interface IExternalBankruptyDebt
    {
        /// <summary>
        /// The sum repaid travels as a separate string next to the repayment data.
        /// </summary>
        string OpenFormOfRepaintment(string repaynmentJson, string sumRepaid);
        string OpenFormPretenzionProps(string pretenzionInfo);
        string OpenFormCourtProps(string courtInfo);
        string OpenFormExecutiveDocumentsProps(string executiveDocumentsInfo);
        string OpenFormBankroptyInfoProps(string bankruptyInfo);

        string OpenFormSaleProps(string saleInfo);

        void SaveDebtorDebts(string debtorDebtsJson);

        void OpenDocEGRUL(string inn, string ogrn, string name);

        void AddDebitorDebt(string jsonObject);
        void CancelCreate();

        string OpenDebtorDebts(string jsonObject);

        string GetDebitorDebtModel();


        /// <summary>
        /// Image members identify an image by fileName. Adding returns a string, deleting returns a
        /// bool, and the rest return nothing.
        /// </summary>
        string DoAddImage();

        void DoPrintFile(string fileName);

        bool DoDeleteImage(string fileName);

        void SelectItem(string fileName);

        void DeletePreview();

        void OpenFolder(string fileName);

        string GetReceivableAnalyse(string data);

        void OpenAnalyseOnMimelio(string url);

        void OpenPrepareBiddingInstruction();


        string LoadRegions();

        string LoadBiddingStages();

        string ShowRecepientsForm(string recepientsDataJson);

        string ShowFedresursClassForm(string fedresursClassDataJson);

        /// <summary>
        /// These two notifications take no arguments, so the implementation reads any state it
        /// needs on its own side.
        /// </summary>
        void OnTabBiddingPrepareSelect();

        void OnBiddingStageChanged();

        void OpenDordadorRu();
    }
}
