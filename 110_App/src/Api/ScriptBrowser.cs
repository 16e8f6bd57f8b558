/*
 * Hosts one shared WebBrowser control that loads pages, signals which kind of page finished
 * loading through events, and attaches click handlers to known document elements so that page
 * script can signal the host by clicking them. Navigation starts in the private constructor. Each
 * completed document refreshes a static cookie string, hands it to the analytics client, raises
 * the matching page events, rewires element clicks and restricts the context menu. Navigating
 * remembers the last address that does not contain the local page's file name. After a return to
 * the local start page, a Navigated handler wires an element whose click goes back to that
 * address.
 */
using log4net;
using System;
using System.Diagnostics;

using System.Runtime.InteropServices;
using System.Text;
using System.Web;
using System.Windows.Forms;
using AmaCore;
using App.Resources;
using Contacts;

namespace Api
{
  public class ScriptBrowser : WebBrowser
  {
    static readonly ILog log = LogManager.GetLogger(typeof(ScriptBrowser));
    /// <summary>
    /// Each page event is raised from the DocumentCompleted handler when the current URL contains
    /// its marker, so more than one can fire for the same load.
    /// </summary>
    public event EventHandler FirstPageLoaded;
    public event EventHandler SecondPageLoaded;
    public event EventHandler ThirdPageLoaded;
    public event EventHandler FourthPageLoaded;

    /// <summary>
    /// setEventHandlers attaches these to fixed element ids, using the delegate each event holds at
    /// that moment, so subscribers added later take effect only after the next completed document.
    /// </summary>
    public event HtmlElementEventHandler FirstElementClick;
    public event HtmlElementEventHandler SecondElementClick;
    public event HtmlElementEventHandler ThirdElementClick;
    public event HtmlElementEventHandler FourthElementClick;
    public event HtmlElementEventHandler FifthElementClick;

    /// <summary>
    /// Raised by a click on the StatusMessageChangedId element, which is wired only if this event
    /// already had subscribers when the document completed.
    /// </summary>
    public event EventHandler ActionRequested;

