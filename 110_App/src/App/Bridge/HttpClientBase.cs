using System;
using System.Net;
using System.IO;
using System.Text;
using System.Web.Script.Serialization;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using log4net;
using gartaro.datamart;
using App.Resources;

namespace App.Bridge
{
    /// <summary>
    /// Базовый класс для работы с запросами-ответами в формате JSON
    /// </summary>
    public abstract class HttpClientBase
    {
        #region Поля

        #region Настройки
        /// <summary>
        /// Базовый адрес сервиса
        /// </summary>
        public String baseUrl;

        /// <summary>
        /// Включена ли отладка (true если включена)
        /// Параметры для логов
        /// </summary>
        public Boolean loggingEnabled;
        #endregion
        /// <summary>
        /// Proxy сервер через который будет происходить запрос к серверу.
        /// </summary>
        public String proxyHost;
        /// <summary>
        /// Порт Proxy сервера через который будет происходить запрос к серверу.
        /// </summary>
        public Int32 proxyPort;
        /// <summary>
        /// Логин для Proxy сервера через который будут слаться запросы
        /// </summary>
        public String proxyUserName;
        /// <summary>
        /// Пароль для Proxy сервера через который будут слаться запросы
        /// </summary>
        public String proxyPassword;
        /// <summary>
        /// This field is not read by any method here.
        /// </summary>
        public Boolean useFormEncoding;

        /// <summary>
        /// methodOverride, contentType and headerConfigurator are one-shot. CreateRequest applies
        /// each and then resets it, so they must be set just before that request. Because they are
        /// instance state, concurrent requests on one client interfere.
        /// </summary>
        protected String methodOverride;
        protected Action<WebHeaderCollection> headerConfigurator;
        public Action<String> debugLog;
        public Action<String> errorLog;

        protected abstract String GetClientName();

        #endregion

        #region Константы

        /// <summary>
        /// Content type по умолчанию для запроса
        /// </summary>
        private const String defaultContentType = "application/x-www-form-urlencoded";

        /// <summary>
        /// This is the default content type. CreateRequest restores it after every request.
        /// </summary>
        protected String contentType = StringTable.Z();

        #endregion

        #region Конструкторы

        /// <summary>
        /// Вычитывает настройки из конфигурационного файла и устанавливает их в полях класса
        /// </summary>
        /// <param name="baseUrl"> Новое значение для базового адреса сервиса </param>
        public HttpClientBase(String baseUrl = null)
        {
            // An explicit baseUrl is applied first, but a non-empty URL from app settings in
            // ConfigureLogging overrides it.
            if (!String.IsNullOrEmpty(baseUrl))
                this.baseUrl = baseUrl;
            ConfigureLogging();
        }

        /// <summary>
        /// Reads app settings once per concrete type: "&lt;FullTypeName&gt;" plus a suffix for the
        /// URL, and one shared key for logging. Values other than the two recognised ones leave
        /// logging off.
        /// </summary>
        protected void ConfigureLogging()
        {
            Type type = GetType();
            String typeName = type.FullName;
            ClientConfig config = null;
            // Nothing adds to configCache, so every construction re-reads the configuration and
            // creates a fresh ClientConfig.
            if (!configCache.TryGetValue(typeName, out config))
            {
                config = new ClientConfig();
                ILog logger = LogManager.GetLogger(type);
                config.ErrorSink = delegate(String message) { logger.Error(message); };
                config.DebugSink = delegate(String message) { logger.Debug(message); };
                NameValueCollection appSettings = ConfigurationManager.AppSettings;
                String urlKey = typeName + StringTable.beT(), logKey = StringTable.bet();
                String urlValue = appSettings[urlKey], logValue = appSettings[logKey];
                if (!String.IsNullOrEmpty(urlValue))
                    config.BaseUrl = urlValue;
                if (!String.IsNullOrEmpty(logValue))
                {
                    // The comparison ignores case because the value is upper-cased first.
                    String upperValue = logValue.ToUpper();
                    if (upperValue == StringTable.beU())
                        config.LogEnabled = true;
                    else if (upperValue == StringTable.beu())
                        config.LogEnabled = false;
                }
            }
            errorLog = config.ErrorSink;
            debugLog = config.DebugSink;
            if (!String.IsNullOrEmpty(config.BaseUrl))
                baseUrl = config.BaseUrl;
            loggingEnabled = config.LogEnabled;
        }

