/*
 * Reports whether a WebView2 runtime is installed by asking for the available browser version
 * string. Any exception from that lookup is treated as the runtime being absent.
 */
using Microsoft.Web.WebView2.Core;
using System;

namespace valvinia.evrono.Forms
{
    /// <summary>
    /// Проверка наличия WebView2 Runtime.
    /// </summary>
    public static class WebView2RuntimeChecker
    {
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(WebView2RuntimeChecker));

        /// <summary>
        /// Runs synchronously and returns true once a version string is obtained. Any exception is
        /// logged and yields false.
        /// </summary>
        public static bool CheckRuntimeAvailableAsync()
        {
            try
            {
                string version = CoreWebView2Environment.GetAvailableBrowserVersionString(null, null);
                _log.Info("WebView2 Runtime доступен: " + version);
                return true;
            }
            catch (Exception ex)
            {
                _log.Warn("WebView2 Runtime не найден", ex);
                return false;
            }
        }

        /// <summary>
        /// Returns a display line with the version, or a fixed "unavailable" text when the lookup
        /// throws, so callers always receive text.
        /// </summary>
        public static string GetRuntimeInfoAsync()
        {
            try
            {
                string version = CoreWebView2Environment.GetAvailableBrowserVersionString(null, null);
                return "WebView2 Runtime: " + version;
            }
            catch (Exception ex)
            {
                _log.Warn("Не удалось получить информацию о WebView2 Runtime", ex);
                return "WebView2 Runtime: информация недоступна";
            }
        }
    }
}
