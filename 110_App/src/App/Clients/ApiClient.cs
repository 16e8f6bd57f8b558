/*
 * Wraps a JSON-over-HTTP service with typed calls. Each public method builds a URL from the static
 * BaseUrl, its own arguments and the instance AccessToken. It sends a GET, or a POST for batches,
 * through one shared path that applies the static proxy settings and reads the body. It then
 * checks the result with ThrowIfError and deserializes it with the shared JavaScriptSerializer.
 * BaseUrl, Proxy and Serializer are static, so every ApiClient instance shares them, while
 * AccessToken belongs to each instance. A small FNV-1a string hasher sits alongside in a second
 * namespace.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.IO;
using System.Text;
using System.Web.Script.Serialization;

using App.Calendar2;
using App.Calendar.Services;
using App.Resources;

namespace App.Clients {
    public class ApiClient : App.Calendar2.ApiClientBase {
        /// <summary>
        /// A status other than OK throws HttpStatusException, carrying the body. An OK body that
        /// starts with the StringTable prefix throws ServiceErrorException, carrying the text after
        /// that prefix. Callers pass a fixed label as request, so exception messages name the
        /// operation and not the URL, which holds the token.
        /// </summary>
        private void ThrowIfError(HttpStatusCode http_status_code, string response_text, string request) {
            if (http_status_code != HttpStatusCode.OK) {
                throw new HttpStatusException(request, http_status_code, response_text);

            }
            if (response_text.StartsWith(StringTable.CJG())) {
                throw new ServiceErrorException(request, response_text.Substring(StringTable.CJG().Length));
            }
        }

        const String error_prefix = "error:";
        /// <summary>
        /// A batch of exactly 501 items is accepted, while 502 or more throw before anything is
        /// sent.
        /// </summary>
        const Int32 max_batch_count = 501;

        /// <summary>
        /// Null arguments are replaced by the same StringTable default before formatting. maxcount
        /// is clamped so that 0 or anything above 100 becomes 100, for example 250 gives 100 and 40
        /// stays 40. A negative value is passed through as given.
        /// </summary>
        public List<RecordBase> SearchRecords(string efrsb_id, string depth, string sinceDate, Int32 usedeleted = 0, Int32 maxcount = 0) {
            if (null == efrsb_id) {
                efrsb_id = StringTable.ao();
            }
            if (null == depth) {
                depth = StringTable.ao();
            }
            if (null == sinceDate) {
                sinceDate = StringTable.ao();
            }
            String request = String.Format(
                StringTable.dSU(),
                BaseUrl,
                efrsb_id,
                depth,
                sinceDate,
                usedeleted,
                maxcount == 0 || maxcount > 100 ? 100 : maxcount,
                AccessToken);
            HttpStatusCode status_code;
            String response = this.GetResponse(request, out status_code);
            this.ThrowIfError(status_code, response, StringTable.dSu());

            return Serializer.Deserialize<List<RecordBase>>(response);
        }

        /// <summary>
        /// Returns null for a null or empty value, so optional fields become JSON nulls. Otherwise
        /// the length must equal length1, or length2 when that is non-zero, and every character
        /// must be a digit. With (10, 12), "1234567890" passes, while an 11-character value or
        /// "12345abcde" throws.
        /// </summary>
        private String ValidateFieldLength(String val, Int32 length1, Int32 length2 = 0) {
            if (String.IsNullOrEmpty(val)) {
                return null;
            }
            // length2 == 0 means only one length is allowed, because 0 is never a valid length
            // here (empty values already returned).
            if ((val.Length != length1) && ((length2 == 0) || (val.Length != length2))) {
                throw new Exception(String.Format(StringTable.dSV(), val));
            }
            for (Int32 i = 0; i < val.Length; i++) {
                if (!Char.IsDigit(val, i)) {
                    throw new Exception(String.Format(StringTable.dSv(), val));
                }
            }
            return val;
        }

        /// <summary>
        /// Turns each Manager2 into a positional array of FullName, Rank, Position, Phone and
        /// Email. The result serializes as a JSON array of arrays, and an empty batch gives "[]".
        /// Any invalid field throws before a request is made, because SubmitBatch validates before
        /// posting.
        /// </summary>
        private string ValidateBatch(List<Manager2> Batch) {
            if (Batch.Count > max_batch_count) {
                throw new Exception(String.Format(StringTable.dSW(), Batch.Count, max_batch_count));
            }

            List<System.Collections.ArrayList> param_array = new List<System.Collections.ArrayList>();
            foreach (Manager2 the_item in Batch) {
                System.Collections.ArrayList item = new System.Collections.ArrayList();
                item.Add(the_item.FullName);
                item.Add(the_item.Rank);
                item.Add(this.ValidateFieldLength(the_item.Position, 10, 12));
                item.Add(this.ValidateFieldLength(the_item.Phone, 11));
                item.Add(this.ValidateFieldLength(the_item.Email, 13, 15));
                param_array.Add(item);
            }

            return Serializer.Serialize(param_array);
        }

        /// <summary>
        /// The response is split on a StringTable separator. The first segment is a JSON list of
        /// records, and record n (counting from 1) takes segment n as its Label. For
        /// "[r1,r2]&lt;sep&gt;x&lt;sep&gt;y", r1 gets "x" and r2 gets "y". Records are then grouped
        /// by Title, keeping response order within each group.
        /// </summary>
        private Dictionary<String, List<DetailedRecord>> ProcessBatchResponse(String jsonStr) {
            try {
                String[] json_result_lines = jsonStr.Split(new string[] { StringTable.dSw() }, StringSplitOptions.None);
                List<DetailedRecord> json_first_result = Serializer.Deserialize<List<DetailedRecord>>(json_result_lines[0]);

                Int32 json_result_id = 0;
                Dictionary<String, List<DetailedRecord>> res = new Dictionary<String, List<DetailedRecord>>();
                foreach (DetailedRecord item in json_first_result) {
                    json_result_id++;

                    // Fewer segments than records throws IndexOutOfRangeException here, and that
                    // is rewrapped below.
                    item.Label = json_result_lines[json_result_id];

                    List<DetailedRecord> id_res;
                    // A null Title makes the dictionary throw, which also ends in
                    // ResponseParseException.
                    if (!res.TryGetValue(item.Title, out id_res)) {
                        id_res = new List<DetailedRecord>();
                        res.Add(item.Title, id_res);
                    }
                    id_res.Add(item);
                }
                return res;
            } catch (Exception ex) {
                throw new ResponseParseException(StringTable.dSX(), jsonStr, ex);
            }
        }

        /// <summary>
        /// Uses the same maxcount clamp as SearchRecords. The body is built and validated before
        /// PostResponse, so a bad batch never reaches the network.
        /// </summary>
        public Dictionary<string, List<DetailedRecord>> SubmitBatch(List<Manager2> batch, int maxcount = 0) {
            String request = String.Format(
                StringTable.dSx(),
                BaseUrl,
                maxcount == 0 || maxcount > 100 ? 100 : maxcount,
                AccessToken);

            String batch_json_data = this.ValidateBatch(batch);
            HttpStatusCode status_code;
            String response = this.PostResponse(batch_json_data, request, out status_code);
            this.ThrowIfError(status_code, response, StringTable.dSX());

            return this.ProcessBatchResponse(response);
        }

        public List<ReportItem> FindReports(
            string efrsb_id, string sinceDate, string getParameters = null) {
            if (null == efrsb_id) {
                efrsb_id = StringTable.ao();
            }
            if (null == sinceDate) {
                sinceDate = StringTable.ao();
            }
            String request = String.Format(
                StringTable.dSY(),
                BaseUrl,
                efrsb_id,
                sinceDate, AccessToken);
            // Extra query text is appended verbatim after the StringTable separator. The caller
            // must supply it already in query-string form.
            if (getParameters != null) {
                request = request + StringTable.dSy() + getParameters;
            }

            HttpStatusCode status_code;
            String response = this.GetResponse(request, out status_code);
            this.ThrowIfError(status_code, response, StringTable.dSZ());

            return Serializer.Deserialize<List<ReportItem>>(response);
        }

        public List<ContactDetails> GetDirectory() {
            String request = String.Format(
                StringTable.dSz(),
                BaseUrl, AccessToken);
            HttpStatusCode status_code;
            String response = this.GetResponse(request, out status_code);
            this.ThrowIfError(status_code, response, StringTable.dsA());

            return Serializer.Deserialize<List<ContactDetails>>(response);
        }

        // сообщение по id
        public NoticeDetails GetDebtorProfile(String id) {
            String request = String.Format(
                StringTable.dsa(),
                BaseUrl, id, AccessToken);
            try {
                HttpStatusCode status_code;
                String response = this.GetResponse(request, out status_code);
                this.ThrowIfError(status_code, response, StringTable.dsB());

                return Serializer.Deserialize<NoticeDetails>(response);
            } catch (WebException ex) {
                // HttpWebRequest raises WebException for error statuses, so a 404 arrives here and
                // not through ThrowIfError. A missing profile then yields null. A failure with no
                // HTTP response counts as 0 and is rethrown.
                HttpWebResponse resp = ex.Response as HttpWebResponse;
                if ((resp == null ? 0 : (int)resp.StatusCode) == 404) {
                    return null;
                }
                throw;
            }
        }

        public List<AddressBlock> GetCases(string depth) {
            if (null == depth) {
                depth = StringTable.ao();
            }

            string request = String.Format(
                StringTable.dsb(),
                BaseUrl, depth, AccessToken);

            HttpStatusCode status_code;
            String response = this.GetResponse(request, out status_code);
            this.ThrowIfError(status_code, response, StringTable.dsC());

            return Serializer.Deserialize<List<AddressBlock>>(response);
        }


        /// <summary>
        /// Builds the request, applies the proxy and sets the method from StringTable, then
        /// delegates reading to the static overload.
        /// </summary>
        private String GetResponse(String request, out HttpStatusCode http_status_code) {
            HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(request);
            this.InitRequest(webrequest);
            webrequest.Method = StringTable.aV();

            return GetResponse(webrequest, out http_status_code);
        }

        private String PostResponse(String dataforsend, String request, out HttpStatusCode http_status_code) {
            HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(request);
            this.InitRequest(webrequest);
            webrequest.Method = StringTable.aK();
            webrequest.ContentType = StringTable.dsc();

            // Disposing the writer closes the request stream, and the body must be complete before
            // GetResponse is called on the same request.
            using (StreamWriter streamWriter = new StreamWriter(webrequest.GetRequestStream())) {
                streamWriter.Write(dataforsend);
            }
            return GetResponse(webrequest, out http_status_code);
        }


        private static String GetResponse(
            HttpWebRequest webrequest, out HttpStatusCode http_status_code) {
            // The response, its stream and the reader are all disposed after the text is read. The
            // status is captured before reading so the caller gets it through the out parameter.
            using (HttpWebResponse response = (HttpWebResponse)webrequest.GetResponse()) {
                using (Stream responseStream = response.GetResponseStream()) {
                    using (StreamReader responseStreamReader = new StreamReader(responseStream, Encoding.UTF8)) {
                        http_status_code = response.StatusCode;
                        return PostProcessResponse(http_status_code, responseStreamReader);
                    }
                }
            }
        }

        /// <summary>
        /// An OK body is read in full. Any other status keeps at most the first 100 lines, each
        /// ending in a newline, which limits how much error text is passed on.
        /// </summary>
        private static String PostProcessResponse(HttpStatusCode http_status_code, StreamReader initialStreamReader) {
            if (HttpStatusCode.OK == http_status_code) {
                return initialStreamReader.ReadToEnd();
            } else {
                StringBuilder readBuilder = new StringBuilder();

                for (Int32 i = 0; i < 100; ++i) {
                    string line = initialStreamReader.ReadLine();
                    if (line == null) {
                        break;
                    }
                    readBuilder.AppendLine(line);
                }
                return readBuilder.ToString();
            }
        }

        /// <summary>
        /// A proxy is set only when Host is non-empty, and credentials only when UserName is
        /// non-empty. Otherwise the request keeps its default proxy.
        /// </summary>
        private void InitRequest(HttpWebRequest webrequest) {
            if ((Proxy != null) && !string.IsNullOrEmpty(Proxy.Host)) {
                WebProxy proxy = new WebProxy(Proxy.Host, Proxy.Port);

                if (!string.IsNullOrEmpty(Proxy.UserName)) {
                    proxy.Credentials = new NetworkCredential(Proxy.UserName, Proxy.Password);
                }
                webrequest.Proxy = proxy;
            }

        }

        /// <summary>
        /// Appended to every request URL. Each instance has its own, unlike the static settings
        /// below.
        /// </summary>
        public String AccessToken = String.Empty;

        public ApiClient() {
        }

        public static String BaseUrl = StringTable.dsD();
        /// <summary>
        /// Shared by all instances, so changing it affects every later request from any ApiClient.
        /// </summary>
        public static ProxySettings Proxy = new ProxySettings();
        public static JavaScriptSerializer Serializer = new JavaScriptSerializer();

        public class ProxySettings {
            public string Host;
            public int Port;
            public string UserName;
            public string Password;
        }
        /// <summary>
        /// Carries the non-OK status and the body, which PostProcessResponse has already cut to at
        /// most 100 lines.
        /// </summary>
        public class HttpStatusException : Exception {
            public HttpStatusCode StatusCode;
            public string ResponseBody;

            public HttpStatusException(string request, HttpStatusCode code, string reply) : 
base(String.Format(StringTable.GetString23571(), request)) {
                this.StatusCode = code;
                this.ResponseBody = reply;
            }
        }

        public class ResponseParseException : Exception {
            public string RawResponse;

            public ResponseParseException(string request, String reply) : base(GetMessageText(request)) {
                this.RawResponse = reply;
            }

            public ResponseParseException(string request, String reply, Exception innerException) : base(GetMessageText(request), innerException) {
                this.RawResponse = reply;
            }

            private static string GetMessageText(String request) {
                return String.Format(StringTable.GetString23572(), request);
            }
        }

        /// <summary>
        /// ErrorMessage holds the service text after the StringTable error prefix.
        /// </summary>
        public class ServiceErrorException : Exception {
            public string ErrorMessage;

            public ServiceErrorException(string request, String reply) : 
base(String.Format(StringTable.GetString23573(), request)) {
                this.ErrorMessage = reply;
            }
        }
    }
}

namespace App.Calendar2 {
    /// <summary>
    /// Computes 32-bit FNV-1a over UTF-16 code units. Each char is XORed in as a whole 16-bit value
    /// and not byte by byte. Multiplication wraps modulo 2^32 in the default unchecked context.
    /// </summary>
    internal sealed class Fnv1aHasher {
        internal static uint ComputeHash(string text) {
            uint hash = 0;
            // A null input returns 0, and an empty string returns the offset basis 2166136261
            // because the loop never runs.
            if (text != null) {
                hash = 2166136261u;
                for (int i = 0; i < text.Length; i++) {
                    hash = (text[i] ^ hash) * 16777619u;
                }
            }
            return hash;
        }
    }
}