    [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
    static extern int UrlMkSetSessionOption(int dwOption, string pBuffer, int dwBufferLength, int dwReserved);

    [DllImport("wininet.dll", SetLastError = true)]
    public static extern bool InternetGetCookie(string url, string cookieName, StringBuilder cookieData, ref int size);

    private static ScriptBrowser _instance = null;
    public static ScriptBrowser Instance
    {
      get
      {
        // The first read creates the control, and that also starts navigation to the start URL.
        // The setter replaces the shared instance that ClearDocumentBody reads directly.
        return _instance ?? (_instance = new ScriptBrowser());
      }
      set
      {
        _instance = value;
      }
    }

    /// <summary>
    /// Shared by all instances and stopped on every completed document; nothing in this class
    /// starts it.
    /// </summary>
    static System.Timers.Timer timer = new System.Timers.Timer();

    /// <summary>
    /// Last navigated address that does not contain the local page's file name;
    /// locationChanged_ElementEventHandler navigates back to it.
    /// </summary>
    string docLocation = string.Empty;

    /// <summary>
    /// Shows the context menu only over an element whose tag equals InputTagName; any other
    /// element, or no element under the mouse, sets ReturnValue to false and cancels the menu.
    /// </summary>
    HtmlElementEventHandler _handler = delegate (object sender, HtmlElementEventArgs e)
    {
      HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(e.ClientMousePosition);
      if (element != null)
      {
        e.ReturnValue = element.TagName.Equals(StringTable.InputTagName());
        return;
      }
      e.ReturnValue = false;
    };

    /// <summary>
    /// Navigation failures are logged, pending messages are pumped, and the navigation is then
    /// tried once more. A second failure is logged and not retried.
    /// </summary>
    public void NavigateWithRetry(string url)
    {
      try
      {
        Navigate(url);
      }
      catch (Exception ex)
      {
        log.Error(ex.ToString());
        System.Windows.Forms.Application.DoEvents();
        try
        {
          Navigate(url);
        }
        catch (Exception retryEx)
        {
          log.Error(retryEx.ToString());
        }
      }
    }

    public void NavigateToUri(Uri uri)
    {
      NavigateWithRetry(uri.OriginalString);
    }

    public void LogStatusText(object sender, EventArgs e)
    {
      if (!string.IsNullOrEmpty(StatusText))
      {
        log.Debug(StringTable.StatusTextPrefix() + StatusText);
      }
    }

    private ScriptBrowser()
    {

      // Pumps the message queue on each progress report, so other window messages are handled
      // while a page loads.
      ProgressChanged += delegate (object s, WebBrowserProgressChangedEventArgs e)
      {
        System.Windows.Forms.Application.DoEvents();
      };
      this.StatusTextChanged += new EventHandler(this.LogStatusText);

      DoubleBuffered = true;
      ScriptErrorsSuppressed = true;
      DocumentCompleted -= wbrwsrWeb_DocumentCompleted;
      DocumentCompleted += wbrwsrWeb_DocumentCompleted;
      Navigating -= ScriptBrowser_Navigating;
      Navigating += ScriptBrowser_Navigating;
      // Runs before the first navigation below, so the start URL is requested after the session
      // option is set.
      SetUserAgent();
      // Page script can call into this object through window.external.
      ObjectForScripting = new LogForwarder(log);
      NavigateWithRetry(StringTable.StartUrl());
    }

    void SetUserAgent()
    {
      var b = StringTable.BrowserName() + AppConfig.Instance().FullVersion + StringTable.AddUserAgent();
      // The string is marshaled as ANSI, and its character count is passed as the buffer length.
      UrlMkSetSessionOption(URLMON_SESSION_CONTEXT, b, b.Length, URLMON_SESSION_CONTEXT_OPTIONS);
    }

    // https://msdn.microsoft.com/en-us/library/ms537189(v=vs.85).aspx
    private const int URLMON_SESSION_CONTEXT = 268435457;
    private const int URLMON_SESSION_CONTEXT_OPTIONS = 0;

    public override bool PreProcessMessage(ref System.Windows.Forms.Message m)
    {
      // Returning true consumes a Backspace key-down unless the focused element's tag equals
      // InputTagName; with no active element, the message reaches the base control.
      if (m.Msg == 0x100 && (int)m.WParam == 0x08)
      {  // Если это нажата клавиша Backspace
        if ((Document.ActiveElement != null) && (Document.ActiveElement.TagName != StringTable.InputTagName()))
        {
          return true;
        }
      }
      return base.PreProcessMessage(ref m);
    }

    private void ScriptBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
    {
      // Navigations to the local page are skipped, so docLocation keeps the last address outside
      // it.
      if (e.Url.AbsoluteUri.IndexOf(StringTable.HtmlFile(), StringComparison.OrdinalIgnoreCase) < 0)
      {
        log.Debug(e.Url.AbsoluteUri);
        docLocation = e.Url.AbsoluteUri;
      }
    }

    /// <summary>
    /// Hides WebBrowser.Refresh with an empty body: calls through a ScriptBrowser reference do
    /// nothing, while calls through a WebBrowser reference still reach the base method.
    /// </summary>
    public new void Refresh()
    {
    }

    void OnNavigateError(object pDisp, ref object url, ref object frame, ref object statusCode, ref bool cancel)
    {
      log.Info(StringTable.NavigateErrorPrefix() + statusCode?.ToString() + StringTable.NavigateErrorUrlSeparator() + url?.ToString());
      SubscribeNavigated();
      NavigateWithRetry(GetStartPageUri());
    }

    /// <summary>
    /// Removing before adding keeps at most one wbrsrFail_Navigated subscription however often this
    /// is called.
    /// </summary>
    public void SubscribeNavigated()
    {
      Navigated -= wbrsrFail_Navigated;
      Navigated += wbrsrFail_Navigated;
    }

    void wbrsrFail_Navigated(object sender, WebBrowserNavigatedEventArgs e)
    {
      WireLinkElement();
    }

    public static string GetStartPageUri()
    {
      return new Uri(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), StringTable.HtmlFile()), UriKind.Absolute).ToString();
    }

    public void WireLinkElement()
    {
      HtmlDocument doc = Document;
      if (doc != null)
      {
        // Does nothing when there is no document or the page has no element with this id.
        HtmlElement domElem = doc.GetElementById(StringTable.LocationChangedId());
        if (domElem != null)
        {
          WireElementClick(domElem, locationChanged_ElementEventHandler);
        }
      }
    }

    void locationChanged_ElementEventHandler(object sender, HtmlElementEventArgs e)
    {
      // With no recorded address yet, the click is ignored.
      if (!string.IsNullOrEmpty(docLocation))
      {
        NavigateWithRetry(docLocation);
      }
    }

    public bool IsSpecialUrl(string url)
    {
      return url.StartsWith(StringTable.SpecialUrlPrefix());
    }

    public void NavigateIfForeign()
    {
      if (Url != null)
      {
        // Only a URL that is neither special nor the local page triggers a return to the start
        // page, with the Navigated handler subscribed first so the return link gets wired once it
        // loads.
        if (!IsSpecialUrl(Url.OriginalString) && ScriptBrowser.Instance.Url.ToString().IndexOf(StringTable.HtmlFile(), StringComparison.OrdinalIgnoreCase) < 0)
        {
          ScriptBrowser.Instance.SubscribeNavigated();
          ScriptBrowser.Instance.NavigateWithRetry(GetStartPageUri());
        }
      }
    }

    /// <summary>
    /// Works on the existing shared field and does not create the control through Instance.
    /// </summary>
    public static void ClearDocumentBody()
    {
      if (_instance.Document != null)
      {
        if (_instance.Document.Body != null)
        {
          _instance.Document.Body.InnerText = string.Empty;
        }
      }
    }

