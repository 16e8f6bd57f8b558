/*
 * Calls an HTTP API under base_url with one public method per endpoint and turns the JSON replies
 * into model objects. Each public method builds a URL with license_token as the auth query value
 * and sends it through GetRequest or PostRequest. Those apply the shared proxy and hand off to Do
 * and ProcessResponse. The method then passes the status and body to CheckResponse before
 * deserializing with the shared JavaScriptSerializer. base_url, proxy_settings and jsSerializer
 * are static, so setting them affects every instance, while license_token belongs to each
 * instance. Failures surface as the nested Exception, AuthException or BadResponseException types,
 * or as a WebException from the request itself.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;

namespace Interop.Elrolor.Clients
{
    public class Client : IClient
    {
        /// <summary>
        /// Inclusive upper bound on debtor requests per GetNewMessages2 call: 501 rows pass, while
        /// 502 throw before any request is sent.
        /// </summary>
        const int MaxQuerySize = 501;
        /// <summary>
        /// CheckResponse turns a 200 reply whose body begins with this text into AuthException,
        /// keeping the text after the prefix; e.g. "error:bad token" gives error_text "bad token".
        /// </summary>
        const string ErrorPrefix = "error:";

        /// <summary>
        /// Static, so it is shared by all instances. Each method appends "/gartaro-api.php/..." to
        /// it.
        /// </summary>
        public static string base_url = "http://local.test/efrsb/";

        /// <summary>
        /// Sent as the auth query value on every endpoint; if left empty it is still appended, as
        /// "auth=".
        /// </summary>
        public string license_token = string.Empty;

        /// <summary>
        /// Read by ApplyProxy. The proxy is used only when host is non-empty, and credentials are
        /// attached only when login is non-empty.
        /// </summary>
        public class Proxy
        {
            public string host;
            public int port;
            public string login;
            public string password;
        }

        /// <summary>
        /// Static and read on every request, so a change takes effect for all Client instances on
        /// their next call; null disables the proxy.
        /// </summary>
        public static Proxy proxy_settings = new Proxy();

        /// <summary>
        /// Shared by all instances, both for serializing request bodies and for deserializing
        /// replies.
        /// </summary>
        public static JavaScriptSerializer jsSerializer = new JavaScriptSerializer();

        /// <summary>
        /// Проверка успешности выполнения запроса
        /// </summary>
        /// <param name="status">Http-код завершения</param>
        /// <param name="response_body">Тело ответа</param>
        /// <param name="name_of_method">Наименование метода</param>
        private void CheckResponse(HttpStatusCode status, string response_body, string name_of_method)
        {
            // GetResponse throws WebException for error statuses, so this check catches statuses
            // it returns without throwing, e.g. 204.
            if (status != HttpStatusCode.OK)
                throw new Exception(name_of_method, status, response_body);
            // The status check runs first, so an error-prefixed body under a non-OK status becomes
            // Client.Exception, not AuthException.
            if (response_body.StartsWith(ErrorPrefix))
                throw new AuthException(name_of_method, response_body.Substring(ErrorPrefix.Length));
        }

        public List<PlainMessage> GetNewMessages(
            string inn,
            string ogrn,
            string snils,
            int revision_greater_than = 0,
            int limit = 0
            )
        {
            // Nulls become empty strings, so the query carries inn=, ogrn= and snils= with no
            // value.
            if (inn == null) inn = "";
            if (ogrn == null) ogrn = "";
            if (snils == null) snils = "";
            // A limit of 0 or above 100 is sent as 100, e.g. 250 gives 100 and 40 stays 40;
            // negative values pass unchanged.
            var url = string.Format("{0}/gartaro-api.php/new-messages?inn={1}&ogrn={2}&snils={3}&revision-greater-than={4}&limit={5}&auth={6}", base_url, inn, ogrn, snils, revision_greater_than, limit == 0 || limit > 100 ? 100 : limit, license_token);

            HttpStatusCode http_status_code;
            string response_string = GetRequest(url, out http_status_code);
            CheckResponse(http_status_code, response_string, "GetNewMessages");

            return jsSerializer.Deserialize<List<PlainMessage>>(response_string);
        }

        /// <summary>
        /// Валидация строки для id (ОГРН, СНИЛС, ИНН)
        /// </summary>
        /// <param name="s"></param>
        /// <param name="len1"></param>
        /// <param name="len2"></param>
        /// <returns></returns>
        private string ValidId(string s, int len1, int len2 = 0)
        {
            // Null or empty ids return null, which fills that row slot with a JSON null instead of
            // raising an error.
            if (string.IsNullOrEmpty(s))
                return null;
            // Length must equal len1, or len2 when len2 is non-zero; with 10 and 12 a 12-character
            // value passes and an 11-character one throws, while len2 = 0 allows only len1.
            if (s.Length != len1 && (len2 == 0 || s.Length != len2))
                throw new System.Exception(string.Format("Запрошены объявления ЕФРСБ для поля {0} некорректной длины", s));
            // Every character must pass Char.IsDigit; the first non-digit throws, with the whole
            // value in the message.
            for (var i = 0; i < s.Length; i++)
                if (!Char.IsDigit(s, i))
                    throw new System.Exception(string.Format("Запрошены объявления ЕФРСБ для поля {0} содержащего символы, отличные от цифр", s));
            return s;
        }

        /// <summary>
        /// Сериализация запросов для API v2
        /// </summary>
        /// <param name="запросы"></param>
        /// <returns></returns>
        private string СериализацияЗапросов2(List<Запрос_сообщений_по_должнику> запросы)
        {
            // Checked before any row is built, so an oversized list fails without validating any
            // ids.
            if (запросы.Count > MaxQuerySize)
                throw new System.Exception(string.Format("Запрошены объявления ЕФРСБ для слишком многих должников (запрошено:{0}, максимум:{1})", запросы.Count, MaxQuerySize));

            // ArrayList rows serialize as JSON arrays, so position rather than a field name
            // identifies each value, and the row order below must be kept.
            var list = new List<ArrayList>();
            foreach (var запрос in запросы)
            {
                // [ id, revision-greater-than, ИНН, СНИЛС, ОГРН ]
                var row = new ArrayList();
                row.Add(запрос.id);
                row.Add(запрос.revision_greater_than);
                // ИНН may be 10 or 12 digits, СНИЛС only 11, ОГРН 13 or 15; any failing row aborts
                // the whole request.
                row.Add(ValidId(запрос.ИНН, 10, 12));
                row.Add(ValidId(запрос.СНИЛС, 11));
                row.Add(ValidId(запрос.ОГРН, 13, 15));
                list.Add(row);
            }
            return jsSerializer.Serialize(list);
        }

        /// <summary>
        /// Десериализация ответа для API v2
        /// </summary>
        /// <param name="response_string"></param>
        /// <returns></returns>
        private Dictionary<string, List<ProcedurePlainMessage>> ДесериализацияОтвета2(string response_string)
        {
            try
            {
                // The reply is one JSON array followed by one body per message, split by the
                // marker; e.g. JSON for ids a, b, a followed by parts X, Y, Z yields a → [X, Z]
                // and b → [Y].
                var xmls = response_string.Split(new[] { "<!-- *** -->" }, StringSplitOptions.None);

                var procedurePlainMessages = jsSerializer.Deserialize<List<ProcedurePlainMessage>>(xmls[0]);

                var bodyIndex = 0;
                var res = new Dictionary<string, List<ProcedurePlainMessage>>();
                foreach (var procedurePlainMessage in procedurePlainMessages)
                {
                    // Incremented before use, so message n (counting from 0) takes part n + 1.
                    // Fewer parts than messages raises IndexOutOfRangeException, which the catch
                    // wraps, and extra parts are ignored.
                    bodyIndex++; // xmls[0] содержит структурированные данные в JSON
                    procedurePlainMessage.Body = xmls[bodyIndex];

                    // группировка по процедуре
                    List<ProcedurePlainMessage> procedurePlainMessageList;
                    // Groups messages by id and keeps the reply order within each group.
                    if (!res.TryGetValue(procedurePlainMessage.id, out procedurePlainMessageList))
                    {
                        procedurePlainMessageList = new List<ProcedurePlainMessage>();
                        res.Add(procedurePlainMessage.id, procedurePlainMessageList);
                    }
                    procedurePlainMessageList.Add(procedurePlainMessage);
                }

                return res;
            }
            catch (System.Exception e)
            {
                // Any parsing or pairing failure, including a null deserialized list hitting the
                // foreach, is reported with the full raw reply attached.
                throw new BadResponseException("GetNewMessages2", response_string, e);
            }
        }

        public Dictionary<string, List<ProcedurePlainMessage>> GetNewMessages2(
            List<Запрос_сообщений_по_должнику> запросы, int limit = 0)
        {
            // Uses the same limit clamp as GetNewMessages; the debtor list goes in the POST body
            // instead of the query.
            var url = string.Format("{0}/gartaro-api.php/new-messages2?limit={1}&auth={2}", base_url, limit == 0 || limit > 100 ? 100 : limit, license_token);

            // Serialized before the request, so validation errors throw before any network call.
            var body = СериализацияЗапросов2(запросы);

            HttpStatusCode http_status_code;
            string response_string = PostRequest(body, url, out http_status_code);
            CheckResponse(http_status_code, response_string, "GetNewMessages2");

            return ДесериализацияОтвета2(response_string);
        }

        public List<Процедура> Процедуры_для_АУ(string inn, string regnum, string doNotUseDatamart = null)
        {
            if (inn == null)
                inn = "";
            if (regnum == null)
                regnum = "";
            var url = string.Format("{0}/gartaro-api.php/procedures-for-manager?inn={1}&regnum={2}&auth={3}", base_url, inn, regnum, license_token);
            // Appended only when non-null: null omits the parameter, while an empty string sends
            // it with no value.
            if (doNotUseDatamart != null)
                url += "&doNotUseDatamart=" + doNotUseDatamart;
            HttpStatusCode http_status_code;
            string response_string = GetRequest(url, out http_status_code);
            CheckResponse(http_status_code, response_string, "Процедуры_для_АУ");

            return jsSerializer.Deserialize<List<Процедура>>(response_string);
        }

        public List<СРО> Список_СРО_АУ()
        {
            var url = string.Format("{0}/gartaro-api.php/sro?auth={1}", base_url, license_token);
            HttpStatusCode http_status_code;
            string response_string = GetRequest(url, out http_status_code);
            CheckResponse(http_status_code, response_string, "Список_СРО_АУ");

            return jsSerializer.Deserialize<List<СРО>>(response_string);
        }

        public MessageRow Получить_сообщение_по_номеру(string number)
        {
            var url = string.Format("{0}/gartaro-api.php/message?number={1}&auth={2}", base_url, number, license_token);
            try
            {
                HttpStatusCode http_status_code;
                string response_string = GetRequest(url, out http_status_code);
                CheckResponse(http_status_code, response_string, "Получить_сообщение_по_номеру");
                return jsSerializer.Deserialize<MessageRow>(response_string);
            }
            catch (WebException e)
            {
                // A WebException with no HTTP response, such as a connection failure, is rethrown
                // unchanged.
                if (e.Response as HttpWebResponse == null)
                {
                    throw;
                }
                else
                {
                    var status = (e.Response as HttpWebResponse).StatusCode;
                    // Only 404 maps to null. Client.Exception and AuthException from CheckResponse
                    // are not WebException, so they pass this catch untouched.
                    if (status == HttpStatusCode.NotFound)
                        return null; //сообщение не найдено, всё нормально
                    else
                        throw;//другая ошибка
                }
            }
        }

        public List<АУ> АУ_по_строке_поиска(string q)
        {
            if (q == null)
                q = "";
            var url = string.Format("{0}/gartaro-api.php/managers?q={1}&auth={2}", base_url, q, license_token);
            HttpStatusCode http_status_code;
            string response_string = GetRequest(url, out http_status_code);
            CheckResponse(http_status_code, response_string, "АУ_по_строке_поиска");

            return jsSerializer.Deserialize<List<АУ>>(response_string);
        }

        /// <summary>
        /// Сделать запрос
        /// </summary>
        /// <param name="url">сделать запрос</param>
        /// <returns>ответ</returns>
        private string GetRequest(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            ApplyProxy(request);
            request.Method = "GET";
            return Do(request, out status);
        }

        /// <summary>
        /// Выполнить запрос
        /// </summary>
        /// <param name="data">Данные</param>
        /// <param name="url">Урл</param>
        /// <returns>Ответ</returns>
        private string PostRequest(string data, string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            ApplyProxy(request);
            request.Method = "POST";
            // Method and ContentType must be set before GetRequestStream, because headers are
            // fixed once the body stream is opened.
            request.ContentType = "text/plain";
            // Disposing the writer closes the request stream, which must happen before Do calls
            // GetResponse.
            using (StreamWriter sw = new StreamWriter(request.GetRequestStream()))
            {
                sw.Write(data);
            }
            return Do(request, out status);
        }

        /// <summary>
        /// Делать запрос
        /// </summary>
        /// <param name="request">запрос</param>
        /// <returns>ответ</returns>
        private static string Do(HttpWebRequest request, out HttpStatusCode status)
        {
            // The nested usings dispose the reader, stream and response in reverse order, which
            // releases the connection even when ProcessResponse throws.
            using (var response = (HttpWebResponse)request.GetResponse())
            using (var responseStream = response.GetResponseStream())
            using (var streamReader = new StreamReader(responseStream, Encoding.UTF8))
            {
                // Assigned before the body is read, so the caller gets the status together with
                // the returned text.
                status = response.StatusCode;
                return ProcessResponse(status, streamReader);
            }
        }

        /// <summary>
        /// Обработка запроса
        /// </summary>
        /// <param name="status">статус код</param>
        /// <param name="streamReader">данные запроса</param>
        /// <returns>ответ</returns>
        private static string ProcessResponse(HttpStatusCode status, StreamReader streamReader)
        {
            // An OK status reads the whole body; any other status that reaches here keeps at most
            // the first 100 lines, each ending with a line break.
            if (HttpStatusCode.OK == status)
                return streamReader.ReadToEnd();
            else
            {
                StringBuilder sb = new StringBuilder();
                for (var i = 0; i != 100; i++)
                {
                    var s = streamReader.ReadLine();
                    if (s == null)
                        break;
                    sb.AppendLine(s);
                }
                return sb.ToString();
            }
        }

        private void ApplyProxy(HttpWebRequest request)
        {
            // A null settings object or an empty host leaves the request's default proxy in place;
            // the password is used as given, even when null.
            if (proxy_settings != null && !string.IsNullOrEmpty(proxy_settings.host))
            {
                var webProxy = new WebProxy(proxy_settings.host, proxy_settings.port);
                if (!string.IsNullOrEmpty(proxy_settings.login))
                {
                    webProxy.Credentials = new NetworkCredential(proxy_settings.login, proxy_settings.password);
                }
                request.Proxy = webProxy;
            }
        }

        /// <summary> Exception Клиента </summary>
        public class Exception : System.Exception
        {
            /// <summary> Статус-код ответа </summary>
            public HttpStatusCode status;

            /// <summary> Тело ответа</summary>
            public string response_body;

            /// <summary> Конструктор </summary>
            /// <param name="MethodName">Имя метода-обработчика запроса</param>
            /// <param name="s">статус-код</param>
            /// <param name="b">тело ответа</param>
            public Exception(string MethodName, HttpStatusCode s, string b)
                : base(string.Format("Can not execute {0}!", MethodName))
            {
                // Inside Client the name Exception means this nested type, which is why other
                // members write System.Exception explicitly.
                this.status = s;
                this.response_body = b;
            }
        }

        /// <summary>
        /// Ошибка обработки ответа
        /// </summary>
        public class BadResponseException : System.Exception
        {
            /// <summary> Тело ответа</summary>
            public string response_body;

            /// <summary>
            /// Shared by both constructors, so the message format is defined once.
            /// </summary>
            private static string MessageFromName(string MethodName)
            {
                return string.Format("Can not parse response of {0}!", MethodName);
            }

            /// <summary> Конструктор </summary>
            /// <param name="MethodName">Имя метода-обработчика запроса</param>
            /// <param name="b">тело ответа</param>
            public BadResponseException(string MethodName, string b)
                : base(MessageFromName(MethodName))
            {
                this.response_body = b;
            }

            /// <summary> Конструктор </summary>
            /// <param name="MethodName">Имя метода-обработчика запроса</param>
            /// <param name="b">тело ответа</param>
            /// <param name="innerException">Вложенное исключение</param>
            public BadResponseException(string MethodName, string b, System.Exception innerException)
                : base(MessageFromName(MethodName), innerException)
            {
                // innerException keeps the original parsing error, e.g. the
                // IndexOutOfRangeException raised while pairing bodies.
                this.response_body = b;
            }
        }

        /// <summary>
        /// Исключение ошибки авторизации
        /// </summary>
        public class AuthException : System.Exception
        {
            /// <summary>
            /// Текст ошибки авторизации
            /// </summary>
            public string error_text;

            /// <summary> Конструктор </summary>
            /// <param name="MethodName">Имя метода-обработчика запроса</param>
            /// <param name="et">текст ошибки авторизации</param>
            public AuthException(string MethodName, string et)
                : base(string.Format("bad auth for {0}!", MethodName))
            {
                // Holds only the server text after the "error:" prefix, not the whole body.
                this.error_text = et;
            }
        }
    }
}
