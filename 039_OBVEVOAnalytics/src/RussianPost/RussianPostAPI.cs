/*
 * Wraps the Russian Post shipping HTTP API as JSON calls that share static state: the base URL set
 * by the latest constructor, the two tokens from SetTokens, and a lazily fetched online-balance
 * flag. Each operation builds a path and passes it, with an optional JSON body, to BuildRequest,
 * which adds the proxy, auth headers and logging, then the reply is parsed. Most instance methods
 * log and swallow failures, while CreateShipment, DeleteShipments, CreateBatch and
 * GetShipmentsByBatchName log and rethrow. Every successful request and every download attempt
 * bumps a per-day counter kept in a Base64-encoded file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using OBVEVO.Analytics.RussianPost.Models;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;

namespace OBVEVO.Analytics.RussianPost
{
    public class RussianPostAPI
    {
        private static readonly ILog logger = LogManager.GetLogger(typeof(RussianPostAPI));

        /// <summary>
        /// Default host used by the parameterless constructor. Every path below is appended to it
        /// with no separator, so each path starts with a slash.
        /// </summary>
        private const string _BASE_URL = "https://otpravka-api.pochta.ru";

        /// <summary>
        /// Static, so all instances and the static methods share whichever base URL the most
        /// recently constructed instance set. Until one is constructed it is null, and request URLs
        /// carry no host.
        /// </summary>
        private static string _baseUrl;

        /// <summary>
        /// Tri-state cache of the account's online-balance setting. Null means it has not been
        /// fetched yet; after CheckOnlineBalanceStatus succeeds, the value is kept for the life of
        /// the process.
        /// </summary>
        private static bool? onlinebalance = null;

        /// <summary>
        /// Shared by CreateShipment (PUT) and DeleteShipments (DELETE); only the HTTP verb tells
        /// the two operations apart.
        /// </summary>
        private const string API_BACKLOG = "/1.0/user/backlog";

        private const string HTTP_PUT = "PUT";

        private const string HTTP_DELETE = "DELETE";

        public static string BASE_URL
        {
            get
            {
                return _baseUrl;
            }
            private set
            {
                _baseUrl = value;
            }
        }

        /// <summary>
        /// Fetches the setting from the API on first read. If that fetch throws, the exception
        /// reaches the caller and the cache stays null, so the next read tries again.
        /// </summary>
        public static bool OnlineBalanceEnabled
        {
            get
            {
                if (onlinebalance == null)
                {
                    CheckOnlineBalanceStatus();
                }
                return (bool)onlinebalance;
            }
        }

        #region Используемые категории наложенного платежа

        public const string STAMP = "stamp";
        public const string CASHLESS = "cashless";
        public const string ONLINE_PAYMENT_MARK = "online_payment_mark";
        public const string FRANKING = "franking";

        #endregion

        #region Уведомления при экспорте

        public const string WITHOUT_NOTICE = "without_notice";
        public const string SIMPLE_NOTICE = "simple_notice";
        public const string ORDER_NOTICE = "order_notice";
        public const string ELECTRONIC_NOTICE = "electronic_notice";
        public const string UZEUV_NOTICE = "uzeuv_notice";

        #endregion

        #region Файлы для печати
        public const string FILE_F103 = "F103.pdf";
        public const string FILE_NOTICE_BACK = "NOTICE_BACK.pdf";
        public const string FILE_NOTICE_FRONT = "NOTICE_FRONT.pdf";
        #endregion

        #region Файлы для печати - без пустых полей под конверты

        public const string ENVELOPE_C4 = "C4";
        public const string ENVELOPE_C5 = "C5";
        public const string ENVELOPE_C6 = "C6";
        public const string ENVELOPE_DL = "DL";
        public const string ENVELOPE_A6 = "A6";
        public const string ENVELOPE_A7 = "A7";
        public const string WITHOUT_ENVELOPE = "WITHOUT_ENVELOPE";

        #endregion

        #region Тип отправления

        public const string MAILTYPE_LETTER = "LETTER";
        public const string MAILTYPE_LETTER_1_CLASS = "LETTER_CLASS_1";
        public const string MAILTYPE_BANDEROL = "BANDEROL";
        #endregion

        /// <summary>
        /// Held statically and read on every request, so SetTokens must run before the first call.
        /// Without it the headers carry only the "AccessToken " and "Basic " prefixes.
        /// </summary>
        static string _ApiToken;
        static string _UserToken;

        public static void SetTokens(string ApiToken, string UserToken)
        {
            _ApiToken = ApiToken;
            _UserToken = UserToken;
        }

        /// <summary>
        /// Every construction overwrites the shared static BASE_URL. This also changes the URL seen
        /// by other live instances and by the static methods.
        /// </summary>
        public RussianPostAPI() : this(_BASE_URL) { }

        public RussianPostAPI(string baseUrl)
        {
            BASE_URL = baseUrl;
        }

        #region Нормализация адресов

        /// <summary>
        /// Posts the caller's raw JSON to the address-cleaning endpoint. Errors are logged, not
        /// thrown; json then stays empty and is still passed to JsonFunctions.ReadFromString.
        /// </summary>
        public List<CleanAddressResponse> CleanAddress(string CleanAdressRequest)
        {
            string urlPath = "/1.0/clean/address";
            string Method = "POST";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, CleanAdressRequest);
            }
            catch (WebException ex)
            {
                // WebException is caught first so that GetExceptionInfoString can log its URI,
                // status and body; any other exception logs only its message.
                logger.ErrorFormat("Запрос к API почты россии - ошибка при нормализации адресов. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при нормализации адресов: {0}", ex.Message);
            }

            return JsonFunctions.ReadFromString<List<CleanAddressResponse>>(json);
        }

        #endregion

        #region Подготовка и отправка электронной формы Ф103 на согласование в 2D-штриход

        /// <summary>
        /// Downloads the zip of all forms for the named batch through RequestForDownloadFiles. It
        /// returns the saved file path, or an empty string if the download failed; the variable
        /// json holds that path, not JSON.
        /// </summary>
        public string GetZipFilesForBatch(string PathForSaveFile, string FileName, string ShipmentName)
        {
            string urlPath = string.Format("/1.0/forms/{0}/zip-all", ShipmentName);

            string json = string.Empty;

            try
            {
                json = RequestForDownloadFiles(PathForSaveFile, FileName, urlPath, "zip");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении файлов. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении файлов: {0}", ex.Message);
            }

            return json;
        }

        public CheckinResponse BatchCheckin(string ShipmentName)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("/1.0/batch/{0}/checkin", ShipmentName);
            // This read is outside the try, so a failed settings fetch reaches the caller instead
            // of being logged here. The query string is added only when the account uses online
            // balance.
            if (RussianPostAPI.OnlineBalanceEnabled)
            {
                sb.Append("?useOnlineBalance=true");
            }
            string Method = "POST";

            string json = string.Empty;

            try
            {
                // The body is empty, so BuildRequest neither enables chunked sending nor writes a
                // request stream.
                json = BuildRequest(sb.ToString(), Method, "");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при подготовке и отправке электронной формы Ф103. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при подготовке и отправке электронной формы Ф103: {0}", ex.Message);
            }

            return JsonFunctions.ReadFromString<CheckinResponse>(json);
        }
        #endregion

        #region Нормализация наименования плательщика

        /// <summary>
        /// Same flow as CleanAddress, sent to the physical-person name endpoint and parsed as a
        /// list of CleanSenderNameResponse.
        /// </summary>
        public List<CleanSenderNameResponse> CleanSenderName(string CleanAdressRequest)
        {
            string urlPath = "/1.0/clean/physical";
            string Method = "POST";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, CleanAdressRequest);
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при нормализации адресов. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при нормализации адресов: {0}", ex.Message);
            }

            return JsonFunctions.ReadFromString<List<CleanSenderNameResponse>>(json);
        }

        #endregion

        #region Создание отправления

        /// <summary>
        /// Static, so BASE_URL must already have been set by a constructor and the tokens by
        /// SetTokens. Unlike most instance methods it rethrows after logging, and it parses with
        /// JsonConvert directly instead of JsonFunctions.
        /// </summary>
        public static ShipmentResponse CreateShipment(string dataJson)
        {
            try
            {
                string Response = RussianPostAPI.BuildRequest(RussianPostAPI.API_BACKLOG, RussianPostAPI.HTTP_PUT, dataJson);

                return JsonConvert.DeserializeObject<ShipmentResponse>(Response);
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при создании отправления. {0}", GetExceptionInfoString(ex));
                throw;
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при создании отправления: {0}", ex.Message); 
                throw;
            }
        }

        #endregion

        #region Создание партии

        public BatchResponse CreateBatch(string BatchRequest, string SendingDate)
        {
            var urlPath = new StringBuilder();
            // SendingDate goes into the query string unescaped, so it must already be in the form
            // the API expects.
            urlPath.AppendFormat("/1.0/user/shipment?sending-date={0}", SendingDate);
            if (RussianPostAPI.OnlineBalanceEnabled)
            {
                // Uses & because sending-date has already opened the query string; BatchCheckin
                // uses ? with a differently spelled parameter.
                urlPath.Append("&use-online-balance=true");
            }
            string Method = "POST";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath.ToString(), Method, BatchRequest);
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при создании партии. {0}", GetExceptionInfoString(ex));
                throw;
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при создании партии: {0}", ex.Message);
                throw;
            }

            // Reached only on success, because both catches rethrow.
            return JsonFunctions.ReadFromString<BatchResponse>(json);
        }

        /// <summary>
        /// Rethrows after logging, so callers get either the parsed list or an exception, never a
        /// parse of an empty string.
        /// </summary>
        public List<ShipmentRequest> GetShipmentsByBatchName(string BatchName)
        {
            string urlPath = string.Format("/1.0/batch/{0}/shipment", BatchName);
            string Method = "GET";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, "");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении заказов в партии. {0}", GetExceptionInfoString(ex));
                throw;
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении заказов в партии: {0}", ex.Message);
                throw;
            }

            return JsonFunctions.ReadFromString<List<ShipmentRequest>>(json);
        }


        /// <summary>
        /// Logs failures without rethrowing, so a network error and an HTTP error status both end
        /// in parsing an empty string.
        /// </summary>
        public Batch GetBatchByName(string BatchName)
        {
            string urlPath = string.Format("/1.0/batch/{0}", BatchName);
            string Method = "GET";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, "");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении партии. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при получении партии: {0}", ex.Message);
            }

            return JsonFunctions.ReadFromString<Batch>(json);
        }

        /// <summary>
        /// ShipmentIds is sent as the JSON body of a DELETE to /1.0/shipment. BuildRequest writes a
        /// body for any verb whenever the string is not empty.
        /// </summary>
        public ShipmentResponse DeleteShipmentsFromBatch(string ShipmentIds)
        {
            string urlPath = "/1.0/shipment";
            string Method = HTTP_DELETE;

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, ShipmentIds);
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при удалении заказа из партии. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при удалении заказа из партии: {0}", ex.Message);
            }

            return JsonFunctions.ReadFromString<ShipmentResponse>(json);

        }

        /// <summary>
        /// Static counterpart that deletes from the backlog rather than from a batch; it rethrows
        /// after logging.
        /// </summary>
        public static ShipmentResponse DeleteShipments(string dataJson)
        {
            try
            {
                string Response = RussianPostAPI.BuildRequest(RussianPostAPI.API_BACKLOG, RussianPostAPI.HTTP_DELETE, dataJson);

                return JsonConvert.DeserializeObject<ShipmentResponse>(Response);
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при удалении заказа. {0}", GetExceptionInfoString(ex));
                throw;
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при удалении заказа: {0}", ex.Message);
                throw;
            }
        }
        #endregion

        #region Получение точек отправки
        /// <summary>
        /// Lists the account's sending post offices, each of which exposes ReadableName for
        /// display.
        /// </summary>
        public List<UserShippingPoint> GetUserShippingPoints()
        {
            string urlPath = "/1.0/user-shipping-points";
            string Method = "GET";

            string json = string.Empty;

            try
            {
                json = BuildRequest(urlPath, Method, "");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - Ошибка при получении списка точек отправки. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                // This catch logs the whole exception, stack trace included, while the other
                // methods log only its message.
                logger.ErrorFormat("Запрос к API почты россии - Ошибка при получении списка точек отправки: {0}", ex);
            }

            return JsonFunctions.ReadFromString<List<UserShippingPoint>>(json);
        }
        #endregion

        #region Install dispatch day
        /// <summary>
        /// Year, month and day go into the path as plain integers without zero padding, so month 5
        /// appears as "5".
        /// </summary>
        public void SetSendingDateForBatch(string BatchName, Int32 Year, Int32 Month, Int32 Day)
        {
            string urlPath = string.Format("/1.0/batch/{0}/sending/{1}/{2}/{3}", BatchName, Year, Month, Day);

            string Method = "POST";

            try
            {
                // The response body is discarded and failures are only logged, so callers cannot
                // tell whether the date was set.
                BuildRequest(urlPath, Method, "");
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при установке дня отправления. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при установке дня отправления: {0}", ex.Message);
            }
        }
        #endregion

        /// <summary>
        /// Loads /1.0/settings and caches its online-balance flag in onlinebalance. Both catches
        /// wrap the error in a plain Exception, so OnlineBalanceEnabled throws on failure instead
        /// of returning a default.
        /// </summary>
        private static void CheckOnlineBalanceStatus()
        {
            string urlPath = "/1.0/settings";
            string Method = "GET";
            try
            {
                RussianPostSettings json = JsonFunctions.ReadFromString<RussianPostSettings>(BuildRequest(urlPath, Method, ""));
                onlinebalance = json.OnlineBalanceEnabled;
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при проверке наличия онлайн баланса. {0}", GetExceptionInfoString(ex));
                throw new Exception("Ошибка при проверке наличия онлайн баланса", ex);
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - ошибка при проверке наличия онлайн баланса: {0}", ex.Message);
                throw new Exception("Ошибка при проверке наличия онлайн баланса", ex);
            }
        }

        #region Получение и заполнение Ф103

        /// <summary>
        /// Downloads straight to disk with WebClient, using the same token headers as BuildRequest.
        /// It returns the full path, or an empty string on failure; RequestCounter runs after the
        /// try, so failed attempts are counted too.
        /// </summary>
        public string RequestForDownloadFiles(string PathForSaveFile, string FileName, string urlPath, string Extension)
        {
            string file = string.Empty;
            try
            {
                using (WebClient wc = new WebClient())
                {
                    wc.Headers.Add(HttpRequestHeader.Accept, "application/json;charset=UTF-8");
                    wc.Headers.Add(HttpRequestHeader.ContentType, "application/json");
                    wc.Headers.Add("Authorization", "AccessToken " + _ApiToken);
                    wc.Headers.Add("X-User-Authorization", "Basic " + _UserToken);

                    // Makes FileName end with the extension. With Extension "zip", "batch" has
                    // tail "atch", which is not ".zip", so it becomes "batch.zip"; "batch." has
                    // tail "tch." and ends in a dot, so it also becomes "batch.zip"; "a.zip" is
                    // kept. A name shorter than the extension plus one makes Substring throw, and
                    // the general catch logs that.
                    string sExtenstionType = FileName.Substring(FileName.Length - (Extension.Length + 1));

                    if (sExtenstionType != "." + Extension)
                    {
                        if (FileName.Substring(FileName.Length - 1) != ".")
                            FileName = FileName + "." + Extension;
                        else
                            FileName = FileName + Extension;
                    }

                    // The returned path is built from the same, possibly extended, FileName that
                    // was written to.
                    wc.DownloadFile(BASE_URL + urlPath, System.IO.Path.Combine(PathForSaveFile, FileName));
                    file = System.IO.Path.Combine(PathForSaveFile, FileName);
                }
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - Ошибка при скачивании файлов. {0}", GetExceptionInfoString(ex));
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Запрос к API почты россии - Ошибка при скачивании файлов {0}", ex.Message);
            }
            RequestCounter();
            return file;
        }
        #endregion

        /// <summary>
        /// Builds a log line from a WebException. With no response, as after a connection failure,
        /// it returns a fixed network-problem text. Otherwise it gives the URI and, for HTTP
        /// responses, the numeric and named status such as "400 BadRequest", plus the body unless
        /// it is HTML.
        /// </summary>
        private static string GetExceptionInfoString(WebException ex)
        {
            if (ex.Response != null)
            {
                string uri = ex.Response.ResponseUri.ToString();
                // default(HttpStatusCode) is 0, which no real response carries, so it marks a
                // non-HTTP response and leaves out the code and body parts.
                HttpStatusCode code = default(HttpStatusCode);
                string text = null;
                if (ex.Response is HttpWebResponse)
                {
                    HttpWebResponse resp = (HttpWebResponse)ex.Response;
                    code = resp.StatusCode;
                    if (!resp.ContentType.Contains("text/html"))
                    {
                        text = GetResponseString(resp);
                    }
                }

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("Ссылка: {0}", uri);
                if (code != default(HttpStatusCode))
                {
                    sb.AppendFormat(", Код ответа: {0} {1}", (int)code, code);
                    if (!string.IsNullOrEmpty(text))
                    {
                        sb.AppendFormat(", Текст ответа: {0}", text);
                    }
                }
                return sb.ToString();
            }
            return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
        }

        /// <summary>
        /// Reads the whole error body. If the stream has already been disposed, it returns an empty
        /// string instead of throwing.
        /// </summary>
        private static string GetResponseString(HttpWebResponse resp)
        {
            string text = string.Empty;
            try
            {
                Stream stream = resp.GetResponseStream();
                if (stream.CanRead)
                {
                    using (StreamReader sr = new StreamReader(stream))
                    {
                        text = sr.ReadToEnd();
                    }
                }
                return text;
            }
            catch (ObjectDisposedException)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Central request path for all JSON calls. It sends Request as the body only when it is
        /// not empty, applies the optional proxy from Settings, adds the token headers and returns
        /// the raw response text. GetResponse throws WebException for error status codes, so
        /// RequestCounter runs only on success and the failure reaches the callers' catch blocks.
        /// </summary>
        private static string BuildRequest(string urlPath, string Method, string Request = "")
        {
            string Answer = string.Empty;

            string FullUrl = BASE_URL + urlPath;

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(FullUrl);
            if (!string.IsNullOrEmpty(Request))
                logger.DebugFormat("Запрос к API почты россии - Ссылка: {0}, Тип запроса: {1}, Request: {2}", FullUrl, Method, Request);
            else
                logger.DebugFormat("Запрос к API почты россии - Ссылка: {0}, Тип запроса: {1}", FullUrl, Method);

            // Chunked transfer is switched on only when there is a body to stream.
            if (Request != string.Empty)
                request.SendChunked = true;

            // A proxy setup error is logged and the request goes on without the proxy being set.
            try
            {
                if (Settings.Instance.AUseProxy)
                {
                    WebProxy proxy = new WebProxy(Settings.Instance.AProxyServer, Settings.Instance.AProxyPort);
                    // Credentials are attached only when a login is configured; otherwise the
                    // proxy is used with none set.
                    if (Settings.Instance.AProxyLogin != string.Empty)
                    {
                        proxy.Credentials = new NetworkCredential(Settings.Instance.AProxyLogin, Settings.Instance.AProxyPassword);
                        proxy.UseDefaultCredentials = false;
                    }
                    request.Proxy = proxy;
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Ошибка настройки прокси для запроса: {0}", ex.Message);
            }

            request.ContentType = "application/json";
            request.Method = Method;
            request.Accept = "application/json;charset=UTF-8";
            request.Credentials = CredentialCache.DefaultCredentials;
            request.Headers["Authorization"] = "AccessToken " + _ApiToken;
            request.Headers["X-User-Authorization"] = "Basic " + _UserToken;

            // The body must be fully written and the stream closed before GetResponse is called.
            if (Request != string.Empty)
            {
                using (StreamWriter swriter = new StreamWriter(request.GetRequestStream()))
                {
                    swriter.Write(Request);
                    swriter.Flush();
                    swriter.Close();
                }
            }

            using (StreamReader sreader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
            {
                Answer = sreader.ReadToEnd();
            }

            logger.DebugFormat("Успешно выполнен запрос к API почты россии - Ссылка: {0}, Тип запроса: {1}. Результат запроса: {2}", FullUrl, Method, Answer);

            // Counted only after a full response has been read.
            RequestCounter();

            return Answer;
        }


        /// <summary>
        /// Keeps a per-day request count in russian_post.txt under the application-data folder,
        /// stored as Base64 of the requests_count JSON. If the stored date matches today's short
        /// date, the count goes up by one; otherwise it restarts at 1 with the current time. When
        /// the file is absent, a new requests_count is written unchanged. File.WriteAllText does
        /// not create folders, so the EvvoTo\AMA folder must already exist.
        /// </summary>
        private static void RequestCounter()
        {
            // получим путь к папке в которую будем сохранять файл
            string mPath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\AMA"), "russian_post.txt");
            //объект результата
            requests_count result = new requests_count();
            //если файл существует - читаем количество запросов и дату последнего измения
            if (File.Exists(mPath))
            {
                //читаем последние изменения
                result = JsonFunctions.ReadFromString<requests_count>(Base64Decode(File.ReadAllText(mPath)));
                //если последний запрос приходится на текущую дату
                if (result.date_requests.ToShortDateString() == DateTime.Now.ToShortDateString())
                {
                    //увеличиваем количество запросов
                    result.count_requests += 1;
                }
                else//если последний запрос приходится не на текущую дату
                {
                    //устанавливам текущую
                    result.date_requests = DateTime.Now;
                    //записиваем счетчик в 1
                    result.count_requests = 1;
                }
            }
            //создаем объект json
            string mJson = JsonFunctions.WriteToString<requests_count>(result);
            //сериализуем объект в файл
            File.WriteAllText(mPath, Base64Encode(mJson));
        }

        #region Base64 кодирование для JSON
        /// <summary>
        /// Base64 Encode
        /// </summary>
        /// <param name="plainText">исходный текст</param>
        /// <returns>текст в base64</returns>
        public static string Base64Encode(string plainText)
        {
            // Encodes the UTF-8 bytes, so non-ASCII text survives a round trip through
            // Base64Decode.
            var plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);
            return Convert.ToBase64String(plainTextBytes);
        }
        /// <summary>
        /// Base64 Decode
        /// </summary>
        /// <param name="base64EncodedData">закодированные данные</param>
        /// <returns>исходный текст</returns>
        public static string Base64Decode(string base64EncodedData)
        {
            // Input that is not valid Base64 makes FromBase64String throw FormatException.
            var base64EncodedBytes = System.Convert.FromBase64String(base64EncodedData);
            return System.Text.Encoding.UTF8.GetString(base64EncodedBytes);
        }
        #endregion
    }
}
