// Stand-in for the vendor's web services (the address service of the analytics server and the
// like), which cannot be reached from here. It listens on this machine only, on a free port, and
// answers each request from what the request carries; it keeps no recorded answers.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Newtonsoft.Json;

namespace VendorServices
{
    /// <summary>The local HTTP server: BaseUrl is what a setting or a caller points the client at.</summary>
    public sealed class Server : IDisposable
    {
        readonly HttpListener m_listener = new HttpListener();
        readonly Thread m_thread;

        /// <summary>Requests served so far, as "METHOD path?query", for a caller that checks what was asked.</summary>
        public readonly List<string> Requests = new List<string>();

        public string BaseUrl { get; }

        /// <summary>Listens on the given port, or on a free one when it is 0.</summary>
        public Server(int port = 0)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            BaseUrl = "http://localhost:" + port;
            m_listener.Prefixes.Add(BaseUrl + "/");
            m_listener.Start();
            m_thread = new Thread(Serve) { IsBackground = true, Name = "VendorServices" };
            m_thread.Start();
        }

        void Serve()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = m_listener.GetContext(); }
                catch (Exception) { return; }
                try { Answer(context); }
                catch (Exception e) { Write(context.Response, 500, "text/plain", e.Message); }
            }
        }

        void Answer(HttpListenerContext context)
        {
            var request = context.Request;
            var path = request.Url.AbsolutePath.TrimEnd('/');
            // the query is read as UTF-8 whatever the client escaped it with; not by System.Web,
            // which under Mono swaps the host process's settings for web ones
            var query = new NameValueCollection();
            foreach (var pair in request.Url.Query.TrimStart('?').Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var parts = pair.Split(new[] { '=' }, 2);
                query.Add(WebUtility.UrlDecode(parts[0]), parts.Length > 1 ? WebUtility.UrlDecode(parts[1]) : "");
            }
            lock (Requests) Requests.Add(request.HttpMethod + " " + path + request.Url.Query);

            switch (path)
            {
                case "/address/suggest":
                    var found = Addresses.Parse(query["search"]);
                    Write(context.Response, 200, "application/json", JsonConvert.SerializeObject(found == null ? new object[0] : new[] { found }));
                    return;
            }
            if (path.StartsWith("/create/"))
            {
                // The control-person register: the stand-in holds no organizations, so none is found.
                Write(context.Response, 404, "application/json", JsonConvert.SerializeObject(new { statusid = 3, error = "Организация не найдена" }));
                return;
            }
            if (path.StartsWith("/status/"))
            {
                // It holds no tasks either, so each task asked about has ended with an error.
                Write(context.Response, 200, "application/json", JsonConvert.SerializeObject(new { statusid = 3, error = "Задача не найдена" }));
                return;
            }
            Write(context.Response, 404, "text/plain", "no such method: " + path);
        }

        static void Write(HttpListenerResponse response, int status, string contentType, string body)
        {
            var bytes = Encoding.UTF8.GetBytes(body);
            response.StatusCode = status;
            response.ContentType = contentType + "; charset=utf-8";
            response.ContentLength64 = bytes.Length;
            using (var output = response.OutputStream) output.Write(bytes, 0, bytes.Length);
        }

        public void Dispose()
        {
            m_listener.Close();
        }
    }
}
