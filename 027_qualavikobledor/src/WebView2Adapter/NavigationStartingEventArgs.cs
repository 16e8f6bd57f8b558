using System;


namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Аргументы события, появляющегося при начале загрузки нового содержания в WebView2.
    /// </summary>
    public class NavigationStartingEventArgs : EventArgs
    {
        /// <summary>
        /// A handler sets this to true to stop the navigation; it is the only writable member of
        /// these arguments.
        /// </summary>
        public bool Cancel { get; set; }
        /// <summary>
        /// Была ли начата навигация пользователем.
        /// </summary>
        public bool IsUserInitiated { get; private set; }
        /// <summary>
        /// Идентификатор навигации.
        /// </summary>
        public ulong NavigationId { get; private set; }
        /// <summary>
        /// Url-целевой адрес навигации.
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="isUserInitiated">Была ли начата навигация пользователем</param>
        /// <param name="navId">Идентификатор навигации.</param>
        /// <param name="url">Url-целевой адрес навигации.</param>
        public NavigationStartingEventArgs(bool isUserInitiated, UInt64 navId, string url)
        {
            // Identity, origin and target are read-only after construction so handlers cannot
            // alter what is reported.
            IsUserInitiated = isUserInitiated;
            NavigationId = navId;
            Url = url;
        }
    }
}