        protected class ClientConfig
        {
            internal String BaseUrl;
            internal Boolean LogEnabled;
            internal Action<String> DebugSink;
            internal Action<String> ErrorSink;
        }
        /// <summary>
        /// Конфигурируем прокси HttpWebRequest
        /// </summary>
        protected void ApplyProxy(HttpWebRequest request)
        {
            // No proxy host means the request keeps the default system proxy. The port is used
            // only together with a host.
            if (!String.IsNullOrEmpty(proxyHost))
            {
                WebProxy proxy = new WebProxy(proxyHost, proxyPort);
                // Credentials are attached only when a user name is set; the password alone is
                // ignored.
                if (!String.IsNullOrEmpty(proxyUserName))
                    proxy.Credentials = new NetworkCredential(proxyUserName, proxyPassword);
                request.Proxy = proxy;
            }
        }

        /// <summary>
        /// Базовая настройка HttpWebRequest
        /// </summary>
        /// <param name="url">Адрес сервера</param>
        protected HttpWebRequest CreateRequest(String url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            ApplyProxy(request);
            // Logged before the override is consumed below, so the method line reflects
            // methodOverride. Plain GETs log no method.
            if (loggingEnabled)
                LogRequest(url);
            if (!String.IsNullOrEmpty(methodOverride))
            {
                request.Method = methodOverride;
                // Cleared after use, so a following Get falls back to the default GET.
                methodOverride = null;
            }
            request.ContentType = contentType;
            // Reset after use, so PostJson's JSON type applies only to the request it prepared.
            contentType = StringTable.Z();
            if (headerConfigurator != null)
            {
                headerConfigurator(request.Headers);
                headerConfigurator = null;
            }
            return request;
        }

        private void LogRequest(String url)
        {
            if (debugLog != null)
            {
                debugLog(StringTable.beV());
                debugLog(StringTable.bev() + GetClientName());
                debugLog(StringTable.beW() + url);
                if (!String.IsNullOrEmpty(methodOverride))
                    debugLog(StringTable.bew() + methodOverride);
            }
        }

        /// <summary>
        /// Вызывается при любых ошибках в сетевых запросах. Умеем делать запись в логи.
        /// </summary>
        protected virtual Exception LogException(Exception exception)
        {
            if (errorLog != null)
            {
                errorLog(StringTable.beX());
                errorLog(StringTable.bev() + GetClientName());
                errorLog(StringTable.bex() + exception.GetType().FullName);
                errorLog(StringTable.beY() + exception.Message);
                // URL, status and body are logged only for HttpResponseException and its
                // subclasses.
                HttpResponseException responseException = exception as HttpResponseException;
                if (responseException != null)
                {
                    errorLog(StringTable.beW() + responseException.RequestUrl);
                    errorLog(StringTable.bey() + responseException.StatusCode.ToString());
                    errorLog(StringTable.beZ() + responseException.ResponseBody);
                }
                if (exception.InnerException != null)
                    errorLog(StringTable.bez() + exception.InnerException.Message);
            }
            return exception;
        }

        /// <summary>
        /// Формирует универсаль
        /// </summary>
        /// <param name="url"> Адрес запроса </param>
        /// <param name="statusCode"> Полученный статус код со стороны сервера. </param>
        protected String Get(String url, out HttpStatusCode statusCode)
        {
            HttpWebRequest request = CreateRequest(url);
            return Send(request, out statusCode);
        }

        /// <summary>
        /// Получаем данные с сервера по url
        /// </summary>
        /// <param name="url"> URL </param>
        /// <returns> Объект возвращенный сервером и приведенный JavascriptSerializer к типу T </returns>
        protected T GetJson<T>(String url)
        {
            HttpStatusCode statusCode;
            String body = Get(url, out statusCode);
            ThrowIfNotOk(url, statusCode, body);
            return Deserialize<T>(url, statusCode, body);
        }

        /// <summary>
        /// Если код не ОК - возвращаем исключение
        /// </summary>
        protected void ThrowIfNotOk(String url, HttpStatusCode statusCode, String body)
        {
            // Any status but 200 counts as failure, including 201 and 204.
            if (HttpStatusCode.OK != statusCode)
                throw LogException(new UnsuccessfulResponseException(url, statusCode, body));
        }

        protected T Deserialize<T>(String url, HttpStatusCode statusCode, String body)
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            try
            {
                // JavaScriptSerializer enforces its default MaxJsonLength, and a larger body fails
                // here as a DeserializationException.
                return serializer.Deserialize<T>(body);
            }
            catch (Exception ex)
            {
                throw LogException(new DeserializationException(url, statusCode, body, ex));
            }
        }

