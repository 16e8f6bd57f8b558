/*
 * Wraps the WinForms WebBrowser as a lazily created singleton that drives an embedded site. The
 * constructor hooks events, sets a session-wide user agent and a script bridge, then loads
 * about:blank. Each Navigating records the last URL other than the local disconnect page, and
 * ShowDisconnectedHtml switches to that page, whose reconnect link goes back to the recorded URL.
 * Each DocumentCompleted stops the shared timer, copies cookies into AnalyticsAPI, raises page
 * events by matching URL substrings and attaches click handlers to elements found by id. The
 * instance and the cookie text are static, so every caller shares them.
 */
using log4net;
using OBVEVO.Analytics.API;
using OBVEVO.Analytics.Forms;
using OBVEVO.Common;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Web;
using System.Windows.Forms;

namespace OBVEVO.Analytics.Forms
{
    public class Browser : WebBrowser
    {
        /// <summary>
        /// Each page event is raised from Browser_DocumentCompleted when the loaded URL contains
        /// the matching path, and only if it has subscribers at that moment.
        /// </summary>
        public event EventHandler IsPersonalPage;
        public event EventHandler IsUserRegistrationPage;
        public event EventHandler IsMainPage;
        public event EventHandler IsUserLoginPage;
        /// <summary>
        /// AddTags attaches each of these to the element with id pau-opendoc-typeN, and only on
        /// pages whose URL contains APIStorageLinks.LinkUrl.
        /// </summary>
        public event HtmlElementEventHandler OnClickOpenExample_1;
        public event HtmlElementEventHandler OnClickOpenExample_2;
        public event HtmlElementEventHandler OnClickOpenExample_3;
        public event HtmlElementEventHandler OnClickOpenExample_4;
        public event HtmlElementEventHandler OnClickOpenExample_5;
        /// <summary>
        /// Raised by LogoutClick; the analytics_logout link is wired only if this already has a
        /// subscriber when the document completes.
        /// </summary>
        public event EventHandler OnLogout;
        private static log4net.ILog log = LogManager.GetLogger(typeof(Browser));
        /// <summary>
        /// Created by the BrowserInstance getter; ResetContent reads this field directly, so the
        /// getter must have run before ResetContent is called.
        /// </summary>
        private static Browser instance = null;
        /// <summary>
        /// Static, so one timer serves every instance; it is stopped on every completed document.
        /// </summary>
        private static System.Timers.Timer timerNavigatingTimer = new System.Timers.Timer();
        /// <summary>
        /// Last URL navigated to that is not the disconnect page; ReconnectClick returns here, and
        /// it stays empty until the first such navigation.
        /// </summary>
        private string errorUrl = string.Empty;
        /// <summary>
        /// Static and shared by every instance; overwritten on each completed document and read
        /// through CookieString.
        /// </summary>
        private static string cookie = string.Empty;
        
        #region Browser Functions

        /// <summary>
        /// Retries until base.Navigate returns without throwing, logging each exception and pumping
        /// pending messages before the next try; if the call keeps throwing, the method does not
        /// return.
        /// </summary>
        public void Navigate(string url)
        {
            while (true)
            {
                try
                {
                    base.Navigate(url);
                    return;
                }
                catch (Exception ex)
                {
                    Browser.log.Error(ex.ToString());
                    Application.DoEvents();
                }
            }
        }
        /// <summary>
        /// Passes OriginalString, so the URL goes out as it was given rather than in normalized
        /// form.
        /// </summary>
        public void Navigate(Uri url)
        {
            Navigate(url.OriginalString);
        }

        /// <summary>
        /// The user agent is set before the first navigation so that about:blank is already
        /// requested with it; loading about:blank gives Document a value straight away.
        /// </summary>
        private Browser()
        {
            ProgressChanged += Browser.Browser_ProgressChanged;
            StatusTextChanged += new EventHandler(BrowserStatusTextChanged);
            DoubleBuffered = true;
            ScriptErrorsSuppressed = true;

            // Removing before adding leaves exactly one subscription.
            DocumentCompleted -= new WebBrowserDocumentCompletedEventHandler(Browser_DocumentCompleted);
            DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(Browser_DocumentCompleted);            

            Navigating -= new WebBrowserNavigatingEventHandler(Browser_Navigating);
            Navigating += new WebBrowserNavigatingEventHandler(Browser_Navigating);            

            SetUserAgent();

            // The WebBrowser exposes this object to page script as window.external.
            ObjectForScripting = new ExternalFunctions(log);
            
            Navigate("about:blank");
        }

