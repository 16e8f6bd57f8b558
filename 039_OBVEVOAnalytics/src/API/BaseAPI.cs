/*
 * Base for HTTP API clients. It keeps a pool of NetClient objects and hands out one not marked
 * busy, creating a new one when none is free. The chosen client stays busy for the length of one
 * GET or POST. On failure it raises OnError and rethrows the error as AnaliticsAPIException with
 * the url; for a WebException it also logs a description built from the server response.
 * Subclasses set how new clients are configured by overriding _NetClientInstance, and may replace
 * GetResponse.
 */
using log4net;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace OBVEVO.Analytics.API
{
    public abstract class BaseAPI
    {
        /// <summary>
        /// Signature for OnError handlers: the API object that failed and the exception wrapped in
        /// APIEventArgs.
        /// </summary>
        public delegate void EventAPIErrorHandler(BaseAPI sender, APIEventArgs args);

        #region Переменные
        
        /// <summary>
        /// Clients are only added in this class and are reused once their IsWorking flag is false;
        /// subclasses may walk the list to update shared headers.
        /// </summary>
        protected IList<NetClient> _Clients = new List<NetClient>();

        private static ILog _log = LogManager.GetLogger(typeof(BaseAPI));

        #endregion

        #region События

        /// <summary>
        /// Raised from each catch block before the wrapped exception is thrown.
        /// </summary>
        public virtual event EventAPIErrorHandler OnError;

        #endregion

        #region Конструкторы

        protected BaseAPI()
        { }

        #endregion

        #region Свойства

        /// <summary>
        /// Возвращает новый экземпляр класса для работы с веб-клиентом
        /// </summary>
        protected virtual NetClient _NetClientInstance
        {
            get
            {
                // Each read builds a separate client with UTF-8 text encoding, plus the configured
                // proxy when proxy use is enabled.
                _log.Debug("Instance Get. Создаем новый экземпляр WebClient");
                NetClient localClient = new NetClient();
                localClient.Encoding = Encoding.UTF8;

                if (Settings.Instance.AUseProxy)
                {
                    localClient.Proxy = Settings.Instance.Proxy;
                }

                return localClient;
            }
        }

        /// <summary>
        /// Возвращает свободный экземпляр класса для работы с веб-клиентом
        /// </summary>
        protected virtual NetClient _FreeClient
        {
            get
            {
                _log.DebugFormat("FreeClient Get: количество клиентов = {0}", _Clients.Count);
                // The list is locked and the chosen client is marked busy before the lock is
                // released, so concurrent requests never share a client.
                lock (_Clients)
                {
                    NetClient localClient = _Clients.FirstOrDefault(c => !c.IsWorking);
                    // The Count check is covered by the null check, since an empty list also
                    // yields null. A new client is marked busy before it is added, so no other
                    // caller can pick it.
                    if (_Clients.Count == 0 || localClient == null)
                    {
                        NetClient newClien = _NetClientInstance;
                        newClien.IsWorking = true;
                        _Clients.Add(newClien);
                        return newClien;
                    }
                    localClient.IsWorking = true;
                    return localClient;
                }
            }
        }

        #endregion

        #region Методы

        /// <summary>
        /// Выполняет запрос.
        /// </summary>
        /// <param name="url">Url сервера.</param>
        /// <returns></returns>
        public virtual string GetResponse(string url)
        {
            _log.DebugFormat("GetResponse. Arguments: url = {0}", url);
            NetClient localClient = null;
            try
            {
                localClient = _FreeClient;
                // Repeats the busy mark already set by _FreeClient.
                localClient.IsWorking = true;
                // The indexer replaces the user-agent on a reused client instead of appending it.
                localClient.Headers["user-agent"] = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0; PAUAnalytics)";
                // The call blocks until the whole body is downloaded; the flag is cleared in
                // finally once it returns or throws.
                return localClient.DownloadString(url);
            }
            catch (WebException ex)
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                // Only a WebException has a server response to describe; other exceptions are
                // logged at debug level only.
                _log.ErrorFormat("Ошибка при отправке запроса на mimelio. {0}", GetWebExceptionText(ex));
                _log.Debug(ex);

                throw new AnaliticsAPIException(ex, url);
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                _log.Debug(ex);
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                if (localClient != null)
                {
                    // Clearing the flag returns the client to the pool; without it every later
                    // call would create a new client.
                    localClient.IsWorking = false;
                }
            }
        }

        /// <summary>
        /// Возвращает расшифровку ошибки запроса.
        /// </summary>
        /// <param name="ex">Ошибка.</param>
        /// <returns>Текст.</returns>
        public string GetWebExceptionText(WebException ex)
        {
            // Passes empty input data, so the description has no input-data part.
            return GetWebExceptionText(ex, string.Empty);
        }

        /// <summary>
        /// Возвращает расшифровку ошибки запроса.
        /// </summary>
        /// <param name="ex">Ошибка.</param>
        /// <param name="data">Входные данные.</param>
        /// <returns>Текст.</returns>
        public string GetWebExceptionText(WebException ex, string data = "")
        {
            // A null Response means no reply arrived, as when the connection fails, so only the
            // fixed connectivity message is returned.
            if (ex.Response != null)
            {
                string address = ex.Response.ResponseUri.ToString();
                // Zero stands for "no HTTP status". A response that is not an HttpWebResponse
                // keeps it and is described by its address alone.
                HttpStatusCode code = (HttpStatusCode)0;

                string text = null;
                if (ex.Response is HttpWebResponse)
                {
                    var response = (HttpWebResponse)ex.Response;

                    code = response.StatusCode;
                    // The body is read only when it is not an HTML page, so error pages do not
                    // fill the log.
                    if (!response.ContentType.Contains("text/html"))
                    {
                        text = GetResponseText(response);
                    }
                }


                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("Адрес: {0}", address);

                if (!string.IsNullOrEmpty(data))
                {
                    sb.AppendFormat(", Входные данные: {0}", data);
                }

                // For a 404 the text gains ", Код ответа: 404 NotFound": the numeric value, then
                // the enum name.
                if (code != (HttpStatusCode)0)
                {
                    sb.AppendFormat(", Код ответа: {0} {1}", (int)code, code);
                    if (!string.IsNullOrEmpty(text))
                    {
                        sb.AppendFormat(", Текст ответа: {0}", text);
                    }
                }

                return sb.ToString();
            }
            else
            {
                return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
            }
        }

        /// <summary>
        /// Возвращает текст ответа сервера.
        /// </summary>
        /// <param name="webResponse">Ответ сервера.</param>
        /// <returns></returns>
        private string GetResponseText(HttpWebResponse webResponse)
        {
            Encoding encode = null;

            try
            {
                // An unknown or empty charset name makes GetEncoding throw ArgumentException, and
                // no body text is returned.
                encode = Encoding.GetEncoding(webResponse.CharacterSet);
            }
            catch (ArgumentException)
            {
                return string.Empty;
            }

            try
            {
                Stream responseStream = webResponse.GetResponseStream();
                // The stream must be seekable, because the method rewinds it after reading;
                // otherwise an empty string is returned.
                if (responseStream.CanRead && responseStream.CanSeek &&
                    encode != null)
                {
                    int bufferSize = 1024;
                    byte[] buffer = new byte[bufferSize];
                    int offset = 0;
                    StringBuilder sb = new StringBuilder();
                    UTF8Encoding utf8 = new UTF8Encoding(false);
                    while ((offset = responseStream.Read(buffer, 0, bufferSize)) > 0)
                    {
                        // UTF-8 chunks are decoded directly; chunks in any other code page are
                        // first converted to UTF-8 bytes and then decoded.
                        if (encode.CodePage == utf8.CodePage)
                        {
                            sb.Append(utf8.GetString(buffer, 0, offset));
                        }
                        else
                        {
                            var convertBufer = Encoding.Convert(encode, utf8, buffer, 0, offset);
                            sb.Append(utf8.GetString(convertBufer));
                        }
                    }
                    // Rewinding leaves the body readable again for any other code that reads this
                    // response.
                    responseStream.Position = 0;

                    return sb.ToString();
                }
                else
                {
                    return string.Empty;
                }
            }
            catch (ObjectDisposedException)
            {
                // A response stream that was already closed gives an empty string instead of an
                // exception.
                return string.Empty;
            }
        }

        /// <summary>
        /// Отпраляем данные
        /// </summary>
        /// <param name="url">Url сервера.</param>
        /// <param name="data">Данные запроса.</param>
        /// <returns></returns>
        public virtual string GetResponsePOST(string url, string data)
        {
            _log.DebugFormat("GetResponsePOST. Arguments: url = {0}", url);
            NetClient localClient = null;
            try
            {
                localClient = _FreeClient;
                localClient.IsWorking = true;
                // The form content type is set only for this call and is cleared in finally,
                // because the same client may later serve a GET.
                localClient.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                return localClient.UploadString(url, "POST", data);
            }
            catch (WebException ex)
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                // Unlike GetResponse, the description here includes the posted data.
                _log.ErrorFormat("Ошибка при отправке запроса на mimelio. {0}", GetWebExceptionText(ex, data));
                _log.Debug(ex);

                throw new AnaliticsAPIException(ex, url);
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                _log.Debug(ex);
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                // Resetting the header keeps the pooled client from sending a form content type on
                // its next request.
                localClient.Headers[HttpRequestHeader.ContentType] = string.Empty;
                if (localClient != null)
                {
                    localClient.IsWorking = false;
                }
            }
        }
        
        #endregion
    }
}
