using System;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace OBVEVO.SharpUtils
{
    /// <summary>
    /// Runs one request of the debtor page's script (window.external.ajax(options)) for the page:
    /// the options give url, type (GET or POST) and data; the answer goes to the options' success
    /// function, a failure to its error function, on the browser's thread.
    /// </summary>
    public class DebtorAjaxHelper : IExternalDebtorAjaxHelper
    {
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(DebtorAjaxHelper));

        private readonly WebBrowser _browser;

        public DebtorAjaxHelper(WebBrowser browser, object options)
        {
            _browser = browser;
            ajax(options);
        }

        public void ajax(object options)
        {
            string url = Convert.ToString(GetMember(options, "url"));
            string type = Convert.ToString(GetMember(options, "type") ?? "GET");
            string data = Convert.ToString(GetMember(options, "data"));
            object success = GetMember(options, "success");
            object error = GetMember(options, "error");

            Task.Factory.StartNew(() =>
            {
                try
                {
                    using (var client = new WebClient { Encoding = Encoding.UTF8 })
                    {
                        string answer = string.Equals(type, "POST", StringComparison.OrdinalIgnoreCase)
                            ? client.UploadString(url, data ?? string.Empty)
                            : client.DownloadString(url);
                        Answer(success, answer);
                    }
                }
                catch (Exception ex)
                {
                    Log.Error("ajax " + type + " " + url, ex);
                    Answer(error, ex.Message);
                }
            });
        }

        /// <summary>Calls a script function of the page with one argument on the browser's thread.</summary>
        private void Answer(object function, string text)
        {
            if (function == null || _browser == null || _browser.IsDisposed)
                return;
            _browser.BeginInvoke(new MethodInvoker(() =>
                function.GetType().InvokeMember("call", BindingFlags.InvokeMethod, null, function, new object[] { null, text })));
        }

        /// <summary>A member of a script object, or null when it has none.</summary>
        private static object GetMember(object scriptObject, string name)
        {
            if (scriptObject == null)
                return null;
            try
            {
                return scriptObject.GetType().InvokeMember(name, BindingFlags.GetProperty, null, scriptObject, null);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