    void wbrwsrWeb_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
    {
      // Cookies are read before the analytics update, so the client receives the cookies of the
      // page that just completed.
      timer.Stop();
      RefreshCookieCache();

      AnalyticsClient.GetClient().UpdateSessionCookie(cookieHelper);

      if (FirstPageLoaded != null)
      {
        // IndexOf must be above zero, so a marker at the very start of the URL does not count; the
        // BaseUrl checks below accept position zero.
        if (this.Url.OriginalString.IndexOf(StringTable.LoadedPageMarker()) > 0)
        {
          FirstPageLoaded(this, EventArgs.Empty);
        }
      }

      if (SecondPageLoaded != null)
      {
        if (this.Url.OriginalString.IndexOf(StringTable.DefaultDocumentName()) > 0)
        {
          SecondPageLoaded(this, EventArgs.Empty);
        }
      }

      if (FourthPageLoaded != null)
      {
        if (this.Url.OriginalString.IndexOf(StringTable.LoginPageMarker()) > 0)
        {
          FourthPageLoaded(this, EventArgs.Empty);
        }
      }

      // Runs after the fourth event, so for a URL matching both, FourthPageLoaded fires first.
      if (ThirdPageLoaded != null)
      {
        if (this.Url.OriginalString.IndexOf(ApiRoutes.BaseUrl) >= 0)
        {
          ThirdPageLoaded(this, EventArgs.Empty);
        }
      }

      // Element click handlers are attached only on pages whose URL contains BaseUrl.
      if (this.Url.OriginalString.IndexOf(ApiRoutes.BaseUrl) >= 0)
      {
        setEventHandlers();
      }

      if (Document != null)
      {
        Document.Focus();
      }

      if (Document != null && ActionRequested != null)
      {
        HtmlElement t = Document.GetElementById(StringTable.StatusMessageChangedId());
        if (t != null)
        {
          WireElementClick(t, new HtmlElementEventHandler(OnActionElementClick));
        }
      }

      if (Document != null)
      {
        SetDownload();
      }
    }

    void SetDownload()
    {
      // Removing before adding keeps one subscription when the same document completes again.
      Document.ContextMenuShowing -= _handler;
      Document.ContextMenuShowing += _handler;
    }

    void OnActionElementClick(object sender, HtmlElementEventArgs e)
    {
      if (ActionRequested != null)
      {
        ActionRequested(this, EventArgs.Empty);
      }
    }

    void setEventHandlers()
    {
      // A missing element is skipped, and an event with no subscribers passes null, which adds no
      // handler.
      HtmlElement t = Document.GetElementById(StringTable.QueryErrorsId());
      if (t != null)
      {
        WireElementClick(t, FirstElementClick);
      }
      HtmlElement tWas = Document.GetElementById(StringTable.WasChangedId());
      if (tWas != null)
      {
        WireElementClick(tWas, SecondElementClick);
      }
      HtmlElement t2 = Document.GetElementById(StringTable.BlockChangedId());
      if (t2 != null)
      {
        WireElementClick(t2, ThirdElementClick);
      }
      HtmlElement t3 = Document.GetElementById(StringTable.DateChangedId());
      if (t3 != null)
      {
        WireElementClick(t3, FourthElementClick);
      }
      HtmlElement t4 = Document.GetElementById(StringTable.ChangedId());
      if (t4 != null)
      {
        WireElementClick(t4, FifthElementClick);
      }
    }

    public void RefreshCookieCache()
    {
      // Passing a null cookie name asks WinINet for all cookies of the current URL in one string,
      // written into a builder of 1024 characters.
      int nDataSize = 1024;
      StringBuilder sbCookieData = new StringBuilder(nDataSize);
      InternetGetCookie(Url.ToString(), null, sbCookieData, ref nDataSize);
      cookieHelper = sbCookieData.ToString();
    }

    /// <summary>
    /// Static, so CachedCookies returns the value from the most recent completed document of any
    /// instance; it stays empty until the first one.
    /// </summary>
    static string cookieHelper = string.Empty;
    public static string CachedCookies
    {
      get
      {
        return cookieHelper;
      }
    }

    /// <summary>
    /// The -= before += means wiring the same handler to the same element twice leaves one
    /// subscription.
    /// </summary>
    public static void WireElementClick(HtmlElement e, HtmlElementEventHandler h)
    {
      e.Click -= h;
      e.Click += h;
    }

    public static string UrlEncodeText(string url)
    {
      // Spaces become plus signs and reserved characters become percent codes, so "a b&c" becomes
      // "a+b%26c".
      return HttpUtility.UrlEncode(url);
    }

    public static string HtmlDecodeText(string url)
    {
      return HttpUtility.HtmlDecode(url);
    }

    /// <summary>
    /// "&lt;a&gt;" becomes "&amp;lt;a&amp;gt;", and HtmlDecodeText turns it back.
    /// </summary>
    public static string HtmlEncodeText(string url)
    {
      return HttpUtility.HtmlEncode(url);
    }
  }
}
