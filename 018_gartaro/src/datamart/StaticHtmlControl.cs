/*
 * Hosts a WinForms WebBrowser that shows a local index.html under a shared root folder, with a
 * caller's argument as its query string, and hands http and https links to the system's default
 * handler. Start sets up the control, hooks the Navigating and NewWindow events and navigates.
 * Both handlers pass the target URL to safe_to_uri, which cancels the in-control navigation only
 * when the external launch succeeds. StaticHtmlSettings holds a background colour that can be
 * taken from a form.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;



namespace gartaro.datamart
{
    public class StaticHtmlSettings
    {

        public string background_color = "#f0f0f0";


        public void FixBackgroundColor(Form frm)
        {
            // Builds #RRGGBB in hex from the form colour and drops alpha; for example R=240,
            // G=240, B=240 gives "#F0F0F0".
            background_color = string.Format("#{0:X2}{1:X2}{2:X2}", frm.BackColor.R, frm.BackColor.G, frm.BackColor.B);
        }
    }


    /// <summary>
    /// Менеджер для WebBrowser контрола.
    /// В контролах статических классификаций использует статический html и скрипты.
    /// </summary>
    public static class StaticHtmlControl
    {

        /// <summary>
        /// Start combines this with the page name, so it has to be set before Start is called.
        /// </summary>
        public static string Web_root_directory_path;


        public static void Start(WebBrowser webBrowser, string arg, object ObjectForScripting = null)
        {
            webBrowser.ScriptErrorsSuppressed = true;
            webBrowser.AllowWebBrowserDrop = false;
            webBrowser.IsWebBrowserContextMenuEnabled = false;
            webBrowser.Navigating += webBrowser_Navigating;
            webBrowser.NewWindow += webBrowser_NewWindow;
            if (null != ObjectForScripting)
            {
                webBrowser.ObjectForScripting = ObjectForScripting;
            }
            // For example, root C:\web and arg "mode=1" give the path C:\web\index.html?mode=1.
            webBrowser.Navigate(Path.Combine(Web_root_directory_path, "index.html?" + arg));
        }


        static void webBrowser_NewWindow(object sender, CancelEventArgs e)
        {
            // для перехвата захода по target="_blank"
            WebBrowser wb = (sender as WebBrowser);
            if (null != wb)
            {
                // The event carries no URL, so the href is read from the focused element; an empty
                // href leaves the new window uncancelled.
                string href = wb.Document.ActiveElement.GetAttribute("href");
                if (!string.IsNullOrEmpty(href))
                {
                    safe_to_uri(e, new Uri(href));
                }
            }
        }


        static void webBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            safe_to_uri(e, e.Url);
        }


        static void safe_to_uri(CancelEventArgs e, Uri uri)
        {
            if (null != uri)
            {
                string url = uri.ToString();
                // The local file URLs used by the page, such as the initial index.html, don't
                // match here and stay in the control.
                if (url.StartsWith(@"http://") || url.StartsWith(@"https://"))
                {
                    try
                    {
                        Process.Start(url);
                        // Cancel is set only after Process.Start returns; if the launch throws,
                        // the empty catch lets the browser navigate by itself.
                        e.Cancel = true;
                    }
                    catch { }
                }
            }
        }
    }
}
