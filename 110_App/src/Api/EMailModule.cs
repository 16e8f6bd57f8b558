/*
 * Wraps a JSON-over-HTTP service. Each public operation builds a path from the string table,
 * sometimes formatted with ids, picks an HTTP method and sends it through SendRequest, which
 * deserializes the reply into a result type. The URL base is the static value stored by the
 * constructor, and SetCredentials supplies two static header values, so both should be set before
 * any request; they are shared by all instances and by the static methods. Some operations log
 * failures and carry on with an empty reply, while others log and rethrow. A lazily cached balance
 * flag adds a suffix to the notice and label paths, and every request updates a per-day counter
 * file.
 */
using AmaCore;
using App.Resources;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.Serialization;
using System.Text;

namespace Api {
    /// <summary>
    /// Клиент API сервиса отправки «Почты России».
    /// </summary>
    public class OtpravkaClient {

        /// <summary> Журнал. </summary>
        private readonly static ILog Log = LogManager.GetLogger(typeof(OtpravkaClient));

        /// <summary> Адрес API. </summary>
        private const string ApiBaseUrl = "https://otpravka-api.pochta.ru";

        /// <summary> Ключ доступа. </summary>
        private static string accessToken;

        /// <summary> Путь к списку отправлений. </summary>
        private const string BacklogPath = "/1.0/user/backlog";

        /// <summary> Метод запроса PUT. </summary>
        private const string PutMethod = "PUT";

        /// <summary> Метод запроса DELETE. </summary>
        private const string DeleteMethod = "DELETE";

        /// <summary>
        /// Способ оплаты: марка.
        /// </summary>
        public const string Stamp = "stamp";

        /// <summary>
        /// Способ оплаты: безнал.
        /// </summary>
        public const string Cashless = "cashless";

        /// <summary>
        /// Способ оплаты: знак онлайн-оплаты.
        /// </summary>
        public const string OnlinePaymentMark = "online_payment_mark";

        /// <summary>
        /// Способ оплаты: франкирование.
        /// </summary>
        public const string Franking = "franking";

        /// <summary>
        /// Уведомление: без уведомления.
        /// </summary>
        public const string WithoutNotice = "without_notice";

        /// <summary>
        /// Уведомление: простое.
        /// </summary>
        public const string SimpleNotice = "simple_notice";

        /// <summary>
        /// Уведомление: заказное.
        /// </summary>
        public const string OrderNotice = "order_notice";

        /// <summary>
        /// Уведомление: электронное.
        /// </summary>
        public const string ElectronicNotice = "electronic_notice";

        /// <summary>
        /// Уведомление: УзЭУВ.
        /// </summary>
        public const string UzeuvNotice = "uzeuv_notice";

        /// <summary>
        /// Файл формы Ф103.
        /// </summary>
        public const string F103Form = "F103.pdf";

        /// <summary>
        /// Файл оборотной стороны уведомления.
        /// </summary>
        public const string NoticeBackFile = "NOTICE_BACK.pdf";

        /// <summary>
        /// Файл лицевой стороны уведомления.
        /// </summary>
        public const string NoticeFrontFile = "NOTICE_FRONT.pdf";

        /// <summary>
        /// Тип конверта: C4.
        /// </summary>
        public const string EnvelopeC4 = "C4";

        /// <summary>
        /// Тип конверта: C5.
        /// </summary>
        public const string EnvelopeC5 = "C5";

        /// <summary>
        /// Тип конверта: C6.
        /// </summary>
        public const string EnvelopeC6 = "C6";

        /// <summary>
        /// Тип конверта: DL.
        /// </summary>
        public const string EnvelopeDL = "DL";

        /// <summary>
        /// Тип конверта: A6.
        /// </summary>
        public const string EnvelopeA6 = "A6";

        /// <summary>
        /// Тип конверта: A7.
        /// </summary>
        public const string EnvelopeA7 = "A7";

        /// <summary>
        /// Тип конверта: без конверта.
        /// </summary>
        public const string WithoutEnvelope = "WITHOUT_ENVELOPE";

