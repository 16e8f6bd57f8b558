/*
 * Extends HttpClientBase for services whose JSON replies carry a Success flag and a Message. Each
 * helper sends its request through the base GET or POST methods, then hands the status and body to
 * ThrowIfNotOk<T>. That method checks the HTTP status, deserializes the body into an ApiResult
 * subtype and throws FailedResultException when Success is false, so any result that is returned
 * has Success set.
 */
using App.StringTables;
using System;
using System.Net;
using System.Web.Script.Serialization;
namespace App.Http
{
  public abstract class TypedApiClient : HttpClientBase
  {
    public TypedApiClient(string serverUrl = null)
      : base(serverUrl)
    {
    }

    /// <summary>
    /// Runs three checks in order. A non-OK status throws UnsuccessfulStatusException, a body that
    /// fails to parse throws ResponseParseException, and a parsed result with Success false throws
    /// FailedResultException carrying that result. A reply without a Success member keeps the
    /// field's default of false and so fails.
    /// </summary>
    protected T ThrowIfNotOk<T>(string url, HttpStatusCode statusCode, string response) where T : TypedApiClient.ApiResult
    {
      if (HttpStatusCode.OK != statusCode)
        throw this.LogException(new HttpClientBase.UnsuccessfulStatusException(url, statusCode, response));
      JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
      T result = default(T);
      try
      {
        result = scriptSerializer.Deserialize<T>(response);
      }
      catch (Exception ex)
      {
        throw this.LogException(new HttpClientBase.ResponseParseException(url, statusCode, response, ex));
      }
      if (!result.Success)
        throw this.LogException(new TypedApiClient.FailedResultException(result, url, statusCode, response));
      return result;
    }

    protected TypedApiClient.ApiResult ParseBaseResult(string url, HttpStatusCode statusCode, string response)
    {
      return this.ThrowIfNotOk<TypedApiClient.ApiResult>(url, statusCode, response);
    }

    /// <summary>
    /// These non-generic overloads sit beside the base class's generic ones and validate the reply
    /// into the plain ApiResult.
    /// </summary>
    protected TypedApiClient.ApiResult PostBytesAs(string url, byte[] data)
    {
      HttpStatusCode statusCode;
      string response = this.PostBytes(url, data, out statusCode);
      return this.ParseBaseResult(url, statusCode, response);
    }

    protected TypedApiClient.ApiResult PostStringAs(string url, string data)
    {
      HttpStatusCode statusCode;
      string response = this.PostString(url, data, out statusCode);
      return this.ParseBaseResult(url, statusCode, response);
    }

    protected TypedApiClient.ApiResult PostObjectAs(string url, object data)
    {
      // This overrides the content type for this one request only, and CreateRequest resets it
      // afterwards.
      this.ContentType = StringTable.CachedString18();
      JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
      string str = scriptSerializer.Serialize(data);
      return this.PostStringAs(url, str);
    }

    /// <summary>
    /// Performs a GET rather than only building a request, and returns the validated result.
    /// </summary>
    protected T CreateRequest<T>(string url) where T : TypedApiClient.ApiResult
    {
      HttpStatusCode statusCode;
      string response = this.ExecuteGet(url, out statusCode);
      return this.ThrowIfNotOk<T>(url, statusCode, response);
    }

    protected T PostStringTyped<T>(string url, string data) where T : TypedApiClient.ApiResult
    {
      HttpStatusCode statusCode;
      string response = this.PostString(url, data, out statusCode);
      return this.ThrowIfNotOk<T>(url, statusCode, response);
    }

    protected T PostObjectTyped<T>(string url, object data) where T : TypedApiClient.ApiResult
    {
      this.ContentType = StringTable.CachedString18();
      JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
      string str = scriptSerializer.Serialize(data);
      return this.PostStringTyped<T>(url, str);
    }

    /// <summary>
    /// JavaScriptSerializer fills these fields from JSON members with the same names. Subtypes add
    /// their own payload fields.
    /// </summary>
    public class ApiResult
    {
      public bool Success;
      public string Message;
    }

    public class ResultException : HttpClientBase.ApiRequestException
    {
      public TypedApiClient.ApiResult Result;

      /// <summary>
      /// The exception message is the server's Message text, which may be null.
      /// </summary>
      public ResultException(
        TypedApiClient.ApiResult result,
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(result.Message, url, statusCode, response)
      {
        this.Result = result;
      }
    }

    public class FailedResultException : TypedApiClient.ResultException
    {
      public FailedResultException(
        TypedApiClient.ApiResult result,
        string url,
        HttpStatusCode statusCode,
        string response)
        : base(result, url, statusCode, response)
      {
      }
    }
  }
}
