using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using OBVEVO.Analytics.GoogleCalendarAPI;
using Xunit;

namespace OBVEVO.DataExchange.Tests
{
    /// <summary>
    /// 039's calendar client, against a local server that gives one fixed answer.
    /// </summary>
    public class AnalyticsClientTests
    {
        static HttpListener Serve(string answer, out string address)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            address = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add(address + "/");
            listener.Start();
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = listener.GetContext(); } catch (Exception) { return; }
                    var body = Encoding.UTF8.GetBytes(answer);
                    ctx.Response.ContentType = "application/json; charset=utf-8";
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                    ctx.Response.Close();
                }
            });
            return listener;
        }

        [Fact]
        public void An_all_day_event_found_by_its_uid_keeps_its_last_day()
        {
            string address;
            var listener = Serve("{\"items\":[{\"iCalUID\":\"u1\",\"creator\":{\"self\":true}," +
                "\"start\":{\"date\":\"2024-03-05\"},\"end\":{\"date\":\"2024-03-08\"}}]}", out address);
            var appData = Environment.GetEnvironmentVariable("APPDATA");
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "EvvoTo", "AMA"));
            Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
            File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
                $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><GoogleCalendarLink>{address}</GoogleCalendarLink></Settings>");
            OBVEVO.Common.Settings.Instance.Reload();
            try
            {
                // Sign-in goes to Google only, so the client gets a fresh token as a sign-in would leave it.
                var client = new GoogleCalendarClient(Guid.NewGuid());
                var auth = typeof(GoogleCalendarClient).GetField("_auth", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(client);
                var token = Activator.CreateInstance(typeof(GoogleCalendarClient).Assembly.GetType("Core.Errors.AccessToken"), true);
                token.GetType().GetProperty("access_token").SetValue(token, "t");
                token.GetType().GetProperty("expires_in").SetValue(token, 3600);
                token.GetType().GetProperty("created").SetValue(token, DateTime.Now);
                auth.GetType().GetField("accessToken", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(auth, token);

                var found = client.GetEventByICalUID("primary", "u1");
                Assert.Equal("2024-03-07", found.end.date);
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
