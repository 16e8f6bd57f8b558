/*
 * Sends GET requests to a remote service and turns the JSON replies into result objects, using the
 * client pool it inherits from BaseAPI. Each pooled client carries a Basic authorization header
 * for a fixed system account and the browser's cookies for the service address. Every request
 * first re-reads those cookies, then downloads a string. Callers check the string with a
 * brace-balance test before JavaScriptSerializer deserializes it. Several query methods turn
 * failures into null, an empty string or false, while GetCurrentId, GetRequestResult and the
 * search methods let AnaliticsAPIException reach the caller. Instance gives one shared object,
 * whose constructor reads the cookie once before any request.
 */
using System;
using System.Linq;
using System.Net;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using OBVEVO.Analytics.Serialization;
using OBVEVO.Common;
using OBVEVO.Analytics.Forms;

namespace OBVEVO.Analytics.API
{
    /// <summary>
    /// Класс работы с API аналитики
    /// </summary>
    public sealed class AnalyticsAPI: BaseAPI
    {
        #region Переопределенные события

        /// <summary>
        /// Replaces the base event; handlers added here are the ones called by this class's
        /// GetResponse and CheckAuth.
        /// </summary>
        public override event EventAPIErrorHandler OnError;

        #endregion

        #region Статические поля
        private static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(AnalyticsAPI));

        /// <summary>
        /// One serializer instance is reused by every method below that turns a validated response
        /// into an object.
        /// </summary>
        private JavaScriptSerializer _Serializer = new JavaScriptSerializer();

        #endregion

        #region Поля

        /// ID системного пользователя
        private const string user = "analytics";
        /// Пароль системного пользователя
        private const string password = "<password>";
        /// Экземпляр класса
        private static AnalyticsAPI _Instance;
        /// Токен cookie
        private string _Cookie = string.Empty;

        #endregion

        #region Конструкторы

        /// <summary>
        /// Reads the browser cookie before any client exists, so the first pooled client is created
        /// with a current Cookie header. The setter's loop then finds an empty pool.
        /// </summary>
        public AnalyticsAPI()
        {
            GetCookie();
        }
        #endregion

        #region Свойства

        /// <summary>
        /// Экземпляр класса
        /// </summary>
        public static AnalyticsAPI Instance
        {
            get
            {
                // Created on first access and returned on every later access; objects made with
                // new have their own pool and cookie.
                return _Instance ?? (_Instance = new AnalyticsAPI());
}
        }

        /// <summary>
        /// Возвращает экземпляр класса для работы с веб-клиентом
        /// </summary>
        protected override NetClient _NetClientInstance
        {
            get
            {
                // Runs on every read of this property and builds a new client each time;
                // BaseAPI._FreeClient reads it only when no pooled client is free.
                _log.Debug("Создаем новый экземпляр WebClient");
                NetClient localClient = new NetClient
                {
                    Encoding = Encoding.UTF8,
                };
                // Base64 of the bytes of "user:password" in the system default encoding, which is
                // the form the Basic scheme expects after the word "Basic".
                string credentials = Convert.ToBase64String(Encoding.Default.GetBytes(string.Format("{0}:{1}", user, password)));
                localClient.Headers["Authorization"] = "Basic " + credentials;
                // The cookie is copied at creation; the Cookie setter and GetResponse keep it
                // current afterwards.
                localClient.Headers["Cookie"] = _Cookie;

                if (Settings.Instance.AUseProxy)
                {
                    // The proxy is chosen once per client, so a later change to the proxy settings
                    // affects only clients created after it.
                    localClient.Proxy = Settings.Instance.Proxy;
                }

                return localClient;
            }
        }

        /// <summary>
        /// Токен cookie
        /// </summary>
        public string Cookie
        {
            get
            {
                return _Cookie;
            }
            set
            {
                _log.Debug("Set Cookie");
                _Cookie = value;
                // Every pooled client gets the new cookie, busy ones included, so the next request
                // on any client sends it.
                foreach (var senderClient in _Clients)
                {
                    senderClient.Headers["Cookie"] = _Cookie;
                }
            }
        }
        #endregion

        /// <summary>
        /// Получает cookie браузера для адреса сервиса аналитики.
        /// </summary>
        private void GetCookie()
        {
            int size = 1024;
            StringBuilder cookieData = new StringBuilder(size);
            // The buffer holds 1024 characters and is enlarged when the cookies need more.
            if (!Browser.InternetGetCookie(APIStorageLinks.LinkUrl, null, cookieData, ref size) && size > cookieData.Capacity)
            {
                cookieData = new StringBuilder(size);
                Browser.InternetGetCookie(APIStorageLinks.LinkUrl, null, cookieData, ref size);
            }
            // The value is reassigned only when it differs, so an unchanged cookie does not
            // rewrite every client's header or log a message.
            if (string.Compare(Cookie, cookieData.ToString()) != 0)
            {
                Cookie = cookieData.ToString();
            }
        }

