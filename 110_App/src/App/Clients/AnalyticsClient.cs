/*
 * Calls a debt analytics service through ApiClientBase. Each operation formats a URL from
 * BuildBaseUrl and its own segment, and a relative path from ApiPath, an identifier and
 * ClientVersion, then passes both to DownloadText or UploadText. Json.NET reads the responses into
 * the Interop model types. The three operations recover differently: GetDebtAnalytics falls back
 * to the ReadLastSequence object except on web errors other than 404 and 400, GetAllDebtAnalytics
 * returns null for 404, 400 or an empty or sentinel body, and SubmitDebtAnalytics reports a bool.
 */
using Interop.Mimelio.DebtorAnalytics.Model;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net;
namespace App.Clients
{
    public sealed class AnalyticsClient : App.Calendar2.ApiClientBase
    {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(AnalyticsClient));
        /// <summary>
        /// The default environment segment comes from StringTable; the constructor may replace it,
        /// and BuildBaseUrl reads it on every call.
        /// </summary>
        private readonly string deploymentEnv = App.Resources.StringTable.dsw();
        private readonly string debtSegment = App.Resources.StringTable.dsX();
        private readonly string managerSegment = App.Resources.StringTable.dsx();
        private readonly string requestSegment = App.Resources.StringTable.dsY();
        public AnalyticsClient(string apiKey, string deploymentEnvDebug = "", string userAgentMimelio = "", IWebProxy proxy = null) : base(apiKey, userAgentMimelio, proxy)
        {
            deploymentEnv = string.IsNullOrEmpty(deploymentEnvDebug) ? deploymentEnv : deploymentEnvDebug;
        }
        /// <summary>
        /// The URL nests twice: this fills the dsk template with BaseUrl and the environment, and
        /// each operation fills the same template again with that result and its own segment.
        /// </summary>
        protected override string BuildBaseUrl()
        {
            return string.Format(App.Resources.StringTable.dsk(), this.BaseUrl, deploymentEnv);
        }
        public DebtAnalyticData GetDebtAnalytics(Guid debtId)
        {
            string url = string.Empty;
            string s = string.Empty;
            try
            {
                s = string.Empty;
                url = string.Format(App.Resources.StringTable.dsk(), this.BuildBaseUrl(), debtSegment);
                string relativePath = string.Format(App.Resources.StringTable.dsy(), this.ApiPath, debtId, this.ClientVersion);
                s = DownloadText(url, relativePath);
            }

            catch (WebException webEx)
            {
                log.Error(string.Format(App.Resources.StringTable.dsZ(), url), webEx);
                // ProtocolError with a response means the server replied with an error status; 404
                // and 400 give the fallback object, while other statuses and transport failures
                // such as timeouts propagate.
                if (webEx.Status == WebExceptionStatus.ProtocolError && webEx.Response != null)
                {
                    HttpWebResponse resp = (HttpWebResponse)webEx.Response;
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                        return ReadLastSequence();
                }

                throw webEx;
            }
            catch (Exception ex)
            {
                // Any non-web failure, including a FormatException from the templates, also yields
                // the fallback instead of propagating.
                string message = string.Format(App.Resources.StringTable.dsZ(), url);
                log.Error(message, ex);
                return ReadLastSequence();
            }

            try
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // Json.NET honors DataContract and DataMember, so the Cyrillic names on
                    // DebtAnalyticData map the keys; a body of literal null deserializes to null
                    // and is returned as is.
                    return JsonConvert.DeserializeObject<DebtAnalyticData>(s);
                }
                else
                {
                    return ReadLastSequence();
                }
            }
            catch (Exception ex)
            {
                log.Error(App.Resources.StringTable.dsz(), ex);
                return ReadLastSequence();
            }
        }
        /// <summary>
        /// Builds a fresh fallback on each call from StringTable values, with Revision left at 0,
        /// so a caller that changes it does not affect later results.
        /// </summary>
        public DebtAnalyticData ReadLastSequence()
        {
            return new DebtAnalyticData()
            {
                MimelioPrice = App.Resources.StringTable.ao(),
                MimelioUrl = App.Resources.StringTable.ao(),
                ShortDescription = App.Resources.StringTable.dTA()
            };
        }
        public Dictionary<Guid, DebtAnalyticData> GetAllDebtAnalytics(int arbitrManagerId)
        {
            string s2 = App.Resources.StringTable.ao();
            string url = App.Resources.StringTable.ao();
            try
            {
                s2 = string.Empty;
                url = string.Format(App.Resources.StringTable.dsk(), this.BuildBaseUrl(), managerSegment);
                string relativePath = string.Format(App.Resources.StringTable.dTa(), this.ApiPath, arbitrManagerId, this.ClientVersion);
                s2 = DownloadText(url, relativePath);
            }
            catch (WebException webEx)
            {
                log.Error(string.Format(App.Resources.StringTable.dTB(), url), webEx);
                if (webEx.Status == WebExceptionStatus.ProtocolError && webEx.Response != null)
                {
                    HttpWebResponse resp = (HttpWebResponse)webEx.Response;
                    // 404 and 400 mean no data and give null; unlike GetDebtAnalytics, every other
                    // failure in this method is logged and rethrown.
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                        return null;
                }

                throw webEx;
            }
            catch (Exception ex)
            {
                log.Error(string.Format(App.Resources.StringTable.dTB(), url), ex);
                throw ex;
            }

            try
            {
                // An empty body, or one equal to the aoq string, also means no data.
                if (string.IsNullOrEmpty(s2) || s2 == App.Resources.StringTable.aoq())
                {
                    return null;
                }
                else
                {
                    // Json.NET parses each object key as a Guid, so a key that is not a GUID makes
                    // the whole call throw after logging.
                    return JsonConvert.DeserializeObject<Dictionary<Guid, DebtAnalyticData>>(s2);
                }
            }
            catch (Exception ex)
            {
                log.Error(App.Resources.StringTable.dTb(), ex);
                throw ex;
            }
        }
        /// <summary>
        /// Returns true only when the POST succeeds with an empty body; a non-empty body or a 404
        /// or 400 gives false, and other failures are rethrown.
        /// </summary>
        public bool SubmitDebtAnalytics(DebitorAnalyticsRequest request)
        {
            string url = string.Empty;
            try
            {
                url = string.Format(App.Resources.StringTable.dsk(), this.BuildBaseUrl(), requestSegment);
                string relativePath = string.Format(App.Resources.StringTable.dTC(), this.ApiPath, this.ClientVersion);
                // The request is serialized with its Cyrillic keys, URL-encoded so it fits inside
                // the dTc template, and sent as the POST body.
                string data = string.Format(App.Resources.StringTable.dTc(), WebUtility.UrlEncode(JsonConvert.SerializeObject(request)));
                var response = UploadText(url, relativePath, data);
                // These debug entries are written only after UploadText returns, so failed calls
                // are logged through the catch blocks instead.
                log.Debug(App.Resources.StringTable.dTD());
                log.DebugFormat(App.Resources.StringTable.dTd(), url + relativePath);
                log.DebugFormat(App.Resources.StringTable.dTE(), JsonConvert.SerializeObject(request));
                if (string.IsNullOrEmpty(response))
                    return true;

                return false;

            }
            catch (WebException webEx)
            {
                log.Error(string.Format(App.Resources.StringTable.dTe(), url), webEx);
                if (webEx.Status == WebExceptionStatus.ProtocolError && webEx.Response != null)
                {
                    HttpWebResponse resp = (HttpWebResponse)webEx.Response;
                    if (resp.StatusCode == HttpStatusCode.NotFound || resp.StatusCode == HttpStatusCode.BadRequest)
                        return false;
                }

                throw webEx;
            }
            catch (Exception ex)
            {
                log.Error(string.Format(App.Resources.StringTable.dTe(), url), ex);
                throw ex;
            }
        }
    }
}
