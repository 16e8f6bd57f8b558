/*
 * Turns failed HTTP responses into exceptions. BadResponseException keeps the status code and the
 * response body. GoogleCalendarAPIException wraps one as its inner exception and also exposes it
 * as a typed property, so callers can read the code and text without casting.
 */
using System;
using System.Net;

namespace OBVEVO.Analytics.GoogleCalendarAPI
{
    public class BadResponseException : Exception
    {
        public HttpStatusCode Code { get; set; }
        public string ResponseText { get; set; }

        /// <summary>
        /// Passes a null message and a null inner exception, so Message falls back to the default
        /// text supplied by Exception.
        /// </summary>
        public BadResponseException(HttpStatusCode statusCode, string responseText) :
            this(null, null, statusCode, responseText) { }

        public BadResponseException(string message, HttpStatusCode statusCode, string responseText) :
            this(message, null, statusCode, responseText) { }
        
        public BadResponseException(string message, Exception ex, HttpStatusCode statusCode, string responseText) :
            base(message, ex)
        {
            Code = statusCode;
            ResponseText = responseText;
        }
    }

    public class GoogleCalendarAPIException : Exception
    {
        public BadResponseException InnerResponseException { get; private set; }

        public GoogleCalendarAPIException(string message, BadResponseException ex) :
            base(message, ex)
        {
            InnerResponseException = ex;
        }
    }
}
