/*
 * Exception that carries the HTTP status code and response text of a failed request, alongside the
 * usual message and inner exception.
 */
using System;
using System.Net;

namespace Interop.Mimelio.Base
{
  public class BadResponseException : Exception
  {
    /// <summary>
    /// Passes a null message and no inner exception, so the base Exception supplies its default
    /// message.
    /// </summary>
    public BadResponseException(HttpStatusCode statusCode, string responseText)
      : this(null, null, statusCode, responseText)
    {
    }

    public BadResponseException(string message, HttpStatusCode statusCode, string responseText)
      : this(message, null, statusCode, responseText)
    {
    }

    public BadResponseException(string message, Exception ex, HttpStatusCode statusCode, string responseText)
      : base(message, ex)
    {
      this.Code = statusCode;
      this.ResponseText = responseText;
    }

    public HttpStatusCode Code { get; set; }

    public string ResponseText { get; set; }
  }
}
