namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// SaveContent takes the form settings as JSON and returns a string result to the page.
    /// </summary>
    public interface IMaintenanceStart
    {
        string GetContent();

        void CloseForm();

        /// <summary>
        /// The save content.
        /// </summary>
        /// <param name="jsonFormSettings">
        /// The jsonFormSettings.
        /// </param>
        string SaveContent(string jsonFormSettings);

        void OpenInstruction();

        string OpenClosingProceduresForm();

        string OpenDeletingProceduresForm();
    }
}
