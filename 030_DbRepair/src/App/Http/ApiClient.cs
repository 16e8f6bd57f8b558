/*
 * Sends one GET request whose query string is built from optional values, with an auth header
 * added when a token is set, on top of HttpClientBase's request pipeline. SendFormRequest stages
 * the header first, then ExecuteGet builds the request, which applies and clears that header, and
 * ThrowIfNotOk turns any status other than OK into a logged exception.
 */
using App.StringTables;
using log4net;
using System;
using System.Net;
using System.Text;
namespace App.Http
{
  public class ApiClient : HttpClientBase, IConnectionSettings
  {
    private static readonly ILog log = LogManager.GetLogger(typeof (ApiClient));
    /// <summary>
    /// When non-empty, this is sent as a request header. applyAuthHeader reads it only inside
    /// SendFormRequest, so set it before the call.
    /// </summary>
    public string AuthToken;

    /// <summary>
    /// HttpClientBase puts this text in its debug and error log lines to name this client.
    /// </summary>
    protected override string DescribeClient()
    {
      return StringTable.CachedString337();
    }

    public ApiClient(string baseUrl = null)
      : base(baseUrl)
    {
    }

    /// <summary>
    /// Builds the URL as BaseUrl, a fixed segment and id, then appends each remaining value with
    /// its own prefix only when it is non-empty. Values are URL-encoded. Throws
    /// if the status is not OK.
    /// </summary>
    public void SendFormRequest(string sid, string token, string serveraddr, string servername, string id, string language)
    {
      StringBuilder stringBuilder = new StringBuilder();
      // The id segment is appended even when id is null, since null is encoded as an empty value.
      stringBuilder.Append(this.BaseUrl).Append(StringTable.CachedString338()).Append(Uri.EscapeDataString(id ?? string.Empty));
      if (!string.IsNullOrEmpty(servername))
        stringBuilder.Append(StringTable.CachedString339()).Append(Uri.EscapeDataString(servername));
      if (!string.IsNullOrEmpty(serveraddr))
        stringBuilder.Append(StringTable.CachedString340()).Append(Uri.EscapeDataString(serveraddr));
      if (!string.IsNullOrEmpty(token))
        stringBuilder.Append(StringTable.CachedString341()).Append(Uri.EscapeDataString(token));
      if (!string.IsNullOrEmpty(sid))
        stringBuilder.Append(StringTable.CachedString342()).Append(Uri.EscapeDataString(sid));
      if (!string.IsNullOrEmpty(language))
        stringBuilder.Append(StringTable.CachedString343()).Append(Uri.EscapeDataString(language));
      string dataString = stringBuilder.ToString();
      // This must run before ExecuteGet, because CreateRequest consumes HeaderInitializer for this
      // request and then sets it to null.
      this.applyAuthHeader();
      HttpStatusCode httpStatusCode;
      string response = this.ExecuteGet(dataString, out httpStatusCode);
      this.ThrowIfNotOk(dataString, httpStatusCode, response);
    }

    private void applyAuthHeader()
    {
      // With an empty token nothing is staged, so the request goes out without the header.
      if (!string.IsNullOrEmpty(this.AuthToken))
        this.HeaderInitializer = webheadercollection => webheadercollection.Add(StringTable.CachedString344(), this.AuthToken);
    }
  }
}
