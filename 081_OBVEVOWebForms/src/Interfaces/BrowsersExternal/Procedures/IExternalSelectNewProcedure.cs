/*
 * Declares procedure selection calls: a search, three ways to close the form, settings, two store
 * loads with matching cancels, and a procedure query.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalSelectNewProcedure
    {
        string SelectAsyncNewProcedure(string jsonString);

        bool IsEnterprise();

        /// <summary>
        /// Confirm, cancel and skip each close the form through a separate member, so the
        /// implementation can tell them apart.
        /// </summary>
        void OkCloseForm();

        void CancelCloseForm();

        void SkipCloseForm();

        void GoStandartProcedureForm();

        string GetFormSettings();

        void SaveProcedureLoadSettings(string settingsJSON);

        /// <summary>
        /// Both loads return a string, and each has its own cancel member.
        /// </summary>
        string LoadFromDatamartToStoreAsync();

        string LoadFromElrolorToStoreAsync();

        /// <summary>
        /// Cancels the load started by LoadFromDatamartToStoreAsync; CancelElrolorLoad cancels the
        /// Elrolor load.
        /// </summary>
        void CancelDatamartLoad();

        void CancelElrolorLoad();

        string GetProceduresAsync(string queryJSON);

        void OpenDatamartConsentsUrl();
    }
}
