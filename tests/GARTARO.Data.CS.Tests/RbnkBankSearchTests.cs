using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GARTARO.Data.CS.MajorBank.BO;
using Xunit;

/// <summary>
/// The bank request's bank search (132 PacketRequestBridge, 140 RequestBankForm → MajorBankBO.FindBankByQuery) asks the
/// bank directory service (rbnk); a local HTTP server at the RbnkLink setting stands for it.
/// </summary>
public class RbnkBankSearchTests : IClassFixture<SchemaDatabase>, IDisposable
{
    readonly SchemaDatabase _db;
    readonly string _appData = Environment.GetEnvironmentVariable("APPDATA");

    public RbnkBankSearchTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_bank_search_offers_the_directory_s_banks_and_branches_with_their_requisites()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start(); int port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Task.Run(() =>
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); } catch (Exception) { return; }
                var action = ctx.Request.QueryString["action"];
                var body = Encoding.UTF8.GetBytes(action == "select.banks" ?
                    "{\"results\":[{\"Наименование\":\"ПАО Банк\",\"БИК\":\"044525225\",\"Корреспондентский_счет\":\"30101810400000000225\"," +
                    "\"Адрес\":\"117312, Москва, ул. Вавилова, 19\",\"ИНН\":\"7707083893\",\"ОГРН\":\"1027700132195\",\"Руководитель\":\"Иванов И. И.\"}]}" :
                    action == "select.filials" ? "{\"results\":[{\"Наименование\":\"Тверское отделение ПАО Банк\",\"БИК\":\"042809679\",\"КПП\":\"695002001\"}]}" :
                    "{\"results\":[]}");
                ctx.Response.ContentType = "application/json; charset=utf-8";
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
        });
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name, "EvvoTo", "AMA"));
        Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
        File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
            $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><RbnkLink>http://127.0.0.1:{port}</RbnkLink></Settings>");
        OBVEVO.Common.Settings.Instance.Reload();
        try
        {
            using (var conn = _db.Open())
            {
                var found = new MajorBankBO(conn).FindBankByQuery("Банк", true).ToList();

                Assert.Equal(new[] { "ПАО Банк", "Тверское отделение ПАО Банк" }, found.Select(b => b.FullName));
                Assert.Equal(new[] { "044525225", "042809679" }, found.Select(b => b.BIK));
                Assert.Equal("7707083893", found[0].INN);
                Assert.Equal("117312, Москва, ул. Вавилова, 19", found[0].Address);
            }
        }
        finally { listener.Stop(); }
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("APPDATA", _appData);
        OBVEVO.Common.Settings.Instance.Reload();
    }
}
