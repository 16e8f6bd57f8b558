/*
 * Provides the shared HTTP plumbing for API clients: per-type settings from the application
 * config, request creation with proxy and one-shot options, GET and POST execution, response
 * reading, JavaScriptSerializer deserialization and a family of exceptions. A subclass stages
 * MethodOverride, ContentType or HeaderInitializer before a call, and CreateRequest applies each
 * one and resets it, so it affects only the next request. ExecuteRequest reads the body as text,
 * and the typed helpers then check the status and deserialize. Failures pass through LogException,
 * which writes their details to ErrorLog and returns the exception for the caller to throw.
 */
using App.StringTables;
using log4net;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;
namespace App.Http
{
  /// <summary>
  /// Subclasses supply DescribeClient and inherit the settings loaded by the constructor. The
  /// public fields can be changed afterwards, and the proxy fields take effect on the next request.
  /// </summary>
  public abstract class HttpClientBase
  {
    public string BaseUrl;
    public bool VerboseLogging;
    public string ProxyHost;
    public int ProxyPort;
    public string ProxyUser;
    public string ProxyPassword;
    public bool IsEnabled;
    /// <summary>
    /// This is a one-shot HTTP method for the next CreateRequest. Null or empty leaves the
    /// request's default method in place.
    /// </summary>
    protected string MethodOverride;
    /// <summary>
    /// This is a one-shot callback that fills the next request's headers. CreateRequest calls it
    /// once and then clears it.
    /// </summary>
    protected Action<WebHeaderCollection> HeaderInitializer;
    public Action<string> DebugLog;
    public Action<string> ErrorLog;
    /// <summary>
    /// This is the content type for the next request. CreateRequest restores this default after
    /// each use, so the JSON helpers must set it again before every post.
    /// </summary>
    protected string ContentType = StringTable.CachedString0();

    protected abstract string DescribeClient();

    public HttpClientBase(string serverUrl = null)
    {
      // A non-empty serverUrl is only a fallback, because LoadSettings runs afterwards and a URL
      // found in the config replaces it.
      if (!string.IsNullOrEmpty(serverUrl))
        this.BaseUrl = serverUrl;
      this.LoadSettings();
    }

    protected void LoadSettings()
    {
      Type type = this.GetType();
      string fullName = type.FullName;
      HttpClientBase.EndpointSettings serviceConfiguration = null;
      // Settings are looked up by the concrete type's full name, so each subclass has its own
      // entry.
      if (!HttpClientBase.ConfigurationCache.TryGetValue(fullName, out serviceConfiguration))
      {
        ILog log = LogManager.GetLogger(type);
        HttpClientBase.EndpointSettings settings = new HttpClientBase.EndpointSettings();
        // The sinks log through a log4net logger named after the concrete type, not after
        // HttpClientBase.
        settings.ErrorSink = message => log.Error(message);
        settings.DebugSink = message => log.Debug(message);
        NameValueCollection appSettings = ConfigurationManager.AppSettings;
        // The URL key is the client's full type name plus a fixed suffix. The debug key is one
        // fixed name shared by all clients.
        string urlKey = fullName + StringTable.CachedString1();
        string debugKey = StringTable.CachedString2();
        string url = appSettings[urlKey];
        string debug = appSettings[debugKey];
        if (!string.IsNullOrEmpty(url))
          settings.Url = url;
        if (!string.IsNullOrEmpty(debug))
        {
          // The value is upper-cased before comparing, so case does not matter. A value matching
          // neither string leaves DebugEnabled at its default of false.
          string mode = debug.ToUpper();
          if (mode == StringTable.CachedString3())
            settings.DebugEnabled = true;
          else if (mode == StringTable.CachedString4())
            settings.DebugEnabled = false;
        }
        serviceConfiguration = settings;
      }
      this.ErrorLog = serviceConfiguration.ErrorSink;
      this.DebugLog = serviceConfiguration.DebugSink;
      if (!string.IsNullOrEmpty(serviceConfiguration.Url))
        this.BaseUrl = serviceConfiguration.Url;
      // This is set on every load, and it is false whenever the config gives no recognised debug
      // value.
      this.VerboseLogging = serviceConfiguration.DebugEnabled;
    }

    protected void ApplyProxy(HttpWebRequest httpRequest)
    {
      // Without a proxy host, the request keeps its default proxy. Credentials are added only when
      // a proxy user name is set.
      if (!string.IsNullOrEmpty(this.ProxyHost))
      {
        WebProxy webProxy = new WebProxy(this.ProxyHost, this.ProxyPort);
        if (!string.IsNullOrEmpty(this.ProxyUser))
          webProxy.Credentials = new NetworkCredential(this.ProxyUser, this.ProxyPassword);
        httpRequest.Proxy = webProxy;
      }
    }

