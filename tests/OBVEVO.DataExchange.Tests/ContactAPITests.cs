using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using OBVEVO.Analytics.API;
using OBVEVO.Analytics.Serialization;
using Xunit;

namespace OBVEVO.DataExchange.Tests
{
    /// <summary>
    /// The Russian Post contact the post-receipt form creates (ContactAPI.GetPostContact), when the analytics
    /// server answers with its wrapped list.
    /// </summary>
    public class ContactAPITests
    {
        [Fact]
        public void A_wrapped_list_gives_the_post_contact_it_holds()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = listener.GetContext(); } catch (Exception) { return; }
                    var body = Encoding.UTF8.GetBytes("{\"status\":true,\"data\":{\"limit\":20,\"offset\":0,\"total\":1,\"items\":[" +
                        "{\"inn\":\"7724490000\",\"title\":\"АО \\\"Почта России\\\"\",\"city\":\"Москва\"}]}}");
                    ctx.Response.ContentType = "application/json; charset=utf-8";
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                    ctx.Response.Close();
                }
            });
            var appData = Environment.GetEnvironmentVariable("APPDATA");
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "EvvoTo", "AMA"));
            Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
            File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
                $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><ALinkAnalytics>http://127.0.0.1:{port}</ALinkAnalytics></Settings>");
            OBVEVO.Common.Settings.Instance.Reload();
            try
            {
                var contact = Assert.IsType<ContactMimelioSeparated>(Assert.Single(new ContactAPI().GetPostContact()));
                Assert.Equal("7724490000", contact.inn);
                Assert.Equal("Москва", contact.city);
            }
            finally
            {
                listener.Stop();
                Environment.SetEnvironmentVariable("APPDATA", appData);
                OBVEVO.Common.Settings.Instance.Reload();
            }
        }

        [Fact]
        public void A_refused_search_ends_empty_and_reports_the_error()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = listener.GetContext(); } catch (Exception) { return; }
                    var body = Encoding.UTF8.GetBytes("{\"status\":false,\"code\":401,\"message\":\"Unauthorized\"}");
                    ctx.Response.ContentType = "application/json; charset=utf-8";
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                    ctx.Response.Close();
                }
            });
            var appData = Environment.GetEnvironmentVariable("APPDATA");
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "EvvoTo", "AMA"));
            Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
            File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
                $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><ALinkAnalytics>http://127.0.0.1:{port}</ALinkAnalytics></Settings>");
            OBVEVO.Common.Settings.Instance.Reload();
            try
            {
                var api = new ContactAPI();
                int errors = 0;
                api.OnError += (sender, args) => errors++;
                Assert.Empty(api.SearchContragents("7724490000", new SearchOptions()));
                Assert.Equal(1, errors);
            }
            finally
            {
                listener.Stop();
                Environment.SetEnvironmentVariable("APPDATA", appData);
                OBVEVO.Common.Settings.Instance.Reload();
            }
        }
    }
}
