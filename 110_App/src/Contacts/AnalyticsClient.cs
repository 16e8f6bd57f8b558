/*
 * Sends HTTP GET calls to a service API through web clients supplied by its base class, and
 * GetClient hands out one shared instance. Every request goes through DownloadString. It reads the
 * session cookie through ScriptBrowser.InternetGetCookie, copies it into the client's header, and
 * turns any failure into an OAuthException after notifying the registered error handlers. The
 * typed methods build a URL through ApiRoutes, call DownloadString, accept the reply only if
 * IsJsonObject passes, and then deserialize it. Several of them catch the OAuthException and
 * return null, an empty string or false. GetUserId, SendMessage and the searches let it propagate.
 */
using System;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using AmaCore;
using Api;
using App.Resources;
using log4net;
using OBVEVO.Analytics.Serialization;

namespace Contacts
{
    public sealed class AnalyticsClient : WebClientBase
    {
        /// <summary>
        /// Combined delegate of all registered handlers, or null when none are registered; it is
        /// changed only through the compare-and-swap loops below.
        /// </summary>
        private WebErrorHandler errorHandler;

        private static AnalyticsClient instance;

        /// <summary>
        /// Lock-free add: a new combined delegate is built from the value just read and stored only
        /// if the field still holds that value. Otherwise the loop retries with the newer value, so
        /// a handler added at the same moment by another thread is not lost.
        /// </summary>
        public override void AddErrorHandler(WebErrorHandler handler)
        {
            WebErrorHandler current = errorHandler;
            WebErrorHandler previous;
            do
            {
                previous = current;
                var combined = (WebErrorHandler)Delegate.Combine(previous, handler);
                current = Interlocked.CompareExchange(ref errorHandler, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Same retry loop as AddErrorHandler, but using Delegate.Remove. Removing a handler that
        /// was never added leaves the field unchanged.
        /// </summary>
        public override void RemoveErrorHandler(WebErrorHandler handler)
        {
            WebErrorHandler current = errorHandler;
            WebErrorHandler previous;
            do
            {
                previous = current;
                var remaining = (WebErrorHandler)Delegate.Remove(previous, handler);
                current = Interlocked.CompareExchange(ref errorHandler, remaining, previous);
            }
            while (current != previous);
        }

        private ILog log = LogManager.GetLogger(typeof(AnalyticsClient));
        private JavaScriptSerializer serializer = new JavaScriptSerializer();
        /// <summary>
        /// Last cookie string seen, which CreateClient and DownloadString copy into each client's
        /// header.
        /// </summary>
        private string sessionCookie = string.Empty;

        public AnalyticsClient()
        {
            // Reads the cookie before any client exists, so clients created later start with the
            // current value.
            SyncSessionCookie();
        }

        /// <summary>
        /// Creates one instance on the first call and returns that same instance afterwards.
        /// </summary>
        public static AnalyticsClient GetClient()
        {
            return instance ?? (instance = new AnalyticsClient());
        }

        /// <summary>
        /// Copies the current cookie string for ApiRoutes.BaseUrl into sessionCookie, and pushes it
        /// to every client only when it has changed.
        /// </summary>
        private void SyncSessionCookie()
        {
            // The buffer holds 1024 characters and is enlarged when the cookies need more.
            int num = 1024;
            var stringBuilder = new StringBuilder(num);
            // A first call that fails while reporting a size larger than the buffer is retried
            // once with a buffer of exactly that size.
            if (!ScriptBrowser.InternetGetCookie(ApiRoutes.BaseUrl, null, stringBuilder, ref num) && num > stringBuilder.Capacity)
            {
                stringBuilder = new StringBuilder(num);
                ScriptBrowser.InternetGetCookie(ApiRoutes.BaseUrl, null, stringBuilder, ref num);
            }
            if (string.Compare(SessionCookie(), stringBuilder.ToString()) != 0)
            {
                UpdateSessionCookie(stringBuilder.ToString());
            }
        }

        /// <summary>
        /// Each new client gets a Basic-style authorization header built from Base64 of formatted
        /// string-table credentials, plus the current cookie header and UTF-8 encoding. The
        /// configured proxy is applied only when UseSystemProxy is set.
        /// </summary>
        protected override ConfigurableWebClient CreateClient()
        {
            log.Debug(StringTable.cVS());
            var client = new ConfigurableWebClient();
            string credentials = Convert.ToBase64String(Encoding.Default.GetBytes(string.Format(StringTable.BoF(), StringTable.bMy(), StringTable.cVs())));
            client.Headers[StringTable.BH()] = StringTable.Bi() + credentials;
            client.Headers[StringTable.cVT()] = sessionCookie;
            client.Encoding = Encoding.UTF8;
            if (AppConfig.k().UseSystemProxy)
            {
                client.Proxy = AppConfig.k().Proxy;
            }
            return client;
        }

        public string SessionCookie()
        {
            return sessionCookie;
        }

        public void UpdateSessionCookie(string cookie)
        {
            // A non-empty cookie is logged as asterisks; only a null or empty value is logged as
            // it is.
            log.DebugFormat(StringTable.cVt(), string.IsNullOrEmpty(cookie) ? cookie : "***");
            sessionCookie = cookie;
            // clients comes from WebClientBase; updating every client keeps clients that already
            // exist in step with the new cookie.
            foreach (ConfigurableWebClient client in clients)
            {
                client.Headers[StringTable.cVT()] = sessionCookie;
            }
        }

        /// <summary>
        /// The client is marked in use for the whole request and released in finally even when the
        /// request throws. Every exception is reported to the handlers and rethrown as an
        /// OAuthException whose message is the URL.
        /// </summary>
        public override string DownloadString(string url)
        {
            log.DebugFormat(StringTable.cVU(), url);
            ConfigurableWebClient client = null;
            try
            {
                client = base.GetClient();
                client.SetInUse(true);
                // The cookie is synced again for each request, so a session the user started after
                // construction is picked up before the download.
                SyncSessionCookie();
                client.Headers[StringTable.cVT()] = sessionCookie;
                log.DebugFormat(StringTable.cVu(), string.IsNullOrEmpty(sessionCookie) ? sessionCookie : "***");
                string text = client.DownloadString(url);
                log.DebugFormat(StringTable.cVV(), text);
                return text;
            }
            catch (WebException ex)
            {
                if (errorHandler != null)
                {
                    errorHandler(this, new ErrorEventArgs2(ex));
                }
                // Only the WebException branch logs at error level with DescribeWebException;
                // other exceptions are logged only at debug level.
                log.ErrorFormat(StringTable.cA(), DescribeWebException(ex));
                log.Debug(StringTable.cVv() + url + StringTable.d() + ex);
                throw new OAuthException(ex, url);
            }
            catch (Exception ex2)
            {
                if (errorHandler != null)
                {
                    errorHandler(this, new ErrorEventArgs2(ex2));
                }
                log.Debug(StringTable.cVv() + url + StringTable.d() + ex2);
                throw new OAuthException(ex2, url);
            }
            finally
            {
                if (client != null)
                {
                    client.SetInUse(false);
                }
                log.Debug(StringTable.cVW());
            }
        }

        /// <summary>
        /// The text is sent as Base64 of its system-default-encoding bytes. Any other status is
        /// sent as its integer value; a status whose value is 3 becomes "3".
        /// </summary>
        public StatusRequests GetStatusRequests(string text, ConfigValues value)
        {
            log.DebugFormat(StringTable.cVw(), text, value);
            string data = Convert.ToBase64String(Encoding.Default.GetBytes(text));
            string valueText = string.Empty;
            // ConfigValues.AllStatuses means no value, so the parameter is left empty.
            if (value != ConfigValues.AllStatuses)
            {
                valueText = ((int)value).ToString();
            }

            string text2 = string.Empty;
            try
            {
                text2 = DownloadString(ApiRoutes.BuildRequestUrl(data, valueText));
            }
            catch (OAuthException ex)
            {
                log.Error(StringTable.cVX() + ex);
                return null;
            }

            if (IsJsonObject(text2))
            {
                log.Debug(StringTable.cVx());
                return serializer.Deserialize<StatusRequests>(text2);
            }
            log.Error(StringTable.cVY());
            log.Debug(StringTable.cVx());
            return null;
        }

        /// <summary>
        /// Unlike GetStatusRequests, it returns null at once only when the wrapped cause is a
        /// WebException. Other failures fall through to the JSON check with an empty response.
        /// </summary>
        public StatusRequests GetStatusRequestsTolerant(string text, ConfigValues value)
        {
            log.DebugFormat(StringTable.cVy(), text, value);
            string data = Convert.ToBase64String(Encoding.Default.GetBytes(text));
            string valueText = string.Empty;
            if (value != ConfigValues.AllStatuses)
            {
                valueText = ((int)value).ToString();
            }

            string text2 = string.Empty;
            try
            {
                text2 = DownloadString(ApiRoutes.BuildEmailUrl(data, valueText));
            }
            catch (OAuthException ex)
            {
                log.Error(StringTable.cVZ() + ex);
                if (ex.WrappedException() is WebException)
                {
                    log.Debug(StringTable.cVz());
                    return null;
                }
            }
            if (IsJsonObject(text2))
            {
                log.Debug(StringTable.cvA() + text2);
                log.Debug(StringTable.cVz());
                return serializer.Deserialize<StatusRequests>(text2);
            }
            log.Error(StringTable.cVY());
            log.Debug(StringTable.cVz());
            return null;
        }

        /// <summary>
        /// Calls the code URL with the Base64 text and the code as given, and handles errors the
        /// same tolerant way as GetStatusRequestsTolerant.
        /// </summary>
        public StatusRequests UploadString(string text, string code)
        {
            log.DebugFormat(StringTable.cva(), text, code);
            string data = Convert.ToBase64String(Encoding.Default.GetBytes(text));
            string response = string.Empty;
            try
            {
                response = DownloadString(ApiRoutes.BuildCodeUrl(data, code));
            }
            catch (OAuthException ex)
            {
                log.Debug(StringTable.cvB() + ex);
                if (ex.WrappedException() is WebException)
                {
                    return null;
                }
            }

            if (IsJsonObject(response))
            {
                log.Debug(StringTable.cvb());
                return serializer.Deserialize<StatusRequests>(response);
            }
            log.Error(StringTable.cVY());
            log.Debug(StringTable.cvb());
            return null;
        }

        /// <summary>
        /// An OAuthException from DownloadString is not caught here and reaches the caller. A valid
        /// JSON reply without data gives null.
        /// </summary>
        public string GetUserId()
        {
            log.Debug(StringTable.cvC());
            string text = DownloadString(ApiRoutes.BuildUrl(StringTable.cvc()));
            var simpleRequest = new SimpleRequest<DataId>();
            if (IsJsonObject(text))
            {
                log.Debug(StringTable.cvA() + text);
                simpleRequest = serializer.Deserialize<SimpleRequest<DataId>>(text);
            }
            else
            {
                log.Error(StringTable.cVY());
                log.Debug(StringTable.cvD());
                return null;
            }

            if (simpleRequest.data != null)
            {
                log.Debug(StringTable.cvD());
                return simpleRequest.data.id;
            }
            log.Debug(StringTable.cvd());
            log.Debug(StringTable.cvD());
            return null;
        }

        /// <summary>
        /// Returns the empty string, never null, on failure. On success it also stores the email in
        /// AppConfig's SecondaryFolder setting as a side effect.
        /// </summary>
        public string GetUserEmail()
        {
            log.Debug(StringTable.cvE());
            string text = string.Empty;
            try
            {
                text = DownloadString(ApiRoutes.BuildUrl(StringTable.cve()));
            }
            catch (OAuthException ex)
            {
                log.Error(StringTable.cVZ() + ex);
                if (ex.WrappedException() is WebException)
                {
                    log.Debug(StringTable.cvF());
                    return string.Empty;
                }
            }

            if (IsJsonObject(text))
            {
                log.Debug(StringTable.cvf() + text);
                SimpleRequest<DataEmail> simpleRequest = serializer.Deserialize<SimpleRequest<DataEmail>>(text);
                // A reply that parses but has a false status is treated as no email.
                if (simpleRequest != null && simpleRequest.status)
                {
                    log.DebugFormat(StringTable.cvG(), simpleRequest.data.email);
                    AppConfig.k().SecondaryFolder = simpleRequest.data.email;
                    log.DebugFormat(StringTable.cvg(), Array.Empty<object>());
                    return simpleRequest.data.email;
                }
                log.Debug(StringTable.cvg());
                return string.Empty;
            }
            log.Error(StringTable.cVY());
            return string.Empty;
        }

        /// <summary>
        /// Accepts text only if it starts and ends with the string-table markers and its
        /// curly-brace count balances. Only the net count matters, so text with three opening and
        /// two closing braces ends at depth 1 and fails. Braces inside string values are counted
        /// too.
        /// </summary>
        private bool IsJsonObject(string text)
        {
            var depth = 0;
            if (text.StartsWith(StringTable.rZ()) && text.EndsWith(StringTable.Lp()))
            {
                for (int i = 0; i < text.Length; i++)
                {
                    var c = text[i];
                    if (c == '{')
                    {
                        depth++;
                    }
                    else if (c == '}')
                    {
                        depth--;
                    }
                }
            }
            else
            {
                return false;
            }

            return depth == 0;
        }

        /// <summary>
        /// Checks connectivity first; with no connection, the handlers receive a new Exception and
        /// the server is not called.
        /// </summary>
        public bool EnsureLoggedIn()
        {
            if (!AppConfig.CheckConnection(StringTable.ao()))
            {
                if (errorHandler != null)
                {
                    errorHandler(this, new ErrorEventArgs2(new Exception(StringTable.cvH())));
                }
                return false;
            }
            return CheckStatus();
        }

        /// <summary>
        /// True only when DownloadString succeeds, the reply passes IsJsonObject and its status
        /// field is true.
        /// </summary>
        public bool CheckStatus()
        {
            string text = string.Empty;
            try
            {
                text = DownloadString(ApiRoutes.BuildUrl(StringTable.cvh()));
            }
            catch (OAuthException ex)
            {
                log.ErrorFormat(StringTable.cvI(), ex);
                return false;
            }
            if (IsJsonObject(text))
            {
                bool flag = serializer.Deserialize<SimpleRequest<DataEmail>>(text).status;
                log.Debug(flag ? StringTable.cvJ() : StringTable.cvi());
                return flag;
            }
            log.Error(StringTable.cVY());
            return false;
        }

        /// <summary>
        /// The four values are placed into the query template without escaping. When status is true
        /// but the message is empty, the method returns null.
        /// </summary>
        public SimpleRequest<Message> SendMessage(string recipient, string body, string sender, string subject)
        {
            string query = string.Format(StringTable.cvj(), recipient, sender, subject, body);
            string response = DownloadString(ApiRoutes.BuildUrl(query));
            var simpleRequest = new SimpleRequest<Message>();
            if (IsJsonObject(response))
            {
                simpleRequest = serializer.Deserialize<SimpleRequest<Message>>(response);
                if (simpleRequest.status && string.IsNullOrEmpty(simpleRequest.data.message))
                {
                    log.Debug(StringTable.cvK());
                    return null;
                }
            }
            else
            {
                log.Error(StringTable.cVY());
                return null;
            }
            if (simpleRequest.data != null)
            {
                return simpleRequest;
            }
            log.Debug(StringTable.cvd());
            return null;
        }

        /// <summary>
        /// The search template has six slots; free text goes in the fifth and the rest are left
        /// empty.
        /// </summary>
        public RequestSearch SearchByText(string text)
        {
            string query = string.Format(StringTable.cvk(), string.Empty, string.Empty, string.Empty, string.Empty, text, string.Empty);
            return Search(query);
        }

        /// <summary>
        /// The email goes in the first of the same six slots.
        /// </summary>
        public RequestSearch SearchByEmail(string email)
        {
            string query = string.Format(StringTable.cvk(), email, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty);
            return Search(query);
        }

        /// <summary>
        /// Returns null when the reply is not accepted as JSON or has no result, and lets any
        /// OAuthException from DownloadString propagate.
        /// </summary>
        private RequestSearch Search(string query)
        {
            string response = DownloadString(ApiRoutes.BuildUrl(query));
            var requestSearch = new RequestSearch();
            if (IsJsonObject(response))
            {
                requestSearch = serializer.Deserialize<RequestSearch>(response);
            }
            else
            {
                log.Error(StringTable.cVY());
                return null;
            }

            if (requestSearch.result != null)
            {
                return requestSearch;
            }
            log.Debug(StringTable.cvd());
            return null;
        }
    }
}
