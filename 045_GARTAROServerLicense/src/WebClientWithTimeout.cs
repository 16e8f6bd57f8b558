/*
 * WebClient subclass that sets every request it creates to time out after
 * Settings.TimeoutConnectionForLicense milliseconds. Each request uses HTTP 1.0 without keep-alive
 * and does not buffer the write stream.
 */
using System;
using System.Net;
using OBVEVO.Common;

namespace GARTARO.ServerLicense
{
    /// <summary>
    /// Установка интервала ожидания для подключения к серверу
    /// </summary>
    public class WebClientWithTimeout : WebClient
    {
        protected override WebRequest GetWebRequest(Uri address)
        {
            var result = base.GetWebRequest(address);
            // The casts below assume an HttpWebRequest, so any other URI scheme throws
            // InvalidCastException.
            result.Timeout = Settings.Instance.TimeoutConnectionForLicense;
            ((HttpWebRequest)result).KeepAlive = false;
            ((HttpWebRequest)result).ProtocolVersion = HttpVersion.Version10;
            ((HttpWebRequest)result).AllowWriteStreamBuffering = false;

            return result;
        }
    }
}
