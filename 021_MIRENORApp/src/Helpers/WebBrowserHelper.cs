/*
 * Prepares WebView2 controls for forms and cleans up after them. Each form gets its own cache
 * folder under a common root, and the browser environment is created over that folder with most
 * browser features switched off. On disposal, the browser process must be captured while
 * CoreWebView2 still exists, as FormMailProps.Dispose does. Once that process exits within the
 * timeout, the folder is deleted.
 */
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;

namespace MIRENOR.App.Helpers
{
    /// <summary>
    /// Вспомогательный класс для функциональности АИС РПО в части работы с браузером.
    /// </summary>
    internal class WebBrowserHelper
    {
        public static string GetNewFormCachePath()
        {
            // A fresh GUID per call gives every form its own user data folder, which
            // DeleteWebBrowserCacheDir later removes.
            return Path.Combine(Settings.WebBrowserCacheRoot, System.Guid.NewGuid().ToString());
        }

        /// <summary>
        /// Выполняет функции по инициализации функциональности.
        /// </summary>
        public static async Task InitWebBrowser(WebView2 webBrowser, string cacheDir)
        {
            var options = new CoreWebView2EnvironmentOptions
            {
                // Запрет проверки безопасности для отключения, т.к. проблемы с корректной загрузкой внешних страниц.
                // В принципе, проверка и не нужна, т.к. все страницы подгружаются с локального диска.
                AdditionalBrowserArguments = "--disable-features=msSmartScreenProtection"
            };
            // A null first argument selects the installed WebView2 runtime. A null cacheDir falls
            // back to the shared root, so that folder is not per-form.
            var environment = await CoreWebView2Environment.CreateAsync(null, cacheDir ?? Settings.WebBrowserCacheRoot,
                options);
            // CoreWebView2 is null until this completes, so every setting below relies on awaiting
            // it first.
            await webBrowser.EnsureCoreWebView2Async(environment);
            webBrowser.CoreWebView2.Settings.AreDevToolsEnabled = Settings.WebBrowserDevToolsEnabled;
            // Browser shortcut keys follow the dev-tools flag, so they are switched on and off
            // together with dev tools.
            webBrowser.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = Settings.WebBrowserDevToolsEnabled;
            webBrowser.CoreWebView2.Settings.IsPasswordAutosaveEnabled = false;
            webBrowser.CoreWebView2.Settings.IsGeneralAutofillEnabled = false;
            webBrowser.CoreWebView2.Settings.IsSwipeNavigationEnabled = false;
            webBrowser.CoreWebView2.IsMuted = true;
            webBrowser.CoreWebView2.Settings.AreDefaultContextMenusEnabled = false;
            webBrowser.CoreWebView2.Settings.IsWebMessageEnabled = false;
            webBrowser.CoreWebView2.Settings.IsStatusBarEnabled = false;
            webBrowser.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = false;
            webBrowser.CoreWebView2.Settings.IsZoomControlEnabled = false;
        }

        /// <summary>
        /// Выполняет скрытие кнопки для PDF-файлов.
        /// </summary>
        public static void HidePdfButtons(WebView2 webBrowser)
        {
            // Starting from None, each |= adds one flag, and every flag set in the combined value
            // hides that PDF toolbar button.
            var hiddenPdfToolbarItems = CoreWebView2PdfToolbarItems.None;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.Save;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.Print;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.SaveAs;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.ZoomIn;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.ZoomOut;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.Rotate;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.FitPage;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.PageLayout;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.Bookmarks;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.PageSelector;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.Search;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.FullScreen;
            hiddenPdfToolbarItems |= CoreWebView2PdfToolbarItems.MoreSettings;

            // Must run after InitWebBrowser has finished, because CoreWebView2 is null before
            // then.
            webBrowser.CoreWebView2.Settings.HiddenPdfToolbarItems = hiddenPdfToolbarItems;
        }

        /// <summary>
        /// Returns null when CoreWebView2 was never created, when reading the id throws, or when no
        /// process with that id is found. All exceptions are swallowed.
        /// </summary>
        public static Process GetWebBrowserProcess(WebView2 webBrowser)
        {
            Process webBrowserProcess = null;
            uint processId = 0;
            try
            {
                if(webBrowser.CoreWebView2 != null)
                {
                    processId = webBrowser.CoreWebView2.BrowserProcessId;
                }                
            }
            catch { }
            
            // An id of zero means none was obtained, so no process lookup is attempted.
            if(processId != 0)
            {
                try
                {
                    webBrowserProcess = Process.GetProcessById((int)processId);
                }
                catch { }
            }
            return webBrowserProcess;
        }

        public static void DeleteWebBrowserCacheDir(Process webBrowserProcess, string cacheDir)
        {
            if(webBrowserProcess != null)
            {
                // Waits up to 10000 ms for the browser process to exit, since its files in the
                // folder stay in use until then. If the process is still running or was never
                // found, the folder is left on disk.
                if(webBrowserProcess.WaitForExit(10000))
                {
                    try
                    {
                        if (Directory.Exists(cacheDir))
                        {
                            // Deletes recursively. Any exception is caught, so a failed delete
                            // never propagates out of form disposal.
                            Directory.Delete(cacheDir, true);
                        }
                    }
                    catch { }
                }
            }
        }
    }
}
