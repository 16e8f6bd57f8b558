/*
 * Adds a response check on top of HttpClientBase for services that answer with a Success flag and
 * an error message. Every request helper sends through the base GET or POST methods, then passes
 * the status and body to ParseChecked. ParseChecked fails in three ordered steps: a non-OK status,
 * a body that cannot be deserialized, then Success false. Each failure is logged through
 * LogException before it is thrown.
 */
using System;
using System.Web.Script.Serialization;
using App.Bridge;
using App.Resources;

namespace App.Browser
{
    public abstract class ValidatedClientBase : HttpClientBase
    {
        public ValidatedClientBase(String baseUrl = null) : base(baseUrl)
        { }

        /// <summary>
        /// T must derive from ApiResult so the Success flag can be read after deserialization.
        /// </summary>
        protected T ParseChecked<T>(String url, System.Net.HttpStatusCode statusCode, String body) where T : ApiResult
        {
            if (System.Net.HttpStatusCode.OK != statusCode)
                throw LogException(new HttpClientBase.UnsuccessfulResponseException(url, statusCode, body));
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // Keeps its default value only until the try assigns it; any deserialization error
            // leaves through the catch.
            T result = default(T);
            try
            {
                result = serializer.Deserialize<T>(body);
            }
            catch (Exception ex)
            {
                throw LogException(new HttpClientBase.DeserializationException(url, statusCode, body, ex));
            }
            // A well-formed body with Success false throws ResultFailureException, whose message
            // is the service's ErrorMessage.
            if (!result.Success)
                throw LogException(new ResultFailureException(result, url, statusCode, body));
            return result;
        }

        protected ApiResult ParseBase(String url, System.Net.HttpStatusCode statusCode, String body)
        {
            return ParseChecked<ApiResult>(url, statusCode, body);
        }

        protected ApiResult PostBytesBase(String url, Byte[] data)
        {
            System.Net.HttpStatusCode statusCode;
            String body = PostBytes(url, data, out statusCode);
            return ParseBase(url, statusCode, body);
        }

        protected ApiResult PostTextBase(String url, String text)
        {
            System.Net.HttpStatusCode statusCode;
            String body = PostText(url, text, out statusCode);
            return ParseBase(url, statusCode, body);
        }

        protected ApiResult PostJsonBase(String url, Object value)
        {
            // Must be set before posting: CreateRequest applies contentType to the next request
            // and then resets it, so it covers only this call.
            contentType = StringTable.bFB();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            String json = serializer.Serialize(value);
            return PostTextBase(url, json);
        }

        /// <summary>
        /// A plain GET followed by the same three checks as the POST helpers.
        /// </summary>
        protected T GetIgnoredNames<T>(String url) where T : ApiResult
        {
            System.Net.HttpStatusCode statusCode;
            String body = Get(url, out statusCode);
            return ParseChecked<T>(url, statusCode, body);
        }

        protected T PostTextChecked<T>(String url, String text) where T : ApiResult
        {
            System.Net.HttpStatusCode statusCode;
            String body = PostText(url, text, out statusCode);
            return ParseChecked<T>(url, statusCode, body);
        }

        protected T PostJsonChecked<T>(String url, Object value) where T : ApiResult
        {
            contentType = StringTable.bFB();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            String json = serializer.Serialize(value);
            return PostTextChecked<T>(url, json);
        }

        /// <summary>
        /// JavaScriptSerializer maps JSON members onto these public fields; a body without a
        /// Success member leaves it false.
        /// </summary>
        public class ApiResult
        {
            public Boolean Success;
            public String ErrorMessage;
        }

        public class ResultResponseException : HttpClientBase.HttpResponseException
        {
            public ApiResult Result;
            /// <summary>
            /// The exception message is taken from result.ErrorMessage, and the whole result stays
            /// reachable through Result.
            /// </summary>
            public ResultResponseException(ApiResult result, String requestUrl, System.Net.HttpStatusCode statusCode, String responseBody) : base(result.ErrorMessage, requestUrl, statusCode, responseBody)
            { Result = result; }
        }

        public class ResultFailureException : ResultResponseException
        {
            public ResultFailureException(ApiResult result, String requestUrl, System.Net.HttpStatusCode statusCode, String responseBody) : base(result, requestUrl, statusCode, responseBody)
            { }
        }
    }
}
