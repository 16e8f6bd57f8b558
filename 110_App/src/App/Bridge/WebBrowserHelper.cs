/*
 * Opens local HTML files in a WinForms WebBrowser and hands links with matching prefixes to the
 * system shell instead of the embedded browser. NavigateLocal configures the control, wires two
 * static handlers and navigates, and both handlers end in OpenExternally.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using gartaro.datamart;
using App.Resources;

namespace App.Bridge
{
    public static class WebBrowserHelper
    {
        /// <summary>
        /// Путь к html формам
        /// </summary>
        public static string baseDirectory;

        public static void NavigateLocal(WebBrowser browser, String fileName, Object scriptObject = null)
        {
            browser.ScriptErrorsSuppressed = true;
            browser.AllowWebBrowserDrop = false;
            browser.IsWebBrowserContextMenuEnabled = false;
            // Handlers are attached on each call, so calling this twice on one browser runs them
            // twice per event.
            browser.Navigating += OnNavigating;
            browser.NewWindow += OnNewWindow;
            if (scriptObject != null)
                browser.ObjectForScripting = scriptObject;
            // baseDirectory must be set beforehand, because Path.Combine throws on a null path.
            browser.Navigate(Path.Combine(baseDirectory, StringTable.beQ() + fileName));
        }

        private static void OnNewWindow(Object sender, CancelEventArgs e)
        {
            WebBrowser browser = sender as WebBrowser;
            if (browser != null)
            {
                // For a new window, the target address is read from an attribute of the focused
                // element, not taken from the event.
                String target = browser.Document.ActiveElement.GetAttribute(StringTable.beq());
                if (!String.IsNullOrEmpty(target))
                    OpenExternally(e, new Uri(target));
            }
        }
        private static void OnNavigating(Object sender, WebBrowserNavigatingEventArgs e)
        {
            OpenExternally(e, e.Url);
        }
        private static void OpenExternally(CancelEventArgs e, Uri uri)
        {
            if (null != uri)
            {
                String address = uri.ToString();
                if (address.StartsWith(StringTable.beR()) || address.StartsWith(StringTable.ber()))
                {
                    try
                    {
                        // Cancel is set only after the shell start succeeds; if the start throws,
                        // the exception is swallowed and navigation continues inside the control.
                        Process.Start(address);
                        e.Cancel = true;
                    }
                    catch { }
                }
            }
        }
    }
}
