using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Интерфейс для JSON -> WebBrowser (методы JSON вызывает для браузера)
    /// </summary>
    public interface IFedresursMessagePrepareExternal
    {
        #region Документы из KAD

        /// <summary>
        /// Запрашиваем модель (список документов) из KAD - асинхронно, из WebBrowser
        /// </summary>
        string GetCourtDocList();

        #endregion Документы из KAD

        /// <summary>
        /// Получить сообщение (JSON)
        /// </summary>
        string GetMessageData();

        /// <summary>
        /// Открыть документ из KAD
        /// </summary>
        void OpenCourtDocByPath(string path);

        /// <summary>
        /// Открыть дело K
        /// </summary>
        void OpenKadArbitrCase(string courtCaseNumber);

        /// <summary>
        /// Открыть сообщение Федресурса в браузере
        /// </summary>
        void OpenFedresursMessage(string messageNumber);

        /// <summary>
        /// Takes the final message text from the page and hands it to the host for publishing.
        /// </summary>
        void PublishMessageToFedresurs(string messageText);

        /// <summary>
        /// Форма должника
        /// </summary>
        string OpenDebtorForm(string formData);

        /// <summary>
        /// This method and the two below take form data as a string and return the edited result as
        /// a string.
        /// </summary>
        string OpenManagerPropsForm(string formData);

        string OpenManagerProcedurePropsForm(string formData);

        string OpenCourtContactProps(string formData);

        /// <summary>
        /// Closes the form without returning data to the page.
        /// </summary>
        void CloseForm();

        /// <summary>
        /// Shows a yes/no question; true means the user answered yes.
        /// </summary>
        bool YesNo(string message);

        /// <summary>
        /// Открыта ли форма настроек
        /// </summary>
        bool OpenMessageSetting();

        void ShowInfoAboutMessageEditedByUser();

        void OnChangeEditMode();
    }
}
