/*
 * Lists asynchronous operations a mail list view can call on its host, covering paging, property
 * dialogs, categories, deletion, signing, zip archive handling, user prompts and statistics
 * reports. Data crosses the boundary as strings, mostly JSON, and as integer indexes or
 * identifiers.
 */
using System.Threading.Tasks;

namespace MIRENOR.App.Forms.MailList
{
    internal interface IExternalMailList
    {
        Task<string> GetFormSettings();
        Task ShowError(string message);
        /// <summary>
        /// Pages by starting offset and item count, returning the page as a string.
        /// </summary>
        Task<string> GetMailList(int offset, int count);
        Task OpenMailProps(int mailId);
        Task OpenMailPropsLast();
        Task ShowMessage(string message);
        Task OpenMailItemValidationErrorsDialog(int index, string mailInfoJson);
        Task ShowZipStatusDialog();
        Task<string> SaveAndValidateZip();
        Task<string> SelectZip();
        Task<int> SelectPdfAndAddMails();
        Task<bool> SetMailCategory(string selectedMailsJson, int mailCategory);
        Task<int?> GetMassMailCategory();
        /// <summary>
        /// Takes the indexes serialized in one string.
        /// </summary>
        Task<bool> DeleteMails(string indexesJson);
        Task ShowWarning(string warningMessage);
        Task<bool> ShowConfirm(string confirmMessage);
        Task Reset();
        Task CloseForm();
        Task<bool> SignMails(string mailIndexesJson);
        Task<string> SaveZip();
        Task<bool> ExtractZip(string filepath);
        Task ValidateZip();
        Task<bool> IsValid();
        Task<bool> ShowConfirmSaveWithoutValidation();
        Task OpenMIRENORGuide();
        Task SendCreateNewToRams();
        Task SendOpenArchiveToRams();
        Task SendAddDocumentToRams();
    }
}
