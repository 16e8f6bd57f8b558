/*
 * Fetches new messages for a debtor identified by inn, ogrn or snils from a remote HTTP service
 * and turns the JSON reply into PlainMessage objects. GetNewMessages builds the query URL. HttpGet
 * creates the request and applies the static proxy settings through SafeFixProxy. ReadResponce
 * returns both status and body, even for HTTP error replies. A status other than OK becomes a
 * Client.Exception. base_url, proxy_settings and jsSerializer are static, so every Client instance
 * shares them.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.IO;
using System.Web.Script.Serialization;

namespace gartaro.efrsb
{
    public class PlainMessage
    {
        public int Revision;
        public string Body;
    }

    public class Client
    {

        public static string base_url = "http://data-service.example/efrsb/";

        public class Proxy
        {
            public string host;
            public int port;
            public string login;
            public string password;
        }

        public static Proxy proxy_settings = new Proxy();

        /// <summary>
        /// Carries the HTTP status and the response text of a failed call, so callers can inspect
        /// the server's reply.
        /// </summary>
        public class Exception : System.Exception
        {            
            public System.Net.HttpStatusCode status;
            public string responce_body;

            public Exception(string text, System.Net.HttpStatusCode s, string b) : base(text) {
                status = s;
                responce_body = b;
            }

            public Exception(string text, System.Net.HttpStatusCode s, string b, System.Exception e) : base(text, e) {
                status = s;
                responce_body = b;
            }
        }

        /// <summary>
        /// Null identifiers become empty strings and are sent as empty query values. A limit of 0
        /// or above 100 is sent as 100, so limit 250 gives 100 and limit 30 stays 30.
        /// </summary>
        public List<PlainMessage> GetNewMessages(string inn, string ogrn, string snils, int revision_greater_than = 0, int limit = 0)
        {
            if (inn == null) inn = "";
            if (ogrn == null) ogrn = "";
            if (snils == null) snils = "";

            var url = string.Format("{0}/GetNewMessages.php?inn={1}&ogrn={2}&snils={3}&revision-greater-than={4}&limit={5}", 
                base_url, inn, ogrn, snils, revision_greater_than, limit == 0 || 100 < limit ? 100 : limit);

            HttpStatusCode status;

            string body = HttpGet( url, out status );
            if (HttpStatusCode.OK != status)
            {                
                // Any status other than 200 is an error here. The body passed along holds at most
                // the first 100 lines of the reply.
                throw new Exception("Can not GetNewMessages!", status, body);
            }

            // Expects a JSON array whose objects map onto Revision and Body by field name.
            return jsSerializer.Deserialize<List<PlainMessage>>( body );
        }

        public static JavaScriptSerializer jsSerializer = new JavaScriptSerializer();


        private string HttpGet(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);

            SafeFixProxy(request);

            request.Method = "GET";            
            return ReadResponce(request, out status );
        }
       

        // This function reads the status code 
        // and response body and returns it      
        private static string ReadResponce(HttpWebRequest request, out HttpStatusCode status)
        {
            // Gets the Responce and the corresponding Stream     
            HttpWebResponse resp;
            try
            {
                resp = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex)
            {
                // HTTP error statuses such as 404 or 500 still carry a response, so it is read
                // like a normal one. Other failures, such as timeouts or name lookup errors, are
                // rethrown unchanged.
                if (ex.Status != WebExceptionStatus.ProtocolError || ex.Response == null) throw;
                resp = (HttpWebResponse)ex.Response;
            }
            using (var response = resp)
            {                
                using (var stream = response.GetResponseStream())
                using (var readStream = new StreamReader(stream, Encoding.UTF8))
                {
                    status = response.StatusCode;
                    return ReadResponceText(status, readStream);
                }
            }
        }

        private static string ReadResponceText(HttpStatusCode status, StreamReader readStream)
        {
            if (status == HttpStatusCode.OK)
            {
                return readStream.ReadToEnd();
            }

            StringBuilder sb = new StringBuilder();
            // Error bodies are capped at 100 lines to keep exception text bounded. Each line is
            // rejoined with a newline.
            for (int i = 0; i < 100; ++i)
            {
                string line = readStream.ReadLine();
                if (line == null) break;

                sb.AppendLine(line);
            }
            return sb.ToString();
        }

        private void SafeFixProxy(HttpWebRequest request)
        {
            // A proxy is set only when a host is configured, and credentials are added only when a
            // login is given.
            if (proxy_settings != null && !string.IsNullOrEmpty(proxy_settings.host))
            {
                var p = new WebProxy(proxy_settings.host, proxy_settings.port);
                if (!String.IsNullOrEmpty(proxy_settings.login))
                    p.Credentials = new NetworkCredential(proxy_settings.login, proxy_settings.password);
                request.Proxy = p;
            }
        }
    }
}
