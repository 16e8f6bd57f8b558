using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GARTARO.Data.CS.CourtContact.CourtSync.ViewModel;
using Npgsql;
using Xunit;

/// <summary>
/// The court directory sync compares the register's courts (a local HTTP server stands for the register) with the
/// courts kept as contacts, adds the new ones and updates the changed addresses.
/// </summary>
public class CourtSyncTests : IClassFixture<SchemaDatabase>
{
    static readonly Guid CourtType = Guid.Parse("00000002-0000-0000-0000-000000000000");
    readonly SchemaDatabase _db;

    public CourtSyncTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void New_register_courts_are_added_and_changed_addresses_saved()
    {
        Guid known = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", known), ("type_id", CourtType), ("lastname", "Арбитражный суд города Москвы"),
            ("inn", "7702000001"), ("city", "Москва"), ("a_address", "ул. Старая, 1"), ("revision", 3L));
        const string register = "[{\"Name\":\"Арбитражный суд города Москвы\",\"INN\":\"7702000001\",\"Revision\":9,\"city\":\"Москва\",\"a_address\":\"ул. Большая Тульская, 17\"}," +
            "{\"Name\":\"Арбитражный суд Тверской области\",\"INN\":\"6901000002\",\"Revision\":10,\"city\":\"Тверь\",\"a_address\":\"ул. Советская, 23\",\"NumberPrefix\":\"А66\"}]";

        int port;
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://localhost:{port}/");
        listener.Start();
        string asked = null;
        var serve = Task.Run(() =>
        {
            var ctx = listener.GetContext();
            asked = ctx.Request.Url.Query;
            var body = Encoding.UTF8.GetBytes(register);
            ctx.Response.ContentType = "application/json; charset=utf-8";
            ctx.Response.OutputStream.Write(body, 0, body.Length);
            ctx.Response.Close();
        });
        try
        {
            using (var conn = _db.Open())
            {
                var vm = new SyncCourtVM(null, conn, $"http://localhost:{port}/");
                serve.Wait(10000);
                Assert.Contains("revision-greater-than=3", asked);
                Assert.Equal(2, vm.CourtsInfoLines.Count);

                vm.UpdateCourts();
            }
        }
        finally { listener.Stop(); }

        using (var conn = _db.Open())
        using (var cmd = new NpgsqlCommand("SELECT inn, lastname, a_address, revision, number_prefix FROM Contact WHERE type_id = @t ORDER BY inn", conn))
        {
            cmd.Parameters.AddWithValue("t", CourtType);
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                Assert.Equal("6901000002", r.GetString(0));
                Assert.Equal("Арбитражный суд Тверской области", r.GetString(1));
                Assert.Equal(10L, r.GetInt64(3));
                Assert.Equal("А66", r.GetString(4));
                Assert.True(r.Read());
                Assert.Equal("7702000001", r.GetString(0));
                Assert.Equal("ул. Большая Тульская, 17", r.GetString(2));
                Assert.Equal(9L, r.GetInt64(3));
                Assert.False(r.Read());
            }
        }
    }
}