        /// <summary>
        /// Wraps a caller-supplied conversion so that its failure is logged with the request
        /// context.
        /// </summary>
        protected TResult Execute<TSource, TResult>(String url, HttpStatusCode statusCode, String body, TSource source, Func<TSource, TResult> convert)
        {
            try
            {
                return convert(source);
            }
            catch (Exception ex)
            {
                throw LogException(new RequestExecutionException(StringTable.bFA(), url, statusCode, body, ex));
            }
        }

        public class ApiExceptionBase : Exception
        {
            public String RequestUrl, ResponseBody;
            public HttpStatusCode StatusCode;
            public ApiExceptionBase(String message, String requestUrl, HttpStatusCode statusCode, String responseBody)
                : base(message)
            {
                StatusCode = statusCode;
                ResponseBody = responseBody;
                RequestUrl = requestUrl;
            }
            public ApiExceptionBase(String message, String requestUrl, HttpStatusCode statusCode, String responseBody, Exception innerException)
                : base(message, innerException)
            {
                StatusCode = statusCode;
                ResponseBody = responseBody;
                RequestUrl = requestUrl;
            }
        }

        public class HttpResponseException : ApiExceptionBase
        {
            public HttpResponseException(String message, String requestUrl, HttpStatusCode statusCode, String responseBody) : base(message, requestUrl, statusCode, responseBody) { }
            public HttpResponseException(String message, String requestUrl, HttpStatusCode statusCode, String responseBody, Exception innerException) : base(message, requestUrl, statusCode, responseBody, innerException) { }
        }

        public class UnsuccessfulResponseException : HttpResponseException
        {
            public UnsuccessfulResponseException(String requestUrl, HttpStatusCode statusCode, String responseBody) : base(StringTable.EyU(), requestUrl, statusCode, responseBody) { }
            public UnsuccessfulResponseException(String requestUrl, HttpStatusCode statusCode, String responseBody, Exception innerException)
                : base(StringTable.EyU(), requestUrl, statusCode, responseBody, innerException)
            { }
        }

        public class DeserializationException : HttpResponseException
        {
            public DeserializationException(String requestUrl, HttpStatusCode statusCode, String responseBody) : base(StringTable.Eyu(), requestUrl, statusCode, responseBody) { }
            public DeserializationException(String requestUrl, HttpStatusCode statusCode, String responseBody, Exception innerException)
                : base(StringTable.Eyu(), requestUrl, statusCode, responseBody, innerException)
            { }
        }

