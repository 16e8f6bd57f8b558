/*
 * Base form hosting a docked WebBrowser whose page script talks back to the form through its
 * public members. The constructor builds the browser and makes the form the scripting object.
 * Unless disabled, it also re-attaches a context-menu filter after each navigation, and Dispose
 * detaches it again before the base disposal. Script helpers show message boxes, decline words,
 * read configuration values and fetch a URL over HTTP, returning the status and body as JSON. The
 * IMessageChannel members forward to these public methods, so subclasses change channel behaviour
 * by overriding StartJobs and GetContextKey.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using AmaCore;
using Api;
using App.Contracts;
using App.Resources;
using Bankruptcy.Core;
using OBVEVO.Domain.Declension;

namespace App.Views
{
    /// <summary>
    /// Базовая форма с веб-оболочкой
    /// </summary>
    [ComVisible(true)]
    public class BrowserFormBase : Form, IMessageChannel
    {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof (BrowserFormBase));
        /// <summary>
        /// Decides whether Browser_Navigated is attached; only the constructor that takes a flag
        /// can set it to false.
        /// </summary>
        private readonly bool hookNavigation = true;
        /// <summary>
        /// Kept in one field so the same delegate instance can be removed later. ReturnValue false
        /// suppresses the browser's own menu, so the menu appears only over elements the filter
        /// accepts.
        /// </summary>
        private readonly HtmlElementEventHandler contextMenuHandler = (sender, e) =>
        {
            HtmlElement elementFromPoint = ((HtmlDocument) sender).GetElementFromPoint(e.ClientMousePosition);
            e.ReturnValue = HtmlFieldFilter.IsRelevantElement(elementFromPoint);
        };
        public WebBrowser Browser;

        public virtual void StartJobs() => this.Close();

        public virtual string GetTitleText() => string.Empty;

        public void ShowPage(string aa) => MessageDisplay.ShowWarning((IWin32Window) this, aa);

        public void ShowMessage(string aa) => MessageDisplay.ShowInformation((IWin32Window) this, aa);

        public void ReportError(Exception aa) => MessageDisplay.ShowException((IWin32Window) this, aa);

        public bool TryOpenUrl(string aa) => MessageDisplay.ConfirmYesNo(this, aa);

        /// <summary>
        /// The text ab is wrapped in a new exception so the exception dialog can show it without an
        /// owner window.
        /// </summary>
        public void ShowErrorMessage(string aa, string ab) => MessageDisplay.ShowExceptionDialog(aa, new Exception(ab), (IWin32Window) null);

        public bool IsEnabled() => true;

        /// <summary>
        /// ab must name a Padezh member; Enum.Parse throws ArgumentException for an unknown name.
        /// </summary>
        public string DeclineWord(string aa, string ab) => TextUtils.DeclinePhrase(aa, (Padezh) Enum.Parse(typeof (Padezh), ab));

        public BrowserFormBase()
        {
            this.hookNavigation = true;
            this.InitializeComponent();
            this.Browser.ObjectForScripting = (object) this;
            this.Browser.AllowWebBrowserDrop = false;
            this.Browser.ScriptErrorsSuppressed = true;
            // With hooking disabled, this class never attaches the context-menu filter, since only
            // Browser_Navigated calls HookContextMenu here.
            if (!this.hookNavigation)
                return;
            this.Browser.Navigated += new WebBrowserNavigatedEventHandler(this.Browser_Navigated);
        }

        public BrowserFormBase(bool aa)
        {
            this.hookNavigation = aa;
            this.InitializeComponent();
            this.Browser.ObjectForScripting = (object) this;
            this.Browser.AllowWebBrowserDrop = false;
            this.Browser.ScriptErrorsSuppressed = true;
            if (!this.hookNavigation)
                return;
            this.Browser.Navigated += new WebBrowserNavigatedEventHandler(this.Browser_Navigated);
        }

        private void Browser_Navigated(object aa, WebBrowserNavigatedEventArgs ab) => this.HookContextMenu();

        protected void HookContextMenu()
        {
            if (this.Browser.Document == (HtmlDocument) null)
                return;
            // Removing before adding keeps a single subscription when the same document is hooked
            // more than once, for example by repeated navigation events.
            this.Browser.Document.ContextMenuShowing -= this.contextMenuHandler;
            this.Browser.Document.ContextMenuShowing += this.contextMenuHandler;
        }

        protected override void Dispose(bool aa)
        {
            // Detached before base.Dispose, which disposes the browser; UnhookEvents skips a
            // browser that is already disposed.
            this.UnhookEvents();
            base.Dispose(aa);
        }

        private void UnhookEvents()
        {
            if (this.Browser == null || this.Browser.IsDisposed)
                return;
            // A new delegate for the same method on the same instance compares equal, so this
            // removes the handler attached in the constructor.
            this.Browser.Navigated -= new WebBrowserNavigatedEventHandler(this.Browser_Navigated);
            if (this.Browser.Document == (HtmlDocument) null)
                return;
            this.Browser.Document.ContextMenuShowing -= this.contextMenuHandler;
        }

        /// <summary>
        /// Builds the browser filling a 784×562 client area with DPI scaling; both constructors
        /// call this before touching Browser.
        /// </summary>
        private void InitializeComponent()
        {
            this.Browser = new WebBrowser();
            this.SuspendLayout();
            this.Browser.Dock = DockStyle.Fill;
            this.Browser.Location = new System.Drawing.Point(0, 0);
            this.Browser.MinimumSize = new System.Drawing.Size(20, 20);
            this.Browser.Name = StringTable.BYt();
            this.Browser.Size = new System.Drawing.Size(784, 562);
            this.Browser.TabIndex = 0;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(784, 562);
            this.Controls.Add((Control) this.Browser);
            this.Name = StringTable.dUQ();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }

        private WebProxy CreateProxy(AppConfig aa) => new WebProxy(aa.ProxyHost, aa.ProxyPort);

        private string ReadResponse(HttpStatusCode aa, System.IO.StreamReader ab)
        {
            // A success status returns the whole body; any other status keeps at most the first
            // 100 lines.
            if (HttpStatusCode.OK == aa)
                return ab.ReadToEnd();
            StringBuilder stringBuilder = new StringBuilder();
            for (int index = 0; index < 100; ++index)
            {
                string str = ab.ReadLine();
                if (str == null)
                    break;
                stringBuilder.AppendLine(str);
            }
            return stringBuilder.ToString();
        }

        private string Download(string aa, out HttpStatusCode ab)
        {
            HttpWebRequest httpWebRequest = (HttpWebRequest) WebRequest.Create(aa);
            AppConfig config = AppConfig.k();
            // When UseSystemProxy is set, the proxy host and port come from the configuration.
            if (AppConfig.k().UseSystemProxy)
                httpWebRequest.Proxy = (IWebProxy) this.CreateProxy(config);
            try
            {
                using (HttpWebResponse response = (HttpWebResponse) httpWebRequest.GetResponse())
                {
                    using (System.IO.Stream responseStream = response.GetResponseStream())
                    {
                        using (System.IO.StreamReader streamReader = new System.IO.StreamReader(responseStream, Encoding.UTF8))
                        {
                            ab = response.StatusCode;
                            return this.ReadResponse(ab, streamReader);
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse response = (HttpWebResponse) ex.Response;
                // An error response other than OK reports its own status with a fixed error text.
                // A WebException without a response falls through to BadRequest, and other
                // exception types propagate to the caller.
                if (response != null && response.StatusCode != HttpStatusCode.OK)
                {
                    ab = response.StatusCode;
                    this.log.Error((object) ex.Response, (Exception) ex);
                    return StringTable.dUq();
                }
            }
            ab = HttpStatusCode.BadRequest;
            return StringTable.dUq();
        }

        public string FetchAsJson(string aa)
        {
            JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
            Dictionary<string, object> dictionary = javaScriptSerializer.Deserialize<Dictionary<string, object>>(aa);
            HttpStatusCode ab = HttpStatusCode.InternalServerError;
            // The input is a JSON object holding the URL under one key; a 404, for example, comes
            // back as First 404 with the error text in Second.
            string str = this.Download(dictionary[StringTable.Wd()].ToString(), out ab);
            var result = new { First = (int) ab, Second = str };
            return javaScriptSerializer.Serialize((object) result);
        }

        /// <summary>
        /// The extra arguments are ignored; only the message reaches the uploader's Reset.
        /// </summary>
        public void LogInfo(string aa, params object[] ParamsList) => ReportUploader.GetInstance().Reset(aa);

        public virtual string GetContextKey() => string.Empty;

        public string GetPrimaryUrl() => AppConfig.k().DefaultPacketFolder;

        public string GetSecondaryUrl() => AppConfig.k().PacketPrefix;

        public string GetHomeUrl() => AppConfig.k().FullVersion;

        void IMessageChannel.Send(string aa, params object[] ParamsList) => this.LogInfo(aa, ParamsList);

        string IMessageChannel.GetInbox() => this.GetContextKey();

        string IMessageChannel.GetOutbox() => this.GetPrimaryUrl();

        void IMessageChannel.Flush() => this.StartJobs();

        string IMessageChannel.GetOutboxValue() => this.GetSecondaryUrl();
    }
}
