/*
 * Hosts a browser tab that loads a signing page from the module folder and answers that page's
 * data requests through a bridge. The host calls OnWebResourceHostReady to register a catch-all
 * request handler, then OnTabInit to supply the form, the script executor and the manager filter.
 * A request counts as a data request when its URL contains "action=" and lies under the module
 * folder URL. Each data request is held open and handed to the form's thread, where the session is
 * opened on the first request, the bridge returns JSON, and that JSON becomes the response. A
 * settings change reloads the session and the page's table, and closing the form detaches the
 * handler and closes any open session.
 */
using GARTARO.MonitoringProcedures.Evrono.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Interop.Datamart;

namespace GARTARO.MonitoringProcedures.Evrono
{
    /// <summary>
    /// Класс обработки внешних данных вкладки "АБЭДО".
    /// Запросы страницы на получение данных перехватываются обработчиком веб-ресурсов и передаются в модуль.
    /// </summary>
    [ComVisible(true)]
    public class EvronoTabExternal : ITabInfo, IWebResourceClient
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(EvronoTabExternal));

        /// <summary>
        /// Страница подписания (входит в состав модуля и выгружается вместе с ним).
        /// </summary>
        private const string SIGN_PAGE = @"abrd\index-sign.html";
        /// <summary>
        /// Фильтр запросов веб-браузера - перехватываются все запросы.
        /// Отбор запросов на получение данных выполняется в обработчике.
        /// </summary>
        private const string REQUEST_FILTER = "*";

        /// <summary>
        /// Matched as a plain case-insensitive substring anywhere in the URL, not as a parsed query
        /// parameter.
        /// </summary>
        private const string ACTION_PARAM = "action=";

        private readonly IEvronoTabBridge _bridge;
        /// <summary>
        /// Полный путь к папке модуля (приходит от моста).
        /// </summary>
        private readonly string _webRoot;
        /// <summary>
        /// Single origin, exposed through Origins.
        /// </summary>
        private readonly IEnumerable<Uri> _origins;
        /// <summary>
        /// Префикс URL папки модуля - по нему отсеиваются запросы на внешние данные.
        /// </summary>
        private readonly string _webRootUrl;

        /// <summary>
        /// Set in OnTabInit and cleared on close. While it is null, data requests get an error
        /// response.
        /// </summary>
        private Form _form;
        private IWebScriptExecutor _executor;
        private IWebResourceHost _webResourceHost;
        /// <summary>
        /// Set after OpenSession returns and reset after CloseSession. It decides whether settings
        /// changes refresh the session and whether closing the form closes it.
        /// </summary>
        private bool _sessionOpened;
        /// <summary>
        /// Last filter passed or queued for RefreshSession. OnUpdateSettings compares against it to
        /// skip unchanged values.
        /// </summary>
        private Guid? _filterManagerId;

        public EvronoTabExternal(IEvronoTabBridge bridge)
        {
            if (bridge == null)
                throw new ArgumentNullException(nameof(bridge));

            _bridge = bridge;
            _webRoot = bridge.GetWebRoot();
            _webRootUrl = new Uri(_webRoot).AbsoluteUri.TrimEnd('/') + '/';
            _origins = new[] { new Uri("file://") };
        }

        public string TabName => "АБЭДО";
        public string IFrameName => "evrono-frame";
        public string HostObjectName => "external";
        /// <summary>
        /// SIGN_PAGE is relative, so Path.Combine appends it to the module folder path.
        /// </summary>
        public Uri TabHtmlURI => new Uri(Path.Combine(_webRoot, SIGN_PAGE));
        public IEnumerable<Uri> Origins => _origins;

        public void OnWebResourceHostReady(IWebResourceHost host)
        {
            _webResourceHost = host;
            // With the "*" filter every browser request reaches the handler. Requests that are not
            // data requests are returned from without a response.
            host.AddWebResourceHandler(REQUEST_FILTER, OnWebResourceRequested);
        }

        public void OnTabInit(IWebScriptExecutor scriptExecutor, Form formMonitoringProcedures,
            IMonitoringProceduresSettings settings)
        {
            _executor = scriptExecutor;
            _form = formMonitoringProcedures;
            // Null settings give a null filter.
            _filterManagerId = settings?.FilterByManagerId;

            formMonitoringProcedures.FormClosed += OnFormClosed;

            // OnWebResourceHostReady must run before this. Otherwise no handler exists, and the
            // tab only logs the error.
            if (_webResourceHost == null)
                _log.Error("Мониторинг процедур - браузер формы не был настроен, вкладка АБЭДО работать не будет.");

            _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresEVRONO.ToString());
        }

        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            var newFilter = settings?.FilterByManagerId;
            // Nullable comparison: both null, or both holding the same Guid, counts as unchanged.
            if (_filterManagerId == newFilter)
                return;

            _filterManagerId = newFilter;

            // Если сессия ещё не открыта, достаточно запомнить фильтр
            // (применится при открытии сессии).
            if (!_sessionOpened)
                return;

            try
            {
                // If this throws, the failure is only logged, and the new filter stays stored.
                _bridge.RefreshSession(_filterManagerId);
                // Команда открытой странице - перечитать данные с учётом нового фильтра.
                _executor.ExecuteVoidScriptAsync(JavascriptCodeHelper.GetJavascriptCode("window.refreshTable"));
            }
            catch (Exception exc)
            {
                _log.Error("Мониторинг процедур - не удалось обновить список управляющих на вкладке АБЭДО.", exc);
            }
        }

        private void OnWebResourceRequested(object sender, WebResourceRequestedEventArgs e)
        {
            if (!IsDataRequest(e.Url))
                return;

            if (_form == null)
            {
                _log.Error("Мониторинг процедур - запрос данных АБЭДО пришёл до готовности вкладки.");
                e.Respond(ErrorResponse("Вкладка ещё не готова."));
                return;
            }

            // The deferral keeps the request pending after this handler returns, so the response
            // can be sent later from the form's thread.
            var deferral = e.GetDeferral();
            try
            {
                // Модуль работает в главном потоке формы.
                _form.BeginInvoke((Action)(() => HandleModuleRequest(e, deferral)));
            }
            catch (Exception exc)
            {
                _log.Error("Мониторинг процедур - не удалось передать запрос страницы АБЭДО в модуль.", exc);
                deferral.Dispose();
            }
        }

        private void HandleModuleRequest(WebResourceRequestedEventArgs e, IDisposable deferral)
        {
            try
            {
                // The session is opened lazily on the form's thread, before the bridge handles the
                // first request.
                OpenSessionIfNeeded();

                _log.DebugFormat("Мониторинг процедур - запрос АБЭДО {0} {1}", e.Method, e.Url);
                var json = _bridge.WebRequest(e.Method, e.Url, e.PostData);
                e.Respond(ToWebResourceResponse(json));
            }
            catch (Exception exc)
            {
                _log.Error($"Мониторинг процедур - ошибка обработки запроса АБЭДО '{e.Url}'.", exc);
                // The exception message reaches the page as JSON with status 500.
                e.Respond(ErrorResponse(exc.Message));
            }
            finally
            {
                // Released in finally, so the request completes whether it succeeded or failed.
                deferral.Dispose();
            }
        }

        /// <summary>
        /// Сессия подготавливается при первом запросе страницы: открытие сессии и первоначальная загрузка данных.
        /// </summary>
        private void OpenSessionIfNeeded()
        {
            if (_sessionOpened)
                return;

            // The returned strings are only logged. If OpenSession throws, the flag stays false
            // and the next request tries again.
            var openError = _bridge.OpenSession(_form);
            _sessionOpened = true;
            _log.DebugFormat("Мониторинг процедур - сессия АБЭДО открыта: {0}", openError);

            // The first load uses whatever filter was stored by OnTabInit or by an earlier
            // OnUpdateSettings.
            var dataError = _bridge.RefreshSession(_filterManagerId);
            _log.DebugFormat("Мониторинг процедур - данные АБЭДО загружены: {0}", dataError);
        }

        private bool IsDataRequest(string url)
        {
            if (string.IsNullOrEmpty(url))
                return false;

            // Запрос на получение данных - содержит параметр action=
            if (url.IndexOf(ACTION_PARAM, StringComparison.OrdinalIgnoreCase) < 0)
                return false;

            return url.StartsWith(_webRootUrl, StringComparison.OrdinalIgnoreCase);
        }

        private WebResourceResponse ToWebResourceResponse(string json)
        {
            // For example, a JSON "null" from the bridge deserializes to null and yields an error
            // response.
            var response = JsonConvert.DeserializeObject<EvronoWebResponse>(json);
            if (response == null)
                return ErrorResponse("Модуль вернул пустой ответ.");

            return new WebResourceResponse
            {
                StatusCode = response.StatusCode,
                StatusText = response.StatusText,
                ContentType = response.ContentType,
                Content = response.Content,
                ContentDisposition = response.ContentDisposition
            };
        }

        /// <summary>
        /// Ответ с ошибкой для страницы в формате JSON.
        /// </summary>
        private WebResourceResponse ErrorResponse(string message)
        {
            // Same shape as a bridge failure, so the page can handle both kinds of error the same
            // way.
            return new WebResourceResponse
            {
                StatusCode = 500,
                StatusText = "Internal Server Error",
                ContentType = "application/json",
                Content = JsonConvert.SerializeObject(new { Success = false, Error = message })
            };
        }

        private void OnFormClosed(object sender, FormClosedEventArgs e)
        {
            if (_webResourceHost != null)
            {
                // Detaching first stops new requests from reaching the handler once the form is
                // gone.
                _webResourceHost.RemoveWebResourceHandler(OnWebResourceRequested);
                _webResourceHost = null;
            }

            if (_form != null)
            {
                // Unsubscribing means this handler runs at most once for this form.
                _form.FormClosed -= OnFormClosed;
                _form = null;
            }

            if (!_sessionOpened)
                return;

            try
            {
                _bridge.CloseSession();
            }
            catch (Exception exc)
            {
                _log.Error("Мониторинг процедур - ошибка при закрытии сессии АБЭДО.", exc);
            }

            // Reset even when CloseSession throws, so the session is not closed twice.
            _sessionOpened = false;
        }
    }
}