        public class RequestExecutionException : HttpResponseException
        {
            public RequestExecutionException(String message, String requestUrl, HttpStatusCode statusCode, String responseBody) : base(message, requestUrl, statusCode, responseBody) { }
            public RequestExecutionException(String message, String requestUrl, HttpStatusCode statusCode, String responseBody, Exception innerException)
                : base(message, requestUrl, statusCode, responseBody, innerException)
            { }
        }
        /// <summary>
        /// Передаем массив байтов в теле запроса на сервер
        /// </summary>
        /// <param name="request"> Запрос </param>
        /// <param name="data"> Тело запроса ввиде массива байтов </param>
        protected void WriteBody(HttpWebRequest request, Byte[] data)
        {
            // A null or empty body sends Content-Length 0 without opening the request stream.
            if (data == null || data.Length == 0)
            {
                request.ContentLength = 0;
                return;
            }
            // ContentLength must be set before GetRequestStream, or the request cannot be buffered
            // with a known length.
            request.ContentLength = data.Length;
            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
                stream.Flush();
                stream.Close();
            }
        }

        /// <summary>
        /// Формирует universal request. POST
        /// </summary>
        /// <param name="url"> Адрес запроса </param>
        /// <param name="text"> Запрос на сервер </param>
        /// <param name="statusCode"> Полученный статус код со стороны сервера. </param>
        protected String PostText(String url, String text, out HttpStatusCode statusCode)
        {
            if (loggingEnabled && debugLog != null)
                debugLog(StringTable.bFa() + text);
            // Always encoded as UTF-8, whatever charset contentType declares.
            Byte[] data = Encoding.UTF8.GetBytes(text);
            return PostBytes(url, data, out statusCode);
        }

        /// <summary>
        /// Формирует universal request. POST
        /// </summary>
        /// <param name="url">Адрес запроса</param>
        /// <param name="data">запрос в виде массива байтов</param>
        /// <param name="statusCode">Полученный статус код со стороны сервера.</param>
        protected String PostBytes(String url, Byte[] data, out HttpStatusCode statusCode)
        {
            // Must be set before CreateRequest, which consumes it.
            methodOverride = StringTable.aK();
            HttpWebRequest request = CreateRequest(url);
            WriteBody(request, data);
            return Send(request, out statusCode);
        }

        protected T PostBytesAs<T>(String url, Byte[] data)
        {
            HttpStatusCode statusCode;
            String body = PostBytes(url, data, out statusCode);
            ThrowIfNotOk(url, statusCode, body);
            return Deserialize<T>(url, statusCode, body);
        }

        protected T PostTextAs<T>(String url, String text)
        {
            HttpStatusCode statusCode;
            String body = PostText(url, text, out statusCode);
            ThrowIfNotOk(url, statusCode, body);
            return Deserialize<T>(url, statusCode, body);
        }

        /// <summary>
        /// Общий метод отправки данных на сервер
        /// </summary>
        /// <param name="url"> адрес сервера </param>
        /// <param name="value"> объект сериализации для POST </param>
        protected T PostJson<T>(String url, Object value)
        {
            // Set before the call chain reaches CreateRequest, which applies it once and then
            // resets it.
            contentType = StringTable.bFB();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            String json = serializer.Serialize(value);
            return PostTextAs<T>(url, json);
        }

        /// <summary>
        /// Обработчик запросов в случае если все нормально возвращаем всю строку, если есть ошибка возвращаем 100 строк для логов
        /// </summary>
        /// <param name="statusCode"> Статус код </param>
        /// <param name="reader"> StreamReader для результата запроса. </param>
        protected String ReadResponse(HttpStatusCode statusCode, StreamReader reader)
        {
            // Success reads the whole body. Any other status keeps at most 100 lines, only for
            // logging and exceptions.
            String body = HttpStatusCode.OK == statusCode ? reader.ReadToEnd() : ReadLines(reader);
            if (loggingEnabled && debugLog != null)
                debugLog(StringTable.bFb() + body);
            return body;
        }

        /// <summary>
        /// Читаем только 100 строк
        /// </summary>
        protected static String ReadLines(StreamReader reader)
        {
            StringBuilder builder = new StringBuilder();
            // A cap of 100 lines, not bytes, so very long lines are still read in full.
            for (Int32 index = 0; index < 100; index++)
            {
                String line = reader.ReadLine();
                if (line == null)
                    break;
                builder.AppendLine(line);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Читает ответ сервера в виде массива байтов
        /// </summary>
        protected Byte[] ReadBytes(String url, HttpWebRequest request)
        {
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (Stream stream = response.GetResponseStream())
            {
                HttpStatusCode statusCode = response.StatusCode;
                if (HttpStatusCode.OK != statusCode)
                {
                    using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                    {
                        String body = ReadLines(reader);
                        throw LogException(new UnsuccessfulResponseException(url, statusCode, body));
                    }
                }
                // A response without a Content-Length header, as with chunked responses, is read
                // to its end; otherwise the buffer is sized from that header.
                if (string.IsNullOrEmpty(response.Headers[HttpResponseHeader.ContentLength]))
                {
                    MemoryStream memory = new MemoryStream();
                    stream.CopyTo(memory);
                    return memory.ToArray();
                }
                int length = int.Parse(response.Headers[HttpResponseHeader.ContentLength]);
                Byte[] data = new Byte[length];
                int offset = 0;
                while (offset < length)
                {
                    int read = stream.Read(data, offset, length - offset);
                    // If the stream ends early, the buffer is returned with zero-filled tail bytes
                    // and no error.
                    if (read <= 0)
                        break;
                    offset += read;
                }
                return data;
            }
        }

        /// <summary>
        /// Отправляет запрос и читает ответ сервера
        /// </summary>
        /// <param name="request"> Запрос HttpWebRequest </param>
        /// <param name="statusCode"> Полученный статус код со стороны сервера. </param>
        protected String Send(HttpWebRequest request, out HttpStatusCode statusCode)
        {
            try
            {
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    using (Stream stream = response.GetResponseStream())
                    {
                        using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            // Reached only on success. HttpWebRequest throws a WebException for
                            // most error statuses, which the catch below handles.
                            statusCode = response.StatusCode;
                            return ReadResponse(statusCode, reader);
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse errorResponse = ex.Response as HttpWebResponse;
                // With no HTTP response at all, as on DNS or connection failure, the status is
                // reported as 0.
                statusCode = errorResponse == null ? (HttpStatusCode)0 : errorResponse.StatusCode;
                if (ex.Response != null)
                    ex.Response.Close();
                // The body of the error response is not read; the exception carries a fixed string
                // instead.
                throw LogException(new HttpResponseException(StringTable.bFC(), request.RequestUri.OriginalString, statusCode, StringTable.ao(), ex));
            }
        }

        #endregion
        private static Dictionary<String, ClientConfig> configCache = new Dictionary<String, ClientConfig>();

    }
}
