using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

namespace OBVEVO.DataExchange.Tests
{
    /// <summary>
    /// A web reply that comes with an error status, read by the exchange's HTTPResponseReader (and its
    /// OBVEVO.CaseBook copy): the server's text is the exception's response body, the transport's its message.
    /// </summary>
    public class HttpResponseReaderTests
    {
        [Fact]
        public void Error_status_keeps_the_servers_text_as_the_response_body()
        {
            var error = Assert.Throws<OBVEVO.DataExchange.Exceptions.BadResponseException>(
                () => AnswerNotFound(request => HTTPResponseReader.ReadResponse(request, out _)));
            Assert.Equal(HttpStatusCode.NotFound, error.status);
            Assert.Equal("Процедура не найдена", error.responce_body.TrimEnd());
            Assert.DoesNotContain("Процедура не найдена", error.Message);
        }

        [Fact]
        public void CaseBook_error_status_keeps_the_servers_text_as_the_response_body()
        {
            var error = Assert.Throws<OBVEVO.CaseBook.Exceptions.BadResponseException>(
                () => AnswerNotFound(request => OBVEVO.CaseBook.HTTPResponseReader.ReadResponse(request, out _)));
            Assert.Equal(HttpStatusCode.NotFound, error.status);
            Assert.Equal("Процедура не найдена", error.responce_body.TrimEnd());
            Assert.DoesNotContain("Процедура не найдена", error.Message);
        }

        static void AnswerNotFound(Action<HttpWebRequest> read)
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
                read((HttpWebRequest)WebRequest.Create($"http://127.0.0.1:{port}/"));
            }
            finally
            {
                listener.Stop();
            }
        }
    }
}
