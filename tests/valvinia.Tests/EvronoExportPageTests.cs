using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Web;
using valvinia.evrono.Classes.Actions;
using valvinia.evrono.Models;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The evrono module's letter page (abrd/index.html?proc=export) run with its requests answered by the module's
    /// ExtAjax, as the form's page handler does, over the program's host methods (038's bind_ama) on a database made
    /// from the schema; the EFRSB registry is a listener on this machine that the setting points at.
    /// </summary>
    public class EvronoExportPageTests : IClassFixture<SchemaDatabase>
    {
        readonly SchemaDatabase m_db;

        public EvronoExportPageTests(SchemaDatabase db)
        {
            m_db = db;
            db.Execute(@"
                delete from ManagerProcedure; delete from Deptor; delete from Manager; delete from ProcedureList where procedure_id = '7a000000-0000-0000-0000-000000000002';
                insert into ProcedureList (procedure_id, name, shortname) values ('7a000000-0000-0000-0000-000000000002', 'Реализация имущества гражданина', 'РИ');
                insert into Manager (manager_id, inn, lastname, firstname, middlename, snils, shortsro, member_no, sro_inn, c_address)
                values ('3a000000-0000-0000-0000-000000000002', '770000000001', 'Петров', 'Пётр', 'Петрович', '112-233-445 95', 'СРО АУ', '0042', '7700000000', 'г Москва');
                insert into Deptor (deptor_id, fullname, inn) values ('de000000-0000-0000-0000-000000000004', 'Иванов Иван Иванович', '500100732259');
                insert into ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, procedure_start, verdict_id, fedresurs_number, beginFoundation, closed)
                values ('a0000000-0000-0000-0000-000000000004', '3a000000-0000-0000-0000-000000000002', 'de000000-0000-0000-0000-000000000004',
                        '7a000000-0000-0000-0000-000000000002', '2024-01-10', 'А40-1/2024', '123', 0, false);");
        }

        /// <summary>What the form's page handler does with a request of the page: it hands it to ExtAjax.</summary>
        public sealed class PageHandler
        {
            readonly ExtAjax m_ajax;
            readonly Uri m_page;
            public readonly List<(string Action, string Body)> Requests = new List<(string, string)>();
            public PageHandler(ExtAjax ajax, string page) { m_ajax = ajax; m_page = new Uri(page); }
            /// <summary>The answer, or null for the text's signature, which needs a certificate this machine lacks.</summary>
            public object Request(string method, string url, string body)
            {
                var uri = new Uri(new Uri(m_page, ".").AbsoluteUri + url);
                var action = HttpUtility.ParseQueryString(uri.Query)["action"];
                Requests.Add((action, body));
                if (action == "PREP.TEXT.SIGN") return null;
                return m_ajax.browser_external_ajax(method, uri.AbsoluteUri, body).GetAwaiter().GetResult();
            }
        }

        [Fact]
        public void Sign_and_send_looks_the_debtor_up_in_the_registry_and_puts_its_procedure_into_the_cover_letter()
        {
            // a plain socket: Mono's HttpListener fails once AngleSharp has registered the code-page encodings
            var registry = new TcpListener(IPAddress.Loopback, 0);
            registry.Start();
            var asked = new List<string>();
            var serve = new Thread(() =>
            {
                using (var client = registry.AcceptTcpClient())
                using (var stream = client.GetStream())
                {
                    var line = new StreamReader(stream).ReadLine();
                    asked.Add(HttpUtility.ParseQueryString(new Uri("http://localhost" + line.Split(' ')[1]).Query)["inn"]);
                    var body = "{\"ok\":true,\"results\":{\"bankruptId\":\"77\",\"bankruptGuid\":\"A1\",\"efrsbMessageGuid\":\"B2\"}}";
                    var answer = Encoding.UTF8.GetBytes("HTTP/1.1 200 OK\r\nContent-Type: application/json\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n" + body);
                    stream.Write(answer, 0, answer.Length);
                }
            }) { IsBackground = true };
            serve.Start();
            var url = "http://localhost:" + ((IPEndPoint)registry.LocalEndpoint).Port;
            var settings = LocalConfigurationManager.get_settings;
            LocalConfigurationManager.get_settings = () => new NameValueCollection { { "valvinia.mod.evrono.abrd.url", url } };
            var page = Path.Combine(new valvinia.mod.evrono.Module().ПутьКВебРесурсам(), "abrd", "index.html");
            try
            {
                var methods = new valvinia.mod.evrono.bind_ama.Методы(null, valvinia.db.Connection.Create(m_db.ConnectionString), new Guid("a0000000-0000-0000-0000-000000000004"));
                var handler = new PageHandler(new ExtAjax(null, methods), page);
                using (var script = new PageScript(page, handler))
                {
                    script.Run(@"window.chrome = { webview: { postMessage: function () { } } };
                        window.XMLHttpRequest = function () { };
                        XMLHttpRequest.prototype.open = function (method, url) { this.method = method; this.url = url; };
                        XMLHttpRequest.prototype.send = function (body) {
                            var r = window.external.Request(this.method, this.url, body);
                            if (r) { this.status = r.StatusCode; this.responseText = r.Content; this.onload(); } };
                        proc = 'export'; window.onload();");
                    script.Fill("letter", "Прошу предоставить выписку.");
                    script.Run("send()");
                }
                Assert.Equal(new[] { "500100732259" }, asked);
                var letter = handler.Requests.Single(r => r.Action == "STORAGE.CHOOSE").Body;
                var cover = (ABRDCoverletter)new System.Xml.Serialization.XmlSerializer(typeof(ABRDCoverletter)).Deserialize(new StringReader(letter));
                Assert.Equal("500100732259", cover.Procedure.Debtor.INN);
                Assert.Equal("Иванов Иван Иванович", cover.Procedure.Debtor.LastName);
                Assert.Equal("СРО АУ", cover.Procedure.SRO.Name);
                Assert.Equal("0042", cover.Procedure.SRO.RegistrationNumber);
                Assert.Equal("PREP.TEXT.SIGN", handler.Requests.Last().Action);
            }
            finally
            {
                LocalConfigurationManager.get_settings = settings;
                registry.Stop();
            }
        }
    }
}
