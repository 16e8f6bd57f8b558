using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Sends one user action to analytics as category, event and label strings.
    /// </summary>
    public interface IGoogleAnalyticsExternal
    {
        /// <summary>
        /// Отправить данные действия пользователя
        /// </summary>
        /// <param name="categoryName">Имя категории</param>
        /// <param name="eventName">Имя события</param>
        /// <param name="labelName">Метка</param>
        void SendAction(string categoryName, string eventName, string labelName);
    }
}
