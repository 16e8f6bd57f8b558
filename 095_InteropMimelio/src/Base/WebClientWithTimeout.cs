/*
 * WebClient that gives every request it creates a timeout in milliseconds and an optional proxy,
 * and reads and writes strings as UTF-8.
 */
using System;
using System.Net;
using System.Text;

namespace Interop.Mimelio.Base
{
  public class WebClientWithTimeout : WebClient
  {
    private readonly int Timeout;
    private readonly IWebProxy WebProxy;

    public WebClientWithTimeout(int timeout)
    {
      this.Timeout = timeout;
      this.Encoding = Encoding.UTF8;
    }

    public WebClientWithTimeout(int timeout, IWebProxy proxy)
    {
      this.Timeout = timeout;
      this.WebProxy = proxy;
      this.Encoding = Encoding.UTF8;
    }

    /// <summary>
    /// The cast to HttpWebRequest limits this to http and https addresses. Each request goes out
    /// over HTTP/1.0 without keep-alive or write buffering, and Proxy is assigned even when null.
    /// </summary>
    protected override WebRequest GetWebRequest(Uri address)
    {
      WebRequest webRequest = base.GetWebRequest(address);
      webRequest.Timeout = this.Timeout;
      webRequest.Proxy = this.WebProxy;
      ((HttpWebRequest) webRequest).KeepAlive = false;
      ((HttpWebRequest) webRequest).ProtocolVersion = HttpVersion.Version10;
      ((HttpWebRequest) webRequest).AllowWriteStreamBuffering = false;
      return webRequest;
    }
  }
}
