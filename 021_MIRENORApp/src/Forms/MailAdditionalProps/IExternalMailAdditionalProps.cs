/*
 * Lists asynchronous operations a mail additional-properties view can call: fetch content, save
 * JSON changes, close, and report warnings or errors.
 */
using System.Threading.Tasks;

namespace MIRENOR.App.Forms.MailAdditionalProps
{
    internal interface IExternalMailAdditionalProps
    {
        Task<string> GetViewContent();

        Task<bool> SaveChanges(string mailInfoJson);
        
        // закрыть форму
        Task CloseForm();

        // предупреждение
        Task ShowWarning(string message);

        // сообщение об ошибке
        Task ShowError(string message);

    }
}
