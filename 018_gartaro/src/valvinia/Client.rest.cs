/*
 * Turns raw HTTP results into typed replies from JSON services whose bodies carry an ok flag and a
 * message. Each HttpGet_ or HttpPost_ helper sends the request through the base Client. It then
 * passes the URL, status and body to BaseProcessResponse, which checks the status, deserializes
 * with JavaScriptSerializer and rejects replies whose ok is false. Failures surface as exceptions
 * passed through logged, so a caller gets a response object only on success. The JSON-posting
 * helpers serialize their argument and set ContentType on the client before using the text-posting
 * path.
 */
using System;
using System.Net;
using System.Web.Script.Serialization;

namespace gartaro.valvinia
{
    public abstract class RestClient : Client
    {
        public RestClient(String base_url = null) : base(base_url) { }

        /// <summary>
        /// Smallest reply shape; the generic helpers require T to extend it so the ok flag can
        /// always be checked after parsing.
        /// </summary>
        public class BaseResponse
        {
            public bool ok;
            public String message;
        }
        /// <summary>
        /// Keeps the parsed reply together with the URL, status and raw body, and uses the
        /// service's message as the exception message.
        /// </summary>
        public class Failed_to_execute : HttpResponseException
        {
            public BaseResponse response;
            public Failed_to_execute(BaseResponse response, String url, HttpStatusCode status, String response_body) : base(response.message, url, status, response_body)
            {
                this.response = response;
            }
        }
        public class Flag_ok_of_parsed_response_is_not_true_Exception : Failed_to_execute
        {
            public Flag_ok_of_parsed_response_is_not_true_Exception(BaseResponse response, String url, HttpStatusCode status, String response_body) : base(response, url, status, response_body) { }
        }

        /// <summary>
        /// The checks run in a fixed order. A non-200 status throws before any parsing. A body that
        /// fails to deserialize throws with the original exception kept as the inner one. A parsed
        /// reply with ok false throws with the reply attached. Only a 200 reply with ok true is
        /// returned.
        /// </summary>
        protected T BaseProcessResponse<T>(String url, HttpStatusCode status, String response_body) where T: BaseResponse
        {
            if (HttpStatusCode.OK != status) throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));

            JavaScriptSerializer serializer = new JavaScriptSerializer();

            T algo = null;

            try
            {
                algo = serializer.Deserialize<T>(response_body);
            }
            catch (Exception e)
            {
                throw logged(new Can_not_parse_response_Exception(url, status, response_body, e));
            }

            if(!algo.ok) throw logged(new Flag_ok_of_parsed_response_is_not_true_Exception(algo, url, status, response_body));

            return algo;
        }

        protected BaseResponse SimpleBaseProcessResponse(String url, HttpStatusCode status, String response_body)
        {
            return BaseProcessResponse<BaseResponse>(url, status, response_body);
        }

        protected BaseResponse HttpPost_SimpleBaseProcessResponse(string url, byte[] postBytes)
        {
            HttpStatusCode status;
            String response = HttpPost(url, postBytes, out status);
            return SimpleBaseProcessResponse(url, status, response);
        }
        protected BaseResponse HttpPost_text_SimpleBaseProcessResponse(String url, String data)
        {
            HttpStatusCode status;
            String response = HttpPost_text(url, data, out status);
            return SimpleBaseProcessResponse(url, status, response);
        }
        protected BaseResponse HttpPost_json_SimpleBaseProcessResponse(String url, Object obj_to_json)
        {
            // Sets the client's ContentType property before the object is serialized and posted as
            // text.
            ContentType = "application/json; utf-8";

            JavaScriptSerializer serializer = new JavaScriptSerializer();

            var data = serializer.Serialize(obj_to_json);

            return HttpPost_text_SimpleBaseProcessResponse(url, data);
        }

        /// <summary>
        /// The generic variants parse into a caller-chosen subtype of BaseResponse, so fields
        /// beyond ok and message are filled from the same body.
        /// </summary>
        protected T HttpGet_BaseProcessResponse<T>(String url) where T: BaseResponse
        {
            HttpStatusCode status;
            String response_body = HttpGet(url, out status);
            return BaseProcessResponse<T>(url, status, response_body);
        }
        protected T HttpPost_text_BaseProcessResponse<T>(String url, String data) where T: BaseResponse
        {
            HttpStatusCode status;
            String response_body = HttpPost_text(url, data, out status);
            return BaseProcessResponse<T>(url, status, response_body);
        }
        protected T HttpPost_obj_BaseProcessResponse<T>(String url, Object obj_to_json) where T : BaseResponse
        {
            ContentType = "application/json; utf-8";

            JavaScriptSerializer serializer = new JavaScriptSerializer();

            var data = serializer.Serialize(obj_to_json);
            
            return HttpPost_text_BaseProcessResponse<T>(url, data);
        }
    }
}