    protected HttpWebRequest CreateRequest(string url)
    {
      HttpWebRequest httpRequest = (HttpWebRequest) WebRequest.Create(url);
      this.ApplyProxy(httpRequest);
      // This is logged before MethodOverride is cleared below, so the debug output still shows the
      // overridden method.
      if (this.VerboseLogging)
        this.ApplyDebugMode(url);
      if (!string.IsNullOrEmpty(this.MethodOverride))
      {
        httpRequest.Method = this.MethodOverride;
        // Clearing the override makes it apply to exactly one request. The next CreateRequest
        // without a new override uses the default method.
        this.MethodOverride = null;
      }
      httpRequest.ContentType = this.ContentType;
      this.ContentType = StringTable.CachedString0();
      if (this.HeaderInitializer != null)
      {
        this.HeaderInitializer(httpRequest.Headers);
        this.HeaderInitializer = null;
      }
      return httpRequest;
    }

    private void ApplyDebugMode(string url)
    {
      if (this.DebugLog != null)
        this.DebugLog(StringTable.CachedString5());
      if (this.DebugLog != null)
        this.DebugLog(StringTable.CachedString6() + this.DescribeClient());
      if (this.DebugLog != null)
        this.DebugLog(StringTable.CachedString7() + url);
      if (string.IsNullOrEmpty(this.MethodOverride))
        return;
      if (this.DebugLog != null)
        this.DebugLog(StringTable.CachedString8() + this.MethodOverride);
    }

    /// <summary>
    /// Returns its argument so callers can write throw LogException(...). Each log line is skipped
    /// when ErrorLog is null.
    /// </summary>
    protected virtual Exception LogException(Exception e)
    {
      if (this.ErrorLog != null)
        this.ErrorLog(StringTable.CachedString9());
      if (this.ErrorLog != null)
        this.ErrorLog(StringTable.CachedString6() + this.DescribeClient());
      if (this.ErrorLog != null)
        this.ErrorLog(StringTable.CachedString10() + e.GetType().FullName);
      if (this.ErrorLog != null)
        this.ErrorLog(StringTable.CachedString11() + e.Message);
      // This matches ApiRequestException and all its subclasses, including the status, parse and
      // wrapped exceptions below, and adds their endpoint, status and body to the log.
      if (e is HttpClientBase.ApiRequestException ex)
      {
        if (this.ErrorLog != null)
          this.ErrorLog(StringTable.CachedString7() + ex.Endpoint);
        if (this.ErrorLog != null)
          this.ErrorLog(StringTable.CachedString12() + ex.StatusCode.ToString());
        if (this.ErrorLog != null)
          this.ErrorLog(StringTable.CachedString13() + ex.Body);
      }
      // Only the inner exception's message is logged, not its stack trace.
      if (e.InnerException != null && this.ErrorLog != null)
        this.ErrorLog(StringTable.CachedString14() + e.InnerException.Message);
      return e;
    }

    /// <summary>
    /// Any one-shot options staged before this call are consumed by CreateRequest.
    /// </summary>
    protected string ExecuteGet(string url, out HttpStatusCode statusCode)
    {
      HttpWebRequest httpRequest = this.CreateRequest(url);
      return this.ExecuteRequest(httpRequest, out statusCode);
    }

    protected T GetJson<T>(string url)
    {
      HttpStatusCode statusCode;
      string response = this.ExecuteGet(url, out statusCode);
      this.ThrowIfNotOk(url, statusCode, response);
      return this.DeserializeBody<T>(url, statusCode, response);
    }

    /// <summary>
    /// Only 200 passes. A 201 or 204, for example, also throws, with the response body kept in the
    /// exception.
    /// </summary>
    protected void ThrowIfNotOk(string url, HttpStatusCode statusCode, string response)
    {
      if (HttpStatusCode.OK != statusCode)
        throw this.LogException(new HttpClientBase.UnsuccessfulStatusException(url, statusCode, response));
    }

    /// <summary>
    /// A parse failure is rethrown as ResponseParseException, holding the URL, the status, the raw
    /// body and the serializer's exception.
    /// </summary>
    protected T DeserializeBody<T>(string url, HttpStatusCode statusCode, string response)
    {
      JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
      try
      {
        return scriptSerializer.Deserialize<T>(response);
      }
      catch (Exception ex)
      {
        throw this.LogException(new HttpClientBase.ResponseParseException(url, statusCode, response, ex));
      }
    }

    /// <summary>
    /// Runs tryfunc on an already parsed result. Any exception it raises becomes a
    /// WrappedRequestException carrying the request's URL, status and body.
    /// </summary>
    protected TResult SafeInvoke<T, TResult>(
      string url,
      HttpStatusCode statusCode,
      string response,
      T result,
      Func<T, TResult> tryfunc)
    {
      try
      {
        return tryfunc(result);
      }
      catch (Exception ex)
      {
        throw this.LogException(new HttpClientBase.WrappedRequestException(StringTable.CachedString15(), url, statusCode, response, ex));
      }
    }

