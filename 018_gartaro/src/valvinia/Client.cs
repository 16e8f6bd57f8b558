/*
 * Base for HTTP clients of external services built on HttpWebRequest. It offers GET and POST
 * helpers that read the response text, require status 200 and deserialize JSON. The constructor
 * fills per-type options: a base URL from the app config key formed from the full type name, a
 * verbose flag shared by all clients, and log4net-backed log delegates. Per-call options Method,
 * ContentType and PrepareHeaders are set just before CreateHttpWebRequest, which applies them and
 * then resets them, so each affects only the next request. Failures become a small exception
 * hierarchy carrying url, status and body, and are written to the error log through logged before
 * being thrown.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;

namespace gartaro.valvinia
{

    /// <summary>
    /// Базовый класс клиента для внешних сервисов на основе HttpWebRequest
    /// </summary>
    public abstract class Client
    {

        /// <summary>
        /// Looked up by full type name in ReadOptionsFromConfig and shared by every instance of
        /// every subclass.
        /// </summary>
        static Dictionary<string, static_settings> dic = new Dictionary<string, static_settings>();
        protected class static_settings
        {
            internal string base_url;
            internal bool verbose_mode;
            internal Action<string> write_to_verbose_log;
            internal Action<string> write_to_error_log;
        }

        /// <summary>
        /// An explicit base_url is set first, but ReadOptionsFromConfig runs afterwards and
        /// replaces it whenever the config has a non-empty value, so the config wins.
        /// </summary>
        public Client(string base_url = null)
        {
            if (!string.IsNullOrEmpty(base_url))
            {
                this.base_url = base_url;
            }
            ReadOptionsFromConfig();
        }


        protected void ReadOptionsFromConfig()
        {
            Type type = GetType();
            string qualified_name = type.FullName;
            static_settings settings;
            if (!dic.TryGetValue(qualified_name, out settings))
            {
                settings = new static_settings();
                var log = LogManager.GetLogger(type);

                // The loggers are created for the concrete subclass type, so each service logs
                // under its own name.
                settings.write_to_error_log = (string msg) => { log.Error(msg); };
                settings.write_to_verbose_log = (string msg) => { log.Debug(msg); };

                NameValueCollection app_settings = ConfigurationManager.AppSettings;

                // A subclass whose full name is N reads the key "N.base-url"; the verbose key is
                // the same for all clients.
                string app_key = qualified_name + ".base-url";
                string verbose_key = "valvinia.verbose-mode";

                string base_url = app_settings[app_key];
                string verbose_mode = app_settings[verbose_key];

                if (!string.IsNullOrEmpty(base_url))
                {
                    settings.base_url = base_url;
                }

                if (!string.IsNullOrEmpty(verbose_mode))
                {
                    // The value is upper-cased before matching, so "true" or "True" turn verbose
                    // mode on; any other value leaves it false.
                    switch (verbose_mode.ToUpper())
                    {
                        case "TRUE":
                            settings.verbose_mode = true;
                            break;
                        case "FALSE":
                            settings.verbose_mode = false;
                            break;
                    }
                }
            }

            write_to_error_log = settings.write_to_error_log;
            write_to_verbose_log = settings.write_to_verbose_log;

            // The instance base_url is replaced only when the settings have one; otherwise the
            // constructor argument, or null, stays.
            if (!string.IsNullOrEmpty(settings.base_url))
            {
                base_url = settings.base_url;
            }

            // Unlike base_url, this is always overwritten; it is false when the key is missing or
            // not recognised.
            verbose_mode = settings.verbose_mode;
        }


        private const string contentType_urlencoded = @"application/x-www-form-urlencoded";


        public string base_url;

        public bool verbose_mode;

        /// <summary>
        /// Здесь разработчик клиента должен ассоциировать получение логов от безопасного клиента 
        /// </summary>
        public Action<string> write_to_verbose_log;

        /// <summary>
        /// Здесь разработчик клиента должен ассоциировать получение логов от безопасного клиента 
        /// </summary>
        public Action<string> write_to_error_log;


        public string proxy_host;

        public int proxy_port;

        public string proxy_login;

        public string proxy_password;

        public bool test_mode;


        /// <summary>
        /// Used only to label the log lines.
        /// </summary>
        protected abstract string ServiceName();


        /// <summary>
        /// A proxy is set only when proxy_host is non-empty, and credentials only when proxy_login
        /// is non-empty.
        /// </summary>
        protected void SafeFixProxy(HttpWebRequest request)
        {
            if (!string.IsNullOrEmpty(proxy_host))
            {
                WebProxy proxy = new WebProxy(proxy_host, proxy_port);
                if (!string.IsNullOrEmpty(proxy_login))
                {
                    proxy.Credentials = new NetworkCredential(proxy_login, proxy_password);
                }
                request.Proxy = proxy;
            }
        }


        /// <summary>
        /// Uses up the one-shot options. Method is applied and then cleared, ContentType is applied
        /// and reset to urlencoded, and PrepareHeaders is invoked and cleared. A subclass must
        /// therefore set them right before the call that builds the request.
        /// </summary>
        protected HttpWebRequest CreateHttpWebRequest(string url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            SafeFixProxy(request);
            if (verbose_mode)
            {
                // Runs before Method is cleared, so the log shows this request's Method.
                VerboseCreateHttpWebRequest(url);
            }

            // With no Method set, the request keeps HttpWebRequest's default of GET.
            if (!string.IsNullOrEmpty(Method))
            {
                request.Method = Method;
                Method = null;
            }

            request.ContentType = ContentType;
            ContentType = contentType_urlencoded;

            if (null != PrepareHeaders)
            {
                PrepareHeaders(request.Headers);
                PrepareHeaders = null;
            }

            return request;
        }


        /// <summary>
        /// Тип передаваемого контента.
        /// На случай, если необходим, отличный от contentType_urlencoded.
        /// </summary>
        protected string ContentType = contentType_urlencoded;


        /// <summary>
        /// Устанавливаемый на каждый вызов способ обращения.
        /// Устанавливается из HttpPost.
        /// </summary>
        protected string Method;


        protected Action<WebHeaderCollection> PrepareHeaders;


        private void VerboseCreateHttpWebRequest(string url)
        {
            if (null != write_to_verbose_log)
            {
                write_to_verbose_log("Вызов внешнего сервиса");
                write_to_verbose_log("    сервис:" + ServiceName());
                write_to_verbose_log("    url:" + url);
                if (!string.IsNullOrEmpty(Method))
                {
                    write_to_verbose_log("    Method:" + Method);
                }
            }
        }


        /// <summary>
        /// Returns the exception it was given, so callers write throw logged(...) to log and throw
        /// in one step. It logs the HTTP details only for HttpResponseException, and only one level
        /// of inner message.
        /// </summary>
        protected virtual System.Exception logged(System.Exception ex)
        {
            if (null != write_to_error_log)
            {
                write_to_error_log("При обращении к внешнему сервису возникла исключительная ситуация!");
                write_to_error_log("    сервис:" + ServiceName());
                write_to_error_log("    class:" + ex.GetType().FullName);
                write_to_error_log("    message:" + ex.Message);

                HttpResponseException hr_ex = ex as HttpResponseException;
                if (null != hr_ex)
                {
                    write_to_error_log("    url:" + hr_ex.url);
                    write_to_error_log("    status:" + hr_ex.status.ToString());
                    write_to_error_log("    response body:" + hr_ex.response_body);
                }

                if (null != ex.InnerException)
                {
                    write_to_error_log("    InnerException:" + ex.InnerException.Message);
                }
            }

            return ex;
        }


        /// <summary>
        /// Inside Client this nested name hides System.Exception, which is why the code names
        /// System.Exception in full elsewhere.
        /// </summary>
        public class Exception : System.Exception
        {
            /// <summary>
            /// This constructor leaves url and response_body null and status 0.
            /// </summary>
            public Exception(string message) : base(message) { }

            public Exception(string message, string url, HttpStatusCode status, string response_body) : base(message)
            {
                this.status = status;
                this.response_body = response_body;
                this.url = url;
            }

            public Exception(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException) : base(message, innerException)
            {
                this.status = status;
                this.response_body = response_body;
                this.url = url;
            }

            public string url;

            public HttpStatusCode status;

            public string response_body;
        }


        /// <summary>
        /// Base for the failures tied to an HTTP exchange, so logged prints their url, status and
        /// body.
        /// </summary>
        public class HttpResponseException : Exception
        {
            public HttpResponseException(string message, string url, HttpStatusCode status, string response_body)
                : base(message, url, status, response_body)
            { }

            public HttpResponseException(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException)
                : base(message, url, status, response_body, innerException)
            { }
        }


        public class HttpStatusCode_not_OK_Exception : HttpResponseException
        {
            public HttpStatusCode_not_OK_Exception(string url, HttpStatusCode status, string response_body)
                : base("HTTPCODE is not ok!", url, status, response_body)
            { }

            public HttpStatusCode_not_OK_Exception(string url, HttpStatusCode status, string response_body, System.Exception innerException)
                : base("HTTPCODE is not ok!", url, status, response_body, innerException)
            { }

        }


        public class Can_not_parse_response_Exception : HttpResponseException
        {
            public Can_not_parse_response_Exception(string url, HttpStatusCode status, string response_body)
                : base("can not parse response!", url, status, response_body)
            { }

            public Can_not_parse_response_Exception(string url, HttpStatusCode status, string response_body, System.Exception innerException)
                : base("can not parse response!", url, status, response_body, innerException)
            { }

        }


        public class Parsed_response_is_not_valid_Exception : HttpResponseException
        {
            public Parsed_response_is_not_valid_Exception(string message, string url, HttpStatusCode status, string response_body)
                : base(message, url, status, response_body)
            { }

            public Parsed_response_is_not_valid_Exception(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException)
                : base(message, url, status, response_body, innerException)
            { }

        }


        /// <summary>
        /// Reads the text through ReadResponse, which gives back a non-200 status without throwing
        /// when GetResponse doesn't throw.
        /// </summary>
        protected string HttpGet(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = CreateHttpWebRequest(url);
            return ReadResponse(request, out status);
        }


        /// <summary>
        /// Chains a GET, the 200 check and JSON parsing; any other status throws before parsing.
        /// </summary>
        protected T HttpGet_DeserializeOkResponse<T>(string url)
        {
            HttpStatusCode status;
            string response_body = HttpGet(url, out status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }


        protected void CheckStatusOK(string url, HttpStatusCode status, string response_body)
        {
            // Only exactly 200 passes, so 201 or 204 also throw.
            if (HttpStatusCode.OK != status)
            {
                throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
            }
        }


        protected T DeserializeResponse<T>(string url, HttpStatusCode status, string response_body)
        {
            JavaScriptSerializer se = new JavaScriptSerializer();
            try
            {
                // A Newtonsoft.Json failure is wrapped in Can_not_parse_response_Exception, with
                // the original as inner exception.
                return Newtonsoft.Json.JsonConvert.DeserializeObject<T>(response_body);
            }
            catch (System.Exception ex)
            {
                throw logged(new Can_not_parse_response_Exception(url, status, response_body, ex));
            }
        }


        /// <summary>
        /// Runs the caller's cast on a parsed value and wraps any exception it throws as a
        /// parsed-but-invalid response.
        /// </summary>
        protected T Validate_cast<F, T>(string url, HttpStatusCode status, string response_body, F from, Func<F, T> cast)
        {
            try
            {
                return cast(from);
            }
            catch (System.Exception ex)
            {
                throw logged(new Parsed_response_is_not_valid_Exception("bad upload response!", url, status, response_body, ex));
            }
        }


        protected void Post_bytes(HttpWebRequest request, byte[] bytes)
        {
            // A null or empty body sends Content-Length 0 without opening the request stream.
            if (null == bytes || bytes.Length == 0)
            {
                request.ContentLength = 0;
            }
            else
            {
                // ContentLength has to be set before GetRequestStream is called.
                request.ContentLength = bytes.Length;

                using (Stream writeStream = request.GetRequestStream())
                {
                    writeStream.Write(bytes, 0, bytes.Length);
                    writeStream.Flush();
                    writeStream.Close();
                }
            }
        }


        protected string HttpPost_text(string url, string data, out HttpStatusCode status)
        {
            if (verbose_mode && null != write_to_verbose_log)
            {
                write_to_verbose_log("Данные для передачи внешнему сервису методом POST:\r\n" + data);
            }

            // The bytes are UTF-8, so the length counts bytes, not characters; two Cyrillic
            // letters make 4 bytes.
            byte[] bytes = Encoding.UTF8.GetBytes(data);

            return HttpPost(url, bytes, out status);
        }


        protected string HttpPost(string url, byte[] postBytes, out HttpStatusCode status)
        {
            // Has to be set before CreateHttpWebRequest, which applies it and clears it.
            Method = "POST";

            HttpWebRequest request = CreateHttpWebRequest(url);

            Post_bytes(request, postBytes);

            return ReadResponse(request, out status);
        }


        protected T HttpPost_DeserializeOkResponse<T>(string url, byte[] postBytes)
        {
            HttpStatusCode status;
            string response_body = HttpPost(url, postBytes, out status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }


        protected T HttpPost_text_DeserializeOkResponse<T>(string url, string data)
        {
            HttpStatusCode status;
            string response_body = HttpPost_text(url, data, out status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }


        protected T HttpPost_json_DeserializeOkResponse<T>(string url, object obj_to_json)
        {
            // Set here so that the CreateHttpWebRequest call inside HttpPost applies it; the reset
            // afterwards makes later calls urlencoded again.
            ContentType = @"application/json; utf-8";

            JavaScriptSerializer se = new JavaScriptSerializer();
            // The body is serialized with JavaScriptSerializer, while the response is parsed with
            // Newtonsoft.Json.
            string json = se.Serialize(obj_to_json);

            return HttpPost_text_DeserializeOkResponse<T>(url, json);
        }


        protected string ReadResponseText(HttpStatusCode status, StreamReader readStream)
        {
            // A 200 body is read in full; any other status reads at most 100 lines.
            string response_text = (HttpStatusCode.OK == status) ?
                        readStream.ReadToEnd() :
                        ReadErrorResponseText(readStream);

            if (verbose_mode && null != write_to_verbose_log)
            {
                write_to_verbose_log("Внешний сервис вернул текст:\r\n" + response_text);
            }

            return response_text;
        }


        protected static string ReadErrorResponseText(StreamReader readStream)
        {
            StringBuilder sb = new StringBuilder();
            // Caps error text at 100 lines; a 250-line error page yields its first 100 lines.
            for (int i = 0; i < 100; i++)
            {
                string line = readStream.ReadLine();
                if (null == line)
                {
                    break;
                }
                sb.AppendLine(line);
            }
            return sb.ToString();
        }


        protected byte[] ReadBinaryResponse(string url, HttpWebRequest request)
        {
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (Stream responseStream = response.GetResponseStream())
            {
                // обработка ошибок, не порождающих эксепшн.
                HttpStatusCode responseStatus = response.StatusCode;
                // Only 200 passes; a 201 or 204 that arrives without an exception is rejected
                // here.
                if (HttpStatusCode.OK != responseStatus)
                {
                    using (StreamReader readStream = new StreamReader(responseStream, Encoding.UTF8))
                    {
                        string errText = ReadErrorResponseText(readStream);
                        throw logged(new HttpStatusCode_not_OK_Exception(url, responseStatus, errText));
                    }
                }
                // \\ обработка ошибок, не порождающих эксепшн.
                else if (string.IsNullOrEmpty(response.Headers[HttpResponseHeader.ContentLength]))
                {
                    // With no Content-Length, the body is copied until the stream ends.
                    MemoryStream memory = new MemoryStream();
                    responseStream.CopyTo(memory);
                    return memory.ToArray();
                }
                else
                {
                    // The array is sized from the Content-Length header. If the stream ends early,
                    // the loop stops and the rest of the array stays zero.
                    int len = int.Parse(response.Headers[HttpResponseHeader.ContentLength]);
                    byte[] bytes = new byte[len];
                    int offset = 0;
                    while (offset < len)
                    {
                        // Read may return fewer bytes than asked; a 1000-byte body can arrive as
                        // 600 and then 400.
                        int read = responseStream.Read(bytes, offset, len - offset);
                        if (read <= 0)
                        {
                            break;
                        }
                        offset += read;
                    }
                    return bytes;
                }
            }
        }


        /// <summary>
        /// On success it returns the status and the body text, also for non-200 statuses that
        /// GetResponse doesn't throw on. Only WebException is caught; any other exception passes
        /// through unlogged.
        /// </summary>
        protected string ReadResponse(HttpWebRequest request, out HttpStatusCode status)
        {
            try
            {
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                using (Stream responseStream = response.GetResponseStream())
                using (StreamReader readStream = new StreamReader(responseStream, Encoding.UTF8))
                {
                    status = response.StatusCode;
                    return ReadResponseText(status, readStream);
                }
            }
            catch (System.Net.WebException ex)
            {
                HttpWebResponse hr = ex.Response as HttpWebResponse;
                // A failure with no HTTP response, such as a failed connection, gives
                // default(HttpStatusCode), which is 0.
                status = (null == hr) ? default(HttpStatusCode) : hr.StatusCode;
                if (null != ex.Response)
                    ex.Response.Close();
                // The error body isn't read on this path, so the exception carries an empty
                // response_body and the WebException as inner.
                throw logged(new HttpResponseException("can not read response", request.RequestUri.OriginalString, status, "", ex));
            }
        }
    }
}
