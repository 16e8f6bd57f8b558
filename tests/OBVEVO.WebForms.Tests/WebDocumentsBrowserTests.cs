using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using OBVEVO.WebForms;
using Xunit;

/// <summary>The documents' page sends its request data through the window to a server and gets the reply.</summary>
public class WebDocumentsBrowserTests
{
    [Fact]
    public void ThePagesRequestDataIsPostedAndTheReplyReturned()
    {
        var port = new TcpListener(IPAddress.Loopback, 0);
        port.Start();
        string url = $"http://127.0.0.1:{((IPEndPoint)port.LocalEndpoint).Port}/documents/";
        port.Stop();
        using (var server = new HttpListener { Prefixes = { url } })
        using (var browser = new WebDocumentsBrowser(Guid.NewGuid().ToString()))
        {
            server.Start();
            var reply = Task.Run(() =>
            {
                var context = server.GetContext();
                string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                using (var writer = new StreamWriter(context.Response.OutputStream))
                    writer.Write(context.Request.HttpMethod + " " + body);
            });

            Assert.Equal("POST id=7&name=Акт", browser.GetResponse(url, "id=7&name=Акт"));
            reply.Wait();
        }
    }
}