    protected void WriteBody(HttpWebRequest httpRequest, byte[] data)
    {
      // A null or empty payload sends Content-Length 0 without opening the request stream.
      if (data == null || data.Length == 0)
      {
        httpRequest.ContentLength = 0L;
      }
      else
      {
        // ContentLength must be set before GetRequestStream, because HttpWebRequest rejects
        // changes once the request has started.
        httpRequest.ContentLength = (long) data.Length;
        using (Stream requestStream = httpRequest.GetRequestStream())
        {
          requestStream.Write(data, 0, data.Length);
          requestStream.Flush();
          requestStream.Close();
        }
      }
    }

    protected string PostString(string url, string data, out HttpStatusCode statusCode)
    {
      // The outgoing text is logged only in verbose mode, before it is encoded as UTF-8 bytes.
      if (this.VerboseLogging)
      {
        Action<string> webserviceDebug = this.DebugLog;
        if (webserviceDebug != null)
          webserviceDebug(StringTable.CachedString16() + data);
      }
      byte[] bytes = Encoding.UTF8.GetBytes(data);
      return this.PostBytes(url, bytes, out statusCode);
    }

    protected string PostBytes(string url, byte[] data, out HttpStatusCode statusCode)
    {
      // The method is staged before CreateRequest, which applies it to this request and clears it.
      this.MethodOverride = StringTable.CachedString17();
      HttpWebRequest httpRequest = this.CreateRequest(url);
      this.WriteBody(httpRequest, data);
      return this.ExecuteRequest(httpRequest, out statusCode);
    }

    protected T PostBytesAs<T>(string url, byte[] data)
    {
      HttpStatusCode statusCode;
      string response = this.PostBytes(url, data, out statusCode);
      this.ThrowIfNotOk(url, statusCode, response);
      return this.DeserializeBody<T>(url, statusCode, response);
    }

    protected T PostStringAs<T>(string url, string data)
    {
      HttpStatusCode statusCode;
      string response = this.PostString(url, data, out statusCode);
      this.ThrowIfNotOk(url, statusCode, response);
      return this.DeserializeBody<T>(url, statusCode, response);
    }

    protected T PostObjectAs<T>(string url, object data)
    {
      // This overrides the default content type for this one request only, and CreateRequest
      // resets it afterwards.
      this.ContentType = StringTable.CachedString18();
      JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
      string str = scriptSerializer.Serialize(data);
      return this.PostStringAs<T>(url, str);
    }

    protected string ReadResponse(HttpStatusCode statusCode, StreamReader sr)
    {
      // An OK body is read whole. Any other status that arrives without an exception is read
      // through ReadLines.
      string str = HttpStatusCode.OK == statusCode ? sr.ReadToEnd() : HttpClientBase.ReadLines(sr);
      if (this.VerboseLogging)
      {
        Action<string> webserviceDebug = this.DebugLog;
        if (webserviceDebug != null)
          webserviceDebug(StringTable.CachedString19() + str);
      }
      return str;
    }

    protected static string ReadLines(StreamReader sr)
    {
      StringBuilder stringBuilder = new StringBuilder();
      // The text is capped at 100 lines. A 250-line error page yields its first 100 lines, each
      // ended with a newline, while a shorter body is read to its end.
      for (int index = 0; index < 100; ++index)
      {
        string str = sr.ReadLine();
        if (str != null)
          stringBuilder.AppendLine(str);
        else
          break;
      }
      return stringBuilder.ToString();
    }

    /// <summary>
    /// Allocates the buffer from the Content-Length header; a response without that header is read
    /// to its end. If the stream ends early, the rest of the buffer stays zero-filled.
    /// </summary>
    protected byte[] ReadBytes(string url, HttpWebRequest httpRequest)
    {
      // Unlike in ExecuteRequest, a WebException from GetResponse is not caught or logged here and
      // reaches the caller as is.
      using (HttpWebResponse response = (HttpWebResponse) httpRequest.GetResponse())
      {
        using (Stream responseStream = response.GetResponseStream())
        {
          HttpStatusCode statusCode = response.StatusCode;
          if (HttpStatusCode.OK != statusCode)
          {
            using (StreamReader sr = new StreamReader(responseStream, Encoding.UTF8))
            {
              string response1 = HttpClientBase.ReadLines(sr);
              throw this.LogException(new HttpClientBase.UnsuccessfulStatusException(url, statusCode, response1));
            }
          }
          else if (string.IsNullOrEmpty(response.Headers[HttpResponseHeader.ContentLength]))
          {
            MemoryStream memory = new MemoryStream();
            responseStream.CopyTo(memory);
            return memory.ToArray();
          }
          else
          {
            // int.Parse throws OverflowException for a header value above int.MaxValue.
            int length = int.Parse(response.Headers[HttpResponseHeader.ContentLength]);
            byte[] buffer = new byte[length];
            int offset = 0;
            while (offset < length)
            {
              // Read can return fewer bytes than asked for, so each pass requests only the
              // remaining length minus offset bytes.
              int read = responseStream.Read(buffer, offset, length - offset);
              if (read <= 0)
                break;
              offset += read;
            }
            return buffer;
          }
        }
      }
    }