        /// <summary>
        /// Письмо.
        /// </summary>
        public const string LetterType = "LETTER";

        /// <summary>
        /// Письмо 1 класса.
        /// </summary>
        public const string LetterClass1 = "LETTER_CLASS_1";

        /// <summary>
        /// Бандероль.
        /// </summary>
        public const string Banderol = "BANDEROL";

        /// <summary> Значение первого заголовка авторизации. </summary>
        private static string authorizationToken;

        /// <summary> Значение второго заголовка авторизации. </summary>
        private static string userAuthorization;

        /// <summary> Кэшированный признак доступности онлайн-баланса. </summary>
        private static bool? onlineBalanceEnabled = null;

        /// <summary>
        /// Конструктор по умолчанию.
        /// </summary>
        public OtpravkaClient()
            : this(StringTable.aJ()) {
        }

        /// <summary>
        /// Конструктор - используется для установки ключа доступа.
        /// </summary>
        public OtpravkaClient(string token) {
            // The token goes into a static field, so the most recently constructed instance
            // decides the URL prefix for every instance and for the static methods too.
            SetAccessToken(token);
        }

        /// <summary>
        /// Возвращает ключ доступа.
        /// </summary>
        public static string GetAccessToken() {
            // SendRequest and DownloadToDirectory put this value directly in front of the request
            // path, so it acts as the base of every URL the class calls.
            return accessToken;
        }

        /// <summary>
        /// Устанавливает ключ доступа.
        /// </summary>
        private static void SetAccessToken(string token) {
            accessToken = token;
        }

        /// <summary>
        /// Признак возможности оплаты онлайн-балансом.
        /// </summary>
        public static bool CanUseStamp() {
            // The flag is fetched only while the cache is empty. If the load throws, the field
            // stays null, the exception leaves this method, and the next call tries again.
            if (!onlineBalanceEnabled.HasValue) {
                LoadOnlineBalanceStatus();
            }

            return onlineBalanceEnabled.Value;
        }

        /// <summary>
        /// Устанавливает значения заголовков авторизации.
        /// </summary>
        public static void SetCredentials(string token, string userKey) {
            // Both values are static and are appended to fixed prefixes in two headers on every
            // request. Until this runs they are null, so the headers carry only the prefix text.
            authorizationToken = token;
            userAuthorization = userKey;
        }

