using Interop.Mimelio.Base;
using Interop.Mimelio.DebtorAnalytics.Model;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net;

namespace Interop.Mimelio.DebtorAnalytics
{
    /// <summary>
    /// Класс для работы с API анализов о дебиторской задолженности.
    /// </summary>
    public sealed class DebtorAnalyticsAPI : BaseAPI
    {
        /// <summary>
        /// Лог
        /// </summary>
        ILog log = LogManager.GetLogger(typeof(DebtorAnalyticsAPI));

        /// <summary>
        /// Имя контроллера API для работы с анализом.
        /// </summary>
        readonly string OOOController = "analyzes";
        /// <summary>
        /// Метод для получения анализа по Id.
        /// </summary>
        readonly string Get = "get";
        /// <summary>
        /// Метод для получения списка дебиторских задолженностей.
        /// </summary>
        readonly string Index = "index";
        /// <summary>
        /// Метод для запроса дебиторской задолженности.
        /// </summary>
        readonly string Store = "store";

        /// <summary>
        /// Создает экземпляр API для работы с API анализов
        /// </summary>
        /// <param name="server">DNS или IP адрес API</param>
        /// <param name="controller">Имя контроллера для работы с анализом</param>
        /// <param name="token">Токен доступа к API</param>
        /// <param name="proxy">Предустановленный веб-прокси</param>
        public DebtorAnalyticsAPI(string server, string controller = "", string token = "", IWebProxy proxy = null)
            : base(server, token, proxy)
        {
			// A null or empty controller keeps the default "analyzes". A readonly field can still
			// be reassigned in the constructor.
			OOOController = string.IsNullOrEmpty(controller) ? OOOController : controller;
        }

        /// <summary>
        /// Получает url запроса к API для работы с анализом.
        /// </summary>
        /// <returns>url запроса</returns>
        protected override string GetUrl()
        {
            return $"{Server}/{OOOController}";
        }

        /// <summary>
        /// Метод для получения дебиторской задолженности по ID
        /// </summary>
        /// <param name="accountReceivableId">GUID дебиторской задолженности</param>
        /// <returns>Анализ</returns>
        public DebtAnalyticData GetReceivableAnalyseById(Guid accountReceivableId)
        {
            var url = string.Empty;
            var res = string.Empty;
            try
            {
                res = String.Empty;
                url = $"{GetUrl()}/{Get}";
                // The Guid is written in its default hyphenated form, e.g.
                // 0f8fad5b-d9cb-469f-a165-70867728950e.
                var getdata = $"?token={Token}&guid={accountReceivableId}&ver={Version}";
                res = SendRequest(url, getdata);
            }
            catch (WebException ex)
            {
                log.Error($"Ошибка при отправке запроса для получения аналитической справки по дебиторской задолженности, по адресу: {url}", ex);
                // A 404 or 400 means no analysis yet and returns the placeholder. Other HTTP
                // errors and network failures such as timeouts are rethrown to the caller.
                if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
                {
                    var resp = (HttpWebResponse)ex.Response;
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                    {
                        return GetEmptyDebtAnalyticData();
                    }
                }
                throw ex;
            }
            catch (Exception ex)
            {
                var msg = $"Ошибка при отправке запроса для получения аналитической справки по дебиторской задолженности, по адресу: {url}";
                log.Error(msg, ex);
                return GetEmptyDebtAnalyticData();
            }

            try
            {
                // An empty body and a body that cannot be parsed both give the placeholder. The
                // caller cannot tell these apart from "analysis not ready".
                if (!string.IsNullOrEmpty(res))
                    return JsonConvert.DeserializeObject<DebtAnalyticData>(res);
                else
                    return GetEmptyDebtAnalyticData();
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при десериализации аналитической справки по дебиторской задолженности", ex);
                return GetEmptyDebtAnalyticData();
            }
        }

        /// <summary>
        /// Заглушка на случай отсутствия данных
        /// </summary>
        public DebtAnalyticData GetEmptyDebtAnalyticData()
        {
            // Placeholder returned whenever no real analysis is available. Price and link are
            // empty strings, not null, and ShortDescription holds the text for the user.
            return new DebtAnalyticData() { MimelioPrice = "", MimelioUrl = "", ShortDescription = "Нет данных о дебиторской задолженности или анализ дебиторской задолженности еще не готов" };
        }

