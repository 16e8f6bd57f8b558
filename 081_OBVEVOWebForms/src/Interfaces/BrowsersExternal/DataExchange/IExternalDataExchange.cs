/*
 * Declares the contract for a data exchange settings page. It covers support and site links, a
 * procedure list read whole or by page, offer acceptance data, saving one or all procedures,
 * starting the transfer, calendar attachment, background tasks, logs, scheduler options, a sync
 * path and license flags.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.DataExchange
{
    public interface IExternalDataExchange
    {
        bool GetSupportIsActive();
        string OpenSite(string urlText);
        void ShowActivateSupportForm();
        void MailToSupport();

        void CloseDataExchangeForm();

        string GetProceduresList();

        /// <summary>
        /// The page index arrives as a string, while GetDatamartProceduresCount returns an int, so
        /// callers convert between the two.
        /// </summary>
        string GetProceduresByPage(string pageIndex);

        int GetDatamartProceduresCount();

        string GetManagerAcceptOffertsData();

        /// <summary>
        /// This saves the whole set in one call; SaveDataExchangeProcedure below saves a single
        /// entry.
        /// </summary>
        void SaveAllDataExchangeProcedures(string proceduresJson);

        void SaveDataExchangeProcedure(string procedureJson);

        void SaveManagerAcceptOffertsData(string offertsjson);

        void StartTransferData();
        /// <summary>
        /// The check returns a bool so the page can decide whether to call AttachToGoogleCalendar.
        /// </summary>
        bool CheckGoogleCalendarAttach();
        void AttachToGoogleCalendar();

        void OpenBackgroundTasksForm();

        void OpenBackgroundDataInstruction();

        string GetDataExchangeUserOptions();

        void SaveDataExchangeUserOptions(string dataExchangeOptions);

        string GetManagerInfoForGalteNorRegister();
        string GetDataExchangeLogs();
        void OpenFile(string filepath);

        string GetSchedullerOptions();
        void SaveSchedullerOptions(string optionsString);

        /// <summary>
        /// Unlike the Is and Has members that return bool, this one returns a string.
        /// </summary>
        string IsDataTransferWorking();

        bool GetIsTrial();

        /// <summary>
        /// The dialog takes the current path and returns a string, and ValidatePath returns a bool
        /// for a path.
        /// </summary>
        string OpenFolderDialog(string path);

        bool ValidatePath(string path);
        void OnSaveSyncPhotoPath();

        void OnSaveBackgroundSettings();

        void OpenSupportLink(string articleId);
        void OnSendKmForBiddingChecked();

        bool HasMimelioSubscription();

        void OpenDordadorWithLoginPopup();

        void OpenMimelioSubscribeInstruction();

        void OnGaltenorTabEnterFirstTime();

        bool IsOneDebtorLicense();

        bool IsLite();
    }
}
