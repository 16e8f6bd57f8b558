/*
 * Provides the shared HTTP plumbing for service clients: it keeps a base URL, an API path, the
 * running assembly's version and an optional proxy, which subclasses combine into request URLs.
 * DownloadText and UploadText each open a fresh TimedWebClient and issue a GET or a POST on url
 * plus relativePath. On failure they log the full URL and an error description, then rethrow, so
 * callers decide how to recover. DescribeError builds one text from a WebException's response URI,
 * any request data, the status code and the body, which GetResponseText decodes.
 */
using System;
using System.Net;
using System.Reflection;
using System.Text;

namespace App.Calendar2;

/// <summary>
/// Базовый класс для сервисного клиента MimeLio
/// </summary>
public abstract class ApiClientBase
{
    protected const string ServiceHost = "https://mimelio.ru";
    protected const string AccessKey = "ACCESS_KEY_PLACEHOLDER";
    public readonly string BaseUrl;
    public readonly string ApiPath;
    public readonly string ClientVersion;
    /// <summary>
    /// Passed to every TimedWebClient; the parameterless constructor leaves it null, which sends
    /// requests without any proxy.
    /// </summary>
    public readonly IWebProxy webProxy;

    /// <summary>
    /// The logger is named after ApiClientBase, so failures in subclass calls through DownloadText
    /// and UploadText are logged under this name.
    /// </summary>
    private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ApiClientBase));

    /// <summary>
    /// Конструктор по умолчанию.
    /// </summary>
    public ApiClientBase()
    {
        this.ClientVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        this.BaseUrl = App.Resources.StringTable.OX();
        this.ApiPath = App.Resources.StringTable.beB();
    }

    /// <summary>
    /// Конструктор.
    /// </summary>
    public ApiClientBase(string apiKey, string userAgentMimelio, IWebProxy proxy = null)
    {
        // The parameter named apiKey is used as the base URL and userAgentMimelio as the API path.
        // Empty values fall back to the built-in defaults.
        this.BaseUrl = String.IsNullOrEmpty(apiKey) ? App.Resources.StringTable.OX() : apiKey;
        this.ApiPath = String.IsNullOrEmpty(userAgentMimelio) ? App.Resources.StringTable.beB() : userAgentMimelio;
        this.ClientVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        webProxy = proxy == null ? (IWebProxy)null : proxy;
    }

    /// <summary>
    /// Формирует url к сервису.
    /// </summary>
    /// <returns>Url.</returns>
    protected virtual string BuildBaseUrl() => String.Format(App.Resources.StringTable.beb(), App.Resources.StringTable.OX());

    /// <summary>
    /// Метод по работе с сервисом. Формирует и отправляет запрос а сервис.
    /// </summary>
    /// <param name="url">Url сервиса.</param>
    /// <param name="relativePath">Относительный путь к метоу сервиса.</param>
    /// <returns>Ответ на запрос к сервису.</returns>
    protected virtual string DownloadText(string url, string relativePath)
    {
        string responseFromServer = string.Empty;

        // A fresh client is created for each call and disposed after the request, which times out
        // after 5000 ms.
        using (TimedWebClient webClient = new TimedWebClient(5000, webProxy))
        {
            try
            {
                // The two parts are joined as plain text with no separator, so relativePath must
                // carry its own slash or query, e.g. "…/api" plus "/items?id=1".
                responseFromServer = webClient.DownloadString(url + relativePath);
            }
            catch (WebException webEx)
            {
                log.ErrorFormat(App.Resources.StringTable.cA(), DescribeError(webEx));
                log.DebugFormat(App.Resources.StringTable.beC(), url + relativePath);
                // A bare throw keeps the original stack trace and leaves recovery to the caller.
                throw;
            }
            catch (Exception ex)
            {
                log.DebugFormat(App.Resources.StringTable.beC(), url + relativePath);
                log.ErrorFormat(App.Resources.StringTable.bec(), ex.Message);
                throw;
            }
        }

        return responseFromServer;
    }
    /// <summary>
    /// Метод по работе с сервисом. Формирует и отправляет запрос а сервис.
    /// </summary>
    /// <param name="url">Url сервиса.</param>
    /// <param name="relativePath">Относительный путь к метоу сервиса.</param>
    protected virtual string UploadText(string url, string relativePath, string data)
    {
        string responseFromServer = string.Empty;

        using (TimedWebClient webClient = new TimedWebClient(5000, webProxy))
        {
            // The content type is set before UploadString, which sends data as a POST body in the
            // client's UTF-8 encoding.
            webClient.Headers[HttpRequestHeader.ContentType] = App.Resources.StringTable.Z();
            try
            {
                responseFromServer = webClient.UploadString(url + relativePath, data);
            }
            catch (WebException webEx)
            {
                log.ErrorFormat(App.Resources.StringTable.cA(), DescribeError(webEx, data));
                log.DebugFormat(App.Resources.StringTable.beC(), url + relativePath);
                throw;
            }
            catch (Exception ex)
            {
                log.DebugFormat(App.Resources.StringTable.beC(), url + relativePath);
                log.ErrorFormat(App.Resources.StringTable.bec(), ex.Message);
                throw;
            }
        }

        return responseFromServer;
    }

    /// <summary>
    /// A call that passes only the exception binds here rather than to the optional-parameter
    /// overload, because C# prefers the candidate that needs no default arguments; both paths end
    /// with an empty errorMsg.
    /// </summary>
    public string DescribeError(WebException webEx)
    {
        return DescribeError(webEx, string.Empty);
    }

    public string DescribeError(WebException webEx, string errorMsg = "")
    {
        if (webEx.Response != null)
        {
            string responseUri = webEx.Response.ResponseUri.ToString();
            // HttpStatusCode has no member 0, so 0 marks a response that is not an
            // HttpWebResponse, and the status and body parts below are then skipped.
            HttpStatusCode statusCode = (HttpStatusCode)0;
            string responseText = null;

            if (webEx.Response is HttpWebResponse)
            {
                HttpWebResponse httpResponse = (HttpWebResponse)webEx.Response;
                statusCode = httpResponse.StatusCode;
                responseText = GetResponseText(httpResponse);
            }

            StringBuilder fullMessage = new StringBuilder();
            // Parts are appended in a fixed order: URI, request data if any, then status and, when
            // present, body; a non-HTTP response gets only the first two.
            fullMessage.AppendFormat(App.Resources.StringTable.ca(), responseUri);

            if (!string.IsNullOrEmpty(errorMsg))
            {
                fullMessage.AppendFormat(App.Resources.StringTable.cB(), errorMsg);
            }

            if ((int)statusCode != 0)
            {
                // The code is formatted twice, once as a number and once as the enum name, e.g.
                // 404 and NotFound.
                fullMessage.AppendFormat(App.Resources.StringTable.Bl(), (int)statusCode, statusCode);
                if (!string.IsNullOrEmpty(responseText))
                {
                    fullMessage.AppendFormat(App.Resources.StringTable.BM(), responseText);
                }
            }

            return fullMessage.ToString();
        }

        return App.Resources.StringTable.Bm();
    }
    /// <summary>
    /// Decodes the body from the declared charset through UTF-8; an unknown charset, an unreadable
    /// or unseekable stream, or a disposed stream gives an empty string instead of an exception.
    /// </summary>
    private string GetResponseText(HttpWebResponse webResponse)
    {
        Encoding encoding = null;

        try
        {
            // GetEncoding throws ArgumentException for an empty or unknown name, and
            // ArgumentNullException, its subclass, for null, so all three cases end in an empty
            // result.
            encoding = Encoding.GetEncoding(webResponse.CharacterSet);
        }
        catch (ArgumentException)
        {
            return string.Empty;
        }

        try
        {
            var stream = webResponse.GetResponseStream();

            // Seeking is required because the position is rewound after reading, which leaves the
            // body readable for later code using the same response.
            if (stream.CanRead && stream.CanSeek && encoding != null)
            {
                int count = 1024;
                byte[] buffer = new byte[count];
                int len = 0;

                StringBuilder sb =
                    new StringBuilder();

                var utf8NoBom = new UTF8Encoding(false);

                while ((len = stream.Read(buffer, 0, count)) > 0)
                {
                    // Comparing code pages matches UTF-8 regardless of BOM, so those chunks decode
                    // directly; other charsets are converted chunk by chunk into UTF-8 bytes
                    // first.
                    if (encoding.CodePage == utf8NoBom.CodePage)
                    {
                        sb.Append(utf8NoBom.GetString(buffer, 0,
                            len));
                    }
                    else
                    {
                        byte[] finalBytes = Encoding.Convert(
                            encoding,
                            utf8NoBom,
                            buffer,
                            0,
                            len);

                        sb.Append(utf8NoBom.GetString(finalBytes));
                    }
                }

                stream.Position = 0;

                return sb.ToString();
            }
            else
            {
                return string.Empty;
            }
        }
        catch (ObjectDisposedException)
        {
            return string.Empty;
        }
    }
}