        /// <summary>
        /// Метод для получения списка готовых дебиторских задолженностей (анализов) по номеру ревизии
        /// </summary>
        /// <param name="revision">Номер ревизии</param>
        /// <returns>Список готовых анализов о дебиторских задолженностях</returns>
        public Dictionary<Guid, DebtAnalyticData> GetReceivableAnalysesByRevision(int revision)
        {
            string url = "";
            string res = "";
            try
            {
                res = String.Empty;
                url = $"{GetUrl()}/{Index}";
                var getdata = $"?token={Token}&revision={revision}&ver={Version}";
                res = SendRequest(url, getdata);
            }
            catch (WebException ex)
            {
                log.Error($"Ошибка при получении списка готовых дебиторских задолженностей, по адресу: {url}", ex);
                if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
                {
                    var resp = (HttpWebResponse)ex.Response;
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                    {
                        // A 404 or 400 gives null, not an empty dictionary, so callers must check
                        // for null. Other HTTP errors are rethrown.
                        return null;
                    }
                }
                throw ex;
            }
            catch (Exception ex)
            {
                // Unlike GetReceivableAnalyseById, failures here that are not WebException are
                // rethrown, not swallowed.
                log.Error($"Ошибка при получении списка готовых дебиторских задолженностей, по адресу: {url}", ex);
                throw ex;
            }

            try
            {
                // An empty JSON array is the server's reply for "nothing ready". It is mapped to
                // null because deserializing "[]" into a dictionary would throw.
                if (string.IsNullOrEmpty(res) || res == "[]")
                    return null;
                // The JSON object's keys must parse as Guids, and each value must be a
                // DebtAnalyticData. Otherwise the error is logged and rethrown.
                return JsonConvert.DeserializeObject<Dictionary<Guid, DebtAnalyticData>>(res);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка при десериализации ответа со списком дебиторских задолженностей", ex);
				throw ex;
            }
        }

        /// <summary>
        /// Метод для отправки запроса на формирования аналитической справки по дебиторской задолженности
        /// </summary>
        /// <param name="request">Запрос со списком должников и сведениями о дебиторской задолженности</param>
        /// <returns>true - Запрос успешно отправлен, false - возникла ошибка при отправке запроса</returns>
        public bool SendReceivableAnalyseRequest(DebitorAnalyticsRequest request)
        {
            var url = string.Empty;
            try
            {
                var res = string.Empty;
                url = $"{GetUrl()}/{Store}";
                var getdata = $"?token={Token}&ver={Version}";
                // The token goes in the query string and the request goes in the POST body as the
                // form field "json".
                var postdata = $"json={WebUtility.UrlEncode(JsonConvert.SerializeObject(request))}";
                res = SendRequest(url, getdata, postdata);

                // This logging runs only after SendRequest returned, so requests that fail are
                // logged only through the error handlers below.
                log.Debug("Отправлен запрос для формирования анализа о дебиторской задолженности:");
                log.DebugFormat("\tURL: {0}", url);
                log.DebugFormat("\tData: {0}", JsonConvert.SerializeObject(request));

                // Success means an empty response body; any returned text is read as a refusal and
                // gives false.
                if (!string.IsNullOrEmpty(res))
                    return false;

                return true;
            }
            catch (WebException ex)
            {
                log.Error($"Ошибка при отправке данных для анализа дебиторских задолженностей, по адресу: {url}", ex);
                if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
                {
                    var resp = (HttpWebResponse)ex.Response;
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                    {
                        // A 404 or 400 gives false; every other failure is rethrown, so callers
                        // must handle both a false result and exceptions.
                        return false;
                    };
                }
                throw ex;
            }
            catch (Exception ex)
            {
                log.Error($"Ошибка при отправке данных для анализа дебиторских задолженностей, по адресу: {url}", ex);
                throw ex;
            }
        }
    }
}
