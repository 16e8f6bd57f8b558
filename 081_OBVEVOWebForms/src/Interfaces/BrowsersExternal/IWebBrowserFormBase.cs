namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    public interface IWebBrowserFormBase
    {
        void CloseForm();

        /// <summary>
        /// paramsList accepts any number of extra values after the screen name.
        /// </summary>
        void SendScreenToGoogleAnalitycs(string screenName, params object[] paramsList);

        /// <summary>
        /// Получить токен текущей сессии для запросов к api арбитра и фед ресурса
        /// </summary>
        string GetToken();

        string GetVersion();

        /// <summary>
        /// Возвращает адрес электронной почты для обратной связи с техподдержкой
        /// </summary>
        string GetSupportEmail();

        string GetInfoEmail();
    }
}
