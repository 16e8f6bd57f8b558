/*
 * Lists asynchronous operations a single-mail properties view can call on its host: loading
 * content and PDF, signature handling, mail deletion and creation, validation dialogs,
 * return-address settings and stepping between mails by index.
 */
using System.Threading.Tasks;

namespace MIRENOR.App.Forms.MailProps
{
    internal interface IExternalMailProps
    {
        Task<string> GetViewContent();
        Task ShowError(string message);
        Task<string> GetPdfUrl();
        Task<bool> GenerateSignature();
        Task ShowMessage(string message);
        Task UpdateMailInfo(string mailInfoJson);
        Task ShowZipStatusMessage();
        Task<bool> ZipIsReady();
        Task<bool> ZipIsReadyNoCurrent();
        Task CloseForm();
        Task ShowWarning(string message);
        Task<string> OpenFormMailAdditionalProps(string mailInfoJSON);
        Task<bool> ShowConfirm(string message);
        Task<bool> DeleteSignature();
        Task<bool> DeleteMail();
        Task<int> GetMailsCount();
        Task<bool> LoadSignatureFromFile();
        Task<bool> LoadPdfFromFile();
        Task<bool> CreateNewFromPdfFile();
        Task<bool> GetValueUseGeneralAddressReturn();
        /// <summary>
        /// Passes the new flag together with the currently entered return address.
        /// </summary>
        Task<bool> SetUseGeneralAddressReturn(bool newUseGeneralAddressReturn, string currentAddressReturn);
        Task OpenMailItemValidationErrorsDialog(string mailInfoJson);
        /// <summary>
        /// Paired with ToNextMail and GetCurrentIndex for index-based navigation.
        /// </summary>
        Task<bool> ToPrevMail();
        Task<bool> ToNextMail();
        Task<int> GetCurrentIndex();
    }
}