    protected string ExecuteRequest(HttpWebRequest httpRequest, out HttpStatusCode statusCode)
    {
      string str;
      try
      {
        using (HttpWebResponse response = (HttpWebResponse) httpRequest.GetResponse())
        {
          using (Stream responseStream = response.GetResponseStream())
          {
            using (StreamReader sr = new StreamReader(responseStream, Encoding.UTF8))
            {
              statusCode = response.StatusCode;
              str = this.ReadResponse(statusCode, sr);
            }
          }
        }
      }
      catch (WebException ex)
      {
        // HttpWebRequest reports error statuses as a WebException. With no HTTP response at all,
        // such as on a connection failure, the status falls back to default(HttpStatusCode), which
        // is 0.
        statusCode = ex.Response is HttpWebResponse response ? response.StatusCode : default(HttpStatusCode);
        // Closing the error response releases its connection.
        ex.Response?.Close();
        // The URL is taken from the request itself. The exception's body is a fixed string, not
        // the error response text.
        throw this.LogException(new HttpClientBase.ApiRequestException(StringTable.CachedString20(), httpRequest.RequestUri.OriginalString, statusCode, StringTable.CachedString21(), ex));
      }
      return str;
    }

    /// <summary>
    /// LoadSettings reads this, keyed by the client's full type name.
    /// </summary>
    private static Dictionary<string, HttpClientBase.EndpointSettings> ConfigurationCache = new Dictionary<string, HttpClientBase.EndpointSettings>();

    /// <summary>
    /// Holds the values read from the application config for one client type, plus the log sinks
    /// built for it.
    /// </summary>
    protected class EndpointSettings
    {
      internal string Url;
      internal bool DebugEnabled;
      internal Action<string> DebugSink;
      internal Action<string> ErrorSink;
    }

    /// <summary>
    /// Base of the client exceptions. It keeps the request URL as Endpoint, the status, and the
    /// response text as Body, so LogException can report them.
    /// </summary>
    public class ApiException : Exception
    {
      public string Endpoint;
      public HttpStatusCode StatusCode;
      public string Body;

      public ApiException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string responseText)
        : base(msg)
      {
        this.StatusCode = statusCode;
        this.Body = responseText;
        this.Endpoint = url;
      }

      public ApiException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string responseText,
        Exception e)
        : base(msg, e)
      {
        this.StatusCode = statusCode;
        this.Body = responseText;
        this.Endpoint = url;
      }
    }

    public class ApiRequestException : HttpClientBase.ApiException
    {
      public ApiRequestException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(msg, url, statusCode, response)
      {
      }

      public ApiRequestException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string response,
        Exception e)
        : base(msg, url, statusCode, response, e)
      {
      }
    }

    /// <summary>
    /// Raised for any status other than OK, with a message taken from the string table.
    /// </summary>
    public class UnsuccessfulStatusException : HttpClientBase.ApiRequestException
    {
      public UnsuccessfulStatusException(
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(StringTable.CachedString668(), url, statusCode, response)
      {
      }

      public UnsuccessfulStatusException(
        string url,
        HttpStatusCode statusCode,
        string response,
        Exception e)
        : base(StringTable.CachedString668(), url, statusCode, response, e)
      {
      }
    }

    /// <summary>
    /// Raised when a response body fails to deserialize into the requested type.
    /// </summary>
    public class ResponseParseException : HttpClientBase.ApiRequestException
    {
      public ResponseParseException(
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(StringTable.CachedString669(), url, statusCode, response)
      {
      }

      public ResponseParseException(
        string url,
        HttpStatusCode statusCode,
        string response,
        Exception e)
        : base(StringTable.CachedString669(), url, statusCode, response, e)
      {
      }
    }

    /// <summary>
    /// Carries a caller-chosen message. SafeInvoke uses it for failures inside a post-processing
    /// callback.
    /// </summary>
    public class WrappedRequestException : HttpClientBase.ApiRequestException
    {
      public WrappedRequestException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(msg, url, statusCode, response)
      {
      }

      public WrappedRequestException(
        string msg,
        string url,
        HttpStatusCode statusCode,
        string response,
        Exception e)
        : base(msg, url, statusCode, response, e)
      {
      }
    }
  }
}
