/*
 * Fetches subsistence-minimum data from a Datamart API client, either for one address or for all
 * regions, as of the current local date. Both query methods follow the same sequence: authenticate
 * the client through DatamartAuthHelper using the credentials stored by the constructor, record
 * the outcome in LastIsAuth, then send the request only if authentication succeeded and support is
 * active. Exceptions are logged, not rethrown, so a failed auth, inactive support or an error all
 * end in a null result. For network errors, GetWebExceptionText builds a readable log message and
 * uses GetResponseErrorData to read the server's error body.
 */
namespace OBVEVO.DataExchange.LivingWage
{
    using OBVEVO.Data;
    using global::Interop.Datamart;
    using gartaro.datamart;
    using OBVEVO.Common;
    using OBVEVO.DataExchange.Exceptions;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Net.Cache;
    using System.Text;

    public class LivingWageInfo
    {
        /// <summary>
        /// Клиент для адаптера API сервиса данных
        /// </summary>
        private gartaro.datamart.Client DataMartApiAdapter = default(gartaro.datamart.Client);
        /// <summary>
        /// Built over DB.g_Connection and used by both query methods to authenticate
        /// DataMartApiAdapter before each request.
        /// </summary>
        private readonly DatamartAuthHelper datamartAuthHelper = null;

        private string productEdition = string.Empty;
        private Guid managerId;
        private string tokenResourceOrganization = string.Empty;
        private string mimelioManagerInActiveLegalCase = string.Empty;
        /// <summary>
        /// Always overwritten by the constructor; when false, both queries return null even after a
        /// successful authentication.
        /// </summary>
        private bool supportIsActive = true;
        /// <summary>
        /// Set by each query right after its auth attempt; if TryAuthBySettings throws, it keeps
        /// the value from the previous call.
        /// </summary>
        public bool LastIsAuth { get; private set; }
        public LivingWageInfo(
            Guid managerId,
            string token,
            string contractNumber,
            string productEdition,
            bool supportIsActive)
        {
            // The constructor only stores credentials; no authentication or network call happens
            // until a query method runs.
            DataMartApiAdapter = new gartaro.datamart.Client(Settings.Instance.DatamartAPILink);
            datamartAuthHelper = new DatamartAuthHelper(DB.g_Connection);
            this.productEdition = productEdition;
            this.tokenResourceOrganization = token;
            this.mimelioManagerInActiveLegalCase = contractNumber;
            this.supportIsActive = supportIsActive;
            this.managerId = managerId;
        }

        /// <summary>
        /// Запрос к данным прожиточных минимумов
        /// </summary>
        /// <param name="address">регион</param>
        /// <param name="managerId"></param>
        /// <returns></returns>
        public gartaro.datamart.Client.SubLevelResponce GetLivingWageInfo(string address, Guid managerId)
        {
            gartaro.datamart.Client.SubLevelResponce response = null;
            try
            {
                // Exact, case-sensitive compare: "enterprise" or "Enterprise " gives false.
                var isEnterpriseEdition = this.productEdition == "Enterprise";
                // Authentication is repeated on every call, and its result is stored before any
                // data request is made.
                this.LastIsAuth = this.
                    datamartAuthHelper.
                    TryAuthBySettings(this.DataMartApiAdapter, this.managerId, this.tokenResourceOrganization, this.mimelioManagerInActiveLegalCase, isEnterpriseEdition);

                if (this.LastIsAuth)
                {
                    var today = DateTime.Now;
                    // The support check comes after auth, so LastIsAuth still reflects the
                    // credentials even when no request is sent.
                    if (!this.supportIsActive)
                        return response;

                    gartaro.datamart.Client.SubLevelInfo sli = new gartaro.datamart.Client.SubLevelInfo();
                    sli.addres = address;
                    // Only the date part of the local time is sent, in yyyy-MM-dd form.
                    sli.start_date = today.ToString("yyyy-MM-dd");
                    response = this.DataMartApiAdapter.GetSubLevel(sli);
                }

                return response;
            }
            catch (WebException e)
            {
                // message text log
                m_Logger.ErrorFormat("Ошибка при попытке получить данные по прожиточным минимумам. {0}", GetWebExceptionText(e));
                // response is still null here, because it is assigned only after GetSubLevel
                // returns.
                return response;
            }
            catch (Exception e)
            {
                // message text log
                m_Logger.Error(
                    string.Format("Не удалось получить данные по прожиточным минимумам. Причина: {0}", e.Message), e);
                return response;
            }
        }

