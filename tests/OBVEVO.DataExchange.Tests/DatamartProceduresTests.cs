using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using OBVEVO.Data;
using OBVEVO.DataExchange.Procedures;
using Xunit;

/// <summary>
/// The procedure choice's list of the manager's cases on the data mart (132 ProcedureSelectForm's
/// DatamartProcedureLoader): a local HTTP server at the DatamartAPILink setting stands for the data mart.
/// </summary>
public class DatamartProceduresTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly string _appData = Environment.GetEnvironmentVariable("APPDATA");

    [Fact]
    public void The_manager_s_cases_on_the_data_mart_are_listed_with_their_debtors()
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
                var body = Encoding.UTF8.GetBytes(ctx.Request.Url.AbsolutePath.EndsWith("/Auth") ? "{\"token\":\"T1\"}" :
                    "[{\"CaseNumber\":\"А40-5/2031\",\"Адрес\":\"г. Москва, ул. Тверская, 1\",\"Суд\":\"Арбитражный суд города Москвы\"," +
                    "\"ИНН\":\"770100000101\",\"СНИЛС\":\"11223344595\",\"Наименование\":\"Иванов Иван Иванович\",\"m_INN\":\"500100732259\"}]");
                ctx.Response.ContentType = "application/json; charset=utf-8";
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
        });
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name, "EvvoTo", "AMA"));
        Environment.SetEnvironmentVariable("APPDATA", folder.Parent.Parent.FullName);
        File.WriteAllText(Path.Combine(folder.FullName, "settings.config"),
            $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><DatamartAPILink>http://127.0.0.1:{port}/api.php</DatamartAPILink></Settings>");
        OBVEVO.Common.Settings.Instance.Reload();
        var managerId = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", managerId), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"), ("inn", "500100732259"));
        DB.g_Connection = _db.Open();
        try
        {
            var procedure = Assert.Single(new DatamartProcedureLoader("L1", "C1", false).GetProcedures(OBVEVO.Data.BO.ManagerBO.GetById(managerId).Manager[0]));

            Assert.Equal("770100000101", procedure.Inn);
            Assert.Equal("Иванов Иван Иванович", procedure.DebtorName);
            Assert.Equal("А40-5/2031", procedure.CaseNumber);
            Assert.Equal("Арбитражный суд города Москвы", procedure.CourtName);
        }
        finally { listener.Stop(); }
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("APPDATA", _appData);
        OBVEVO.Common.Settings.Instance.Reload();
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
