using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using OBVEVO.Support;
using Xunit;

public class DiagnosticAPITests
{
    [Fact]
    public void Send_PostsTheDetailsAndTheCollectedFile()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        string url = "http://localhost:" + port + "/diagnostic/";
        string archive = Path.GetTempFileName();
        File.WriteAllText(archive, "archive-bytes");
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add(url);
            listener.Start();
            Task<string> received = Task.Run(() =>
            {
                HttpListenerContext context = listener.GetContext();
                string body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
                context.Response.Close();
                return body;
            });
            var info = new DiagnosticExtraInfo("Иванов И И", "AMA", "1.0") { Exception_Message = "boom", ContractNumber = "42" };
            info.Files.Add(archive);

            DiagnosticAPI.URLToUploadDiagnostic = url;
            DiagnosticAPI.Send(info);

            string posted = received.Result;
            Assert.Contains("name=\"User\"\r\n\r\nИванов И И", posted);
            Assert.Contains("name=\"Exception_Message\"\r\n\r\nboom", posted);
            Assert.Contains("filename=\"" + Path.GetFileName(archive) + "\"", posted);
            Assert.Contains("archive-bytes", posted);
        }
        File.Delete(archive);
    }
}