        /// <summary>
        /// Sets an option for the whole urlmon session, so it affects every browser in the process;
        /// the string is marshalled as ANSI.
        /// </summary>
        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        static extern int UrlMkSetSessionOption(int dwOption, string pBuffer, int dwBufferLength, int dwReserved);

        /// <summary>
        /// The urlmon option id that selects the user-agent string.
        /// </summary>
        const int URLMON_OPTION_USERAGENT = 0x10000001;

        const int WM_KEYDOWN = 0x0100;
        const int VK_BACK = 0x08;

        /// <summary>
        /// The length passed is the character count, which equals the ANSI byte count as long as
        /// the version text is plain ASCII.
        /// </summary>
        private void SetUserAgent()
        {
             
            string userAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0; PAUAnalytics " + Settings.Instance.PRODUCT_VERSION_FULL + ")";
            UrlMkSetSessionOption(URLMON_OPTION_USERAGENT, userAgent, userAgent.Length, 0);
        }

        /// <summary>
        /// The setter can replace the instance or clear it; after it is set to null, the next get
        /// builds a new browser.
        /// </summary>
        public static Browser BrowserInstance
        {
            get
            {
                return instance ?? (instance = new Browser());
            }
            set
            {
                instance = value;
            }
        }

        public void BrowserStatusTextChanged(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(StatusText))
                Browser.log.Debug("StatusText. " + StatusText);
        }
        
        /// <summary>
        /// Pumping messages on every progress step keeps the surrounding form responsive while a
        /// page loads.
        /// </summary>
        private static void Browser_ProgressChanged(object sender, WebBrowserProgressChangedEventArgs e)
        {
            Application.DoEvents();
        }

        /// <summary>
        /// Returning true marks the key as handled, so it never reaches the control. For example,
        /// Backspace with focus on a DIV is dropped, while in an INPUT, a TEXTAREA or an element
        /// whose isContentEditable is true it passes on; every other message goes to the base
        /// class.
        /// </summary>
        public override bool PreProcessMessage(ref Message msg)
        {
            // Backspace outside of input fields is swallowed so it does not navigate back
            if (msg.Msg == WM_KEYDOWN && msg.WParam == (IntPtr)VK_BACK && Document.ActiveElement != null && Document.ActiveElement.TagName != "INPUT"
                && Document.ActiveElement.TagName != "TEXTAREA"
                && !string.Equals(Document.ActiveElement.GetAttribute("isContentEditable"), "true", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
            return base.PreProcessMessage(ref msg);
        }

        #region DisconnectHtml

        /// <summary>
        /// Skipping the disconnect page keeps errorUrl pointing at the last real page, so
        /// reconnecting cannot land back on the error page.
        /// </summary>
        private void Browser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {            
            if (e.Url.AbsoluteUri.IndexOf("html/Disconnect/disconnect.html", StringComparison.OrdinalIgnoreCase) < 0)
            {
                Browser.log.Debug(e.Url.AbsoluteUri);
                errorUrl = e.Url.AbsoluteUri;
            }
        }

        public void SetErrorNavigate()
        {
            
        }

        /// <summary>
        /// Logs the status and URL, arms the reconnect wiring for the next Navigated, then loads
        /// the local disconnect page.
        /// </summary>
        private void Browser_NavigateError(object sender, ref object url, ref object frame, ref object statusCode, ref bool cancel)
        {
            Browser.log.Info("NavigateError: " + statusCode + " url: " + url);
            SetEventHtmlErrorReconnect();
            Navigate(GetErrorUrl());
        }

        /// <summary>
        /// The handler stays attached, so SetErrorReconnect runs after every later navigation too;
        /// it finds the reconnect element only on pages that contain it.
        /// </summary>
        public void SetEventHtmlErrorReconnect()
        {
            Navigated -= new WebBrowserNavigatedEventHandler(NavigatedErrorDoc);
            Navigated += new WebBrowserNavigatedEventHandler(NavigatedErrorDoc);
        }

        private void NavigatedErrorDoc(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetErrorReconnect();
        }

        public static string GetErrorUrl()
        {
            return new Uri(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "html/Disconnect/disconnect.html"), UriKind.Absolute).ToString();
        }

        public void SetErrorReconnect()
        {
            HtmlDocument doc = Document;
            if (doc != null)
            {
                HtmlElement reconnect = doc.GetElementById("pau-reconnect");
                if (reconnect != null)
                {
                    SafeSetLinkHandler(reconnect, ReconnectClick);
                }
            }
        }

        /// <summary>
        /// Does nothing until Browser_Navigating has recorded at least one URL other than the
        /// disconnect page.
        /// </summary>
        private void ReconnectClick(object sender, HtmlElementEventArgs e)
        {
            if (!string.IsNullOrEmpty(errorUrl))
            {
                Navigate(errorUrl);
            }
        }

        /// <summary>
        /// The match is case-sensitive, so a URL starting with FILE: is not treated as local.
        /// </summary>
        public bool IsLocalFile(string url)
        {
            return url.StartsWith("file:");
        }

        /// <summary>
        /// Does nothing when there is no page yet or the current page is a local file, and the
        /// disconnect page is itself a file: URL. The second test reads BrowserInstance rather than
        /// this, which is the same object when called on the singleton.
        /// </summary>
        public void ShowDisconnectedHtml()
        {
            if (Url != null && !IsLocalFile(Url.OriginalString))
            {
                if (BrowserInstance.Url.ToString().IndexOf("html/Disconnect/disconnect.html", StringComparison.OrdinalIgnoreCase) < 0)
                {
                    BrowserInstance.SetEventHtmlErrorReconnect();

                    BrowserInstance.Navigate(GetErrorUrl());
                }
            }
        }        

        #endregion
        
        /// <summary>
        /// Clears only the text of the current body; the next navigation replaces it anyway.
        /// </summary>
        public static void ResetContent()
        {
            if (instance.Document != null && instance.Document.Body != null)
            {
                instance.Document.Body.InnerText = String.Empty;
            }
        }

        private void Browser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // The cookie is refreshed before any page event is raised, so handlers see the current
            // AnalyticsAPI cookie.
            timerNavigatingTimer.Stop();

            SaveCookie();
            AnalyticsAPI.Instance.Cookie = cookie;

            // These checks are independent, so one URL can raise several events. Here the test is
            // > 0 and not >= 0, which is harmless because a path can't start at index 0 of an
            // absolute URL.
            if (IsPersonalPage != null && Url.OriginalString.IndexOf("/user/personal/") > 0)
            {
                IsPersonalPage(this, EventArgs.Empty);
            }

            if (IsUserRegistrationPage != null && Url.OriginalString.IndexOf("/user/registration/") > 0)
            {
                IsUserRegistrationPage(this, EventArgs.Empty);
            }

            if (IsUserLoginPage != null && Url.OriginalString.IndexOf("/user/login/") > 0)
            {
                IsUserLoginPage(this, EventArgs.Empty);
            }

            if (IsMainPage != null && Url.OriginalString.IndexOf(APIStorageLinks.LinkUrl) >= 0)
            {
                IsMainPage(this, EventArgs.Empty);
            }

            // The links are wired on main pages whether or not IsMainPage has subscribers.
            if (Url.OriginalString.IndexOf(APIStorageLinks.LinkUrl) >= 0)
            {                
                AddTags();
            }

            if (Document != null)
            {
                Document.Focus();
            }
            
            // The logout link is wired only if OnLogout had a subscriber when the page completed;
            // a later subscriber is still raised through LogoutClick.
            if (Document != null && OnLogout != null)
            {
                HtmlElement logoutOption = Document.GetElementById("analytics_logout");
                if (logoutOption != null)
                {
                    SafeSetLinkHandler(logoutOption, LogoutClick);
                }
            }

            if (Document != null)
            {
                SetDisableContextMenu();
            }
        }

        /// <summary>
        /// Each load brings a new Document, so the handler must be attached again after every
        /// completion.
        /// </summary>
        private void SetDisableContextMenu()
        {
            // Подавляем контекстное меню WebBrowser'a            
            Document.ContextMenuShowing -= m_wbeh;
            Document.ContextMenuShowing += m_wbeh;
        }

        private void LogoutClick(object sender, HtmlElementEventArgs e)
        {
            if (OnLogout != null)
            {
                OnLogout(this, EventArgs.Empty);
            }
        }

        #region AddTags

        /// <summary>
        /// Each event field is passed as a value, so the link gets the delegate as it stands at
        /// this moment; handlers added to the event later are not called until the next page load.
        /// </summary>
        private void AddTags()
        {
            HtmlElement linkOpenDoc = Document.GetElementById("pau-opendoc-type1");
            if (linkOpenDoc != null)
            {
                SafeSetLinkHandler(linkOpenDoc, OnClickOpenExample_1);
            }

            linkOpenDoc = Document.GetElementById("pau-opendoc-type2");
            if (linkOpenDoc != null)
            {
                SafeSetLinkHandler(linkOpenDoc, OnClickOpenExample_2);
            }

            linkOpenDoc = Document.GetElementById("pau-opendoc-type3");
            if (linkOpenDoc != null)
            {
                SafeSetLinkHandler(linkOpenDoc, OnClickOpenExample_3);
            }

            linkOpenDoc = Document.GetElementById("pau-opendoc-type4");
            if (linkOpenDoc != null)
            {
                SafeSetLinkHandler(linkOpenDoc, OnClickOpenExample_4);
            }

            linkOpenDoc = Document.GetElementById("pau-opendoc-type5");
            if (linkOpenDoc != null)
            {
                SafeSetLinkHandler(linkOpenDoc, OnClickOpenExample_5);
            }
        }

        #endregion

        #region Work With Cookie

        /// <summary>
        /// size goes in as the buffer capacity and comes back as the size the cookie data needs.
        /// </summary>
        [DllImport("wininet.dll", SetLastError = true)]
        public static extern bool InternetGetCookie(string url, string cookieName, StringBuilder cookieData, ref int size);

        /// <summary>
        /// Reads all cookies for the current URL into a 1024-character buffer, enlarged when the
        /// cookies need more; the static cookie
        /// field is shared by every instance.
        /// </summary>
        public void SaveCookie()
        {
            int size = 1024;

            StringBuilder sb = new StringBuilder(size);
            // Example: with 1024 available and cookies that need 1500, the first call fails and
            // sets size to 1500, and the retry uses a 1500-sized buffer. Any other failure leaves
            // the buffer empty, so cookie becomes an empty string.
            if (!InternetGetCookie(Url.ToString(), null, sb, ref size) && size > sb.Capacity)
            {
                sb = new StringBuilder(size);
                InternetGetCookie(Url.ToString(), null, sb, ref size);
            }
            cookie = sb.ToString();
        }

        /// <summary>
        /// Returns the text last saved by any instance, or an empty string before the first
        /// completed page.
        /// </summary>
        public static string CookieString
        {
            get
            {
                return cookie;
            }
        }
        #endregion

        #endregion

        /// <summary>
        /// Removing first keeps at most one copy of the handler on the element, even when the same
        /// page completes more than once.
        /// </summary>
        public static void SafeSetLinkHandler(HtmlElement link, HtmlElementEventHandler handler)
        {
            link.Click -= handler;
            link.Click += handler;
        }

        /// <summary>
        /// Kept in a field so the same delegate can be removed and added again. Setting ReturnValue
        /// to true lets the menu show, so it appears only over INPUT elements and is blocked
        /// elsewhere, including where no element is under the pointer.
        /// </summary>
        private HtmlElementEventHandler m_wbeh = (d, e) =>
            {
                HtmlDocument oDoc = (HtmlDocument)d;
                HtmlElement element = oDoc.GetElementFromPoint(e.ClientMousePosition);
                if (element != null)
                {
                    e.ReturnValue = element.TagName.Equals("INPUT") ? true : false;
                }
                else
                {
                    e.ReturnValue = false;
                }
            };
        
        /// <summary>
        /// Despite its name, this applies URL encoding, not HTML encoding: "a b&amp;c" becomes
        /// "a+b%26c".
        /// </summary>
        public static string GetInHtmlSpecial(string text)
        {
            return HttpUtility.UrlEncode(text);
        }

        /// <summary>
        /// HtmlDecode and HtmlEncode pass straight to HttpUtility; for example, HtmlEncode turns
        /// "&lt;" into "&amp;lt;".
        /// </summary>
        public static string HtmlDecode(string html)
        {
            return HttpUtility.HtmlDecode(html);
        }

        public static string HtmlEncode(string html)
        {
            return HttpUtility.HtmlEncode(html);
        }
    }
}
