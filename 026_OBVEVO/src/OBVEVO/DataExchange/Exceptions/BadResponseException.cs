/*
 * Exception for a failed HTTP request that carries the status code and raw response body alongside
 * the message.
 */
using System;
using System.Net;

namespace OBVEVO.DataExchange.Exceptions
{
    public class BadResponseException : Exception
    {
        public HttpStatusCode status;
        /// <summary>
        /// response body
        /// </summary>
        public string responce_body;

        public BadResponseException(string text,
            HttpStatusCode statusCode,
            string responseBody)
            : base(text)
        {
            status = statusCode;
            responce_body = responseBody;
        }

        /// <summary>
        /// Same as the first constructor, but also keeps the causing exception as InnerException.
        /// </summary>
        public BadResponseException(string text, HttpStatusCode statusCode, string responseBody, Exception e)
            : base(text, e)
        {
            status = statusCode;
            responce_body = responseBody;
        }
    }
}