        /// <summary>
        /// Failures are logged and not rethrown, so when the request fails, the initial empty
        /// string is what reaches the deserializer.
        /// </summary>
        public List<NormalizedAddressResult> GetShipments(string body) {
            string path = StringTable.aj();
            string method = StringTable.aK();
            string response = string.Empty;

            try {
                response = SendRequest(path, method, body);
            }
            catch (WebException ex) {
                // A WebException is logged with the URL, status and body built by
                // DescribeWebException. Any other exception logs only its message.
                Log.ErrorFormat(StringTable.ak(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aL(), ex.Message);
            }

            return JsonHelper.Deserialize<List<NormalizedAddressResult>>(response);
        }

        /// <summary>
        /// Returns the full path of the saved file. An empty string means the download did not
        /// complete, because DownloadToDirectory catches its own errors and returns empty.
        /// </summary>
        public string DownloadDocument(string directory, string fileName, string documentId) {
            // The document id is the single format argument placed into the path template.
            string path = string.Format(StringTable.al(), documentId);
            string result = string.Empty;

            try {
                result = DownloadToDirectory(directory, fileName, path, StringTable.aM());
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.am(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aN(), ex.Message);
            }

            return result;
        }

        public ShipmentResult GetNotice(string id) {
            StringBuilder path = new StringBuilder();
            path.AppendFormat(StringTable.an(), id);
            // CanUseStamp runs outside the try block, so a failure while loading the balance flag
            // reaches the caller as an Exception instead of being logged here.
            if (CanUseStamp()) {
                path.Append(StringTable.aO());
            }

            string method = StringTable.aK();
            string response = string.Empty;

            try {
                // The body is a fixed value from the string table and is not supplied by the
                // caller.
                response = SendRequest(path.ToString(), method, StringTable.ao());
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.aP(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.ap(), ex.Message);
            }

            // Like GetShipments, a failed request leaves the response empty, and that empty text
            // is deserialized.
            return JsonHelper.Deserialize<ShipmentResult>(response);
        }

        public List<RecipientValidationResult> GetBacklog(string body) {
            string path = StringTable.aQ();
            string method = StringTable.aK();
            string response = string.Empty;

            try {
                response = SendRequest(path, method, body);
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.ak(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aL(), ex.Message);
            }

            return JsonHelper.Deserialize<List<RecipientValidationResult>>(response);
        }

        /// <summary>
        /// This static variant rethrows after logging and parses with JsonConvert directly instead
        /// of JsonHelper. It uses the method from aR, whereas GetItemInfoStatic uses the method
        /// from ay.
        /// </summary>
        public static OperationResponse GetItemInfoRaw(string body) {
            try {
                return JsonConvert.DeserializeObject<OperationResponse>(SendRequest(StringTable.aq(), StringTable.aR(), body));
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.ar(), DescribeWebException(ex));
                throw;
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aS(), ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Unlike the lookup methods, failures here are rethrown after logging, so callers must
        /// handle them. The balance-flag suffix depends on CanUseStamp, exactly as in GetNotice.
        /// </summary>
        public BatchImportResponse CreateLabel(string body, string batchName) {
            StringBuilder path = new StringBuilder();
            path.AppendFormat(StringTable.@as(), batchName);
            if (CanUseStamp()) {
                path.Append(StringTable.aT());
            }

            string method = StringTable.aK();
            string response = string.Empty;

            try {
                response = SendRequest(path.ToString(), method, body);
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.at(), DescribeWebException(ex));
                throw;
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aU(), ex.Message);
                throw;
            }

            return JsonHelper.Deserialize<BatchImportResponse>(response);
        }

        /// <summary>
        /// Rethrows on failure, so the caller never gets a list built from an empty response.
        /// </summary>
        public List<MailItemRequest> GetNoticeList(string id) {
            string path = string.Format(StringTable.au(), id);
            string method = StringTable.aV();
            string response = string.Empty;

            try {
                response = SendRequest(path, method, StringTable.ao());
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.av(), DescribeWebException(ex));
                throw;
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.aW(), ex.Message);
                throw;
            }

