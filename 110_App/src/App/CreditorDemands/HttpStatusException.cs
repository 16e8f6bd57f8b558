/*
 * An exception that keeps the HTTP status code and the raw response body as public fields
 * alongside the message. The two constructors differ only in whether an inner exception is
 * chained.
 */
using System;
using System.Net;

namespace App.CreditorDemands
{
    public class HttpStatusException : Exception
    {
        public HttpStatusCode StatusCode;

        public string ResponseBody;

        public HttpStatusException(string message, HttpStatusCode statusCode, string responseBody)
            : base(message)
        {
            StatusCode = statusCode;
            ResponseBody = responseBody;
        }

        public HttpStatusException(string message, HttpStatusCode statusCode, string responseBody, Exception innerException)
            : base(message, innerException)
        {
            StatusCode = statusCode;
            ResponseBody = responseBody;
        }
    }
}
