using valvinia.evrono.Classes.Actions;
using valvinia.evrono.Models;
using log4net;
using Microsoft.Web.WebView2.Core;
using Newtonsoft.Json;
using System;
using System.Text;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace valvinia.evrono.Classes
{
    public class BrowserPageHandler
    {
        private CoreWebView2 _webView;
        private Form _form;
        private string _htmlDirectory;
        private ExtAjax ajax;
        /// <summary>
        /// Semaphore with a count of 1, so browser_external_ajax never runs for two requests at
        /// once; further requests wait in WaitAsync.
        /// </summary>
        private readonly System.Threading.SemaphoreSlim _ajaxGate = new System.Threading.SemaphoreSlim(1, 1);
        private bool _isDisposed;
        /// <summary>
        /// Consulted only through Aborted and never passed to the awaited calls, so a call already
        /// running still finishes, and its result is dropped at the next Aborted check.
        /// </summary>
        private readonly System.Threading.CancellationTokenSource _cts = new System.Threading.CancellationTokenSource();
        private static ILog log = LogManager.GetLogger(typeof(BrowserPageHandler));

        /// <summary>
        /// The request filter and handler are registered here, so no request is intercepted until
        /// this method has run.
        /// </summary>
        public void SetWebView(CoreWebView2 webView, string htmlDirectory, Form form)
        {
            _webView = webView;
            _htmlDirectory = htmlDirectory;
            _form = form;
            ajax.SetUiOwner(form);
            SetupRequestInterception();
        }

        public BrowserPageHandler(string XML, valvinia.mod.evrono.IMethod Связь_с_LORDATEC)
        {
            ajax = new ExtAjax(XML, Связь_с_LORDATEC);
        }

        public void SetSignQueue(System.Collections.Generic.List<SignRequestItem> queue)
        {
            ajax.SetSignQueue(queue);
        }

        public void SetManagers(System.Collections.Generic.List<ManagerSignInfo> managers)
        {
            ajax.SetManagers(managers);
        }

        private void SetupRequestInterception()
        {
            if (_webView == null)
                return;

            _webView.AddWebResourceRequestedFilter("file://*", CoreWebView2WebResourceContext.All);
            _webView.WebResourceRequested += WebResourceRequestedHandler;
        }

        /// <summary>
        /// An async void event handler: HandleWebResourceRequest catches its own exceptions, so
        /// none escape into WebView2's event dispatch.
        /// </summary>
        private async void WebResourceRequestedHandler(object sender, CoreWebView2WebResourceRequestedEventArgs e)
        {
            await HandleWebResourceRequest(e);
        }

        private bool Aborted => _isDisposed || _cts.IsCancellationRequested;

        private async Task HandleWebResourceRequest(CoreWebView2WebResourceRequestedEventArgs e)
        {
            if (Aborted)
                return;

            if (e == null)
                return;

            // Declared outside the try so that the finally block can complete it on every exit
            // path.
            CoreWebView2Deferral deferral = null;
            try
            {
                CoreWebView2WebResourceRequest req;
                // If reading Request or its Uri throws, the method returns before taking a
                // deferral, and WebView2 handles the request itself.
                try {
                    req = e.Request;
                } catch {
                    return;
                }

                string url;
                try {
                    url = req.Uri;
                } catch {
                    return;
                }
                
                // КРИТИЧНО: Проверяем, не является ли это статическим файлом (HTML, CSS, JS, изображения)
                if (IsStaticFileRequest(url))
                {
                    // Для статических файлов НЕ обрабатываем как AJAX и не устанавливаем e.Response
                    return;
                }
                
                // Это AJAX запрос - обрабатываем через ExtAjax
                try {
                    // The deferral lets e.Response be set after the awaits below. Without it,
                    // WebView2 would carry on as soon as the synchronous part of the handler
                    // returned.
                    deferral = e.GetDeferral();
                } catch {
                    return;
                }

                // From here on, early returns leave e.Response unset, and the finally block still
                // completes the deferral.
                if (Aborted)
                    return;
                
                string method = req.Method;
                string postData = null;
                
                // Если POST, читаем тело запроса
                if (method != null && method.Equals("POST", StringComparison.OrdinalIgnoreCase))
                {
                    // Only POST bodies are read. GET and other methods reach ExtAjax with postData
                    // null.
                    System.IO.Stream content = req.Content;
                    if (content != null)
                    {
                        string contentString = await ReadStreamToString(content);
                        postData = contentString;
                    }
                }

                if (Aborted)
                    return;
                
                // Обрабатываем AJAX запрос через ExtAjax
                await _ajaxGate.WaitAsync();
                BrowserAjaxResult BAResult;
                try
                {
                    if (Aborted)
                        return;

                    // Выполняем ajax.browser_external_ajax вне UI потока
                    BAResult = await System.Threading.Tasks.Task.Run(() => ajax.browser_external_ajax(method, url, postData));
                }
                finally
                {
                    // Released in finally, so an exception from browser_external_ajax cannot leave
                    // the gate held and block every later request.
                    _ajaxGate.Release();
                }

                if (Aborted)
                    return;
                
                // Создаем ответный поток для WebView2 на UI потоке безопасно
                System.Action createAction = () =>
                {
                    try {
                        if (Aborted || _webView == null || _webView.Environment == null)
                            return;

                        // A null Content becomes an empty body rather than a failure.
                        MemoryStream ms = new MemoryStream(Encoding.UTF8.GetBytes(BAResult.Content ?? ""));
                        
                        // charset=utf-8 is appended to whatever ContentType the result carries,
                        // for example "Content-Type: application/json; charset=utf-8". File
                        // answers get a second header line, separated by CRLF.
                        string headers = "Content-Type: " + BAResult.ContentType + "; charset=utf-8";
                        if (!string.IsNullOrEmpty(BAResult.ContentDisposition))
                            headers += "\r\nContent-Disposition: " + BAResult.ContentDisposition;

                        CoreWebView2WebResourceResponse response = _webView.Environment.CreateWebResourceResponse(
                            ms,
                            BAResult.StatusCode,
                            BAResult.StatusText,
                            headers
                        );
                        
                        e.Response = response;
                    } catch (Exception ex) {
                         log.Debug("Ошибка при создании ответа: " + ex.Message);
                    }
                };

                // Invoke is synchronous, so e.Response is already set when control reaches the
                // finally that completes the deferral. If the form is missing, disposed or already
                // on its thread, the action runs directly.
                if (_form != null && !_form.IsDisposed && _form.InvokeRequired)
                {
                    try {
                        _form.Invoke(createAction);
                        return;
                    } catch {
                        // If marshalling fails, the response is not set, but the deferral is still
                        // completed by the finally block.
                        return;
                    }
                }

                createAction();
            }
            catch (Exception ex)
            {
                log.Debug("Ошибка обработки запроса: " + ex.Message);
            }
            finally
            {
                // Runs on every exit after GetDeferral succeeded, including the early returns.
                // Errors from Complete are swallowed.
                try {
                    if (deferral != null)
                        deferral.Complete();
                } catch { }
            }
        }

        /// <summary>
        /// Определяет, является ли запрос статическим файлом (HTML, CSS, JS, изображения)
        /// </summary>
        private bool IsStaticFileRequest(string url)
        {
            try
            {
                // A malformed URL makes the Uri constructor throw, and the catch then returns
                // false, so the request goes to ExtAjax.
                Uri uri = new Uri(url);
                string path = uri.AbsolutePath.ToLower();

                // КРИТИЧНО: Сначала проверяем на AJAX параметры - они имеют приоритет
                if (url.Contains("action="))
                    return false; // Это AJAX запрос, не статический файл

                // Проверяем расширения статических файлов
                string[] staticExtensions = {
                    ".html", ".htm", ".css", ".js",
                    ".png", ".jpg", ".jpeg", ".gif", ".ico", ".svg",
                    ".woff", ".woff2", ".ttf", ".eot",
                    ".json", ".xml"
                };

                // Проверяем, начинается ли URL с file:/// (локальные файлы)
                if (url.StartsWith("file:///", StringComparison.OrdinalIgnoreCase))
                {
                    // Проверяем, что это запрос к HTML директории
                    if (!string.IsNullOrEmpty(_htmlDirectory) &&
                        url.Replace("file:///", "").Replace("/", "\\").StartsWith(_htmlDirectory, StringComparison.OrdinalIgnoreCase))
                    {
                        return true; // Статический файл из HTML директории
                    }
                }

                // Compares against the lowercased AbsolutePath, so a query string does not affect
                // the match. .json and .xml files also count as static.
                foreach (string ext in staticExtensions)
                {
                    if (path.EndsWith(ext))
                        return true;
                }

                // Anything that is neither under the HTML directory nor has a listed extension is
                // answered by ExtAjax.
                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Buffers the whole body in memory and decodes it as UTF-8, whatever charset the request
        /// declared.
        /// </summary>
        private async Task<string> ReadStreamToString(System.IO.Stream stream)
        {
            if (stream == null)
                return null;

            using (MemoryStream memoryStream = new MemoryStream())
            {
                await stream.CopyToAsync(memoryStream);
                return Encoding.UTF8.GetString(memoryStream.ToArray());
            }
        }

        /// <summary>
        /// A second call returns at once. The token is cancelled before the handler is removed, so
        /// requests already in progress see Aborted at their next check.
        /// </summary>
        public void Dispose()
        {
            if (_isDisposed)
                return;

            _isDisposed = true;
            
            try {
                _cts.Cancel();
            } catch { }

            if (_webView != null)
            {
                try {
                    _webView.WebResourceRequested -= WebResourceRequestedHandler;
                } catch { }
            }

            try {
                _cts.Dispose();
            } catch { }
        }
    } 
}
