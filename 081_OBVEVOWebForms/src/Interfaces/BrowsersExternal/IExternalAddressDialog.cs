namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Интерфейс экспортирующий функции для управления формой веб-диалога "Адрес"
    /// </summary>
    public interface IExternalAddressDialog 
    {
        /// <summary>
        /// Members called by page script through window.external.
        /// </summary>
        string GetViewName();
        string GetViewContent();
        void OKCloseForm(string okResult);
        void CloseForm();
    }
}