        /// <summary>
        /// Запрос расчётов в разрезе регионов на текущую дату
        /// </summary>
        /// <returns></returns>
        public IDictionary<string, gartaro.datamart.Client.SubLevelBase> GetLivingWageByRegions()
        {
            IDictionary<string, gartaro.datamart.Client.SubLevelBase> response = null;
            try
            {
                var isEnterpriseEdition = this.productEdition == "Enterprise";

                this.LastIsAuth = this.
                    datamartAuthHelper.
                    TryAuthBySettings(this.DataMartApiAdapter, this.managerId, this.tokenResourceOrganization, this.mimelioManagerInActiveLegalCase, isEnterpriseEdition);

                if (this.LastIsAuth)
                {
                    var today = DateTime.Now;
                    if (!this.supportIsActive)
                        return response;

                    // Same auth and support rules as GetLivingWageInfo; the dictionary comes from
                    // the client as is.
                    response = DataMartApiAdapter.GetAllSubLevels(today.ToString("yyyy-MM-dd"));
                }

                return response;
            }
            catch (WebException e)
            {
                // message text log
                m_Logger.ErrorFormat("Ошибка при попытке получить данные по прожиточным минимумам. {0}", GetWebExceptionText(e));
                return response;
            }
            catch (Exception e)
            {
                // message text log
                m_Logger.Error(
                    string.Format("Не удалось получить данные по прожиточным минимумам. Причина: {0}", e.Message), e);
                return response;
            }
        }

        /// <summary>
        /// Получение описания ошибки сети
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public string GetWebExceptionText(WebException ex)
        {
            // A WebException without a Response means no server reply arrived, so only a generic
            // connectivity text can be given.
            if (ex.Response != null)
            {
                // Get URL:
                string uri = ex.Response.ResponseUri.ToString();

                // Status:
                System.Net.HttpStatusCode status = (HttpStatusCode)0;

                // Content:
                string content = null;

                if (ex.Response is System.Net.HttpWebResponse)
                {
                    var httpResp = (HttpWebResponse)ex.Response;

                    status = httpResp.StatusCode;

                    // Текст. страницы сообщает об ошибке:
                    if (!httpResp.ContentType.Contains("text/html"))
                    {
                        // The body is read only for non-HTML responses, so HTML error pages never
                        // end up in the log text.
                        content = this.GetResponseErrorData(httpResp);
                    }
                }

                var sb = new StringBuilder();
                sb.AppendFormat("Адрес: {0}", uri);
                // Code and body are added only for HTTP responses; e.g. a 404 with body "x" gives
                // "Адрес: uri, Код ответа: 404 NotFound, Текст ответа: x", while a non-HTTP
                // response shows only the address.
                if (status != 0)
                {
                    sb.AppendFormat(", Код ответа: {0} {1}", (int)status, status);
                    if (!string.IsNullOrEmpty(content))
                    {
                        sb.AppendFormat(", Текст ответа: {0}", content);
                    }
                }

                return sb.ToString();
            }
            else
            {
                return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
            }
        }

        /// <summary>
        /// Чтения данных об ошибке ответа
        /// </summary>
        /// <param name="response">объект Response, который передавался в исключении WebException</param>
        /// <returns></returns>
        private string GetResponseErrorData(HttpWebResponse response)
        {
            string strResponseError = string.Empty;
            try
            {
                var readStream = response.GetResponseStream();
                // An unreadable stream yields an empty string, which the caller then leaves out of
                // the message.
                if (readStream.CanRead)
                {
                    // Disposing the reader also closes the response stream, so the error body can
                    // be read only once.
                    using (var stream1 = new StreamReader(readStream))
                    {
                        strResponseError = stream1.ReadToEnd();
                    }
                }

                return strResponseError;
            }
            catch (ObjectDisposedException)
            {
                // A response that was already disposed yields empty text instead of letting the
                // exception escape from the logging path.
                return string.Empty;
            }
        }

        #region Logging
        /// <summary>
        /// One logger shared by all instances; both query methods log their errors here.
        /// </summary>
        private static readonly log4net.ILog m_Logger = log4net.LogManager.GetLogger(typeof(LivingWageInfo));
        #endregion
        
    }
}
