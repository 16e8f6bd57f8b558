using System.Runtime.InteropServices;
using System.Threading.Tasks;

namespace GARTARO.CreditorRegistry.ExternalInterfaces
{
    /// <summary>
    /// Интерфейс представления для формы "Редактирование данных заявления о признании долга"
    /// </summary>
    [ComVisible(true)]
    internal interface IStatementPropsView
    {
        /// <summary>
        /// Получить js подготовленный и сериализованный объект CreditorStatementInfo, содержащий в себе данные о заявлении
        /// </summary>
        Task<string> GetViewContent();

        /// <summary>
        /// Получить процедуры, подходящие под запрос
        /// </summary>
        /// <param name="query">Строка запроса к процедурам</param>
        Task<string> GetProcedures(string query);
        /// <summary>
        /// Сохранить заявление
        /// </summary>
        /// <param name="statementJson">json, содержащий объект CreditorStatementInfo</param>
        Task<bool> Save(string statementJson);

        /// <summary>
        /// Сохранить и создать новое заявление
        /// </summary>
        Task<string> SaveAndCreateNew(string statementJson);

        /// <summary>
        /// Закрыть форму
        /// </summary>
        Task CloseForm();

        /// <summary>
        /// Показать MessageBox с информацией
        /// </summary>
        /// <param name="messageText">Текст сообщения</param>
        Task ShowInfo(string messageText);

        /// <summary>
        /// Показать MessageBox с предупреждением
        /// </summary>
        /// <param name="messageText">Текст сообщения</param>
        Task ShowWarning(string messageText);

        /// <summary>
        /// Показать MessageBOx с ошибкой
        /// </summary>
        /// <param name="messageText">Текст сообщения</param>
        Task ShowError(string messageText);

        /// <summary>
        /// Открыть форму "Свойства отзыва признания долга"
        /// </summary>
        /// <param name="statementJson">json с информацией о заявлении</param>
        /// <returns>При закрытии формы возвращает json модели сериализованной в строку с данными о свойствах отзыва заявления</returns>
        Task<string> OpenFormRevocationMark(string statementJson);

        /// <summary>
        /// Открыть форму "Свойства документа, направленного в ЕФРСБ"
        /// </summary>
        /// <param name="statementJson">json с информацией о заявлении</param>
        Task<string> OpenEfrsbDemandProps(string statementJson);

        /// <summary>
        /// Получить информацию о сообщении(описании документа), направленного в ЕФРСБ
        /// </summary>
        /// <param name="statementIdStr">Идентификатор заявления о признании долга</param>
        Task<string> GetEfrsbMessageInfo(string statementIdStr);
    }
}
