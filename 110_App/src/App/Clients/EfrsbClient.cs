/*
 * Sends GET and POST requests to a service whose base URL, token and proxy are held in static
 * fields, and maps the JSON replies onto the types in Interop.Mimelio.efrsb. Each public query
 * formats a URL from a StringTable pattern with BaseUrl and Token, sends it through Get or Post,
 * and passes the status and body to CheckResponse before deserializing. Get and Post both apply
 * the shared proxy settings and read the reply through GetResult. Procedure-message queries are
 * validated and serialized into positional arrays, and the reply is split into JSON headers and
 * separate bodies. Failures surface as three nested exception types carrying the status, raw text
 * or server detail.
 */
namespace App.Clients
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web.Script.Serialization;
    using App.Calendar2;
    using App.Resources;
    using Interop.Mimelio.efrsb;

    public class EfrsbClient : IProcedureService
    {
        private const String ErrorPrefix = "error:";
        /// <summary>
        /// BuildRequest rejects a batch larger than this before any number is checked or any
        /// request is sent.
        /// </summary>
        private const Int32 MaxRequests = 501;
        /// <summary>
        /// Appended as the last format argument of every request URL.
        /// </summary>
        public String Token = String.Empty;
        /// <summary>
        /// The status is checked first: a non-OK status throws ApiStatusException with the body. An
        /// OK reply whose body begins with the StringTable.CJG() prefix throws ServerErrorException
        /// with the text after that prefix.
        /// </summary>
        private void CheckResponse(System.Net.HttpStatusCode httpStatus, string response, String exceptionMessage)
        {
            if (HttpStatusCode.OK != httpStatus)
                throw new ApiStatusException(exceptionMessage, httpStatus, response);
            if (response.StartsWith(StringTable.CJG()))
                throw new ServerErrorException(exceptionMessage, response.Substring(StringTable.CJG().Length));
        }
        /// <summary>
        /// One shared JavaScriptSerializer handles every request and reply for all instances.
        /// </summary>
        public static JavaScriptSerializer Serializer = new JavaScriptSerializer();
        public static String BaseUrl = StringTable.dsD();

        public class Proxy
        {
            public String host;
            public int port;
            public String login;
            public String password;
        }

        /// <summary>
        /// Static, so proxy settings apply to every client in the process; ApplyProxy reads them on
        /// each request.
        /// </summary>
        public static Proxy ProxySettings = new Proxy();

        public List<PlainMessage> GetMessages(String startDate, String endDate, String name, int skipCount = 0, int maxCount = 0)
        {
            // Null filters are replaced by the same StringTable text so the URL format always
            // receives a string.
            if (startDate == null) startDate = StringTable.ao();
            if (endDate == null) endDate = StringTable.ao();
            if (name == null) name = StringTable.ao();

            // The page size is capped: maxCount 0 or 250 becomes 100, while 40 stays 40.
            var url = string.Format(StringTable.dSU(),
                BaseUrl, startDate, endDate, name, skipCount, maxCount == 0 || maxCount > 100 ? 100 : maxCount, Token);
            System.Net.HttpStatusCode httpStatus;
            String response = Get(url, out httpStatus);
            CheckResponse(httpStatus, response, StringTable.dSu());
            return Serializer.Deserialize<List<PlainMessage>>(response);
        }

        /// <summary>
        /// Empty or null input returns null, which BuildRequest stores as an empty slot. Otherwise
        /// the length must equal len1, or len2 when it is non-zero, and each character must pass
        /// Char.IsDigit. "1234567890" passes for lengths 10/12; a 9-digit value throws.
        /// </summary>
        private String CheckNumber(String number, int len1, int len2 = 0)
        {
            if (String.IsNullOrEmpty(number)) return null;
            if (number.Length != len1 && (len2 == 0 || number.Length != len2))
                throw new Exception(string.Format(StringTable.dSV(), number));
            for (int i = 0; i < number.Length; i++)
            {
                if (!Char.IsDigit(number, i))
                    throw new Exception(String.Format(StringTable.dSv(), number)
);
            }
            return number;
        }

        /// <summary>
        /// Each query becomes a positional array: id, revision, INN (10 or 12), SNILS (11), OGRN
        /// (13 or 15).
        /// </summary>
        private string BuildRequest(List<Запрос_сообщений_по_должнику> request)
        {
            // Because the limit is checked first, an oversized batch fails before any per-item
            // number is validated.
            if (request.Count > MaxRequests)
                throw new Exception(string.Format(StringTable.dSW(), request.Count, MaxRequests)
    );

            List<ArrayList> requestNormalized = new List<ArrayList>();
            foreach (var m_request in request)
            {
                // Slot order matters because the service reads positions, not names: id, revision,
                // INN, SNILS, OGRN.
                ArrayList mRequestNormalized = new ArrayList();
                mRequestNormalized.Add(m_request.id);
                mRequestNormalized.Add(m_request.revision_greater_than);
                mRequestNormalized.Add(CheckNumber(m_request.ИНН, 10, 12));
                mRequestNormalized.Add(CheckNumber(m_request.СНИЛС, 11, 0));
                mRequestNormalized.Add(CheckNumber(m_request.ОГРН, 13, 15));
                requestNormalized.Add(mRequestNormalized);
            }
            // Produces a JSON array of arrays, for example [["a",3,"1234567890",null,null]].
            return Serializer.Serialize(requestNormalized);
        }

        private Dictionary<string, List<ProcedurePlainMessage>> ParseProcedureMessages(string response)
        {
            try
            {
                // The first segment is a JSON list of message headers; segment i+1 is taken as the
                // body of the i-th header, so headers and bodies must arrive in the same order.
                string[] strings = response.Split(new string[] { StringTable.dSw() }, StringSplitOptions.None);
                List<ProcedurePlainMessage> messages = Serializer.Deserialize<List<ProcedurePlainMessage>>(strings[0]);
                int i = 0;
                Dictionary<string, List<ProcedurePlainMessage>> dict = new Dictionary<string, List<ProcedurePlainMessage>>();
                foreach (var m in messages)
                {
                    ++i;
                    m.Body = strings[i];
                    List<ProcedurePlainMessage> procedures;
                    // Messages are grouped by id in arrival order; a repeated id appends to the
                    // existing list.
                    if (!dict.TryGetValue(m.id, out procedures))
                    {
                        procedures = new List<ProcedurePlainMessage>();
                        dict.Add(m.id, procedures);
                    }
                    procedures.Add(m);
                }
                return dict;
            }
            catch (Exception ex)
            {
                throw new ParseException(StringTable.dSX(), response, ex);
            }
        }

        public Dictionary<string, List<ProcedurePlainMessage>> GetProcedureMessages(List<Запрос_сообщений_по_должнику> requests, int count = 0)
        {

            // The same 0-or-over-100 cap to 100 applies to count as in GetMessages.
            string url = string.Format(StringTable.dSx(), BaseUrl, count == 0 || count > 100 ? 100 : count, Token);
            // The body is built before posting, so a validation error throws before any network
            // call.
            string tail = BuildRequest(requests);
            HttpStatusCode httpStatus;
            string response = Post(tail, url, out httpStatus);
            CheckResponse(httpStatus, response, StringTable.dSX());
            return ParseProcedureMessages(response);
        }

        public List<Процедура> GetProcedures(String дата, String найдено, String выводОстановлен = null)
        {
            if (дата == null) дата = StringTable.ao();
            if (найдено == null) найдено = StringTable.ao();
            string url = String.Format(StringTable.dSY(), BaseUrl, дата, найдено, Token);
            // The optional flag is appended only when supplied; null leaves the URL without it.
            if (выводОстановлен != null)
                url += StringTable.dSy() + выводОстановлен;
            System.Net.HttpStatusCode httpStatus;
            string response = Get(url, out httpStatus);
            CheckResponse(httpStatus, response, StringTable.dSZ());
            return Serializer.Deserialize<List<Процедура>>(response);
        }

        public List<СРО> Components()
        {
            string url = String.Format(StringTable.dSz(), BaseUrl, Token);
            System.Net.HttpStatusCode httpStatus;
            string response = Get(url, out httpStatus);
            // Returns the full list from one request; only BaseUrl and Token go into the URL.
            CheckResponse(httpStatus, response, StringTable.dsA());
            return Serializer.Deserialize<List<СРО>>(response);
        }

        public List<АУ> GetArbitrationManagers(String regn)
        {
            // A null registration number is replaced by the same StringTable text used for other
            // empty filters.
            if (regn == null) regn = StringTable.ao();
            string url = String.Format(StringTable.dsb(), BaseUrl, regn, Token);
            System.Net.HttpStatusCode httpStatus;
            string response = Get(url, out httpStatus);
            CheckResponse(httpStatus, response, StringTable.dsC());
            return Serializer.Deserialize<List<АУ>>(response);
        }

        private String Get(String url, out System.Net.HttpStatusCode httpStatus)
        {
            System.Net.HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            ApplyProxy(request);
            request.Method = StringTable.aV();
            return GetResult(request, out httpStatus);
        }

        private string Post(string requestStr, string url, out System.Net.HttpStatusCode httpStatus)
        {
            System.Net.HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            ApplyProxy(request);
            request.Method = StringTable.aK();
            request.ContentType = StringTable.dsc();
            // Disposing the writer closes the request stream, which HttpWebRequest needs before
            // GetResponse can send the body.
            using (StreamWriter writer = new StreamWriter(request.GetRequestStream()))
            {
                writer.Write(requestStr);
            }
            return GetResult(request, out httpStatus);
        }

        /// <summary>
        /// The status is captured before the body is read so callers get both even when
        /// CheckMessage returns partial text.
        /// </summary>
        private static string GetResult(System.Net.HttpWebRequest request, out System.Net.HttpStatusCode httpStatus)
        {
            using (System.Net.HttpWebResponse httpResponse = (HttpWebResponse)request.GetResponse())
            {
                using (Stream responseStream = httpResponse.GetResponseStream())
                {
                    using (StreamReader reader = new StreamReader(responseStream, Encoding.UTF8))
                    {
                        httpStatus = httpResponse.StatusCode;
                        return CheckMessage(httpStatus, reader);
                    }
                }
            }
        }

        private static string CheckMessage(System.Net.HttpStatusCode httpStatus, StreamReader reader)
        {
            // An OK reply is read in full; any other status keeps at most 100 lines, enough for an
            // error body in exception details.
            if (HttpStatusCode.OK == httpStatus)
                return reader.ReadToEnd();
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < 100; ++i)
            {
                string line = reader.ReadLine();
                if (line == null)
                    break;
                sb.AppendLine(line);
            }
            return sb.ToString();
        }

        /// <summary>
        /// A proxy is set only when a host is configured, and credentials only when a login is
        /// present; otherwise the request keeps its default proxy.
        /// </summary>
        private void ApplyProxy(HttpWebRequest request)
        {
            if (ProxySettings != null && !string.IsNullOrEmpty(ProxySettings.host))
            {
                WebProxy proxy = new WebProxy(ProxySettings.host, ProxySettings.port);
                if (!string.IsNullOrEmpty(ProxySettings.login))
                    proxy.Credentials = new NetworkCredential(ProxySettings.login, ProxySettings.password);
                request.Proxy = proxy;
            }
        }

        /// <summary>
        /// Carries the HTTP status and body of a non-OK reply so callers can act on the exact code.
        /// </summary>
        public class ApiStatusException : Exception
        {
            public System.Net.HttpStatusCode StatusCode;
            public String ResponseBody;
            public ApiStatusException(string message, System.Net.HttpStatusCode httpStatus, String responseBody)
                : base(String.Format(StringTable.GetString23571(), message))
            { 
                this.StatusCode = httpStatus;
                ResponseBody = responseBody;
            }
        }

        /// <summary>
        /// Keeps the unparsed reply in RawText; the message is wrapped in a StringTable pattern by
        /// both constructors.
        /// </summary>
        public class ParseException : Exception
        {
            public String RawText;        
            public ParseException(string message, String responseStr) : base(MessageString(message))
            {
                this.RawText = responseStr;
            }

            public ParseException(string message, String responseStr, Exception inner)
                : base(MessageString(message), inner)
            {
                this.RawText = responseStr;
            }

            private static string MessageString(string message)
            {
                return String.Format(StringTable.GetString23572(), message);
            }
        }

        /// <summary>
        /// Raised when an OK reply begins with the error prefix; Detail holds the text after the
        /// prefix.
        /// </summary>
        public class ServerErrorException : Exception
        {
            public String Detail;
            public ServerErrorException(string message, String detail) : base(String.Format(StringTable.GetString23573(), message))
            {
                this.Detail = detail;
            }
        }
    }
}
