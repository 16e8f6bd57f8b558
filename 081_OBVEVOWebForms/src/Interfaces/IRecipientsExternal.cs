using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// CancelForm and OkForm end the dialog; only OkForm carries the selection back.
    /// </summary>
    public interface IRecipientsExternal
    {
        string GetSearchOptions();

        string OpenContactForm();

        string OpenContactProps(string contact_id);

        /// <summary>
        /// Модель списка должников
        /// </summary>
        string GetContentModel();

        /// <summary>
        /// Модель списка ответственных лиц
        /// </summary>
        string GetRecipientList();

        void CancelForm();

        void OkForm(string recipients);

        string GetKO(string debtor);
    }
}