            return JsonHelper.Deserialize<List<MailItemRequest>>(response);
        }

        /// <summary>
        /// Failures are logged and swallowed, and the empty response is passed on to the
        /// deserializer.
        /// </summary>
        public ShipmentBatch GetPostalRecord(string id) {
            string path = string.Format(StringTable.aw(), id);
            string method = StringTable.aV();
            string response = string.Empty;

            try {
                response = SendRequest(path, method, StringTable.ao());
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.aX(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.ax(), ex.Message);
            }

            return JsonHelper.Deserialize<ShipmentBatch>(response);
        }

        /// <summary>
        /// This is the instance form of the item lookup. Errors are swallowed here, while the two
        /// static forms rethrow.
        /// </summary>
        public OperationResponse GetItemInfo(string body) {
            string path = StringTable.aY();
            string method = StringTable.ay();
            string response = string.Empty;

            try {
                response = SendRequest(path, method, body);
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.aZ(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.az(), ex.Message);
            }

            return JsonHelper.Deserialize<OperationResponse>(response);
        }

        /// <summary>
        /// Same path and method as GetItemInfo, but the error is rethrown and JsonConvert does the
        /// parsing.
        /// </summary>
        public static OperationResponse GetItemInfoStatic(string body) {
            try {
                return JsonConvert.DeserializeObject<OperationResponse>(SendRequest(StringTable.aq(), StringTable.ay(), body));
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.BA(), DescribeWebException(ex));
                throw;
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.Ba(), ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Возвращает адреса отделений оператора.
        /// </summary>
        public List<OperatorAddress> GetOperatorAddresses() {
            string path = StringTable.BB();
            string method = StringTable.aV();
            string response = string.Empty;
            try {
                response = SendRequest(path, method, StringTable.ao());

            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.Bb(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                // This logs the whole exception object, not just its message as the other handlers
                // do.
                Log.ErrorFormat(StringTable.BC(), ex);
            }

            return JsonHelper.Deserialize<List<OperatorAddress>>(response);
        }

        /// <summary>
        /// The id and the three integers are format arguments 0 to 3 of the path template. The
        /// response is discarded, and errors are only logged, so the caller gets no sign of
        /// success.
        /// </summary>
        public void UpdateBacklog(string id, int first, int second, int third) {
            string path = string.Format(StringTable.Bc(), new object[]{id, first, second, third});
            string method = StringTable.aK();
            try {
                SendRequest(path, method, StringTable.ao());
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.BD(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.Bd(), ex.Message);
            }

        }

        /// <summary>
        /// Запрашивает и кэширует признак доступности онлайн-баланса.
        /// </summary>
        private static void LoadOnlineBalanceStatus() {
            // This is called only from CanUseStamp when the cache is empty. The cache is written
            // only after a successful parse.
            string path = StringTable.BE();
            string method = StringTable.aV();
            try {
                OnlineBalanceStatus status = JsonHelper.Deserialize<OnlineBalanceStatus>(SendRequest(path, method, StringTable.ao()));
                onlineBalanceEnabled = status.OnlineBalanceEnabled;
            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.Be(), DescribeWebException(ex));
                // The error is wrapped in a plain Exception with the original as InnerException.
                // The cache stays unset, so the next CanUseStamp call repeats the request.
                throw new Exception(StringTable.BF(), ex);
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.Bf(), ex.Message);
                throw new Exception(StringTable.BF(), ex);
            }
        }

        /// <summary>
        /// Метод скачивания файла в каталог.
        /// </summary>
        public string DownloadToDirectory(string directory, string fileName, string path, string extension) {

            string result = string.Empty;

            try {

                // WebClient is used here instead of SendRequest, so the proxy settings and chunked
                // upload from SendRequest do not apply to downloads.
                using (WebClient client = new WebClient()) {
                    client.Headers.Add(HttpRequestHeader.Accept, StringTable.BG());
                    client.Headers.Add(HttpRequestHeader.ContentType, StringTable.Bg());
                    // These are the same two authorization headers SendRequest sets, built from
                    // the same static values.
                    client.Headers.Add(StringTable.BH(), StringTable.Bh() + authorizationToken);
                    client.Headers.Add(StringTable.BI(), StringTable.Bi() + userAuthorization);

                    // если расширения нет в конце имени файла, добавляем его
                    if (!fileName.EndsWith(StringTable.BJ() + extension, StringComparison.Ordinal)) {
                        // A name that already ends in the separator gets only the extension
                        // appended, so the separator is not doubled.
                        if (!fileName.EndsWith(StringTable.BJ(), StringComparison.Ordinal)) {
                            fileName = fileName + StringTable.BJ() + extension;
                        }
                        else {
                            fileName += extension;
                        }
                    }

                    // The URL is built the same way as in SendRequest: the static access value
                    // followed by the path.
                    client.DownloadFile(GetAccessToken() + path, Path.Combine(directory, fileName));

                    // This is assigned only after DownloadFile returns, so any failure leaves the
                    // empty result.
                    result = Path.Combine(directory, fileName);
                }

            }
            catch (WebException ex) {
                Log.ErrorFormat(StringTable.Bj(), DescribeWebException(ex));
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.BK(), ex.Message);
            }

            // This sits outside the try block, so the counter is bumped even for a failed
            // download, and a counter-file error propagates to the caller.
            AddRequestCounter();

            return result;
        }

        /// <summary>
        /// Метод получения сообщения об ошибке для исключения WebException.
        /// </summary>
        /// <param name="exception"> Исключение WebException. </param>
        /// <returns> Сообщение об ошибке. </returns>
        private static string DescribeWebException(WebException exception) {
            // Without a response, for example when the connection itself failed, only a fixed
            // message from the string table is returned.
            if (exception.Response != null) {
                string url = exception.Response.ResponseUri.ToString();
                // Zero marks a response that is not HTTP. In that case the message holds only the
                // URL.
                HttpStatusCode statusCode = 0;
                string body = null;
                if (exception.Response is HttpWebResponse) {
                    HttpWebResponse httpResponse = (HttpWebResponse)exception.Response;
                    statusCode = httpResponse.StatusCode;
                    // The body is read only when the content type does not contain the marker
                    // string from the table.
                    if (!httpResponse.ContentType.Contains(StringTable.Bk())) {
                        body = ReadResponseBody(httpResponse);
                    }
                }

                StringBuilder message = new StringBuilder();
                message.AppendFormat(StringTable.BL(), url);
                if ((int)statusCode != 0) {
                    // Both the numeric code and its enum name go into the message, for example 404
                    // and NotFound. The body is added only when a status is known and the body is
                    // not empty.
                    message.AppendFormat(StringTable.Bl(), (int)statusCode, statusCode);
                    if (!string.IsNullOrEmpty(body)) {
                        message.AppendFormat(StringTable.BM(), body);
                    }
                }

                return message.ToString();
            }
            else {
                return StringTable.Bm();
            }
        }

        /// <summary>
        /// Метод получения тела ответа из HttpWebResponse.
        /// </summary>
        /// <param name="response"> Ответ сервера типа HttpWebResponse. </param>
        /// <returns> Тело ответа. </returns>
        private static string ReadResponseBody(HttpWebResponse response) {
            string body = string.Empty;
            try {
                // The response stream may already be consumed or disposed. The
                // ObjectDisposedException handler then yields an empty body instead of failing the
                // error report.
                Stream stream = response.GetResponseStream();
                if (stream.CanRead) {
                    using (StreamReader reader = new StreamReader(stream)) {
                        body = reader.ReadToEnd();
                    }
                }

                return body;
            }
            catch (ObjectDisposedException) {
                return string.Empty;
            }
        }

        /// <summary>
        /// Метод - обёртка для работы с HttpWebRequest.
        /// </summary>
        /// <param name="path"> Путь запроса. </param>
        /// <param name="method"> Метод запроса. </param>
        /// <param name="body"> Тело запроса. </param>
        /// <returns> Ответ сервера. </returns>
        private static string SendRequest(string path, string method, string body = "") {
            string response = string.Empty;

            // Построение URL
            string url = GetAccessToken() + path;
            // Формирование запроса
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);

            // The debug log includes the body only when there is one.
            if (!string.IsNullOrEmpty(body)) {
                Log.DebugFormat(StringTable.BN(), url, method, body);
            }
            else {
                Log.DebugFormat(StringTable.Bn(), url, method);
            }

            // Chunked transfer is switched on whenever a body will be written below, so no
            // Content-Length is set.
            if (body != string.Empty) {
                request.SendChunked = true;
            }

            // Установка прокси
            try {
                // Any error while building the proxy is logged, and the request continues without
                // the configured proxy.
                if (AppConfig.k().UseSystemProxy) {
                    WebProxy proxy = new WebProxy(AppConfig.k().ProxyHost, AppConfig.k().ProxyPort);
                    // Proxy credentials are attached only when a proxy user name is configured.
                    // Otherwise the proxy is used without explicit credentials.
                    if (AppConfig.k().ProxyUser != string.Empty) {
                        proxy.Credentials = new NetworkCredential(AppConfig.k().ProxyUser, AppConfig.k().ProxyPassword);
                        proxy.UseDefaultCredentials = false;
                    }

                    request.Proxy = proxy;
                }
            }
            catch (Exception ex) {
                Log.ErrorFormat(StringTable.BO(), ex.Message);
            }

            request.ContentType = StringTable.Bg();
            request.Method = method;
            request.Accept = StringTable.BG();

            // The process's default credentials are offered for server authentication in addition
            // to the two custom headers.
            request.Credentials = CredentialCache.DefaultCredentials;
            // Setting the headers through the indexer replaces any existing value instead of
            // adding a duplicate.
            request.Headers[StringTable.BH()] = StringTable.Bh() + authorizationToken;
            request.Headers[StringTable.BI()] = StringTable.Bi() + userAuthorization;
            if (body != string.Empty) {
                // The writer disposes the request stream. This must happen before GetResponse, or
                // the request body is not finished.
                using (StreamWriter writer = new StreamWriter(request.GetRequestStream())) {
                    writer.Write(body);
                    writer.Flush();
                    writer.Close();
                }
            }

            // Получение ответа
            using (StreamReader reader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream())) {
                // GetResponse throws WebException for error status codes, so the debug log and
                // counter below run only for successful replies.
                response = reader.ReadToEnd();
            }

            Log.DebugFormat(StringTable.Bo(), url, method, response);
            AddRequestCounter();
            return response;
        }
        /// <summary>
        /// Keeps a per-day request count in a base64-encoded JSON file under the user's application
        /// data folder. A corrupt file throws from the base64 decoding or deserialization, and that
        /// exception propagates to the request methods. The subfolder must already exist, or
        /// File.WriteAllText throws.
        /// </summary>
        private static void AddRequestCounter() {
            string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            string fileName = Path.Combine(Path.Combine(appDataPath, StringTable.BP()), StringTable.Bp());

            // When no file exists yet, this freshly constructed stamp is written unchanged, so the
            // first call saves whatever defaults RequestStamp has.
            RequestStamp stamp = new RequestStamp();

            if (File.Exists(fileName)) {
                string content = File.ReadAllText(fileName);
                content = DecodeBase64(content);
                stamp = JsonHelper.Deserialize<RequestStamp>(content);

                // если даты разные, то сбрасываем счетчик и обновляем дату
                if (stamp.CreatedAt.ToShortDateString() == DateTime.Now.ToShortDateString()) {
                    stamp.Revision += 1;
                }
                else {
                    // обновляем дату
                    stamp.CreatedAt = DateTime.Now;
                    // сброс
                    stamp.Revision = 1;
                }
            }

            // запись
            {
                string json = JsonHelper.Serialize(stamp);
                // The whole file is rewritten on each request, replacing its previous content.
                File.WriteAllText(fileName, EncodeBase64(json));
            }
        }

        public static string EncodeBase64(string text) {
            // The text is encoded as UTF-8 before base64, and DecodeBase64 reverses it using the
            // same encoding.
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
        }

        public static string DecodeBase64(string text) {
            // Convert.FromBase64String throws FormatException on text that is not valid base64.
            byte[] bytes = Convert.FromBase64String(text);
            return Encoding.UTF8.GetString(bytes);
        }

    }

    /// <summary>
    /// Адрес отделения оператора.
    /// </summary>
    [DataContract]
    public class OperatorAddress {

        /// <summary>
        /// Индекс оператора.
        /// </summary>
        private string operatorPostcode;

        /// <summary>
        /// Адрес ОПС.
        /// </summary>
        private string opsAddress;

        /// <summary>
        /// Индекс оператора.
        /// </summary>
        [DataMember(Name = "operator-postcode")]
        public string OperatorPostcode {
            get {
                return operatorPostcode;
            }

            set {
                operatorPostcode = value;
            }
        }

        /// <summary>
        /// Адрес ОПС.
        /// </summary>
        [DataMember(Name = "ops-address")]
        public string OpsAddress {
            get {
                return opsAddress;
            }

            set {
                opsAddress = value;
            }
        }

        /// <summary>
        /// Метод получения адреса ОПС с индексом.
        /// </summary>
        public string FormatAddress() {
            // With no postcode, only the address is returned. Otherwise both parts are combined
            // through the format string from the table.
            return string.IsNullOrEmpty(OperatorPostcode) ? OpsAddress : string.Format(StringTable.BQ(), OperatorPostcode, OpsAddress);
        }
    }
}
