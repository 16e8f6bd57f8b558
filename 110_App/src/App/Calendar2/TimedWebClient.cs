/*
 * A WebClient that uses UTF-8 for string bodies and reconfigures each request it creates with a
 * fixed timeout in milliseconds, the given proxy, no keep-alive, HTTP/1.0 and no write buffering.
 */
using System;
using System.IO.Compression;
using System.Net;
using System.Text;

namespace App.Calendar2;

public class TimedWebClient : WebClient
{
    private readonly int timeout;
    private readonly IWebProxy proxy;

    public TimedWebClient(int lTimeout)
    {
        this.timeout = lTimeout;
        Encoding = Encoding.UTF8;
    }

    public TimedWebClient(int lTimeout, IWebProxy proxy)
    {
        this.timeout = lTimeout;
        this.proxy = proxy;
        Encoding = Encoding.UTF8;
    }

    protected override WebRequest GetWebRequest(Uri uri)
    {
        WebRequest w = base.GetWebRequest(uri);
        w.Timeout = this.timeout;
        // A null proxy, as the one-argument constructor leaves it, sends requests directly.
        w.Proxy = proxy;
        ((HttpWebRequest)w).KeepAlive = false;
        ((HttpWebRequest)w).ProtocolVersion = HttpVersion.Version10;
        ((HttpWebRequest)w).AllowWriteStreamBuffering = false;
        return w;
    }
}
