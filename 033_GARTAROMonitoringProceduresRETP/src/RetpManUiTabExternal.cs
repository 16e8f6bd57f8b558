/*
 * Supplies a browser tab that loads the RETP page and answers requests coming from it. TabHtmlURI
 * builds the page URL from the base address plus manager, token, platform, version and edition
 * parameters. In the Enterprise edition, when no manager filter is set, it also lists all manager
 * INNs. The ajax method queues each request on the thread pool behind a static lock and opens
 * trade-etp.open URLs in the shell itself. It passes every other request to RetpManUiAjaxHandler
 * and returns the outcome by running a named JavaScript callback through the script executor.
 * OnTabInit must run before any ajax call, because it sets that executor and the handler's UI
 * control.
 */
using GARTARO.MonitoringProcedures.Seed;
using log4net;
using System;
using System.Data;
using System.Threading.Tasks;
using System.Linq;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using ama = valvinia.mod.alravio.binded;

namespace GARTARO.MonitoringProcedures.RETP
{
    /// <summary>
    /// ComVisible makes the public members, including ajax, write_to_log and open_url, visible to
    /// COM clients.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RetpManUiTabExternal : ITabInfo
    {
        static ILog _log = LogManager.GetLogger(typeof(RetpManUiTabExternal));
        /// <summary>
        /// Base address with trailing slashes removed; an empty value makes TabHtmlURI use its
        /// built-in default.
        /// </summary>
        readonly string _RETP_baseUrl = null;
        /// <summary>
        /// Set by OnTabInit. DeliverAjaxCallback dereferences it, so callbacks fail until then.
        /// </summary>
        IWebScriptExecutor _executor = null;
        /// <summary>
        /// Filled on the first read of Origins.
        /// </summary>
        System.Collections.Generic.IEnumerable<Uri> _origins = null;
        readonly string _token;
        readonly string _managerInn;
        readonly string _productVersion;
        readonly string _productEdition;
        readonly RetpManUiAjaxHandler _ajaxHandler;
        /// <summary>
        /// Static, so ajax requests from every instance of this tab are handled one at a time.
        /// </summary>
        private static readonly object ajaxLockObj = new object();

        /// <summary>
        /// Null means no manager filter; only then does the Enterprise edition list every manager
        /// INN in the tab URL.
        /// </summary>
        private Guid? _filterByManagerId = null;
        /// <summary>
        /// Starts from bridge.IsEnterprise and is replaced by the settings' edition in
        /// SetProcedureFilter.
        /// </summary>
        private GartaroEditions _amaEdition;

        /// <summary>
        /// Null strings become empty. bridge and dbConnection are dereferenced here, so both must
        /// be non-null. Only the connection string is kept, not the connection.
        /// </summary>
        public RetpManUiTabExternal(
            string token,
            string managerInn,
            string RETP_baseUrl,
            IRetpManUiBridge bridge,
            IDbConnection dbConnection)
        {
            _RETP_baseUrl = (RETP_baseUrl ?? string.Empty).TrimEnd('/');
            _token = token ?? string.Empty;
            _managerInn = managerInn ?? string.Empty;
            _productVersion = bridge.GetProductVersion() ?? string.Empty;
            _productEdition = bridge.GetProductEdition() ?? string.Empty;
            _ajaxHandler = new RetpManUiAjaxHandler(
                dbConnection.ConnectionString,
                bridge.GetCurrentUserId(),
                bridge);

            _amaEdition = bridge.IsEnterprise() ? GartaroEditions.Enterprise : GartaroEditions.Lite;
        }

        public string TabName => "Торги";

        public string IFrameName => "retp-man-ui-frame";

        public string HostObjectName => "mockama";

        public Uri TabHtmlURI
        {
            get
            {
                string baseUrl = _RETP_baseUrl;
                if (string.IsNullOrEmpty(baseUrl))
                    baseUrl = "https://retp.example/man-ui.php";

                var uriBuilder = new UriBuilder(baseUrl);
                UseHttpForLocalTestHost(uriBuilder);
                string managerInnParam = _managerInn;
                if (_amaEdition == GartaroEditions.Enterprise && !_filterByManagerId.HasValue)
                {
                    // With INNs "111" and "222", managers_inns=111%2C222 is added first and
                    // manager becomes 111. An empty list keeps _managerInn.
                    var managersInns = OBVEVO.Data.BO.ManagerBO.GetAllManagersInns()
                        .Where(i => !string.IsNullOrEmpty(i))
                        .ToArray();
                    if (managersInns.Length > 0)
                    {
                        AddQueryParam(uriBuilder, "managers_inns", string.Join(",", managersInns));
                        managerInnParam = managersInns[0];
                    }
                }
                AddQueryParam(uriBuilder, "manager", managerInnParam);
                AddQueryParam(uriBuilder, "token", _token);
                AddQueryParam(uriBuilder, "platform", "ama");
                AddQueryParam(uriBuilder, "ver", _productVersion);
                AddQueryParam(uriBuilder, "edition", _productEdition);
                if (IsLocalTestHost(uriBuilder.Host))
                    AddQueryParam(uriBuilder, "test-mode", "1");

                return uriBuilder.Uri;
            }
        }

        /// <summary>
        /// Builds a script that calls the global function callbackName with (statusCode,
        /// responseBody, key) in the top window and in each iframe's window. A window is skipped
        /// when the function is missing there or access throws. The calling thread blocks until
        /// ExecuteScriptAsync completes.
        /// </summary>
        private void DeliverAjaxCallback(string callbackName, int statusCode, string responseBody, string key)
        {
            string args = WebView2Adapter.JavascriptCodeHelper.GetArgsString(statusCode, responseBody ?? string.Empty, key);
            string callbackLiteral = WebView2Adapter.JavascriptCodeHelper.GetArgsString(callbackName ?? string.Empty);
            string script = "(function(){var deliver=function(win){try{if(win&&typeof win[" + callbackLiteral + "]==='function')win[" + callbackLiteral + "](" + args + ");}catch(e){}};deliver(window);var frames=document.querySelectorAll('iframe');for(var i=0;i<frames.length;i++){try{deliver(frames[i].contentWindow);}catch(e){}}})();";
            _executor.ExecuteScriptAsync(script).GetAwaiter().GetResult();
        }

        /// <summary>
        /// Downgrades https to http, and only for local test hosts.
        /// </summary>
        private static void UseHttpForLocalTestHost(UriBuilder builder)
        {
            if (string.Equals(builder.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)
                && IsLocalTestHost(builder.Host))
            {
                builder.Scheme = Uri.UriSchemeHttp;
            }
        }

        /// <summary>
        /// True for localhost or any host ending in .test, ignoring case; null counts as not a test
        /// host.
        /// </summary>
        private static bool IsLocalTestHost(string host)
        {
            return string.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase)
                || (host ?? string.Empty).EndsWith(".test", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// UriBuilder.Query returns the query with its leading '?'. That character is cut off
        /// before appending so the setter does not double it: "?a=1" plus b=2 becomes
        /// "a=1&amp;b=2". Only the value is escaped, and null becomes an empty value.
        /// </summary>
        private void AddQueryParam(UriBuilder uriBuilder, string key, string value)
        {
            if (string.IsNullOrEmpty(uriBuilder.Query))
                uriBuilder.Query = key + "=" + Uri.EscapeDataString(value ?? string.Empty);
            else
                uriBuilder.Query = uriBuilder.Query.Substring(1) + "&" + key + "=" + Uri.EscapeDataString(value ?? string.Empty);
        }

        /// <summary>
        /// Returns at once while the work runs on the thread pool under ajaxLockObj, one request at
        /// a time, with no ordering guarantee. An unhandled URL gets a 400 reply and an exception
        /// gets a 500 reply carrying its message. If even that callback fails, the error is only
        /// logged and the page gets no answer.
        /// </summary>
        public void ajax(string key, string httpMethod, string url, string post_data, string callback_global_javascript_function_name)
        {
            Task.Run(() =>
            {
                lock (ajaxLockObj)
                {
                    try
                    {
                        // trade-etp.open is answered here and never reaches RetpManUiAjaxHandler.
                        if (TryOpenEtpUrl(httpMethod, url, callback_global_javascript_function_name, key))
                            return;

                        var result = _ajaxHandler.Handle(httpMethod, url, post_data);
                        if (!result.Handled)
                        {
                            result = new AjaxHandleResult
                            {
                                Handled = true,
                                StatusCode = 400,
                                ResponseBody = "{\"message\":\"Запрос не поддерживается обработчиком вкладки RETP\"}"
                            };
                        }

                        DeliverAjaxCallback(
                            callback_global_javascript_function_name,
                            result.StatusCode,
                            result.ResponseBody ?? string.Empty,
                            key);
                    }
                    catch (Exception ex)
                    {
                        _log.Error($"Раздел торгов RETP - Ошибка при обработке запроса, url={url}", ex);
                        try
                        {
                            var jsonSerializer = new JavaScriptSerializer();
                            DeliverAjaxCallback(
                                callback_global_javascript_function_name,
                                500,
                                jsonSerializer.Serialize(new { message = ex.Message }),
                                key);
                        }
                        catch (Exception cbEx)
                        {
                            _log.Error("Раздел торгов RETP - Не удалось вернуть ошибку запроса в страницу", cbEx);
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Writes the page's text to the log at Debug level.
        /// </summary>
        public void write_to_log(string txt)
        {
            _log.Debug(txt);
        }

        /// <summary>
        /// Matches any URL whose action is trade-etp.open with method exactly GET, whatever its
        /// prefix. A missing url parameter opens nothing but still replies ok.
        /// </summary>
        private bool TryOpenEtpUrl(string httpMethod, string url, string callbackName, string key)
        {
            var urlParams = new WebView2Adapter.UrlGetParamsCollection(url ?? string.Empty);
            if (!urlParams.UrlParams.ContainsKey("action")
                || urlParams.UrlParams["action"] != "trade-etp.open"
                || httpMethod != "GET")
            {
                return false;
            }

            urlParams.UrlParams.TryGetValue("url", out string etpUrl);
            open_url(DecodeHttpUrl(etpUrl));
            DeliverAjaxCallback(callbackName, 200, "{\"ok\":true}", key);
            return true;
        }

        private static string DecodeHttpUrl(string url)
        {
            string decoded = url ?? string.Empty;
            for (int i = 0; i < 2; i++)
            {
                if (decoded.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
                    || decoded.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
                {
                    return decoded;
                }

                string unescaped = Uri.UnescapeDataString(decoded);
                if (unescaped == decoded)
                    break;
                decoded = unescaped;
            }

            return decoded;
        }

        /// <summary>
        /// Opens only http and https addresses, after the same decoding; anything else, empty
        /// included, is ignored. Process.Start hands the URL to the shell, and its failures are
        /// logged, not thrown.
        /// </summary>
        public void open_url(string url)
        {
            url = DecodeHttpUrl(url);
            if (string.IsNullOrEmpty(url))
                return;
            if (!url.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
                && !url.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            try
            {
                System.Diagnostics.Process.Start(url);
            }
            catch (Exception ex)
            {
                _log.Error($"Раздел торгов RETP - Ошибка при открытии страницы '{url}' в браузере по умолчанию.", ex);
            }
        }

        /// <summary>
        /// Computed from TabHtmlURI on first read and reused after that, so later settings changes
        /// do not alter it.
        /// </summary>
        public System.Collections.Generic.IEnumerable<Uri> Origins
        {
            get
            {
                if (_origins == null)
                    _origins = new[] { TabHtmlURI };
                return _origins;
            }
        }

        /// <summary>
        /// Stores the script executor used for callbacks and gives the handler the form whose
        /// thread runs its UI-bound calls.
        /// </summary>
        public void OnTabInit(
            IWebScriptExecutor scriptExecutor,
            System.Windows.Forms.Form formMonitoringProcedures,
            IMonitoringProceduresSettings settings)
        {
            _executor = scriptExecutor;
            _ajaxHandler.Ui = formMonitoringProcedures;
            SetProcedureFilter(settings);
        }

        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            SetProcedureFilter(settings);
        }

        /// <summary>
        /// The settings' edition overrides the one taken from the bridge in the constructor. Both
        /// values affect the next TabHtmlURI read.
        /// </summary>
        private void SetProcedureFilter(IMonitoringProceduresSettings settings)
        {
            _amaEdition = settings.GartaroEdition;
            _filterByManagerId = settings.FilterByManagerId;
        }
    }
}