        /// <summary>
        /// Выполняет запрос.
        /// </summary>
        /// <param name="url">Url сервера.</param>
        /// <returns></returns>
        public override string GetResponse(string url)
        {
            _log.DebugFormat("Начали выполнение метода GetResponse. URL = {0}", url);
            NetClient localClient = null;
            try
            {
                // _FreeClient already marks the client busy inside its lock; setting the flag
                // again here has the same effect.
                localClient = _FreeClient;
                localClient.IsWorking = true;

                // The cookie is re-read before each request, so a login or logout in the browser
                // shows up on the next call.
                GetCookie();

                // The header is set on this client even when GetCookie found no change, so the
                // request always sends the latest value.
                localClient.Headers["Cookie"] = _Cookie;
                _log.Debug("Cookie установлен");

                string resultString = localClient.DownloadString(url);

                _log.DebugFormat("Получили ответ. Result = {0}", resultString);

                return resultString;
            }
            catch (WebException ex)
            {
                // Handlers run before the exception is wrapped and thrown, so they see the
                // original WebException.
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                _log.ErrorFormat("Ошибка при отправке запроса на mimelio. {0}", GetWebExceptionText(ex));
                _log.Debug("url: " + url + " " + ex);

                // The wrapper keeps the original exception and the url; callers below inspect its
                // BaseException to tell network errors from other errors.
                throw new AnaliticsAPIException(ex, url);
            }
            catch (Exception ex)
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(ex));
                }

                _log.Debug("url: " + url + " " + ex);
                throw new AnaliticsAPIException(ex, url);
            }
            finally
            {
                // The client is released whether the request succeeded or threw, so it can be
                // handed out again; the null check covers a failure in _FreeClient itself.
                if (localClient != null)
                {
                    localClient.IsWorking = false;
                }
                _log.Debug("Закончили метод GetResponse.");
            }
        }
        #region Запросы

        /// <summary>
        /// Получаем все запросы по email
        /// </summary>
        /// <param name="email"></param>
        /// <returns></returns>
        public StatusRequests GetAllRequestByEmail(string email, RequestAccessType accessType)
        {
            _log.DebugFormat("Получаем все запросы по email = {0}, accessType = {1}", email, accessType);
            // The email is sent as Base64 of its default-encoding bytes; for example "a@b" gives
            // bytes 61 40 62 and the string "YUBi".
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string access = string.Empty;
            // RequestAccessType.All sends an empty access value. Any other member sends its
            // integer value as decimal text, so a member with value 2 sends "2".
            if (accessType != RequestAccessType.All)
            {
                access = ((int)accessType).ToString();
            }

            string result = string.Empty;
            try
            {
                result = GetResponse(APIStorageLinks.GetLinkToAllRequests(base64email, access));
            }
            catch (AnaliticsAPIException ex)
            {
                // Every wrapped failure ends the method with null, whatever the inner exception
                // was.
                _log.Error("При получении всех запросов произошла ошибка." + ex);
                return null;
            }

            if (IsResponseValidByFormat(result))
            {
                _log.Debug("Закончили получение всех запросов.");
                // Deserialization happens only after the brace check, so an empty or non-object
                // reply never reaches the serializer.
                return _Serializer.Deserialize<StatusRequests>(result);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                _log.Debug("Закончили получение всех запросов.");
                return null;
            }
        }

        /// <summary>
        /// Получаем коды запросов по email
        /// </summary>
        /// <param name="email">Email пользователя</param>
        /// <returns></returns>
        public StatusRequests GetCodesByEmail(string email, RequestAccessType accessType)
        {
            _log.DebugFormat("Начали метод GetCodesByEmail email = {0}, accessType = {1}", email, accessType);
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string access = string.Empty;
            if (accessType != RequestAccessType.All)
            {
                access = ((int)accessType).ToString();
            }
            string result = string.Empty;
            try
            {
                result = GetResponse(APIStorageLinks.GetLinkToAllCodes(base64email, access));
            }
            catch (AnaliticsAPIException ex)
            {
                _log.Error("Произошла ошибка: " + ex);
                // Only a wrapped WebException returns here. Any other failure falls through with
                // result still empty, which fails the format check below and also yields null.
                if (ex.BaseException is WebException)
                {
                    _log.Debug("Закончили метод GetCodesByEmail.");
                    return null;
                }
            }

            if (IsResponseValidByFormat(result))
            {
                _log.Debug("Получили ответ: " + result);
                _log.Debug("Закончили метод GetCodesByEmail.");
                return _Serializer.Deserialize<StatusRequests>(result);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                _log.Debug("Закончили метод GetCodesByEmail.");
                return null;
            }
        }

        /// <summary>
        /// Получаем инфоррмацию о конкретном запросе по его коду и Email
        /// </summary>
        /// <param name="email">Email пользователя</param>
        /// <param name="code">Код запроса</param>
        /// <returns></returns>
        public StatusRequests GetRequestByCode(string email, string code)
        {
            _log.DebugFormat("Начали метод GetRequestByCode email = {0}, code = {1}", email, code);
            string base64email = Convert.ToBase64String(Encoding.Default.GetBytes(email));
            string result = string.Empty;
            try
            {
                result = GetResponse(APIStorageLinks.GetLinkRequestByCode(base64email, code));
            }
            catch (AnaliticsAPIException ex)
            {
                _log.Debug("В методе GetRequestByCode произошла ошибка:" + ex);
                // The same fall-through applies as in GetCodesByEmail: a non-network failure
                // leaves result empty and ends in the null branch below.
                if (ex.BaseException is WebException)
                {
                    return null;
                }
            }

            if (IsResponseValidByFormat(result))
            {
                _log.Debug("Закончили метод GetRequestByCode.");
                return _Serializer.Deserialize<StatusRequests>(result);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                _log.Debug("Закончили метод GetRequestByCode.");
                return null;
            }
        }

        /// <summary>
        /// Получаем id текущего пользователя
        /// </summary>
        /// <returns></returns>
        public string GetCurrentId()
        {
            _log.Debug("Получаем текущий id");

            // There is no catch here, so an AnaliticsAPIException from GetResponse reaches the
            // caller.
            string result = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/userid/"));

            var userIdRequest = new SimpleRequest<DataId>();

            if (IsResponseValidByFormat(result))
            {
                _log.Debug("Получили ответ: " + result);
                userIdRequest = _Serializer.Deserialize<SimpleRequest<DataId>>(result);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                _log.Debug("Закончили получение текущего id");
                return null;
            }

            // A valid reply with no data object still gives null, the same result as a malformed
            // reply.
            if (userIdRequest.data != null)
            {
                _log.Debug("Закончили получение текущего id");
                return userIdRequest.data.id;
            }
            else
            {
                _log.Debug("Нет данных для обработки");
                _log.Debug("Закончили получение текущего id");
                return null;
            }
        }

        /// <summary>
        /// Получаем email текущего пользователя
        /// </summary>
        /// <returns></returns>
        public string GetCurrentEmail()
        {
            _log.Debug("Получаем Email");

            string result = string.Empty;
            try
            {
                result = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/useremail/"));
            }
            catch (AnaliticsAPIException ex)
            {
                _log.Error("Произошла ошибка: " + ex);
                if (ex.BaseException is WebException)
                {
                    _log.Debug("Закончили получение Email.");
                    // This method reports every failure with string.Empty rather than null.
                    return string.Empty;
                }
            }

            SimpleRequest<DataEmail> emailRequest;
            if (IsResponseValidByFormat(result))
            {
                _log.Debug("Пришел ответ: " + result);
                   emailRequest = _Serializer.Deserialize<SimpleRequest<DataEmail>>(result);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                return string.Empty;
            }

            // Only a reply whose status is true counts as success. On success the email is also
            // saved in Settings as the last known user.
            if (emailRequest != null && emailRequest.status)
            {
                _log.DebugFormat("Email текущего пользователя: {0}", emailRequest.data.email);
                Settings.Instance.ALastUserEmail = emailRequest.data.email;
                _log.DebugFormat("Закончили метод GetCurrentEmail.");
                return emailRequest.data.email;
            }
            else
            {
                _log.Debug("Закончили метод GetCurrentEmail.");
                return string.Empty;
            }
        }

        /// <summary>
        /// Проверяет валидность переданной строки с ответом от сервера аналитики
        /// </summary>
        /// <param name="jsonStr">Строка с ответом от сервера аналитики</param>
        /// <returns></returns>
        private bool IsResponseValidByFormat(string jsonStr)
        {
            // Counts opening minus closing braces over the whole string, braces inside JSON string
            // values included.
            var leftBrackets = 0;

            // The reply must start with { and end with }. An empty string or a JSON array fails
            // here before any counting.
            if (jsonStr.StartsWith("{") && jsonStr.EndsWith("}"))
            {
                foreach (var chr in jsonStr)
                {
                    switch (chr)
                    {
                        case '{':
                            leftBrackets += 1;
                            break;
                        case '}':
                            leftBrackets -= 1;
                            break;
                    }
                }
            }
            else
            {
                return false;
            }

            // Valid only when the braces balance. For example {"a":{}} counts 1, 2, 1, 0 and
            // passes, while {}} ends at -1 and fails; the test checks braces only, not full JSON
            // syntax.
            return leftBrackets == 0;
        }

        #endregion

        /// <summary>
        /// Проверяет связь с сервисом аналитики.
        /// </summary>
        public bool CheckAuth()
        {
            // When the access check fails, handlers get a "Connection refused" exception and no
            // request is sent.
            if (!Settings.VerifyingAccessLink(""))
            {
                if (OnError != null)
                {
                    OnError(this, new APIEventArgs(new Exception("Connection refused")));
                }

                return false;
            }
            
            // With the connection confirmed, the answer depends only on the login state the server
            // reports.
            return CheckAuthWithoutConnectionValidation();
        }

        /// <summary>
        /// Проверяет авторизацию пользователя в аналитике.
        /// </summary>
        /// <returns>Возвращает значение если удалось проверить авторизацию.</returns>
        public bool CheckAuthWithoutConnectionValidation()
        {
            var result = string.Empty;

            try
            {
                // Any wrapped failure, network or otherwise, is reported as not logged in.
                result = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath("/api/UserLogged/"));
            }
            catch (AnaliticsAPIException ex)
            {
                _log.ErrorFormat("Ошибка при авторизации: {0}", ex);
                return false;
            }

            if (IsResponseValidByFormat(result))
            {
                // Only the status field of the reply is used; the email data in the same reply is
                // ignored.
                var logged = _Serializer.Deserialize<SimpleRequest<DataEmail>>(result).status;

                _log.Debug(logged ? "CheckAuth. Пользователь авторизирован" : "CheckAuth. Пользователь не авторизирован");
                return logged;
            }

            _log.Error("Некорректный ответ от сервера");
            return false;
        }

        public SimpleRequest<Serialization.Message> GetRequestResult(string code, string id, string type, string datatype )
        {
            // The four values are placed into the query string as given, in the order data, type,
            // datatype, id.
            string url = string.Format("/api/?data={0}&type={1}&datatype={2}&id={3}", code, type, datatype, id);
            string result = GetResponse(APIStorageLinks.ServerAddressPlusCustomPath(url));
            var getResult = new SimpleRequest<Message>();

            if (IsResponseValidByFormat(result))
            {
                getResult = _Serializer.Deserialize<SimpleRequest<Message>>(result);
                
                // A successful status with an empty message means the result is not ready yet, and
                // the method returns null so the caller can ask again later.
                if (getResult.status && String.IsNullOrEmpty(getResult.data.message))
                {
                    _log.Debug("GetRequestResult - Запрос ещё не готов");
                    return null;
                }
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                return null;
            }
            
            // A valid reply without a data object also gives null.
            if(getResult.data != null)
            {
                      return getResult;
            }
            else
            {
                _log.Debug("Нет данных для обработки");
                return null;
            }

        }


        /// <summary>
        /// Получить результат поиска по названию организации
        /// </summary>
        /// <param name="title">Название организации</param>
        /// <returns></returns>
        public RequestSearch GetSearchResultsByName(string title)
        {
            // The search endpoint gets all six parameters every time; only title is filled here.
            string paramsLink = string.Format("/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}", "", "", "", "", title, "");
            return GetSearchResults(paramsLink);
        }

        /// <summary>
        /// Получить резульаты поиска по ИНН
        /// </summary>
        /// <param name="inn">ИНН</param>
        /// <returns></returns>
        public RequestSearch GetSearchResultsByInn(string inn)
        {
            // Only inn is filled; for "123" the path becomes
            // /api/searchrequest/?inn=123&ogrn=&okpo=&fio=&title=&address=.
            string paramsLink = string.Format("/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}", inn, "", "", "", "", "");
            return GetSearchResults(paramsLink);
        }

        /// <summary>
        /// Общий метод для поисков
        /// <param name="paramsLink">Ссылка с параметрами поиска</param>
        /// </summary>
        private RequestSearch GetSearchResults(string paramsLink)
        {
            string link = APIStorageLinks.ServerAddressPlusCustomPath(paramsLink);
            // No catch here, so an AnaliticsAPIException from GetResponse reaches the caller of
            // either search method.
            string jsonResult = GetResponse(link);

            var searchResult = new RequestSearch();

            if (IsResponseValidByFormat(jsonResult))
            {
                searchResult = _Serializer.Deserialize<RequestSearch>(jsonResult);
            }
            else
            {
                _log.Error("Некорректный ответ от сервера");
                return null;
            }

            // A well-formed reply whose result list is null is treated the same as no reply and
            // gives null.
            if (searchResult.result != null)
            {
                return searchResult;
            }
            else
            {
                _log.Debug("Нет данных для обработки");
                return null;
            }


        }
    }
}
