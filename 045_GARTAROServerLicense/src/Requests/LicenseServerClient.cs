/*
 * Sends HTTP requests to the license server by appending an action string to baseUrl. Get, Post
 * and PostFile each create a WebClientWithTimeout and set UTF-8 encoding. Each then applies the
 * proxy from Settings when AUseProxy is set; a proxy error is only logged, and the request goes
 * out without it. Failures pass through LogRequestError, which pulls the action query parameter
 * out of the URL and logs its code from ActionCodes. Get and PostFile swallow errors and return an
 * empty string, while Post logs and rethrows.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using log4net;
using GARTARO.ServerLicense;
using OBVEVO.Common;

namespace GARTARO.ServerLicense.Requests
{
    internal class LicenseServerClient
    {
        /// <summary>
        /// A single static logger shared by all request methods.
        /// </summary>
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(LicenseServerClient));

        /// <summary>
        /// Http запрос
        /// </summary>
        /// <param name="action">Операция</param>
        public static string Get(string action)
        {
            // Stays empty when the download throws, so callers see the same result for a failed
            // request and an empty response body.
            var response = string.Empty;
            using (var webClient = new WebClientWithTimeout())
            {
                webClient.Encoding = Encoding.UTF8;
                try
                {
                    // Wrapped in its own try so a failing proxy setting does not stop the request.
                    if (Settings.Instance.AUseProxy)
                        webClient.Proxy = Settings.Instance.Proxy;
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Ошибка настройки прокси для запроса: {0}", ex.Message);
                }

                try
                {
                    // The action is concatenated without any separator, so every path or query
                    // punctuation must already be part of baseUrl or action.
                    response = webClient.DownloadString(baseUrl + action);
                }
                catch (Exception ex)
                {
                    LogRequestError(baseUrl + action, ex);
                }
            }

            return response;
        }

        /// <summary>
        /// Http запрос
        /// </summary>
        /// <param name="action">Операция</param>
        /// <param name="body">Пост запрос</param>
        public static string Post(string action, string body)
        {
            var response = string.Empty;
            using (var webClient = new WebClientWithTimeout())
            {
                webClient.Encoding = Encoding.UTF8;
                try
                {
                    if (Settings.Instance.AUseProxy)
                        webClient.Proxy = Settings.Instance.Proxy;
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Ошибка настройки прокси для запроса: {0}", ex.Message);
                }

                // UploadString sends the body unchanged. This header only declares it as form
                // data, so the caller must supply it already in that form.
                webClient.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                try
                {
                    response = webClient.UploadString(baseUrl + action, body);
                }
                catch (Exception ex)
                {
                    LogRequestError(baseUrl + action, ex);
                    // Unlike Get and PostFile, Post lets the failure reach the caller after
                    // logging it.
                    throw ex;
                }
            }

            return response;
        }

        public static string PostFile(string action, string fileName)
        {
            var response = string.Empty;
            using (var webClient = new WebClientWithTimeout())
            {
                webClient.Encoding = Encoding.UTF8;
                try
                {
                    if (Settings.Instance.AUseProxy)
                        webClient.Proxy = Settings.Instance.Proxy;
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Ошибка настройки прокси для запроса: {0}", ex.Message);
                }

                try
                {
                    // UploadFile sends the file as a multipart/form-data POST and returns raw
                    // bytes. Those bytes are decoded as UTF-8 here, because webClient.Encoding
                    // does not apply to the returned byte array.
                    var responseBytes = webClient.UploadFile(baseUrl + action, "POST", fileName);
                    response = Encoding.UTF8.GetString(responseBytes);
                }
                catch (Exception ex)
                {
                    LogRequestError(baseUrl + action, ex);
                }
            }
            return response;
        }

        /// <summary>
        /// Example: for a URL whose query is "action=getLicense", the log message carries "0x02".
        /// Without a query string, only the exception message is logged.
        /// </summary>
        private static void LogRequestError(string url, Exception exception)
        {
            string action = GetAction(url);
            if (action != null)
            {
                var actionCode = ActionCodes.GetCode(action);
                log.ErrorFormat("Cервер лицензий: ошибка при отправке запроса {0} {1}", actionCode, exception.Message);
            }
            else
            {
                log.ErrorFormat("Cервер лицензий: ошибка при отправке запроса {0}", exception.Message);
            }
        }

        /// <summary>
        /// Read once when the class is first used. Every request URL starts with this value.
        /// </summary>
        private readonly static string baseUrl = SLFunctions._url;

        /// <summary>
        /// Example: the query "?id=7&amp;action=getLicense" becomes "id=7&amp;action=getLicense".
        /// Splitting on '&amp;' gives "id=7" and "action=getLicense", and the first piece
        /// containing "action" is split on '='. Its last part, "getLicense", is returned. Contains
        /// matches substrings, so any earlier parameter whose text includes "action" is picked
        /// first.
        /// </summary>
        private static string GetAction(string url)
        {
            var uri = new Uri(url);
            var queryString = uri.Query?.Replace("?", "");
            if (!string.IsNullOrEmpty(queryString))
            {
                var query = queryString.Split('&').FirstOrDefault(x => x.Contains("action"));
                return query.Split('=').Last();
            }
            return null;
        }
    }
}
