/*
 * Provides a base for HTTP service clients built on HttpWebRequest. Each instance takes its base
 * URL and verbose flag from app settings keyed by its concrete type, and gets log delegates bound
 * to a log4net logger for that type. A request is built in CreateHttpWebRequest, which applies the
 * proxy and consumes the one-shot Method, ContentType and PrepareHeaders fields, and is read by
 * ReadResponse or ReadBinaryResponse. Typed helpers add status checks and JSON parsing. Failures
 * are thrown as nested exception types that carry the url, status and body, after logged has
 * written them to the error log.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;

namespace gartaro.valvinia
{
    public abstract class Client
    {
        /// <summary>
        /// The constructor argument may set this, but a non-empty configured base URL replaces it;
        /// subclasses append paths to it directly.
        /// </summary>
        public string base_url;
        public bool verbose_mode;

        /// <summary>
        /// A proxy is used only when proxy_host is non-empty, and credentials only when proxy_login
        /// is non-empty.
        /// </summary>
        public string proxy_host;
        public int proxy_port;
        public string proxy_login;
        public string proxy_password;

        public bool test_mode;

        /// <summary>
        /// Options read from configuration for one concrete client type.
        /// </summary>
        protected class static_settings
        {
            internal string base_url;
            internal bool verbose_mode;
            internal Action<string> write_to_verbose_log;
            internal Action<string> write_to_error_log;
        }
        /// <summary>
        /// Looked up by the type's full name; when a type is missing, its options are built afresh
        /// from configuration.
        /// </summary>
        private static Dictionary<string, static_settings> settingsForClass = new Dictionary<string, static_settings>();

        public Action<string> write_to_verbose_log;
        public Action<string> write_to_error_log;

        private const string default_ContentType = "application/x-www-form-urlencoded";
        protected abstract string ServiceName();

        /// <summary>
        /// Method, ContentType and PrepareHeaders apply to the next request only.
        /// CreateHttpWebRequest resets them to null, the form default and null, so a caller sets
        /// them right before the call that creates its request, and calls on one instance must not
        /// interleave.
        /// </summary>
        protected string Method;
        protected string ContentType = "application/x-www-form-urlencoded";
        protected Action<WebHeaderCollection> PrepareHeaders;

        /// <summary>
        /// ReadOptionsFromConfig runs last, so the configured URL wins over the argument: an
        /// argument of A with a configured B gives B, and an empty configured value keeps A.
        /// </summary>
        public Client(string base_url = null)
        {
            if (!string.IsNullOrEmpty(base_url))
            {
                this.base_url = base_url;
            }

            ReadOptionsFromConfig();
        }

        /// <summary>
        /// The base URL comes from the key made of the type full name plus .base-url, and the
        /// verbose flag from one key shared by all types. The flag accepts TRUE or FALSE in any
        /// letter case, and any other value leaves it false. Errors are logged at Error level and
        /// traces at Debug level.
        /// </summary>
        protected void ReadOptionsFromConfig()
        {
            var me_type = this.GetType();
            var typeFullName = me_type.FullName;

            static_settings class_options;
            if (!settingsForClass.TryGetValue(typeFullName, out class_options))
            {
                class_options = new static_settings();
                var log = log4net.LogManager.GetLogger(me_type);
                class_options.write_to_error_log = (txt) =>
                {
                    log.Error(txt);
                };
                class_options.write_to_verbose_log = (txt) =>
                {
                    log.Debug(txt);
                };

                var sets = System.Configuration.ConfigurationManager.AppSettings;
                var key_for_base_url = typeFullName + ".base-url";
                var key_for_verbose_mode = "valvinia.verbose-mode";
                var str_base_url = sets[key_for_base_url];
                var str_verbose_mode = sets[key_for_verbose_mode];

                if (!string.IsNullOrEmpty(str_base_url))
                {
                    class_options.base_url = str_base_url;
                }
                if (!string.IsNullOrEmpty(str_verbose_mode))
                {
                    switch (str_verbose_mode.ToUpper())
                    {
                        case "TRUE":
                            class_options.verbose_mode = true;
                            break;
                        case "FALSE":
                            class_options.verbose_mode = false;
                            break;
                    }
                }
            }

            write_to_error_log = class_options.write_to_error_log;
            write_to_verbose_log = class_options.write_to_verbose_log;

            if (!string.IsNullOrEmpty(class_options.base_url))
            {
                base_url = class_options.base_url;
            }
            // Overwrites any verbose_mode set before this call.
            verbose_mode = class_options.verbose_mode;
        }

        protected void SafeFixProxy(HttpWebRequest request)
        {
            if (!string.IsNullOrEmpty(proxy_host))
            {
                var proxy = new WebProxy(proxy_host, proxy_port);
                if (!string.IsNullOrEmpty(proxy_login))
                {
                    proxy.Credentials = new NetworkCredential(proxy_login, proxy_password);
                }
                request.Proxy = proxy;
            }
        }

        /// <summary>
        /// Creates the request, applies the proxy, traces it in verbose mode and then consumes the
        /// one-shot fields. The trace comes first so that it can still print Method before Method
        /// is cleared. Without a Method the request keeps HttpWebRequest's default GET.
        /// </summary>
        protected HttpWebRequest CreateHttpWebRequest(string url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            SafeFixProxy(request);

            if (verbose_mode)
            {
                trace_request(url);
            }

            if (!string.IsNullOrEmpty(Method))
            {
                request.Method = Method;
                Method = null;
            }

            request.ContentType = ContentType;
            // The reset to form encoding keeps a JSON content type set for one POST from carrying
            // over to the next request.
            ContentType = default_ContentType;

            if (PrepareHeaders != null)
            {
                PrepareHeaders(request.Headers);
                PrepareHeaders = null;
            }

            return request;
        }

        private void trace_request(string url)
        {
            write_to_verbose_log?.Invoke("Вызов внешнего сервиса");
            write_to_verbose_log?.Invoke("    сервис:" + ServiceName());
            write_to_verbose_log?.Invoke("    url:" + url);
            if (!string.IsNullOrEmpty(Method))
            {
                write_to_verbose_log?.Invoke("    Method:" + Method);
            }
        }

        /// <summary>
        /// Writes the service name, exception type and message, adds url, status and body for
        /// HttpResponseException and its subclasses, and adds the inner message when there is one.
        /// It returns the same exception so that callers can write throw logged(...).
        /// </summary>
        protected virtual System.Exception logged(System.Exception ex)
        {
            write_to_error_log?.Invoke("При обращении к внешнему сервису возникла исключительная ситуация!");
            write_to_error_log?.Invoke("    сервис:" + ServiceName());
            write_to_error_log?.Invoke("    class:" + ex.GetType().FullName);
            write_to_error_log?.Invoke("    message:" + ex.Message);
            if (ex is HttpResponseException ex_resp)
            {
                write_to_error_log?.Invoke("    url:" + ex_resp.url);
                write_to_error_log?.Invoke("    status:" + ex_resp.status.ToString());
                write_to_error_log?.Invoke("    response body:" + ex_resp.response_body);
            }
            if (ex.InnerException != null)
            {
                write_to_error_log?.Invoke("    InnerException:" + ex.InnerException.Message);
            }
            return ex;
        }

        /// <summary>
        /// Nested base for client failures; it carries the request url, the HTTP status and the
        /// response text, which may be empty.
        /// </summary>
        public class Exception : System.Exception
        {
            public string url;
            public HttpStatusCode status;
            public string response_body;

            public Exception(string message, string url, System.Net.HttpStatusCode status, string response_body) : base(message)
            {
                this.status = status;
                this.response_body = response_body;
                this.url = url;
            }
            public Exception(string message
                            , string url
                            , System.Net.HttpStatusCode status
                            , string response_body
                            , System.Exception innerException) : base(message, innerException)
            {
                this.status = status;
                this.response_body = response_body;
                this.url = url;
            }
        }

        /// <summary>
        /// Every exception thrown in this file is this type or a subclass, so one catch of
        /// HttpResponseException covers them all.
        /// </summary>
        public class HttpResponseException : Exception
        {
            public HttpResponseException(string message, string url, System.Net.HttpStatusCode status, string response_body) : base(message, url, status, response_body)
            {
            }

            public HttpResponseException(string message
                                        , string url
                                        , System.Net.HttpStatusCode status
                                        , string response_body
                                        , System.Exception innerException) : base(message, url, status, response_body, innerException)
            {
            }
        }

        public class HttpStatusCode_not_OK_Exception : HttpResponseException
        {
            public HttpStatusCode_not_OK_Exception(string url, System.Net.HttpStatusCode status, string response_body) : base("HTTPCODE is not ok!", url, status, response_body)
            {
            }
            public HttpStatusCode_not_OK_Exception(string url
                                        , System.Net.HttpStatusCode status
                                        , string response_body
                                        , System.Exception innerException) : base("HTTPCODE is not ok!", url, status, response_body, innerException)
            {
            }
        }
        public class Can_not_parse_response_Exception : HttpResponseException
        {
            public Can_not_parse_response_Exception(string url, System.Net.HttpStatusCode status, string response_body) : base("can not parse response!", url, status, response_body)
            {
            }
            public Can_not_parse_response_Exception(string url
                                        , System.Net.HttpStatusCode status
                                        , string response_body
                                        , System.Exception innerException) : base("can not parse response!", url, status, response_body, innerException)
            {
            }
        }
        public class Parsed_response_is_not_valid_Exception : HttpResponseException
        {
            public Parsed_response_is_not_valid_Exception(string message, string url, System.Net.HttpStatusCode status, string response_body) : base(message, url, status, response_body)
            {
            }
            public Parsed_response_is_not_valid_Exception(string message
                                        , string url
                                        , System.Net.HttpStatusCode status
                                        , string response_body
                                        , System.Exception innerException) : base(message, url, status, response_body, innerException)
            {
            }
        }

        /// <summary>
        /// The request is a GET unless Method was set beforehand.
        /// </summary>
        protected string HttpGet(string url, out System.Net.HttpStatusCode status)
        {
            var request = CreateHttpWebRequest(url);
            return ReadResponse(request, out status);
        }

        protected T HttpGet_DeserializeOkResponse<T>(string url)
        {
            string response_body = HttpGet(url, out var status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }

        /// <summary>
        /// Any status other than 200 throws after logging, including other success codes such as
        /// 204.
        /// </summary>
        protected void CheckStatusOK(string url, System.Net.HttpStatusCode status, string response_body)
        {
            if (System.Net.HttpStatusCode.OK != status)
            {
                throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
            }
        }

        /// <summary>
        /// Uses JavaScriptSerializer; any parse error is wrapped, with the original exception kept
        /// as inner.
        /// </summary>
        protected T DeserializeResponse<T>(string url, System.Net.HttpStatusCode status, string response_body)
        {
            var ser = new JavaScriptSerializer();
            try
            {
                return ser.Deserialize<T>(response_body);
            }
            catch (System.Exception ex)
            {
                throw logged(new Can_not_parse_response_Exception(url, status, response_body, ex));
            }
        }

        /// <summary>
        /// Runs the caller's conversion on an already parsed value and reports any exception it
        /// throws as an invalid parsed response, keeping the original as inner.
        /// </summary>
        protected T Validate_cast<F, T>(string url, System.Net.HttpStatusCode status, string response_body, F from, Func<F, T> cast)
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

        /// <summary>
        /// For null or empty data the Content-Length is set to 0 and the request stream is never
        /// opened; otherwise the length is set before the bytes are written.
        /// </summary>
        protected void Post_bytes(HttpWebRequest request, byte[] bytes)
        {
            if (bytes == null || bytes.Length == 0)
            {
                request.ContentLength = 0;
            }
            else
            {
                request.ContentLength = bytes.Length;

                using (var stream = request.GetRequestStream())
                {
                    stream.Write(bytes, 0, bytes.Length);

                    stream.Flush();
                    stream.Close();
                }
            }
        }

        /// <summary>
        /// Encodes the text as UTF-8 before posting; in verbose mode the full text is logged first.
        /// </summary>
        protected string HttpPost_text(string url, string data, out System.Net.HttpStatusCode status)
        {
            if (verbose_mode)
            {
                write_to_verbose_log?.Invoke("Данные для передачи внешнему сервису методом POST:\r\n" + data);
            }
            var data_bytes = Encoding.UTF8.GetBytes(data);
            return HttpPost(url, data_bytes, out status);
        }

        /// <summary>
        /// Setting Method just before CreateHttpWebRequest makes this one request a POST.
        /// </summary>
        protected string HttpPost(string url, byte[] postBytes, out System.Net.HttpStatusCode status)
        {
            Method = "POST";
            var request = CreateHttpWebRequest(url);
            Post_bytes(request, postBytes);
            return ReadResponse(request, out status);
        }

        protected T HttpPost_DeserializeOkResponse<T>(string url, byte[] postBytes)
        {
            string response_body = HttpPost(url, postBytes, out var status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }

        protected T HttpPost_text_DeserializeOkResponse<T>(string url, string data)
        {
            string response_body = HttpPost_text(url, data, out var status);
            CheckStatusOK(url, status, response_body);
            return DeserializeResponse<T>(url, status, response_body);
        }

        /// <summary>
        /// Sets a JSON content type for the next request to consume, then posts the
        /// JavaScriptSerializer output as text.
        /// </summary>
        protected T HttpPost_json_DeserializeOkResponse<T>(string url, object obj_to_json)
        {
            ContentType = "application/json; utf-8";
            var ser = new JavaScriptSerializer();
            var json = ser.Serialize(obj_to_json);
            return HttpPost_text_DeserializeOkResponse<T>(url, json);
        }

        /// <summary>
        /// A 200 body is read whole; for any other status only the first 100 lines are read,
        /// through ReadErrorResponseText.
        /// </summary>
        protected string ReadResponseText(System.Net.HttpStatusCode status, StreamReader readStream)
        {
            string readedText = HttpStatusCode.OK == status ? readStream.ReadToEnd() : ReadErrorResponseText(readStream);
            if(verbose_mode)
            {
                write_to_verbose_log?.Invoke("Внешний сервис вернул текст:\r\n" + readedText);
            }
            return readedText;
        }

        /// <summary>
        /// Stops at 100 lines or at the end of the stream, whichever comes first; AppendLine turns
        /// each line break into Environment.NewLine.
        /// </summary>
        protected static string ReadErrorResponseText(StreamReader readStream)
        {
            const int MAX_LINES = 100;

            var str = new StringBuilder();
            for (int i = 0; i < MAX_LINES; i++)
            {
                var line = readStream.ReadLine();
                if (null == line) break;
                str.AppendLine(line);
            }

            return str.ToString();
        }

        /// <summary>
        /// Returns the raw body of a 200 response; other statuses throw with up to 100 lines of the
        /// body as text. A WebException from GetResponse is neither wrapped nor logged here, unlike
        /// in ReadResponse.
        /// </summary>
        protected byte[] ReadBinaryResponse(string url, HttpWebRequest request)
        {
            using (HttpWebResponse webResponse = (HttpWebResponse)request.GetResponse())
            {
                using (Stream stream = webResponse.GetResponseStream())
                {
                    var status = webResponse.StatusCode;
                    if (HttpStatusCode.OK != status)
                    {
                        using (StreamReader strmReader = new StreamReader(stream, Encoding.UTF8))
                        {
                            string readedText = ReadErrorResponseText(strmReader);
                            throw logged(new HttpStatusCode_not_OK_Exception(url, status, readedText));
                        }
                    }

                    // Without a Content-Length header the response is read to its end.
                    if (string.IsNullOrEmpty(webResponse.Headers[HttpResponseHeader.ContentLength]))
                    {
                        MemoryStream memory = new MemoryStream();
                        stream.CopyTo(memory);
                        return memory.ToArray();
                    }
                    // With a Content-Length present, a buffer of exactly that size is filled by
                    // repeated reads, since one Read may return fewer bytes; the loop also stops
                    // when the stream ends. A length above int.MaxValue makes int.Parse throw
                    // OverflowException.
                    int length = int.Parse(webResponse.Headers[HttpResponseHeader.ContentLength]);

                    byte[] byteBuffer = new byte[length];
                    int offset = 0;
                    while (offset < length)
                    {
                        int read = stream.Read(byteBuffer, offset, length - offset);
                        if (read <= 0) break;
                        offset += read;
                    }
                    return byteBuffer;
                }
            }
        }

        /// <summary>
        /// Returns the decoded UTF-8 text and the status. HttpWebRequest raises WebException for
        /// error statuses and network failures. That path closes any error response and throws
        /// HttpResponseException with an empty body and the status, or 0 when no HTTP response
        /// arrived.
        /// </summary>
        protected string ReadResponse(HttpWebRequest request, out System.Net.HttpStatusCode status)
        {
            try
            {
                using (var webResponse = (HttpWebResponse)request.GetResponse())
                {
                    using (var stream = webResponse.GetResponseStream())
                    {
                        using (var strmReader = new StreamReader(stream, Encoding.UTF8))
                        {
                            status = webResponse.StatusCode;
                            return ReadResponseText(status, strmReader);
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                var webEx = ex.Response as HttpWebResponse;
                status = webEx == null ? 0 : webEx.StatusCode;
                ex.Response?.Close();
                throw logged(new HttpResponseException("can not read response", request.RequestUri.OriginalString, status, "", ex));
            }
        }

    }
}
