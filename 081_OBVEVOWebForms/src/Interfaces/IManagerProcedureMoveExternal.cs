namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Bridge for the procedure move page. Data goes to the page as strings.
    /// </summary>
    public interface IManagerProcedureMoveExternal<T>
    {
        /// <summary>
        /// Получить данные, которые позволяют вычислить текущие даты
        /// </summary>
        string GetContentForForm();

        void OkButton();

        void CloseButton();

        void AlertManProcMoveAgreement();

        void OpenInstructionURL();

        void AlertWarning(string message);

        string GetDatesForUD();

        string GetCourts();
    }
}
