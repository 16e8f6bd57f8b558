using AmaCore;
using log4net;
using System;
using System.Linq;
using System.Net;
using System.Text;

namespace Licensing
{
    class HttpHelper
    {
        static ILog log = LogManager.GetLogger(typeof(HttpHelper));
        static readonly string urlRoot = LicenseManager.BaseUrl;

        public static string Download(string path)
        {
            string result = string.Empty;
            using (TimeoutWebClient wc = new TimeoutWebClient())
            {
                wc.Encoding = Encoding.UTF8;
                //настройки прокси для запроса
                try
                {
                    if (AppConfig.k().UseSystemProxy)
                    {
                        wc.Proxy = AppConfig.k().Proxy;
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("back_7_0f9ba26009c2a13396fbef9334c3cf0c", ex.Message);
                }
                //запуск запроса
                try
                {
                    result = wc.DownloadString(urlRoot + path);
                }
                catch (Exception ex)
                {
                    LogRequestError(urlRoot + path, ex);
                }
            }
            return result;
        }

        public static string Upload(string path, string data)
        {
            string result = string.Empty;
            using (TimeoutWebClient wc = new TimeoutWebClient())
            {
                wc.Encoding = Encoding.UTF8;
                //настройки прокси для запроса
                try
                {
                    if (AppConfig.k().UseSystemProxy)
                    {
                        wc.Proxy = AppConfig.k().Proxy;
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("back_7_0f9ba26009c2a13396fbef9334c3cf0c", ex.Message);
                }
                wc.Headers[HttpRequestHeader.ContentType] = "application/json";
                //запуск запроса
                try
                {
                    result = wc.UploadString(urlRoot + path, data);
                }
                catch (Exception ex)
                {
                    LogRequestError(urlRoot + path, ex);
                    throw ex;
                }
            }
            return result;
        }

        public static string UploadFile(string path, string localFile)
        {
            string result = string.Empty;
            using (TimeoutWebClient wc = new TimeoutWebClient())
            {
                wc.Encoding = Encoding.UTF8;
                //настройки прокси для запроса
                try
                {
                    if (AppConfig.k().UseSystemProxy)
                    {
                        wc.Proxy = AppConfig.k().Proxy;
                    }
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("back_7_0f9ba26009c2a13396fbef9334c3cf0c", ex.Message);
                }
                //запуск запроса
                try
                {
                    var responce = wc.UploadFile(urlRoot + path, "POST", localFile);
                    result = Encoding.UTF8.GetString(responce);
                }
                catch (Exception ex)
                {
                    LogRequestError(urlRoot + path, ex);
                }
            }
            return result;
        }

        private static void LogRequestError(string path, Exception ex)
        {
            string data = GetQueryValue(path);
            if (data != null)
            {
                string message = ErrorCodeMapper.GetErrorMessage(data);
                log.ErrorFormat("OrgsClient : {0} отчет {1}", message, ex.Message);
            }
            else
            {
                log.ErrorFormat("OrgsClient : проблемы с адресом: {0}", ex.Message);
            }
        }

        private static string GetQueryValue(string path)
        {
            Uri uri = new Uri(path);
            string query = uri.Query?.Replace("?", string.Empty);
            if (!string.IsNullOrEmpty(query))
            {
                return query.Split('&').FirstOrDefault(new Func<string, bool>(_ => _.Contains("H")))?.Split('=').Last();
            }
            return null;
        }
    }
}
