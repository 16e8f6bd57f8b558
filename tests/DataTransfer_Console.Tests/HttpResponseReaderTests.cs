using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using App.CreditorDemands;
using Xunit;

/// <summary>The console's reading of a web reply that comes with an error status (HttpResponseReader).</summary>
public class HttpResponseReaderTests
{
    [Fact]
    public void ErrorStatusKeepsTheServersTextAsTheResponseBody()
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
            var ctx = listener.GetContext();
            var body = Encoding.UTF8.GetBytes("Процедура не найдена");
            ctx.Response.StatusCode = 404;
            ctx.Response.OutputStream.Write(body, 0, body.Length);
            ctx.Response.Close();
        });
        try
        {
            var request = (HttpWebRequest)WebRequest.Create($"http://127.0.0.1:{port}/");

            var error = Assert.Throws<HttpStatusException>(() => request.GetResponseStr(out _));
            Assert.Equal(HttpStatusCode.NotFound, error.StatusCode);
            Assert.Equal("Процедура не найдена", error.ResponseBody.TrimEnd());
            Assert.DoesNotContain("Процедура не найдена", error.Message);
        }
        finally
        {
            listener.Stop();
        }
    }
}
