/*
 * Client for an HTTP API under base_url. Each public method builds a URL with license_token as the
 * auth parameter and sends it through SendGetRequest or SendPostRequest. It then checks the reply
 * with CheckResponseStatus and deserializes the body into the types of this namespace, using
 * either the shared JavaScriptSerializer or Newtonsoft.Json. A non-OK status raises
 * Client.Exception and a body starting with "error:" raises AuthException. An unparsable
 * GetNewMessages2 reply raises BadResponseException. base_url, proxy_settings and jsSerializer are
 * static, so every instance shares them, while license_token is set per instance.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Web;
using System.Web.Script.Serialization;
using System.Net;
using System.IO;
using System.Text;
using System.Collections;

namespace Interop.Mimelio.efrsb
{
    public class Client : IClient
    {
        public class Proxy { public string host; public int port; public string login; public string password; }
        /// <summary>
        /// Because this type is named Exception, an unqualified Exception inside Client means this
        /// class, which is why the other exceptions here are written System.Exception.
        /// </summary>
        public class Exception : System.Exception
        {
            public Exception(string MethodName, HttpStatusCode s, string b)
                : base(String.Format("Can not execute {0}!", MethodName))
            {
                status = s; response_body = b;
            }
            public HttpStatusCode status = new HttpStatusCode();
            public string response_body;
        };
        public class BadResponseException : System.Exception
        {
            public BadResponseException(string MethodName, string b) :
                base(messageBadResponseMethod(MethodName)) { response_body = b; }
            public BadResponseException(string MethodName, string b, System.Exception innerException) :
                base(messageBadResponseMethod(MethodName), innerException) { response_body = b; }
            private static string messageBadResponseMethod(string MethodName)
            {
                return String.Format("Can not parse response of {0}!", MethodName);
            }
            public string response_body;
        }
        /// <summary>
        /// Raised for a reply with an OK status whose body starts with the error prefix; error_text
        /// keeps the rest of the body.
        /// </summary>
        public class AuthException : System.Exception
        {
            public AuthException(string MethodName, string et)
                : base(String.Format("bad auth for {0}!", MethodName)) { error_text = et; }
            public string error_text;
        };
        private const string auth_error_prefix = "error:";

        /// <summary>
        /// Status is checked first, so an error body on a non-OK reply becomes Client.Exception,
        /// not AuthException. Example: an OK body "error:bad token" yields AuthException with
        /// error_text "bad token".
        /// </summary>
        private void CheckResponseStatus(HttpStatusCode state, string response, string methodName)
        {
            if (HttpStatusCode.OK != state)
            {
                throw new Client.Exception(methodName, state, response);
            }
            if (response.StartsWith(auth_error_prefix))
            {
                throw new Client.AuthException(methodName, response.Substring(auth_error_prefix.Length));
            }
        }

        /// <summary>
        /// JSON_Запрос_сообщений_по_должнику throws before anything is sent when a GetNewMessages2
        /// call has more entries than this; 501 passes, 502 throws.
        /// </summary>
        private const int max_debtors_per_request = 501;

        public String license_token = String.Empty;

        /// <summary>
        /// Null identifiers go out as empty parameters. limit 0 or above 100 is sent as 100: 0
        /// gives 100, 250 gives 100, and 30 stays 30.
        /// </summary>
        public List<PlainMessage> GetNewMessages(string inn, string ogrn, string snils, int revision_greater_than = 0, int limit = 0)
        {
            if (inn == null) inn = "";
            if (ogrn == null) ogrn = "";
            if (snils == null) snils = "";
            String url = String.Format("{0}/ama-api.php/new-messages?inn={1}&ogrn={2}&snils={3}&revision-greater-than={4}&limit={5}&auth={6}",
                base_url, inn, ogrn, snils, revision_greater_than, limit == 0 || limit > 100 ? 100 : limit, license_token);
            HttpStatusCode status;
            String str = SendGetRequest(url, out status);
            CheckResponseStatus(status, str, "GetNewMessages");
            return jsSerializer.Deserialize<List<PlainMessage>>(str);
        }

        /// <summary>
        /// Returns the value unchanged when every character is a digit and the length is allowed,
        /// and throws otherwise. Example: with 10 and 12, "7701234567" passes, while an 11-digit
        /// value throws.
        /// </summary>
        private string CheckAndGetNumericValue(string value, Int32 requiredLength, Int32 alternativeLength = 0)
        {
            if (String.IsNullOrEmpty(value))
                return null;
            // With alternativeLength 0 only requiredLength is accepted. Empty input becomes null
            // in the JSON.
            if (value.Length != requiredLength && (alternativeLength == 0 || value.Length != alternativeLength))
                throw new System.Exception(String.Format("Запрошены объявления ЕФРСБ для поля {0} некорректной длины", value));
            // Char.IsDigit accepts any Unicode decimal digit, not only ASCII 0 to 9.
            for (int i = 0; i < value.Length; i++)
                if (!Char.IsDigit(value, i))
                    throw new System.Exception(String.Format("Запрошены объявления ЕФРСБ для поля {0} содержащего символы, отличные от цифр", value));
            return value;
        }

        /// <summary>
        /// Builds the GetNewMessages2 POST body as a JSON array with one positional row per
        /// request: [id, revision_greater_than, ИНН, СНИЛС, ОГРН]. ИНН must have 10 or 12 digits,
        /// СНИЛС 11, and ОГРН 13 or 15. A single bad value throws, and nothing is sent.
        /// </summary>
        private string JSON_Запрос_сообщений_по_должнику(List<Запрос_сообщений_по_должнику> запросы)
        {
            if (запросы.Count > max_debtors_per_request)
                throw new System.Exception(String.Format("Запрошены объявления ЕФРСБ для слишком многих должников (запрошено:{0}, максимум:{1})",
                    запросы.Count, max_debtors_per_request));
            List<ArrayList> lines = new List<ArrayList>();
            foreach (var line in запросы)
            {
                ArrayList array = new ArrayList();
                array.Add(line.id);
                array.Add(line.revision_greater_than);
                array.Add(CheckAndGetNumericValue(line.ИНН, 10, 12));
                array.Add(CheckAndGetNumericValue(line.СНИЛС, 11));
                array.Add(CheckAndGetNumericValue(line.ОГРН, 13, 15));
                lines.Add(array);
            }
            return jsSerializer.Serialize(lines);
        }
        /// <summary>
        /// The reply is a JSON list of messages followed by one text body per message, all split by
        /// the marker. For example, "[m1,m2]&lt;!-- *** --&gt;b1&lt;!-- *** --&gt;b2" gives three
        /// parts, so m1.Body is b1 and m2.Body is b2. Messages are then grouped by id in arrival
        /// order. Any failure, including fewer bodies than messages, becomes BadResponseException
        /// carrying the raw reply.
        /// </summary>
        private Dictionary<String, List<ProcedurePlainMessage>> Parse_Запрос_сообщений_по_должнику(String js)
        {
            try
            {
                string[] parts = js.Split(new string[] { "<!-- *** -->" }, StringSplitOptions.None);
                List<ProcedurePlainMessage> lines = jsSerializer.Deserialize<List<ProcedurePlainMessage>>(parts[0]);
                // Incremented before use, so part 0, the JSON list, is never taken as a body.
                Int32 index = 0;
                Dictionary<String, List<ProcedurePlainMessage>> result =
                    new Dictionary<String, List<ProcedurePlainMessage>>();
                foreach (ProcedurePlainMessage message in lines)
                {
                    index += 1;
                    message.Body = parts[index];
                    if (!result.TryGetValue(message.id, out List<ProcedurePlainMessage> item))
                    {
                        item = new List<ProcedurePlainMessage>();
                        result.Add(message.id, item);
                    }
                    item.Add(message);
                }
                return result;
            }
            catch (System.Exception ex)
            {
                throw new BadResponseException("GetNewMessages2", js, ex);
            }
        }
        /// <summary>
        /// Sends many debtor queries in one POST. The result maps a request id to its messages, and
        /// ids with no returned messages get no key.
        /// </summary>
        public Dictionary<String, List<ProcedurePlainMessage>> GetNewMessages2
            (List<Запрос_сообщений_по_должнику> запросы, Int32 limit = 0)
        {
            String url = String.Format("{0}/ama-api.php/new-messages2?limit={1}&auth={2}",
                base_url, limit == 0 || limit > 100 ? 100 : limit, license_token);
            String body = JSON_Запрос_сообщений_по_должнику(запросы);
            HttpStatusCode status;
            String str = SendPostRequest(body, url, out status);
            CheckResponseStatus(status, str, "GetNewMessages2");
            return Parse_Запрос_сообщений_по_должнику(str);
        }

        /// <summary>
        /// doNotUseDatamart is appended only when non-null, so an empty string still adds the
        /// parameter with no value.
        /// </summary>
        public List<Процедура> Процедуры_для_АУ
            (string inn, string regnum, string doNotUseDatamart = null)
        {
            if (inn == null) inn = "";
            if (regnum == null) regnum = "";
            String url = String.Format("{0}/ama-api.php/procedures-for-manager?inn={1}&regnum={2}&auth={3}",
                base_url, inn, regnum, license_token);
            if (doNotUseDatamart != null)
                url = url + "&doNotUseDatamart=" + doNotUseDatamart;
            HttpStatusCode status;
            String str = SendGetRequest(url, out status);
            CheckResponseStatus(status, str, "Процедуры_для_АУ");
            return Newtonsoft.Json.JsonConvert.DeserializeObject<List<Процедура>>(str);
        }

        public List<СРО> Список_СРО_АУ()
        {
            String url = String.Format("{0}/ama-api.php/sro?auth={1}", base_url, license_token);
            HttpStatusCode status;
            String str = SendGetRequest(url, out status);
            CheckResponseStatus(status, str, "Список_СРО_АУ");
            return Newtonsoft.Json.JsonConvert.DeserializeObject<List<СРО>>(str);
        }

        /// <summary>
        /// A null query is sent as an empty q parameter.
        /// </summary>
        public List<АУ> АУ_по_строке_поиска(string q)
        {
            if (q == null) q = "";
            String url = String.Format("{0}/ama-api.php/managers?q={1}&auth={2}", base_url, q, license_token);
            HttpStatusCode status;
            String str = SendGetRequest(url, out status);
            CheckResponseStatus(status, str, "АУ_по_строке_поиска");
            return jsSerializer.Deserialize<List<АУ>>(str);
        }

        //Мелкⅰе приспособы

        string SendGetRequest(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)System.Net.WebRequest.Create(url);
            SetProxy(request);
            request.Method = "GET";
            return GetResponse(request, out status);
        }
        /// <summary>
        /// Disposing the writer closes the request stream, which has to happen before GetResponse
        /// reads the reply.
        /// </summary>
        string SendPostRequest(string body, string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)System.Net.WebRequest.Create(url);
            SetProxy(request);
            request.Method = "POST";
            request.ContentType = "text/plain";
            using (StreamWriter writer = new StreamWriter(request.GetRequestStream()))
            {
                writer.Write(body);
            }
            return GetResponse(request, out status);
        }
        /// <summary>
        /// status is assigned only after the response object is obtained, so if GetResponse throws,
        /// callers get the exception instead of a status.
        /// </summary>
        private static string GetResponse(HttpWebRequest request, out HttpStatusCode status)
        {
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                using (Stream stream = response.GetResponseStream())
                {
                    using (StreamReader sr = new StreamReader(stream, System.Text.Encoding.UTF8))
                    {
                        status = response.StatusCode;
                        return GetResponseBody(status, sr);
                    }
                }
            }
        }
        /// <summary>
        /// An OK body is read whole. Any other body is cut to its first 100 lines, and that text is
        /// what CheckResponseStatus puts into Client.Exception.
        /// </summary>
        private static string GetResponseBody(HttpStatusCode status, StreamReader sr)
        {
            if (HttpStatusCode.OK == status)
            {
                return sr.ReadToEnd();
            }
            else
            {
                StringBuilder builder = new StringBuilder();
                for (int i = 0; i < 100; ++i)
                {
                    String line = sr.ReadLine();
                    if (line == null)
                        break;
                    builder.AppendLine(line);
                }
                return builder.ToString();
            }
        }
        /// <summary>
        /// Static, so changing it redirects every Client instance at once.
        /// </summary>
        public static String base_url = "http://local.test/efrsb/";

        /// <summary>
        /// With a null value or an empty host, SetProxy leaves the request's own proxy setting
        /// untouched.
        /// </summary>
        public static Proxy proxy_settings = new Proxy();
        private void SetProxy(HttpWebRequest wr)
        {
            if (proxy_settings != null && !String.IsNullOrEmpty(proxy_settings.host))
            {
                WebProxy proxy = new WebProxy(proxy_settings.host, proxy_settings.port);
                // Credentials are attached only when a login is given; a password alone is
                // ignored.
                if (!String.IsNullOrEmpty(proxy_settings.login))
                {
                    proxy.Credentials = new System.Net.NetworkCredential(proxy_settings.login, proxy_settings.password);
                }
                wr.Proxy = proxy;
            }
        }
        /// <summary>
        /// Used for PlainMessage, ProcedurePlainMessage, АУ and the POST body, while Процедура and
        /// СРО lists are read with Newtonsoft.Json.
        /// </summary>
        public static JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
    }
}
