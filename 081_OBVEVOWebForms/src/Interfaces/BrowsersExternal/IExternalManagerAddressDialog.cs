namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Этот интерфейс отвечает за адресное окно
    /// </summary>
    public interface IExternalManagerAddressDialog
    {
        /// <summary>
        /// OKCloseForm passes a result string; CloseForm closes without one.
        /// </summary>
        string GetViewName();

        string GetViewContent();

        void OKCloseForm(string okResult);

        void CloseForm();
    }
}
