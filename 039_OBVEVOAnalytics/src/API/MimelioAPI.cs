/*
 * Client that checks the token, pages through company search results and queries companies by
 * region code and type. Token and Server are properties with built-in defaults. The version sent
 * with requests is the version of the executing assembly. The token check and the paged search
 * report errors through OnError, while the region query logs them and rethrows; both searches
 * store their last URL in CurrentRequestText.
 */
using log4net;
using OBVEVO.Analytics.Serialization;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Json;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.API
{
    public sealed class MimelioAPI : BaseAPI
    {

        #region Consts
        ILog log = LogManager.GetLogger(typeof(ContactAPI));
        /// <summary>
        /// Used by IsAuthorized and SearchContragents; SearchContragentsByType declares a local
        /// DataContractJsonSerializer that hides this field.
        /// </summary>
        JavaScriptSerializer serializer = new JavaScriptSerializer();

        #endregion
        #region Constructor
        /// <summary>
        /// Read once per instance from the assembly metadata and sent as the ver parameter.
        /// </summary>
        string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        #endregion
        #region Fields
        string server = string.Empty;
        string token = string.Empty;
        #endregion
        #region Properties
        /// <summary>
        /// The default is stored on read, so assigning null or empty brings the default back on the
        /// next access.
        /// </summary>
        public string Token { get { if(string.IsNullOrEmpty(token)) token = "YOUR_AUTH_TOKEN"; return token; } set { token = value; } }
        public string Server { get { if(string.IsNullOrEmpty(server)) server = "https://mimelio.ru"; return server; } set { server = value; } }
        #endregion
        #region Static Properties

        private static MimelioAPI _instance;
        /// <summary>
        /// Created on first access and then shared by all callers.
        /// </summary>
        public static MimelioAPI Instance
        {
            get
            {
                if(_instance == null)
                {
                    _instance = new MimelioAPI();
                }
                return _instance;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Проверить валидность токена
        /// </summary>
        /// <returns></returns>
        public bool IsAuthorized()
        {
            // Returns true only when the reply's status flag is set; an empty body, a null parse
            // or any exception gives false.
            try
            {
                if(string.IsNullOrEmpty(Token)) return false;

                var strResult = GetResponse(string.Format("{0}/rest/me?auth_token={1}", Server, Token));
                if(string.IsNullOrEmpty(strResult)) return false;

                var result = serializer.Deserialize<SimpleRequest<UserInfo>>(strResult);
                if(result == null) return false;
                return result.status;
            }
            catch(Exception ex)
            {
                if(_onError != null) _onError(this, new APIEventArgs(ex));
                return false;
            }
        }

        /// <summary>
        /// Поиск контрагентов
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ContactLite> SearchContragents(string value, SearchOptions options)
        {
            string getUrl = "{0}/rest/company?auth_token={1}&query={2}&limit={3}&offset={4}&ver={5}";
            string getSearchOptions = "&options[category]={0}&options[region]={1}&options[city]={2}&options[street]={3}&options[ogrn]={4}&options[inn]={5}&options[okpo]={6}&options[bik]={7}&options[kpp]={8}&options[court]={9}";
            SimpleRequest<QueryContacts> result = null;

            // Pages of 20, fetched only as the caller enumerates. After each page the offset grows
            // by 20, and the loop ends once the offset passes the total or the total is 0; with
            // total 45 the offsets requested are 0, 20 and 40.
            int offset = 0;
            do
            {
                try
                {
                    string url = string.Format(getUrl, Server, Token, Forms.Browser.GetInHtmlSpecial(value), 20, offset, version)
                        + string.Format(getSearchOptions,
                            Forms.Browser.GetInHtmlSpecial(options.Category), Forms.Browser.GetInHtmlSpecial(options.Region), Forms.Browser.GetInHtmlSpecial(options.City),
                            Forms.Browser.GetInHtmlSpecial(options.Street), Forms.Browser.GetInHtmlSpecial(options.OGRN), Forms.Browser.GetInHtmlSpecial(options.INN),
                            Forms.Browser.GetInHtmlSpecial(options.OKPO), Forms.Browser.GetInHtmlSpecial(options.BIK), Forms.Browser.GetInHtmlSpecial(options.KPP), Forms.Browser.GetInHtmlSpecial(options.Court));
                    var strResult = GetResponse(url);
                    // Recorded only after the reply arrives, so a failed request keeps the
                    // previous URL.
                    CurrentRequestText = url;

                    result = serializer.Deserialize<SimpleRequest<QueryContacts>>(strResult);
                    // An empty page logs the request URL at info level, with the token pair cut
                    // out. If data or items is missing, the exception raised here goes to the
                    // catch below, which reports it and ends the sequence.
                    if(result.data.items.Count == 0)
                    {
                        log.InfoFormat("Текст запроса: {0}", url.Replace("auth_token=" + Token + "&", string.Empty));
                    }
                }
                catch(Exception ex)
                {
                    if(_onError != null) _onError(this, new APIEventArgs(ex));
                    // Leaves the loop before the while condition, so a null result from a failed
                    // first page is never read.
                    break;
                }
                offset += 20;

                foreach(ContactLite ci in result.data.items)
                {
                    yield return ci;
                }
            }
            while(offset <= result.data.total && result.data.total > 0);
        }

        /// <summary>
        /// Искать по типу и коду региону
        /// </summary>
        /// <param name="regionCode"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public MimelioServerContragentResponse<MimelioContragentData> SearchContragentsByType(string regionCode,string type)
        {
            // Fixed window of offset 0 and limit 10, so at most the first ten matches are
            // requested; this URL carries no auth token.
            string url = string.Format("{0}/rest/query?regionInt={1}&type={2}&ajax=y&offset=0&limit={3}&ver={4}", Server, regionCode, type,10,version);
            try
            {
                var strResult = GetResponse(url);
                CurrentRequestText = url;
                // The reply is trimmed and UTF-8 encoded into a stream for
                // DataContractJsonSerializer, and as gives null if the parsed object is not the
                // expected type.
                MemoryStream stream1 = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(strResult.Trim()));
                var serializer = new DataContractJsonSerializer(typeof(MimelioServerContragentResponse<MimelioContragentData>));
                return serializer.ReadObject(stream1) as MimelioServerContragentResponse<MimelioContragentData>;
            }
            catch(Exception ex)
            {
                log.ErrorFormat("Ошибка при получении списка организаций по типу и коду региона: {0}", ex.Message);
                // Unlike the other methods here, failure reaches the caller as a wrapped exception
                // after it is logged.
                throw new Exception("Ошибка при получении списка организаций по типу и коду региона", ex);
            }
        }
        
        #endregion
        #region Events

        private event EventAPIErrorHandler _onError;
        /// <summary>
        /// Subscriptions are stored in the private _onError event, which the catch blocks of
        /// IsAuthorized and SearchContragents raise.
        /// </summary>
        public override event EventAPIErrorHandler OnError
        {
            add { _onError += value; }
            remove { _onError -= value; }
        }
        #endregion

        #region CurrentRequestText
        private string _currentRequestText;
        public string CurrentRequestText { get => _currentRequestText; set => _currentRequestText = value; }
        #endregion
    }
}
