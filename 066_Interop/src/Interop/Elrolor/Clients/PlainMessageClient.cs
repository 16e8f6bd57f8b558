/*
 * Calls a remote HTTP API under base_url's ama-api.php path, with endpoints for new messages,
 * procedures for a manager, the SRO list, manager search and single messages, and decodes the JSON
 * replies into model objects. Each public method builds a URL from its arguments, adds
 * license_token as the auth parameter and sends it through _MakeGetRequest or _MakePostRequest. It
 * then passes the status and body to _ValidateResult and deserializes the body with the shared
 * JavaScriptSerializer. Both request helpers apply the static proxy_settings and read the reply in
 * MakeRequest. As a result, base_url, proxy_settings and jsSerializer are shared by every Client
 * instance, while license_token belongs to one. GetNewMessages2 differs: it packs up to 501
 * validated debtor queries into a JSON POST body and splits a reply in which a JSON header is
 * followed by separate message bodies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using System.Net;
using System.IO;


namespace Interop.Elrolor.Clients
{
    /// <summary>
    /// Parameter names here differ from those in Client. C# binds named arguments by the static
    /// type, so a call through IClient uses these names and a call on Client uses the Latin ones.
    /// </summary>
    public interface IClient
    {

        List<PlainMessage> GetNewMessages(string ИНН, string ОГРН, string СНИЛС, int revision_greater_than = 0, int limit = 0);
        Dictionary<string, List<ProcedurePlainMessage>> GetNewMessages2(List<Запрос_сообщений_по_должнику> запросы, int limit = 0);

        List<Процедура> Процедуры_для_АУ(string ИНН, string regnum, string doNotUseDatamart = null);
        List<СРО> Список_СРО_АУ();
        List<АУ> АУ_по_строке_поиска(string фамилия_или_имя_или_отчество_или_инн_или_рег_номер = null);
        MessageRow Получить_сообщение_по_номеру(string number);

    }
    public class Client : IClient
    {

        /// <summary>
        /// Read only by _FillProxySettings. An empty host means no proxy is set on the request, and
        /// an empty login means the proxy gets no credentials.
        /// </summary>
        public class Proxy
        {
            public string host;
            public int port;
            public string login;
            public string password;
        }
        /// <summary>
        /// Because it is named Exception, this class hides System.Exception inside Client, which is
        /// why other members spell out System.Exception. _ValidateResult throws it for any status
        /// other than OK, carrying that status and the body as read by ReadErrorContents.
        /// </summary>
        public class Exception : System.Exception
        {
            public HttpStatusCode status;
            public string response_body;
            public Exception(string MethodName, HttpStatusCode s, string b) : base(string.Format("Can not execute {0}!", MethodName))
            {
                this.status = s;
                this.response_body = b;
            }

        }
        /// <summary>
        /// Thrown by _deserialize2 when the GetNewMessages2 reply cannot be split and parsed.
        /// response_body keeps the whole reply, and the inner exception holds the cause.
        /// </summary>
        public class BadResponseException : System.Exception
        {
            public string response_body;
            public BadResponseException(string MethodName, string b) : base(_FmtBrieferMessage(MethodName))
            {
                this.response_body = b;
            }

            public BadResponseException(string MethodName, string b, System.Exception innerException) : base(_FmtBrieferMessage(MethodName), innerException)
            {
                this.response_body = b;
            }

            private static String _FmtBrieferMessage(string MethodName)
            {
                return string.Format("Can not parse response of {0}!", MethodName);
            }



        }

        /// <summary>
        /// Thrown by _ValidateResult when an OK reply starts with error_prefix. error_text holds
        /// the rest of the body; for example, a body of "error:expired" gives "expired".
        /// </summary>
        public class AuthException : System.Exception
        {
            public string error_text;
            public AuthException(string MethodName, string et) : base(string.Format("bad auth for {0}!", MethodName))
            {
                this.error_text = et;
            }

        }



        /// <summary>
        /// Static, so changing it redirects every Client instance. Each URL format appends another
        /// slash and the endpoint path after it.
        /// </summary>
        static public string base_url = "http://local.test/efrsb/";
        /// <summary>
        /// With the default empty host, no proxy is applied to any request.
        /// </summary>
        static public Proxy proxy_settings = new Proxy();
        /// <summary>
        /// Sent as the auth query parameter of every request. It is the only per-instance state.
        /// </summary>
        public string license_token = string.Empty;

        /// <summary>
        /// One serializer instance is shared by all clients, both for building request JSON and for
        /// parsing replies.
        /// </summary>
        static public JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
        const string error_prefix = "error:";
        /// <summary>
        /// Status is checked first, so a non-OK reply becomes Client.Exception even if its body
        /// starts with error_prefix. Only an OK body is searched for the prefix.
        /// </summary>
        private void _ValidateResult(HttpStatusCode status, string response, string MethodName)
        {
            if (!(HttpStatusCode.OK == status))
            {
                throw (new Exception(MethodName, status, response));
            }
            else if (response.StartsWith(error_prefix))
            {
                throw (new AuthException(MethodName, response.Substring(error_prefix.Length)));
            }
        }

        /// <summary>
        /// The limit rule is shared with GetNewMessages2: 0 or anything above 100 becomes 100. So a
        /// limit of 50 sends 50, while 0 and 250 both send 100.
        /// </summary>
        public List<PlainMessage> GetNewMessages(string inn, string ogrn, string snils, int revision_greater_than = 0, int limit = 0)
        {
            if (inn == null) inn = "";
            if (ogrn == null) ogrn = "";
            if (snils == null) snils = "";
            var url = string.Format("{0}/ama-api.php/new-messages?inn={1}&ogrn={2}&snils={3}&revision-greater-than={4}&limit={5}&auth={6}",
                                    base_url, inn, ogrn, snils, revision_greater_than, ((limit != 0) && (limit <= 100)) ? limit : 100, license_token);
            HttpStatusCode status;
            var response = _MakeGetRequest(url, out status);
            _ValidateResult(status, response, "GetNewMessages");

            return jsSerializer.Deserialize<List<PlainMessage>>(response);
        }
        /// <summary>
        /// Null or empty input returns null, which the serializer writes as JSON null. Otherwise
        /// the length must equal l, or l2 when l2 is not 0, and every character must pass
        /// char.IsDigit. For ИНН (10 or 12), a 10-digit string passes and an 11-digit one throws.
        /// The thrown message quotes the rejected value.
        /// </summary>
        private string _prepareInnOgrnSnils(string v, int l, int l2 = 0)
        {
            if (string.IsNullOrEmpty(v))
            {
                return null;
            }
            else if ((v.Length != l) && ((l2 == 0) || (v.Length != l2)))
            {
                throw (new System.Exception(string.Format("Запрошены объявления ЕФРСБ для поля {0} некорректной длины", v)));
            }
            else
            {
                for (var i = 0; i < v.Length; i++)
                {
                    if (!char.IsDigit(v, i))
                    {
                        throw (new System.Exception(string.Format("Запрошены объявления ЕФРСБ для поля {0} содержащего символы, отличные от цифр", v)));

                    }
                }
                return v;
            }
        }



        /// <summary>
        /// Up to 501 queries fit in one request; 502 makes _jsonizeQueries throw before any HTTP
        /// call is made.
        /// </summary>
        const int batch_size = 501;
        /// <summary>
        /// Each query becomes a positional array [id, revision_greater_than, ИНН, СНИЛС, ОГРН], so
        /// this element order is part of the request format. The first invalid field aborts the
        /// whole batch with an exception.
        /// </summary>
        private System.String _jsonizeQueries(List<Запрос_сообщений_по_должнику> запросы)
        {
            if (запросы.Count > batch_size)
            {
                throw (new System.Exception(string.Format("Запрошены объявления ЕФРСБ для слишком многих должников (запрошено:{0}, максимум:{1})", запросы.Count, batch_size)));
            }
            var data = new List<System.Collections.ArrayList>();
            foreach (var запрос in запросы)
            {
                var d = new System.Collections.ArrayList();
                d.Add(запрос.id);
                d.Add(запрос.revision_greater_than);
                d.Add(_prepareInnOgrnSnils(запрос.ИНН, 10, 12));
                d.Add(_prepareInnOgrnSnils(запрос.СНИЛС, 11));
                d.Add(_prepareInnOgrnSnils(запрос.ОГРН, 13, 15));
                data.Add(d);
            }
            return jsSerializer.Serialize(data);

        }
        private Dictionary<string, List<ProcedurePlainMessage>> _deserialize2(string response)
        {
            try
            {
                // The reply is the JSON message list followed by one body per message, each
                // preceded by the marker. Piece 0 is the JSON; piece i+1 is the body of the i-th
                // message. For "[a,b]<!-- *** -->A<!-- *** -->B", a gets body A and b gets body B.
                var d = response.Split(new string[] { "<!-- *** -->" }, StringSplitOptions.None);
                var result = jsSerializer.Deserialize<List<ProcedurePlainMessage>>(d[0]);
                int idx = 0;
                Dictionary<string, List<ProcedurePlainMessage>> ret = new Dictionary<string, List<ProcedurePlainMessage>>();
                foreach (var m in result)
                {
                    idx++;
                    // Too few body pieces throws IndexOutOfRangeException, which the catch below
                    // wraps like any other parse failure. Extra pieces are ignored.
                    m.Body = d[idx];
                    List<ProcedurePlainMessage> l;
                    // Messages are grouped by their id into lists that keep reply order. A null id
                    // throws and is wrapped as BadResponseException.
                    if (!ret.TryGetValue(m.id, out l))
                    {
                        l = new List<ProcedurePlainMessage>();
                        ret.Add(m.id, l);
                    }
                    l.Add(m);
                }
                return ret;
            }
            catch (System.Exception ex)
            {
                throw (new BadResponseException("GetNewMessages2", response, ex));
            }
        }
        /// <summary>
        /// Queries are validated and serialized before any network call, then sent as a text/plain
        /// POST body. The limit travels in the URL with the same clamp as GetNewMessages.
        /// </summary>
        public Dictionary<string, List<ProcedurePlainMessage>> GetNewMessages2(List<Запрос_сообщений_по_должнику> запросы, int limit = 0)
        {

            string url = string.Format("{0}/ama-api.php/new-messages2?limit={1}&auth={2}", base_url, ((limit != 0) && (limit <= 100)) ? limit : 100, license_token);
            var json = _jsonizeQueries(запросы);
            HttpStatusCode status;
            var response = _MakePostRequest(json, url, out status);
            _ValidateResult(status, response, "GetNewMessages2");
            return _deserialize2(response);
        }

        public List<Процедура> Процедуры_для_АУ(string inn, string regnum, string doNotUseDatamart = null)
        {
            if (inn == null) inn = "";
            if (regnum == null) regnum = "";
            var url = string.Format("{0}/ama-api.php/procedures-for-manager?inn={1}&regnum={2}&auth={3}",
                                 base_url, inn, regnum, license_token);
            // Appended only when non-null; an empty string still adds the parameter, with an empty
            // value.
            if(doNotUseDatamart != null) url = url + "&doNotUseDatamart=" + doNotUseDatamart;
            HttpStatusCode status;
            var response = _MakeGetRequest(url, out status);
            _ValidateResult(status, response, "Процедуры_для_АУ");

            return jsSerializer.Deserialize<List<Процедура>>(response);
        }

        public List<СРО> Список_СРО_АУ()
        {
            var url = string.Format("{0}/ama-api.php/sro?auth={1}",
                                 base_url, license_token);
            HttpStatusCode status;
            var response = _MakeGetRequest(url, out status);
            _ValidateResult(status, response, "Список_СРО_АУ");

            return jsSerializer.Deserialize<List<СРО>>(response);
        }

        public MessageRow Получить_сообщение_по_номеру(string number)
        {
            var url = string.Format("{0}/ama-api.php/message?number={1}&auth={2}",
                                 base_url, number, license_token);
            try
            {
                HttpStatusCode status;
                var response = _MakeGetRequest(url, out status);
                _ValidateResult(status, response, "Получить_сообщение_по_номеру");

                return jsSerializer.Deserialize<MessageRow>(response);
            }
            catch (WebException ex)
            {
                // GetResponse throws WebException for error statuses. A 404 is turned into a null
                // return; anything else, including a failure with no response (code 0), is
                // rethrown with its stack trace intact.
                var webResp = ex.Response as HttpWebResponse;
                var err_code = (webResp == null) ? (HttpStatusCode)0 : webResp.StatusCode;
                switch (err_code)
                {
                    case HttpStatusCode.NotFound:
                        return null;

                    default:
                        throw;
                }
            }
        }
        public List<АУ> АУ_по_строке_поиска(string q)
        {
            if (q == null) q = "";
            var url = string.Format("{0}/ama-api.php/managers?q={1}&auth={2}",
                                 base_url, q, license_token);
            HttpStatusCode status;
            var response = _MakeGetRequest(url, out status);
            _ValidateResult(status, response, "АУ_по_строке_поиска");

            return jsSerializer.Deserialize<List<АУ>>(response);
        }


        private string _MakeGetRequest(string url, out HttpStatusCode status)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            // The proxy is set before the request is sent, since HttpWebRequest rejects proxy
            // changes after that point.
            _FillProxySettings(request);
            request.Method = "GET";
            return MakeRequest(request, out status);
        }


        private string _MakePostRequest(string data, string url, out HttpStatusCode status)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            _FillProxySettings(request);
            request.Method = "POST";
            request.ContentType = "text/plain";
            // The body must be written and the writer disposed, which closes the request stream,
            // before GetResponse is called. StreamWriter here writes UTF-8 without a byte order
            // mark.
            using (var writer = new StreamWriter(request.GetRequestStream()))
            {
                writer.Write(data);
            }
            return MakeRequest(request, out status);
        }
        /// <summary>
        /// Disposes the response, its stream and the reader in all cases, and always decodes the
        /// body as UTF-8 regardless of the response headers. Statuses that make GetResponse throw
        /// never reach the callers' status check.
        /// </summary>
        private static string MakeRequest(HttpWebRequest request, out HttpStatusCode status)
        {
            using (var response = (HttpWebResponse)request.GetResponse())
            {
                using (var stream = response.GetResponseStream())
                {
                    using (var reader = new StreamReader(stream, Encoding.UTF8))
                    {
                        status = response.StatusCode;
                        return ReadErrorContents(status, reader);
                    }
                }
            }
        }
        /// <summary>
        /// An OK body is read whole. Any other body is cut to its first 100 lines, each
        /// re-terminated with a newline, so a 250-line error page yields 100 lines.
        /// </summary>
        private static string ReadErrorContents(HttpStatusCode status, StreamReader reader)
        {
            if (HttpStatusCode.OK == status)
            {
                return reader.ReadToEnd();
            }
            else
            {
                var sb = new StringBuilder();
                for (int i = 0; i < 100; i++)
                {
                    var line = reader.ReadLine();
                    if (line == null) break;
                    sb.AppendLine(line);
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Reads the static settings on every call, so changes apply to later requests. With no
        /// host, the request keeps WebRequest's default proxy.
        /// </summary>
        private void _FillProxySettings(HttpWebRequest request)
        {
            if ((proxy_settings != null) && !string.IsNullOrEmpty(proxy_settings.host))
            {
                var par = new WebProxy(proxy_settings.host, proxy_settings.port);
                if (!string.IsNullOrEmpty(proxy_settings.login))
                    par.Credentials = new NetworkCredential(proxy_settings.login, proxy_settings.password);
                request.Proxy = par;
            }
        }


    }

}
