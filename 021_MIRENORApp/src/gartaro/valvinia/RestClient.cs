/*
 * Extends the HTTP base client for services whose JSON replies carry an ok flag and a message.
 * BaseProcessResponse checks a reply in three steps: HTTP status 200, then JavaScriptSerializer
 * parsing, then the ok flag. The helper methods pair a GET or POST from the base class with that
 * check. Each failed step throws its own exception type after logging, and a false ok flag throws
 * an exception that holds the parsed reply.
 */
using System;
using System.Net;
using System.Web.Script.Serialization;
using Newtonsoft.Json;

namespace gartaro.valvinia
{
    public abstract class RestClient : Client
    {
        public RestClient(string base_url = null) : base(base_url)
        {

        }

        /// <summary>
        /// Reply envelope; derived reply types add their own fields and must keep ok and message so
        /// that BaseProcessResponse can read them.
        /// </summary>
        public class BaseResponse
        {
            public bool ok;
            public string message;
        }

        /// <summary>
        /// The service's message becomes the exception text, so a reply with ok false and message
        /// "not found" throws with the message "not found".
        /// </summary>
        public class Failed_to_execute : Client.HttpResponseException
        {
            public BaseResponse response;

            public Failed_to_execute(BaseResponse response, string url, System.Net.HttpStatusCode status, string response_body)
                : base(response.message, url, status, response_body)
            {
                this.response = response;
            }
        }

        public class Flag_ok_of_parsed_response_is_not_true_Exception : Failed_to_execute
        {
            public Flag_ok_of_parsed_response_is_not_true_Exception(BaseResponse response, string url, System.Net.HttpStatusCode status, string response_body) 
                : base(response, url, status, response_body)
            {
            }
        }

        /// <summary>
        /// Example: status 200 with body {"ok":false,"message":"x"} parses and then throws
        /// Flag_ok_of_parsed_response_is_not_true_Exception with message x, and status 204 throws
        /// before parsing. A reply without an ok field parses as false and also throws.
        /// </summary>
        protected T BaseProcessResponse<T>(string url, System.Net.HttpStatusCode status, string response_body) where T : BaseResponse
        {
            if (HttpStatusCode.OK != status)
            {
                throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
            }

            var ser = new JavaScriptSerializer();
            T response = null;
            try
            {
                response = ser.Deserialize<T>(response_body);
            }
            catch (System.Exception ex)
            {
                throw logged(new Can_not_parse_response_Exception(url, status, response_body, ex));
            }

            if (!response.ok)
            {
                throw logged(new Flag_ok_of_parsed_response_is_not_true_Exception(response, url, status, response_body));
            }

            return response;
        }

        protected BaseResponse SimpleBaseProcessResponse(string url, System.Net.HttpStatusCode status, string response_body)
        {
            return BaseProcessResponse<BaseResponse>(url, status, response_body);
        }

        protected BaseResponse HttpPost_SimpleBaseProcessResponse(string url, byte[] postBytes)
        {
            var response_body = HttpPost(url, postBytes, out var status);
            return SimpleBaseProcessResponse(url, status, response_body);
        }

        protected BaseResponse HttpPost_text_SimpleBaseProcessResponse(string url, string data)
        {
            var response_body = HttpPost_text(url, data, out var status);
            return SimpleBaseProcessResponse(url, status, response_body);
        }

        /// <summary>
        /// The JSON content type is set before the POST so that the next request created picks it
        /// up; the text helper then encodes the JSON as UTF-8.
        /// </summary>
        protected BaseResponse HttpPost_json_SimpleBaseProcessResponse(string url, object obj_to_json)
        {
            ContentType = "application/json; utf-8";
            var ser = new JavaScriptSerializer();
            var json = ser.Serialize(obj_to_json);
            return HttpPost_text_SimpleBaseProcessResponse(url, json);
        }

        protected T HttpGet_BaseProcessResponse<T>(string url) where T : BaseResponse
        {
            var response_body = HttpGet(url, out var status);
            return BaseProcessResponse<T>(url, status, response_body);
        }

        protected T HttpPost_text_BaseProcessResponse<T>(string url, string data) where T : BaseResponse
        {
            var response_body = HttpPost_text(url, data, out var status);
            return BaseProcessResponse<T>(url, status, response_body);
        }

        /// <summary>
        /// Typed counterpart of HttpPost_json_SimpleBaseProcessResponse that returns the parsed
        /// reply as T.
        /// </summary>
        protected T HttpPost_obj_BaseProcessResponse<T>(string url, object obj_to_json) where T : BaseResponse
        {
            ContentType = "application/json; utf-8";
            var ser = new JavaScriptSerializer();
            var json = ser.Serialize(obj_to_json);
            return HttpPost_text_BaseProcessResponse<T>(url, json);
        }

    }
}
