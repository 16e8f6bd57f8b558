/*
 * Provides a base for HTTP callers that share a growing pool of reusable web clients and report
 * failures through a multicast error handler. DownloadString and UploadString each borrow a client
 * through GetClient, which marks it busy under a lock on the pool, and each releases it in
 * finally, so a client serves one request at a time. On failure they raise the registered
 * handlers, log a description built by DescribeWebException (which reads the body through
 * ReadResponseContent), and rethrow as OAuthException carrying the URL. Handlers are added and
 * removed without locks, through compare-and-swap loops.
 */
using GARTARO.ActionLog;
using AmaCore;
using App.Resources;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace Api
{
    public abstract class WebClientBase
    {
        // Fields
        private WebClientBase.WebErrorHandler errorHandler;

        // Error handlers
        public virtual void AddErrorHandler(WebClientBase.WebErrorHandler handler)
        {
            // Lock-free update: snapshot the list, build a new combined delegate, and install it
            // only if the field still holds the snapshot. If another thread changed it meanwhile,
            // CompareExchange returns that newer value and the loop retries from it, so no
            // concurrent add is lost.
            WebClientBase.WebErrorHandler current = this.errorHandler;
            WebClientBase.WebErrorHandler previous;
            do
            {
                previous = current;
                WebClientBase.WebErrorHandler combined = (WebClientBase.WebErrorHandler)Delegate.Combine(previous, handler);
                current = Interlocked.CompareExchange<WebClientBase.WebErrorHandler>(ref this.errorHandler, combined, previous);
            }
            while (current != previous);
        }

        public virtual void RemoveErrorHandler(WebClientBase.WebErrorHandler handler)
        {
            WebClientBase.WebErrorHandler current = this.errorHandler;
            WebClientBase.WebErrorHandler previous;
            do
            {
                previous = current;
                // Delegate.Remove returns the list unchanged when the handler is absent, and null
                // when the last handler goes. A null field makes the callers' null checks skip
                // raising.
                WebClientBase.WebErrorHandler remaining = (WebClientBase.WebErrorHandler)Delegate.Remove(previous, handler);
                current = Interlocked.CompareExchange<WebClientBase.WebErrorHandler>(ref this.errorHandler, remaining, previous);
            }
            while (current != previous);
        }

        // Delegates
        public delegate void WebErrorHandler(WebClientBase sender, ErrorEventArgs2 e);

        // Clients
        protected virtual ConfigurableWebClient CreateClient()
        {
            this.log.Debug(StringTable.Cx());
            // Every client decodes as UTF-8, and Proxy is set from configuration only when the
            // system-proxy setting is on; otherwise it keeps the client default.
            ConfigurableWebClient webClient = new ConfigurableWebClient();
            webClient.Encoding = Encoding.UTF8;
            if (AppConfig.k().UseSystemProxy)
            {
                webClient.Proxy = AppConfig.k().Proxy;
            }
            return webClient;
        }

        /// <summary>
        /// Returns the first idle client, or creates and keeps a new one when all are busy, so the
        /// pool only grows. The list is locked and the chosen client is marked in use before the
        /// lock is released, so two threads never pick the same client.
        /// </summary>
        protected virtual ConfigurableWebClient GetClient()
        {
            this.log.DebugFormat(StringTable.CY(), this.clients.Count);
            lock (this.clients)
            {
                ConfigurableWebClient candidateWebClient = this.clients.FirstOrDefault(web => !web.InUse());
                if (this.clients.Count == 0 || candidateWebClient == null)
                {
                    // Created while the lock is held, so the pool grows by one only when every
                    // existing client is busy; e.g. with three busy clients, the fourth caller
                    // adds a fourth client.
                    ConfigurableWebClient client = this.CreateClient();
                    client.SetInUse(true);
                    this.clients.Add(client);
                    return client;
                }
                candidateWebClient.SetInUse(true);
                return candidateWebClient;
            }
        }

        // Protected fields
        protected IList<ConfigurableWebClient> clients = new List<ConfigurableWebClient>();

        // Private fields
        private ILog log = LogManager.GetLogger(typeof(WebClientBase));

        // Methods
        protected WebClientBase() { }

        // Public methods
        public virtual string DownloadString(string url)
        {
            this.log.DebugFormat(StringTable.Cy(), url);
            ConfigurableWebClient client = null;
            try
            {
                // GetClient has already marked the client busy. The finally block releases it
                // whether the download succeeds or throws, so a failed request never leaves a
                // pooled client marked busy.
                client = this.GetClient();
                client.SetInUse(true);
                // The indexer replaces the header on a reused client instead of appending it.
                client.Headers[StringTable.CZ()] = StringTable.Cz();
                return client.DownloadString(url);
            }
            catch (WebException exceptionsnatch)
            {
                // Handlers run first, then the failure is logged with its description, and the
                // exception is wrapped in OAuthException with the URL, so callers see one
                // exception type for any failure.
                if (this.errorHandler != null) { this.errorHandler(this, new ErrorEventArgs2(exceptionsnatch)); }
                this.log.ErrorFormat(StringTable.cA(), this.DescribeWebException(exceptionsnatch));
                this.log.Debug(exceptionsnatch);
                throw new OAuthException(exceptionsnatch, url);
            }
            catch (Exception ex)
            {
                // Non-web failures get no description, only a debug log of the exception, before
                // the same wrapping.
                if (this.errorHandler != null) { this.errorHandler(this, new ErrorEventArgs2(ex)); }
                this.log.Debug(ex);
                throw new OAuthException(ex, url);
            }
            finally
            {
                if (client != null)
                    client.SetInUse(false);
            }
        }

        /// <summary>
        /// The encoding named by the response's character set is looked up first. An unknown or
        /// missing name throws ArgumentException, which includes ArgumentNullException, and gives
        /// an empty string instead of a failure.
        /// </summary>
        private string ReadResponseContent(HttpWebResponse response)
        {
            System.Text.Encoding charset = null;
            try
            {
                charset = System.Text.Encoding.GetEncoding(response.CharacterSet);
            }
            catch (ArgumentException) { return string.Empty; }
            try
            {
                Stream responseStream = response.GetResponseStream();
                // Only a readable, seekable stream is consumed, because the position is rewound to
                // 0 afterwards so the body can be read again; any other stream gives an empty
                // string.
                if (responseStream.CanRead && responseStream.CanSeek && charset != null)
                {
                    int bufferLength = 1024;
                    byte[] byteBuffer = new byte[bufferLength];
                    int bytesRead = 0;

                    StringBuilder builder = new StringBuilder();
                    System.Text.UTF8Encoding destEncoding = new System.Text.UTF8Encoding(false);
                    // Reads 1024 bytes at a time; e.g. a 2500-byte body takes reads of 1024, 1024
                    // and 452 bytes before Read returns 0. Chunks already in UTF-8 are decoded
                    // directly, and others are converted to UTF-8 bytes first.
                    while ((bytesRead = responseStream.Read(byteBuffer, 0, bufferLength)) > 0)
                    {
                        if (charset.CodePage == destEncoding.CodePage)
                        {
                            builder.Append(destEncoding.GetString(byteBuffer, 0, bytesRead));
                        }
                        else
                        {
                            byte[] convertedBytes = System.Text.Encoding.Convert(charset, destEncoding, byteBuffer, 0, bytesRead);
                            builder.Append(destEncoding.GetString(convertedBytes));
                        }
                    }
                    responseStream.Position = 0;
                    return builder.ToString();
                }
                return string.Empty;
            }
            catch (ObjectDisposedException) { return string.Empty; }
        }

        public string DescribeWebException(WebException exception)
        {
            return this.DescribeWebException(exception, string.Empty);
        }

        /// <summary>
        /// Builds one description from the response URL, the request data when given, and for HTTP
        /// responses the status plus the body. Without any response, a fixed text is returned. The
        /// one-argument overload forwards empty data, which leaves the data part out.
        /// </summary>
        public string DescribeWebException(WebException exception, string data = "")
        {
            if (exception.Response != null)
            {
                string responseUrl = exception.Response.ResponseUri.ToString();
                // Zero marks "no HTTP status". Non-HTTP responses keep it, and the status and body
                // parts are then skipped.
                HttpStatusCode statusCode = 0;
                string webResponseContent = null;
                if (exception.Response is HttpWebResponse)
                {
                    HttpWebResponse HTTPWebResponse = (HttpWebResponse)exception.Response;
                    statusCode = HTTPWebResponse.StatusCode;
                    if (!HTTPWebResponse.ContentType.Contains(StringTable.Bk()))
                    { webResponseContent = this.ReadResponseContent(HTTPWebResponse); }
                }
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat(StringTable.ca(), responseUrl);
                if (!string.IsNullOrEmpty(data))
                { sb.AppendFormat(StringTable.cB(), data); }
                if (statusCode != 0)
                {
                    // The status is written both ways; e.g. 404 is formatted as the number 404 and
                    // the name NotFound.
                    sb.AppendFormat(StringTable.Bl(), (int)statusCode, statusCode);
                    if (!string.IsNullOrEmpty(webResponseContent))
                    { sb.AppendFormat(StringTable.BM(), webResponseContent); }
                }
                return sb.ToString();
            }
            return StringTable.Bm();
        }

        public virtual string UploadString(string url, string data)
        {
            this.log.DebugFormat(StringTable.cb(), url);
            ConfigurableWebClient client = null;
            try
            {
                client = this.GetClient();
                client.SetInUse(true);
                // The content type applies to this post only. Finally clears it so that a reused
                // client does not carry it into a later DownloadString, which sets only its own
                // header.
                client.Headers[HttpRequestHeader.ContentType] = StringTable.Z();
                return client.UploadString(url, StringTable.aK(), data);
            }
            catch (WebException exceptionsnatch)
            {
                if (this.errorHandler != null) { this.errorHandler(this, new ErrorEventArgs2(exceptionsnatch)); }
                // Unlike DownloadString, the logged description includes the posted data.
                this.log.ErrorFormat(StringTable.cA(), this.DescribeWebException(exceptionsnatch, data));
                this.log.Debug(exceptionsnatch);
                throw new OAuthException(exceptionsnatch, url);
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null) { this.errorHandler(this, new ErrorEventArgs2(ex)); }
                this.log.Debug(ex);
                throw new OAuthException(ex, url);
            }
            finally
            {
                if (client != null)
                {
                    client.Headers[HttpRequestHeader.ContentType] = string.Empty;
                    client.SetInUse(false);
                }
            }
        }
    }
}
