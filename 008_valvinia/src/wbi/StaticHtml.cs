/*
 * Points a WebBrowser at the application's HTML front end and keeps external links out of it.
 * Start sets the scripting object and builds the start URL from Web_root_directory_path: an http
 * root gets clnt.html, while a folder path gets index.html. PrepStaticWebBrowser hooks Navigating
 * and NewWindow so that an http or https URL not beginning with that start URL is opened with
 * Process.Start and cancelled in the control. StaticHtmlSettings turns a form's back colour into a
 * hex colour string.
 */
using System;
using System.IO;

using System.Web;
using System.Web.Script.Serialization;

using System.Windows.Forms;
using System.Diagnostics;

namespace valvinia.wbi
{
    public static class StaticHtmlControl
    {
        /// <summary>
        /// Must be set before Start, because a null value throws at StartsWith.
        /// </summary>
        public static string Web_root_directory_path = null;
        
        public static void Start(WebBrowser webBrowser, string arg, object ObjectForScripting = null)
        {
            if (null != ObjectForScripting)
            {
                webBrowser.ObjectForScripting = ObjectForScripting;
            } // if
            string url = Web_root_directory_path.StartsWith("http") ? (Web_root_directory_path + "/clnt.html?" + arg) : Path.Combine(Web_root_directory_path, "index.html?" + arg);
            // Handlers are attached before Navigate so even the first navigation is checked; the
            // start URL passes because it begins with itself. Each call attaches another pair of
            // handlers.
            PrepStaticWebBrowser(webBrowser, url);
            webBrowser.Navigate(url);
        } // Start


        public static void PrepStaticWebBrowser(WebBrowser webBrowser, string start_html_url)
        {
            // Hides script error dialogs, blocks navigation by dropping files onto the control,
            // and turns off the browser's context menu.
            webBrowser.ScriptErrorsSuppressed = true;
            webBrowser.AllowWebBrowserDrop = false;
            webBrowser.IsWebBrowserContextMenuEnabled = false;

            webBrowser.Navigating += new WebBrowserNavigatingEventHandler
            (
                delegate(object obj, WebBrowserNavigatingEventArgs eventArgs)
                {
                    WebBrowser_Navigating(obj, eventArgs, start_html_url);
                }
            );
            webBrowser.NewWindow += new System.ComponentModel.CancelEventHandler
            (
                delegate(object obj, System.ComponentModel.CancelEventArgs eventArgs)
                {
                    WebBrowser_NewWindow(obj, eventArgs, start_html_url);
                }
            );
        }


        /// <summary>
        /// NewWindow's arguments carry no URL, so the href of the focused element is used instead.
        /// With no href, the new window is not cancelled.
        /// </summary>
        private static void WebBrowser_NewWindow(object sender, System.ComponentModel.CancelEventArgs e, string start_html_url)
        {
            WebBrowser webBrowser = sender as WebBrowser;
            if (null != webBrowser)
            {
                HtmlElement active_element = webBrowser.Document.ActiveElement;
                string url = active_element.GetAttribute("href");
                if (!string.IsNullOrEmpty(url)) // cancel to be opened in flash window
                {
                    Cancel_event_for_opened_url(e, new Uri(url), start_html_url);
                } // if
            } // if 

        } // NewWindow


        private static void WebBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e, string start_html_url)
        {
            Cancel_event_for_opened_url(e, e.Url, start_html_url);
        } // WebBrowser_Navigating


        private static void Cancel_event_for_opened_url
        (
            System.ComponentModel.CancelEventArgs ce
          , Uri uri
          , string start_html_url
        )
        {
            if (null != uri)
            {
                string uri_string = uri.ToString();
                if (uri_string.StartsWith("http://") || uri_string.StartsWith("https://")) // external URL
                {
                    if (!uri_string.StartsWith(start_html_url))
                    {
                        try // open outer browser (OS-dependent)
                        {
                            System.Diagnostics.Process.Start(uri_string);
                            ce.Cancel = true;
                        }
                        catch
                        {
                            // NOP
                        } // try
                    } // if 
                } // if	
            } // if
        } // Cancel_event_for_opened_url

    } // StaticHtmlControl

    public class StaticHtmlSettings
    {
        public string background_color = "#f0f0f0";
        /// <summary>
        /// Alpha is dropped. For example, a back colour of (240, 240, 240) yields "#F0F0F0".
        /// </summary>
        public void FixBackgroundColor(System.Windows.Forms.Form frm)
        {
            var frm_color = frm.BackColor;
            background_color = String.Format("#{0:X2}{1:X2}{2:X2}", frm_color.R, frm_color.G, frm_color.B);
        } // FixBackgroundColor
    } // StaticHtmlSettings


} // namespace valvinia.wbi
