/*
 * Calls HTTP services for derived clients. Settings are parsed once per concrete class from a
 * replaceable app-settings source, cached in a static dictionary and copied into instance fields
 * that shape every request. CreateHttpWebRequest reads the one-shot fields Method, ContentType and
 * PrepareHeaders and then resets them, so callers set them just before building a request. The GET
 * and POST helpers read the body as UTF-8 text, check for status OK and deserialize JSON. Each
 * failure becomes an exception carrying url, status and body, and passes through logged before it
 * is thrown. RestClient adds a check on the parsed ok flag.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using System.IO;
using System.Text;
using System.Configuration;
using System.Web.Script.Serialization;
using System.Collections.Specialized;

namespace valvinia
{	
	public abstract class Client
	{
		// любой класс наследованный от Client может описать элементы, чьи любимые значения берутся из app.config файла программы
		protected class options
		{
			public string base_url;
			public bool verbose_mode = false;			
			public string proxy_host;
			public int proxy_port = -1;
			public string proxy_login;
			public string proxy_password;
			public int Timeout = -1;
			public bool DoNotCheckHttpsCertificate = false;
		}
		
		/// <summary>
		/// Keyed by the runtime type's full name and shared by all instances, so each derived class
		/// reads settings once per process and later instances reuse the cached snapshot.
		/// </summary>
		static Dictionary<string, options> readOptionsForClass = new Dictionary<string, options>(); 
		
		/// <summary>
		/// Settings source; it must be assigned before the first instance of a class is built,
		/// because after that the parsed result comes from readOptionsForClass.
		/// </summary>
		public static Func<System.Collections.Specialized.NameValueCollection> get_settings = () => System.Configuration.ConfigurationManager.AppSettings;
				
		public string base_url;
		public bool verbose_mode = false;
		public string proxy_host;
		/// <summary>
		/// Unlike options.proxy_port, this field has no initializer, so it stays 0 when no port
		/// setting is given.
		/// </summary>
		public int proxy_port;
		public string proxy_login;
		public string proxy_password;
		/// <summary>
		/// Any negative value leaves the HttpWebRequest default in place, since
		/// CreateHttpWebRequest only applies 0 &lt;= Timeout.
		/// </summary>
		public int Timeout = -1; // в ms
		public bool DoNotCheckHttpsCertificate = false;
		
		const string default_ContentType = "application/x-www-form-urlencoded";
		/// <summary>
		/// Reset to the form-urlencoded default each time CreateHttpWebRequest builds a request.
		/// </summary>
		protected string ContentType = default_ContentType;		
				
		/// <summary>
		/// Consumed and cleared by CreateHttpWebRequest; null or empty leaves the request's own
		/// default method.
		/// </summary>
		protected string Method;
		/// <summary>
		/// Invoked on the next request's headers only, then set to null.
		/// </summary>
		protected Action<WebHeaderCollection> PrepareHeaders; // чтобы добавить какие либо свои заголовки
		public Action<string> write_to_verbose_log;
		public Action<string> write_to_error_log;
		
		public Client(string base_url = null)
		{
			// The argument is stored first, but ReadOptionsFromConfig runs afterwards, so a
			// non-empty "<FullName>.base-url" setting overrides it.
			if (!string.IsNullOrEmpty(base_url)) this.base_url = base_url;
			ReadOptionsFromConfig();
		}
		
		/// <summary>
		/// Runs from the base constructor, so overrides of read_options and use_options execute
		/// before a derived constructor's body.
		/// </summary>
		protected void ReadOptionsFromConfig()
		{
			var class_name = this.GetType().FullName;
			
			options o = null;
			if (!readOptionsForClass.TryGetValue(class_name, out o))
			{
				var settings = get_settings();
				o = read_options(settings);								
				// Only reached after TryGetValue missed, so Add does not meet a duplicate key in
				// single-threaded use.
				readOptionsForClass.Add(class_name, o);				
			}		
			
			use_options(o);
		}

		// проверяет установлен ли опция верхнего окружения и возможно грузит значение в ССЫЛКУ (out формального типа)
		protected void read_bool_option(NameValueCollection settings, string opt_name, ref bool opt_value)
		{
			// A missing or empty value keeps opt_value as it was; matching is case-insensitive,
			// and any text other than true/false (e.g. "yes" or "1") is ignored.
			var val = settings[opt_name];
			if (!string.IsNullOrEmpty(val))
			{
				switch (val.ToUpper())
				{
					case "TRUE": opt_value = true; break;
					case "FALSE": opt_value = false; break;
				}				
			}		
		}
		
		protected void read_int_option(NameValueCollection settings, string opt_name, ref int opt_value)
		{
			var val = settings[opt_name];
			if (!string.IsNullOrEmpty(val))
			{
				// On failure TryParse has already set opt_value to 0 before the throw; e.g. "abc"
				// raises the exception, which escapes the constructor.
				if (!int.TryParse(val, out opt_value)) throw new System.Exception(string.Format("can not parse app setting {0}={1} as int", opt_name, val));
			}					
		}
		
		// разбор опций
		// нужен клиенту чтобы классы наследники могли подставлять свои имена классов
		
		// параметры:
			// http-timeout в ms задает таймаут для клиента
		
		protected virtual options read_options(NameValueCollection settings, options options = null)
		{						
			// Lets an override pass in its own options object and have the shared keys filled in
			// here.
			if (options == null) options = new options();
			
			var class_name = this.GetType().FullName;
			
			// For a class MyNs.Api the key is "MyNs.Api.base-url"; every other key uses the fixed
			// "valvinia." prefix and so applies to all client classes.
			var base_url_opt_name = class_name + ".base-url"; // base-url:
			
			var verbose_mode_opt_name = "valvinia.verbose-mode"; // verbose-mode:
			
			// Stored as read, possibly null; use_options ignores null or empty.
			options.base_url = settings[base_url_opt_name];
			read_bool_option(settings, verbose_mode_opt_name, ref options.verbose_mode);						
						
			{
				var val = settings["valvinia.proxy-host"];
				if (!string.IsNullOrEmpty(val)) options.proxy_host = val;
			}
			
			// Absent or empty keeps -1, which use_options treats as "not set".
			read_int_option(settings, "valvinia.proxy-port", ref options.proxy_port);
			
			{
				var val = settings["valvinia.proxy-login"];
				if (!string.IsNullOrEmpty(val)) options.proxy_login = val;
			}
			
			{
				var val = settings["valvinia.proxy-password"];
				if (!string.IsNullOrEmpty(val)) options.proxy_password = val;
			}
			
			read_int_option(settings, "valvinia.http-timeout", ref options.Timeout);
			read_bool_option(settings, "valvinia.https-do-not-check-certificate", ref options.DoNotCheckHttpsCertificate);
			
			return options;
		}
		
		// принять опции
		protected virtual void use_options(options options)
		{
			// Empty strings, negative numbers and false never overwrite instance values, except
			// verbose_mode, which is copied every time.
			if (!string.IsNullOrEmpty(options.base_url)) base_url = options.base_url;
			
			verbose_mode = options.verbose_mode;
			
			if (!string.IsNullOrEmpty(options.proxy_host))  proxy_host = options.proxy_host;
			if (0 <= options.proxy_port)         			proxy_port = options.proxy_port;
			if (!string.IsNullOrEmpty(options.proxy_login)) proxy_login = options.proxy_login;
			if (!string.IsNullOrEmpty(options.proxy_password)) proxy_password = options.proxy_password;
			
			if (0 <= options.Timeout)						Timeout = options.Timeout;
			// Only a true value is applied, so a "false" setting cannot clear a flag already set
			// to true on the instance.
			if (options.DoNotCheckHttpsCertificate)			DoNotCheckHttpsCertificate = options.DoNotCheckHttpsCertificate;
		}
		
		protected void SafeFixProxy(HttpWebRequest request)
		{
			// No proxy is attached unless a host is set; credentials are added only when a login
			// is present, and the password may be null.
			if (!string.IsNullOrEmpty(proxy_host))
			{
				trace_proxy();
				
				WebProxy wp = new WebProxy(proxy_host, proxy_port);
				if (!string.IsNullOrEmpty(proxy_login))
					wp.Credentials = new NetworkCredential(proxy_login, proxy_password);
				request.Proxy = wp;
			}
		}

		protected HttpWebRequest CreateHttpWebRequest(string url)
		{
			var request = (HttpWebRequest)WebRequest.Create(url);
									
			// The callback returns true for every certificate, so this request accepts any server
			// certificate.
			if (DoNotCheckHttpsCertificate) // NOTE: for debugging self-signed local test server
				request.ServerCertificateValidationCallback += new RemoteCertificateValidationCallback((a,b,c,d)=>true);
			
			// Zero is applied as a 0 ms timeout; only negative values keep the default.
			if (0 <= Timeout) 
				request.Timeout = Timeout;
			
			SafeFixProxy(request);
			
			// of http method
			if (!string.IsNullOrEmpty(Method))
			{
				request.Method = Method;
				// Cleared so the next request from this instance falls back to the default method;
				// e.g. after HttpPost, a later HttpGet is not sent as POST.
				Method = null;
			}
						
			// of content type
			
			request.ContentType = ContentType;
			// A JSON helper's "application/json; utf-8" therefore applies to exactly one request.
			ContentType = default_ContentType;
			
			
			// headers
			
			if (PrepareHeaders != null)
			{
				PrepareHeaders(request.Headers);
				PrepareHeaders = null;
			}
			
			// verbose
			
			if (verbose_mode) trace_request(request);						
			// Tracing happens before any body is written or any response is read.
			return request;
		}

		void trace_proxy()
		{
			// The password is logged as asterisks of the same length; a null password logs as
			// empty quotes.
			var psw = new string('*', proxy_password == null ? 0 : proxy_password.Length);
			if(write_to_verbose_log != null) write_to_verbose_log("Используем настройки прокси:");			
			if(write_to_verbose_log != null) write_to_verbose_log("    host:     \"" + proxy_host + "\"");
			if(write_to_verbose_log != null) write_to_verbose_log(string.Format("    port:     \"{0}\"", proxy_port));
			if(write_to_verbose_log != null) write_to_verbose_log("    login:    \"" + proxy_login + "\"");
			if(write_to_verbose_log != null) write_to_verbose_log("    password: \"" + psw + "\"");
		}

		protected abstract string ServiceName();

		protected virtual void trace_request(HttpWebRequest request)
		{
			if(write_to_verbose_log != null) write_to_verbose_log("Вызов внешнего сервиса");
			if(write_to_verbose_log != null) write_to_verbose_log("    сервис:"+ServiceName());
			if(write_to_verbose_log != null) write_to_verbose_log("    url:"+request.RequestUri.ToString());
			if(write_to_verbose_log != null) write_to_verbose_log("    Method:"+request.Method);
			if(write_to_verbose_log != null) write_to_verbose_log(string.Format("    Timeout:{0}", request.Timeout));
			// Only printed when the certificate check is turned off.
			if (DoNotCheckHttpsCertificate) if(write_to_verbose_log != null) write_to_verbose_log("    Проверка сертификата сервера отключена!");
		}

		/// <summary>
		/// With names null it lists every header; otherwise only the named ones, skipping names the
		/// request does not carry.
		/// </summary>
		protected void trace_headers(HttpWebRequest request, string[] names = null)
		{
			var whc = request.Headers;
			StringBuilder sb = new StringBuilder();

			Action<string> show_header = (name) => {
												var header_value = whc[name];
												if (header_value != null) { sb.AppendLine(); sb.Append(name+": "+header_value); }
											};

			if (names == null)
			{
				foreach (var name in whc.AllKeys) show_header(name);
				if(write_to_verbose_log != null) write_to_verbose_log("    Headers:"+sb.ToString());
			}
			else
			{
				foreach (var name in names) show_header(name);
				if(write_to_verbose_log != null) write_to_verbose_log("    selected Headers:"+sb.ToString());
			}						
		}


		/// <summary>
		/// Returns the same exception so callers can write throw logged(...); each line is skipped
		/// when write_to_error_log is null.
		/// </summary>
		protected virtual System.Exception logged(System.Exception ex)
		{
			if(write_to_error_log != null) write_to_error_log("При обращении к внешнему сервису возникла исключительная ситуация!");
			if(write_to_error_log != null) write_to_error_log("    сервис:"+ServiceName());
			if(write_to_error_log != null) write_to_error_log("    class:" + ex.GetType().FullName);
			if(write_to_error_log != null) write_to_error_log("    message:" + ex.Message);
			
			// HttpResponseException and its subclasses also carry url, status and response body,
			// which are added to the log.
			var http_response_ex = ex as HttpResponseException;
			if (http_response_ex != null)
			{
				if(write_to_error_log != null) write_to_error_log("    url:" + http_response_ex.url);
				if(write_to_error_log != null) write_to_error_log("    status:" + http_response_ex.status);
				if(write_to_error_log != null) write_to_error_log("    response body:" + http_response_ex.response_body);
			}
			
			if (ex.InnerException != null) if(write_to_error_log != null) write_to_error_log("    InnerException:" + ex.InnerException.Message);
			
			return ex;
		}
		
		/// <summary>
		/// Nested in Client, so inside Client and its subclasses the bare name Exception means this
		/// type, and the framework type has to be written System.Exception.
		/// </summary>
		public class Exception: System.Exception
		{
			public string url;
			public HttpStatusCode status;
			public string response_body;
			
			public Exception(string message): base(message)
			{
			}

			public Exception(string message, System.Exception inner): base(message, inner)
			{
			}

			public Exception(string message, string url, HttpStatusCode status, string response_body): base(message)
			{
				this.status = status;
				this.response_body = response_body;
				this.url = url;
			}
			
			public Exception(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException): base(message, innerException)
			{
				this.status = status;
				this.response_body = response_body;
				this.url = url;
			}
		}
		
		public class HttpResponseException: Exception
		{
			public HttpResponseException(string message, string url, HttpStatusCode status, string response_body): base(message, url, status, response_body)
			{
			}
			
			public HttpResponseException(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException): base(message, url, status, response_body, innerException)
			{
			}
		}
		
		public class HttpStatusCode_not_OK_Exception: HttpResponseException
		{
			public HttpStatusCode_not_OK_Exception(string url, HttpStatusCode status, string response_body): base("HTTPCODE is not ok!", url, status, response_body)
			{
			}
			
			public HttpStatusCode_not_OK_Exception(string url, HttpStatusCode status, string response_body, System.Exception innerException): base("HTTPCODE is not ok!", url, status, response_body, innerException)
			{
			}
		}

		public class Can_not_parse_response_Exception: HttpResponseException
		{
			public Can_not_parse_response_Exception(string url, HttpStatusCode status, string response_body): base("can not parse response!", url, status, response_body)
			{
			}
			
			public Can_not_parse_response_Exception(string url, HttpStatusCode status, string response_body, System.Exception innerException): base("can not parse response!", url, status, response_body, innerException)
			{
			}
		}
		
		
		public class Parsed_response_is_not_valid_Exception: HttpResponseException
		{
			public Parsed_response_is_not_valid_Exception(string message, string url, HttpStatusCode status, string response_body): base(message, url, status, response_body)
			{
			}
			
			public Parsed_response_is_not_valid_Exception(string message, string url, HttpStatusCode status, string response_body, System.Exception innerException): base(message, url, status, response_body, innerException)
			{
			}
		}
		
		
		/// <summary>
		/// Returns the body with whatever status reached ReadResponse; non-OK statuses are not
		/// rejected here.
		/// </summary>
		protected string HttpGet(string url, out HttpStatusCode status)
		{
			var request = CreateHttpWebRequest(url);
			return ReadResponse(request, out status);
		}
		
		protected string HttpGet_text(string url)
		{
			HttpStatusCode status;
			var response_body = HttpGet(url, out status);			
			CheckStatusOK(url, status, response_body);			
			return response_body;
		}
		
		protected T HttpGet_DeserializeOkResponse<T>(string url)
		{
			HttpStatusCode status;
			var response_body = HttpGet(url, out status);			
			CheckStatusOK(url, status, response_body);			
			return DeserializeResponse<T>(url, status, response_body);
		}
		
		protected void CheckStatusOK(string url, HttpStatusCode status, string response_body)
		{
			// Every status other than 200, including 201 or 204, is rejected, with the body kept
			// on the exception.
			if (!(HttpStatusCode.OK == status))
				throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
		}
		
		protected T DeserializeResponse<T>(string url, HttpStatusCode status, string response_body)
		{			
			var json_serializer = new JavaScriptSerializer();
			try
			{
				// Any parse failure, including a type mismatch, is wrapped together with the raw
				// body and status.
				return json_serializer.Deserialize<T>(response_body);
			}
			catch (System.Exception ex)
			{
				throw logged(new Can_not_parse_response_Exception(url, status, response_body, ex));
			}			
		}
		
		protected T Validate_cast<F, T>(string url, HttpStatusCode status, string response_body, F from, Func<F, T> cast)
		{			
			try
			{
				// Any exception from cast is wrapped with the fixed message "bad upload
				// response!", whatever the call site.
				return cast(from);
			}
			catch (System.Exception ex)
			{
				throw logged(new Parsed_response_is_not_valid_Exception("bad upload response!", url, status, response_body, ex));			
			}
		}
				
		protected void Post_bytes(HttpWebRequest request, byte[] bytes)
		{
			// An empty or null body sends Content-Length 0 and never opens the request stream.
			if (bytes == null || bytes.Length == 0) { request.ContentLength = 0; return; }
			try
			{
				// ContentLength must be set before GetRequestStream, which starts sending the
				// request.
				request.ContentLength = bytes.Length;
				using (Stream requestStream = request.GetRequestStream())
				{	
					requestStream.Write(bytes, 0, bytes.Length);					
					requestStream.Flush();
					requestStream.Close();
				}				
			}
			catch (WebException ex)
			{
				HttpWebResponse errorResponse = ex.Response as HttpWebResponse;
				// The wrapped exception carries status 0 and an empty body; the original
				// WebException is kept as inner.
				throw logged(new HttpResponseException("can not post bytes", request.RequestUri.OriginalString, 0, "", ex));
			}
		}
		
		/// <summary>
		/// Virtual, so an override can change or suppress what is logged for outgoing data.
		/// </summary>
		protected virtual void safe_trace_post_data(string data)
		{
			if(verbose_mode) if(write_to_verbose_log != null) write_to_verbose_log("Данные для передачи внешнему сервису методом POST:\r\n" + data);
		}
		
		protected virtual void safe_trace_result(string result)
		{
			if(verbose_mode) if(write_to_verbose_log != null) write_to_verbose_log("Внешний сервис вернул текст:\r\n" + result);
		}
		
		protected string HttpPost_text(string url, string data, out HttpStatusCode status)
		{
			safe_trace_post_data(data);
			// Body text is always encoded as UTF-8, whatever ContentType says.
			byte[] postBytes = Encoding.UTF8.GetBytes(data);
			return HttpPost(url, postBytes, out status);			
		}
		
		protected string HttpPost(string url, byte[] postBytes, out HttpStatusCode status)
		{
			// Set immediately before CreateHttpWebRequest, which consumes and clears it.
			Method = "POST";
			HttpWebRequest request = CreateHttpWebRequest(url);
			Post_bytes(request, postBytes);
			return ReadResponse(request, out status);
		}
		
		protected T HttpPost_DeserializeOkResponse<T>(string url, byte[] postBytes)
		{
			HttpStatusCode status;
			var response_body = HttpPost(url, postBytes, out status);
			CheckStatusOK(url, status, response_body);
			return DeserializeResponse<T>(url, status, response_body);
		}
		
		protected T HttpPost_text_DeserializeOkResponse<T>(string url, string data)
		{
			HttpStatusCode status;
			var response_body = HttpPost_text(url, data, out status);
			CheckStatusOK(url, status, response_body);
			return DeserializeResponse<T>(url, status, response_body);
		}
		
		// формирует post запрос с случае если объект переданный в качестве post значения сериализуем в json
		protected T HttpPost_json_DeserializeOkResponse<T>(string url, object obj_to_json)
		{
			// подготовим данные чтобы послать на сервер
			ContentType = "application/json; utf-8"; 
			// The ContentType assigned just above is consumed by the request built inside
			// HttpPost_text_DeserializeOkResponse.
			JavaScriptSerializer json_serializer = new JavaScriptSerializer();	
			string data = json_serializer.Serialize(obj_to_json);
			return HttpPost_text_DeserializeOkResponse<T>(url, data);
		}
		
		protected string ReadResponseText(HttpStatusCode status, StreamReader readStream)
		{
			// Only a 200 body is read completely; other statuses go through the 100-line limit.
			var res = (HttpStatusCode.OK == status) ? readStream.ReadToEnd() : ReadErrorResponseText(readStream);
			safe_trace_result(res);
			return res;
		}

		protected static string ReadErrorResponseText(StreamReader readStream)
		{
			// при обработке ошибок читаем только первые 100 строк ответа чтобы не уйти в бесконечное ожидание
			var sb = new StringBuilder();
			// E.g. a 250-line error page yields its first 100 lines, each ending in a newline; a
			// shorter body stops at end of stream.
			int max_lines = 100;
			for (int i = 0; i < max_lines; i++)
			{
				var line = readStream.ReadLine();
				if (line == null) break;
				sb.AppendLine(line);
			}			
			return sb.ToString();
		}

		protected byte[] ReadBinaryResponse(string url, HttpWebRequest request)
		{
			using (var response = (HttpWebResponse)request.GetResponse())
			using (Stream readStream = response.GetResponseStream())
			{
				// A non-OK status is read as UTF-8 text, capped at 100 lines, and thrown inside
				// the using blocks, so the response is still disposed.
				var status = response.StatusCode;
				if (!(HttpStatusCode.OK == status))
				{
					using(StreamReader reader = new StreamReader(readStream, System.Text.Encoding.UTF8))
					{
						var response_body = ReadErrorResponseText(reader);
						
						throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
					}
				}
				
				var ContentLengString = response.Headers[HttpResponseHeader.ContentLength];
				// Without a Content-Length header, the body is copied in 8192-byte chunks until
				// Read returns 0.
				if (string.IsNullOrEmpty(ContentLengString))
				{
					using (var ms = new MemoryStream())
					{
						byte[] buf = new byte[8192];
						int n;
						while ((n = readStream.Read(buf, 0, buf.Length)) > 0) ms.Write(buf, 0, n);
						return ms.ToArray();
					}
				}
				// Int32.Parse throws on a non-numeric header.
				var ContentLength = Int32.Parse(ContentLengString);
								
				byte[] res = new byte[ContentLength];
				int read_total = 0;
				while (read_total < ContentLength)
				{
					// Read can return fewer bytes than asked for, e.g. 8192 and then 1808 for a
					// length of 10000; if the stream ends early, the rest of the array stays zero.
					int read = readStream.Read(res, read_total, ContentLength - read_total);
					if (read <= 0) break;
					read_total += read;
				}
				return res;						
			}		
		}
		
		/// <summary>
		/// status is assigned on both paths, because an out parameter must be set before the method
		/// throws or returns.
		/// </summary>
		protected string ReadResponse(HttpWebRequest request, out HttpStatusCode status)
		{
			try
			{				
				using (var response = (HttpWebResponse)request.GetResponse())
				using (Stream readStream = response.GetResponseStream())
				using(StreamReader reader = new StreamReader(readStream, System.Text.Encoding.UTF8))
				{					
					status = response.StatusCode;
					return ReadResponseText(status, reader);
				}				
			}
			catch(WebException ex)
			{
				HttpWebResponse errorResponse = ex.Response as HttpWebResponse;
				// A WebException without an HTTP response (e.g. a timeout or a failed connection)
				// gives status 0; the wrapped exception always has an empty body.
				status = errorResponse == null ? 0 : errorResponse.StatusCode;
				// Closed here because nothing else in this method disposes the error response.
				errorResponse?.Close();
				throw logged(new HttpResponseException("can not read response", request.RequestUri.OriginalString, status, "", ex));
			}
		}
	}

	// возможный пример работы с клиентом без какой либо либы типа Nancy
	// RestClient - обертка для Get и Post возвраания сериализуемых в json объектов,
	// сдержащих необходимое поле, подключаемый через setter json сериализуемый класс
	
	public abstract class RestClient: Client
	{		
		public RestClient(string base_url = null): base(base_url)
		{			
		}
		
		/// <summary>
		/// JavaScriptSerializer builds this through the public parameterless constructor; ok
		/// defaults to false, so a JSON reply without an "ok" field fails BaseProcessResponse.
		/// </summary>
		public class BaseResponse
		{ // класс описывает ответ сервиса:
		  // - получен ли он
		  // - сообщение с ошибкой в случаб ok == false 
			public BaseResponse() { }
			
			public bool ok;
			public string message;
		}
		
		public class Failed_to_execute: HttpResponseException
		{
			public BaseResponse response;
			
			/// <summary>
			/// The service's message becomes the exception message; a null response fails before
			/// base is called.
			/// </summary>
			public Failed_to_execute(BaseResponse response, string url, HttpStatusCode status, string response_body): 
				base(response.message, url, status, response_body)
			{
				this.response = response;
			}
		}
		
		public class Flag_ok_of_parsed_response_is_not_true_Exception: Failed_to_execute
		{
			public Flag_ok_of_parsed_response_is_not_true_Exception(BaseResponse response, string url, HttpStatusCode status, string response_body): 
			base(response, url, status, response_body)
			{
			}
		}

		/// <summary>
		/// Three checks in order: status 200, then JSON parse into T, then ok == true; e.g. 200
		/// with {"ok":false,"message":"x"} throws Flag_ok_of_parsed_response_is_not_true_Exception
		/// with message "x".
		/// </summary>
		protected T BaseProcessResponse<T>(string url, HttpStatusCode status, string response_body) where T: BaseResponse
		{			
			if (!(HttpStatusCode.OK == status))
				throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
			
			var json_serializer = new JavaScriptSerializer();
			T res = default(T);
			try
			{
				res = json_serializer.Deserialize<T>(response_body);
			}
			catch (System.Exception ex)
			{
				throw logged(new Can_not_parse_response_Exception(url, status, response_body, ex));
			}
			
			if (!res.ok)
				throw logged(new Flag_ok_of_parsed_response_is_not_true_Exception(res, url, status, response_body));

			return res;
		}
		
		/// <summary>
		/// Checks only the shared ok/message fields, for replies that carry no other data.
		/// </summary>
		protected BaseResponse SimpleBaseProcessResponse(string url, HttpStatusCode status, string response_body)
		{
			return BaseProcessResponse<BaseResponse>(url, status, response_body);
		}
		
		protected BaseResponse HttpPost_SimpleBaseProcessResponse(string url, byte[] postBytes)
		{
			HttpStatusCode status;
			// Status is checked inside SimpleBaseProcessResponse, not here.
			var response_body = HttpPost(url, postBytes, out status);			
			return SimpleBaseProcessResponse(url, status, response_body);
		}
		
		protected BaseResponse HttpPost_text_SimpleBaseProcessResponse(string url, string data)
		{
			HttpStatusCode status;
			var response_body = HttpPost_text(url, data, out status);			
			return SimpleBaseProcessResponse(url, status, response_body);
		}
		
		// формирует post запрос с случае если объект переданный в качестве post значения сериализуем в json
		protected BaseResponse HttpPost_json_SimpleBaseProcessResponse(string url, object obj_to_json)
		{			
			// подготовим данные чтобы послать на сервер
			ContentType = "application/json; utf-8"; 
			// The JSON ContentType set on the line above is consumed by the request built in
			// HttpPost_text.
			JavaScriptSerializer json_serializer = new JavaScriptSerializer();	
			string data = json_serializer.Serialize(obj_to_json);
			return HttpPost_text_SimpleBaseProcessResponse(url, data);
		}

		protected T HttpGet_BaseProcessResponse<T>(string url) where T: BaseResponse
		{
			HttpStatusCode status;
			// Unlike HttpGet_DeserializeOkResponse, it also fails when the parsed ok flag is
			// false.
			var response_body = HttpGet(url, out status);			
			return BaseProcessResponse<T>(url, status, response_body);
		}
		
		protected T HttpPost_text_BaseProcessResponse<T>(string url, string data) where T: BaseResponse
		{
			HttpStatusCode status;
			var response_body = HttpPost_text(url, data, out status);			
			return BaseProcessResponse<T>(url, status, response_body);
		}
		
		// формирует post запрос с случае если объект переданный в качестве post значения сериализуем в json
		protected T HttpPost_obj_BaseProcessResponse<T>(string url, object obj_to_json) where T: BaseResponse
		{			
			// подготовим данные чтобы послать на сервер
			ContentType = "application/json; utf-8"; 
			// The JSON ContentType set above applies only to this one POST.
			JavaScriptSerializer json_serializer = new JavaScriptSerializer();	
			string data = json_serializer.Serialize(obj_to_json);
			return HttpPost_text_BaseProcessResponse<T>(url, data);
		}
	}	
}
