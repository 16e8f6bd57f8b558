/*
 * Base for API clients that send HTTP requests to a configured server, log any failure and rethrow
 * it. Subclasses build addresses from GetUrl and call one of the SendRequest overloads. Each call
 * opens a new WebClientWithTimeout with a 5-second timeout and the instance's proxy. On a
 * WebException, GetWebExceptionText turns the error response into a one-line log summary, reading
 * the body through ReadResponseText. Server, Token, Version and Proxy are fixed at construction.
 */
using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;

namespace Interop.Mimelio.Base
{
  public abstract class BaseAPI
  {
    private readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof (BaseAPI));

    protected const string SERVER_URL = "https://mimelio.ru";
    protected const string SERVER_AUTH_TOKEN = "YOUR_AUTH_TOKEN";

    public readonly string Server;
    public readonly string Token;
    public readonly string Version;
    public readonly IWebProxy Proxy;

    public BaseAPI()
    {
      // GetExecutingAssembly resolves to the assembly holding BaseAPI, so subclasses in other
      // assemblies still report this library's version.
      this.Version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
      this.Server = SERVER_URL;
      this.Token = SERVER_AUTH_TOKEN;
    }

    public BaseAPI(string server, string token, IWebProxy proxy = null)
    {
      // Null or empty arguments fall back to the class constants, while Proxy stays null unless
      // one is passed.
      this.Server = string.IsNullOrEmpty(server) ? SERVER_URL : server;
      this.Token = string.IsNullOrEmpty(token) ? SERVER_AUTH_TOKEN : token;
      this.Version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
      this.Proxy = proxy;
    }

    protected virtual string GetUrl()
    {
      // Builds from Server, so a server passed to the constructor is used.
      return string.Format("{0}/", this.Server);
    }

    /// <summary>
    /// GET request: query is appended to url as is, with no separator added, so callers must supply
    /// any '?' or '/'. The body is decoded with the client's UTF-8 encoding. A WebException is
    /// logged with the server's error details and any other exception with its message, then both
    /// are rethrown.
    /// </summary>
    protected virtual string SendRequest(string url, string query)
    {
      string str = string.Empty;
      using (WebClientWithTimeout client = new WebClientWithTimeout(5000, this.Proxy))
      {
        try
        {
          str = client.DownloadString(url + query);
        }
        catch (WebException ex)
        {
          this.Logger.ErrorFormat("Ошибка при отправке запроса на mimelio. {0}", this.GetWebExceptionText(ex));
          this.Logger.DebugFormat("Сформирован запрос: {0}", url + query);
          throw ex;
        }
        catch (Exception ex)
        {
          this.Logger.DebugFormat("Сформирован запрос: {0}", url + query);
          this.Logger.ErrorFormat("Ошибка при отправке запроса: {0}", ex.Message);
          throw ex;
        }
      }
      return str;
    }

    /// <summary>
    /// POST variant: sends data as a form-urlencoded body and passes it to GetWebExceptionText, so
    /// a failure log line includes the submitted data.
    /// </summary>
    protected virtual string SendRequest(string url, string query, string data)
    {
      string str = string.Empty;
      using (WebClientWithTimeout client = new WebClientWithTimeout(5000, this.Proxy))
      {
        client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
        try
        {
          str = client.UploadString(url + query, data);
        }
        catch (WebException ex)
        {
          this.Logger.ErrorFormat("Ошибка при отправке запроса на mimelio. {0}", this.GetWebExceptionText(ex, data));
          this.Logger.DebugFormat("Сформирован запрос: {0}", url + query);
          throw ex;
        }
        catch (Exception ex)
        {
          this.Logger.DebugFormat("Сформирован запрос: {0}", url + query);
          this.Logger.ErrorFormat("Ошибка при отправке запроса: {0}", ex.Message);
          throw ex;
        }
      }
      return str;
    }

    public string GetWebExceptionText(WebException ex)
    {
      return this.GetWebExceptionText(ex, string.Empty);
    }

    /// <summary>
    /// With a response, joins the response URI, the data when it is non-empty and, for HTTP
    /// responses, the status as number and name plus the body; a 404 adds "Код ответа: 404
    /// NotFound". Without a response, such as when no connection was made, it returns a fixed
    /// message about network or server availability.
    /// </summary>
    public string GetWebExceptionText(WebException ex, string data = "")
    {
      if (ex.Response != null)
      {
        string str = ex.Response.ResponseUri.ToString();
        HttpStatusCode statusCode = default (HttpStatusCode);
        string text = null;
        if (ex.Response is HttpWebResponse)
        {
          HttpWebResponse response = (HttpWebResponse) ex.Response;
          statusCode = response.StatusCode;
          text = this.ReadResponseText(response);
        }
        StringBuilder stringBuilder = new StringBuilder();
        stringBuilder.AppendFormat("Адрес: {0}", str);
        if (!string.IsNullOrEmpty(data))
          stringBuilder.AppendFormat(", Входные данные: {0}", data);
        // Non-HTTP responses leave statusCode at its default 0, so both the code and the body are
        // left out; the body is only shown together with a code.
        if (statusCode != default (HttpStatusCode))
        {
          stringBuilder.AppendFormat(", Код ответа: {0} {1}", (int) statusCode, statusCode);
          if (!string.IsNullOrEmpty(text))
            stringBuilder.AppendFormat(", Текст ответа: {0}", text);
        }
        return stringBuilder.ToString();
      }
      return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
    }

    /// <summary>
    /// Returns an empty string when Encoding.GetEncoding rejects the response charset, when the
    /// stream can't be both read and seeked, or when it has already been disposed.
    /// </summary>
    private string ReadResponseText(HttpWebResponse response)
    {
      Encoding encoding = (Encoding) null;
      try
      {
        encoding = Encoding.GetEncoding(response.CharacterSet);
      }
      catch (ArgumentException)
      {
        return string.Empty;
      }
      try
      {
        Stream responseStream = response.GetResponseStream();
        // Only seekable streams are read, because the position is rewound to 0 afterwards so other
        // code can read the body again.
        if (responseStream.CanRead && responseStream.CanSeek && encoding != null)
        {
          int count = 1024;
          byte[] buffer = new byte[count];
          int num = 0;
          StringBuilder stringBuilder = new StringBuilder();
          UTF8Encoding utF8Encoding = new UTF8Encoding(false);
          while ((num = responseStream.Read(buffer, 0, count)) > 0)
          {
            // A UTF-8 chunk of up to 1024 bytes is decoded directly; any other charset is first
            // converted to UTF-8 bytes, then decoded.
            if (encoding.CodePage == utF8Encoding.CodePage)
            {
              stringBuilder.Append(utF8Encoding.GetString(buffer, 0, num));
            }
            else
            {
              byte[] bytes = Encoding.Convert(encoding, (Encoding) utF8Encoding, buffer, 0, num);
              stringBuilder.Append(utF8Encoding.GetString(bytes));
            }
          }
          responseStream.Position = 0L;
          return stringBuilder.ToString();
        }
        return string.Empty;
      }
      catch (ObjectDisposedException)
      {
        return string.Empty;
      }
    }
  }
}
