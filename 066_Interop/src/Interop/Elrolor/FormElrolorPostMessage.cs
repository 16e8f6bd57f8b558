/*
 * Hosts a WebView2 page restricted to the Fedresurs host and drives it through the controller's
 * current action chain. On load, it hands itself to the browser control as the scripting object.
 * It also wires a BrowserActionHandler's events to navigation, the info line and script execution,
 * then opens the first action's URL. Those handlers are unwired when the form closes. Each
 * successful navigation is passed to the handler together with the controller. Navigations and new
 * windows outside the host are blocked.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.WebView2Adapter;
using Classifiers;
using log4net;

namespace Interop.Elrolor
{
    [ComVisible(true)]
    public partial class FormElrolorPostMessage : Form
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(FormElrolorPostMessage));

        private const string BROWSER_EMPTY_PAGE = "about:blank";

        public ElrolorActionController Controller;

        public bool isDataOK = false;

        /// <summary>
        /// Kept in a field so that the same instance subscribed in Load is the one unsubscribed in
        /// FormClosing.
        /// </summary>
        private readonly BrowserActionHandler uiThreadHelper = new BrowserActionHandler();

       public FormElrolorPostMessage()
        {
            InitializeComponent();

            var warn = new UCWebView2RuntimeNotFound();
            warn.SetDefaultTextWithCustomFormName("форму подачи сообщения ЕФРСБ");
            webBrowser.RuntimeErrorUserControl = warn;
        }

        private void FormElrolorPostMessage_Load(object sender, EventArgs e)
        {
            webBrowser.ObjectForScriptng = this;

            uiThreadHelper.BrowserNavigating += webBrowser.Navigate;
            uiThreadHelper.InfoTextChanged += OnInfoTextChanged;
            uiThreadHelper.ProcessScriptExecuting += ExecProcessScript;

            // Controller must be set before the form is shown. The first action in the chain
            // decides the start page.
            var firstUrl = GetCurrentActionUrl(Controller.CurrentActionChain.CurrentAction);
            webBrowser.Navigate(firstUrl);
        } 
        
        private void OnInfoTextChanged(string text)
        {
            infoTextBox.Text = text;
        }

        /// <summary>
        /// Показать сообщение о том, что должник уже на ЕФРСБ (thread-safety)
        /// </summary>
        public void AlertDebtorIsOnEFRSBInfo()
        {
            webBrowser.RaiseEventSafeAsync(AlertDebtorIsOnEFRSBInSafeThread);
        }

        private void AlertDebtorIsOnEFRSBInSafeThread()
        {
            OBVEVO.Common.Alert.Info(this, "Должник уже есть на ЕФРСБ");
        }

        private void webBrowser_NewWindowRequested(object sender, NewWindowRequestedEventArgs e)
        {
            // Marking the request handled stops any new window from opening inside the control.
            // Allowed host pages open with the system's default handler instead, and all other
            // requests are dropped.
            if (IsLegalEFRSBLocation(e.Url) && e.Url != BROWSER_EMPTY_PAGE)
            {
                //если требуется открытие нового окна при работе с ЕФРСБ - используем стандартный браузер.
                System.Diagnostics.Process.Start(e.Url);
            }
            e.Handled = true;
        }

        private void webBrowser_NavigationStarting(object sender, NavigationStartingEventArgs e)
        {
            if (!IsLegalEFRSBLocation(e.Url))
            {
                e.Cancel = true;
            }
        }

        private bool IsLegalEFRSBLocation(string url)
        {
            if (url == BROWSER_EMPTY_PAGE)
                return true;
            // For a host H, the URL H + "/page" passes because the next character is "/", while H
            // + ".other" fails on the ".".
            var host = Controller.HostName;
            // The host has to end where the configured one does, so a longer host name that only
            // begins with it is not taken.
            return url.StartsWith(host) &&
                   (url.Length == host.Length || host.EndsWith("/") || "/?#".IndexOf(url[host.Length]) != -1);
        }

        private async Task<bool> ExecProcessScript(string script, params object[] data)
        {
            try
            {
                // The trimmed script goes to the browser's InvokeScript together with the name
                // "process" and the data. Any exception becomes false, so callers get only a
                // success flag.
                var formattedScript = script.Trim();
                await webBrowser.InvokeScript(formattedScript, "process", data.ToArray());
                return true;
            }
            catch
            {
                return false;
            }
        }

        private void webBrowser_NavigationCompleted(object sender, NavigationCompletedEventArgs e)
        {
            // Failed navigations are ignored. Only successful ones reach the handler, together
            // with the browser's current URL.
            if (!e.IsSuccess)
            {
                return;
            }
            uiThreadHelper.ProcessLoginUrlAsync(webBrowser.Url, Controller);
        }

        private string GetCurrentActionUrl(ElrolorAction curAction)
        {
            if (curAction != null)
            {
                // CheckUrl takes precedence over UrlForProcess when it is set. A null action gives
                // a null URL.
                return !String.IsNullOrEmpty(curAction.CheckUrl)
                    ? curAction.CheckUrl
                    : curAction.UrlForProcess;
            }
            else
            {
                return null;
            }
        }

        private void FormElrolorPostMessage_FormClosing(object sender, FormClosingEventArgs e)
        {
            uiThreadHelper.BrowserNavigating -= webBrowser.Navigate;
            uiThreadHelper.InfoTextChanged -= OnInfoTextChanged;
            uiThreadHelper.ProcessScriptExecuting -= ExecProcessScript;
        }
    }

    public class Commands
    {
        public static void Login()
        {

        }
    }
    
}
