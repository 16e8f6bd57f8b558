using System;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Аргументы события при начале загрузки страницы
    /// </summary>
    public class NavigationStartingEventArgs : EventArgs
    {
        /// <summary>
        /// Указывает, была ли страница была загружена пользователем или приложением
        /// </summary>
        public bool IsUserInitiated { get; private set; }
        /// <summary>
        /// Уникальный идентификатор страницы
        /// </summary>
        public ulong NavigationId { get; private set; }
        /// <summary>
        /// Url страницы
        /// </summary>
        public string Url { get; private set; }
        /// <summary>
        /// Отмена загрузки страницы
        /// </summary>
        /// <remarks>По умолчанию false. Если будет установлено true, то будет отменена загрузка страницы</remarks>
        public bool Cancel { get; set; }

        /// <summary>
        /// Конструктор аргументов события при начале загрузки страницы
        /// </summary>
        /// <param name="isUserInitiated">Указывает, была ли страница была загружена пользователем или приложением</param>
        /// <param name="url">Url страницы</param>
        /// <param name="navId">Уникальный идентификатор страницы</param>
        public NavigationStartingEventArgs(bool isUserInitiated, ulong navId, string url)
        {
            // Only Cancel can be changed by a handler, and the other values are read-only after
            // construction. According to its remarks, setting Cancel to true stops the page load.
            IsUserInitiated = isUserInitiated;
            NavigationId = navId;
            Url = url;
        }
    }
}
