/*
 * An exception that carries an HTTP status code and a response text besides the message and inner
 * exception; both values stay settable after construction.
 */
using System;

namespace App.Calendar2;

using System.Net;

public class HttpStatusException : Exception
{
    private HttpStatusCode statusCode;
    private string errorDetail;

    public HttpStatusCode StatusCode
    {
        get => statusCode;
        set => statusCode = value;
    }

    public string ErrorDetail
    {
        get => errorDetail;
        set => errorDetail = value;
    }

    /// <summary>
    /// A null message makes Exception fall back to its default text.
    /// </summary>
    public HttpStatusException(HttpStatusCode ExceptionStatusCode, string ResponseData) : this((string)null, (Exception)null, ExceptionStatusCode,
        ResponseData)
    {
    }

    public HttpStatusException(string message, HttpStatusCode ExceptionStatusCode, string ResponseData) : this(message, null, ExceptionStatusCode,
        ResponseData)
    {
    }

    /// <summary>
    /// The other two constructors chain here, so the status and the detail are assigned in one
    /// place.
    /// </summary>
    public HttpStatusException(string message, Exception innerException, HttpStatusCode ExceptionStatusCode, string ResponseData) : base(message,
        innerException)
    {
        StatusCode = ExceptionStatusCode;
        this.ErrorDetail = ResponseData;
    }
}
