using System;
using System.IO;

namespace MIRENOR.API
{
    /// <summary>
    /// Настройки WebBrowser (WebView2 / Хром)
    /// </summary>
    public static class WebBrowserSettings
    {
        /// <summary>
        /// Runs once, before the first member access; a caller may overwrite either property, but
        /// only before the form creates its WebView2 environment.
        /// </summary>
        static WebBrowserSettings()
        {
            // Resolved per Windows user under roaming AppData, so each user gets a separate
            // WebView2 profile and cache.
            UserCacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\MIRENOR\WebViewCache\");
            // Off by default; the form also ties browser accelerator keys to this flag, so
            // enabling it brings back F12 and similar shortcuts.
            WebBrowserDevToolsEnabled = false;
        }

        /// <summary>
        /// Путь к кэш-папке WebView2 пользователя
        /// "C:\\Users\\ИмяПользователя\\AppData\\Roaming\\EvvoTo\\MIRENOR\\WebViewCache\\"
        /// </summary>
        public static string UserCacheFolder { get; set; }

        /// <summary>
        /// Включение/выключения отладочных возможностей (правая кнопка мыши, кнопка F12, контекстное меню)
        /// </summary>
        public static bool WebBrowserDevToolsEnabled { get; set; }
    }
}
