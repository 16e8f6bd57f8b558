extern alias host;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Interop.Datamart;
using valvinia.mod;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The host side of the remote pages: a page's ajax call goes through the host wrapper
    /// (134) into the module's own AppDomain and back to the host bind over a database made from
    /// the program's schema.
    /// </summary>
    public class HostBindsTests : IClassFixture<SchemaDatabase>
    {
        readonly SchemaDatabase m_db;
        readonly List<DMStatisticSections> m_sent = new List<DMStatisticSections>();

        public HostBindsTests(SchemaDatabase db)
        {
            m_db = db;
            var dir = Path.GetDirectoryName(new Uri(typeof(HostBindsTests).Assembly.CodeBase).LocalPath);
            for (var up = dir; up != null; up = Path.GetDirectoryName(up))
                if (File.Exists(Path.Combine(up, "bin", "modules", "modules.json"))) { Modules.set_path(Path.Combine(up, "bin", "modules")); break; }
            db.Execute(@"
                delete from ManagerProcedure; delete from Deptor; delete from Manager; delete from ProcedureList where procedure_id = '7a000000-0000-0000-0000-000000000001';
                insert into ProcedureList (procedure_id, name, shortname) values
                  ('7a000000-0000-0000-0000-000000000001', 'Реализация имущества гражданина', 'РИ');
                insert into Manager (manager_id, inn, lastname, firstname, middlename, snils, email, phone, elrolor_regnum,
                                     shortsro, memberof, sro_inn, reception_time_begin, reception_time_end, c_address, sign_image)
                values ('3a000000-0000-0000-0000-000000000001', '770000000001', 'Петров', 'Пётр', 'Петрович', '112-233-445 95',
                        'au@mail.test', '+7 900 000-00-00', '12345', 'СРО АУ', 'Союз арбитражных управляющих', '7700000000',
                        '2024-01-01 09:00', '2024-01-01 17:30', 'г Москва, ул Арбат, д 1', '\x89504e47');
                insert into Deptor (deptor_id, name, inn) values
                  ('de000000-0000-0000-0000-000000000001', 'Иванов Иван Иванович', '500100732259'),
                  ('de000000-0000-0000-0000-000000000002', 'Иванова Мария Петровна', '500100732260'),
                  ('de000000-0000-0000-0000-000000000003', 'Сидоров Пётр Ильич', '500100732261');
                insert into ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, procedure_start, closed) values
                  ('a0000000-0000-0000-0000-000000000001', '3a000000-0000-0000-0000-000000000001', 'de000000-0000-0000-0000-000000000001', '7a000000-0000-0000-0000-000000000001', '2023-05-01', false),
                  ('a0000000-0000-0000-0000-000000000002', '3a000000-0000-0000-0000-000000000001', 'de000000-0000-0000-0000-000000000002', '7a000000-0000-0000-0000-000000000001', '2024-02-01', true),
                  ('a0000000-0000-0000-0000-000000000003', '3a000000-0000-0000-0000-000000000001', 'de000000-0000-0000-0000-000000000003', '7a000000-0000-0000-0000-000000000001', '2024-03-01', false);");
        }

        sealed class Filter : valvinia.mod.soldebex.bind_gartaro.IProcedureFilter
        {
            public Guid? FilterByManagerId { get; set; }
            public Guid? FilterByProcedureTypeId { get; set; }
            public valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes LoadProceduresByClosed { get; set; }
        }

        sealed class Sender : IDatamartSender
        {
            public List<DMStatisticSections> Sent;
            public void DoSendStatisticToDatamart(DMStatisticSections section, System.Data.IDbTransaction tr = null) => Sent.Add(section);
        }

        [Fact]
        public void Publisher_procedure_select2_lists_the_open_procedures_matching_the_debtor_name()
        {
            var rsks = new host::gartaro.mod.rsks.Module(m_db.ConnectionString, (p, t) => "", new Filter { LoadProceduresByClosed = valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes.OnlyOpen }, code => { }, null);
            var answer = (torlavan.models.Procedure)rsks.browser_external_ajax("GET", "ui.php?action=ama.procedure.select2&q=ИВАН&manager_inn=770000000001", null);
            Assert.Equal(new[] { "РИ, Иванов Иван Иванович" }, answer.results.Select(r => r.text).ToArray());

            var all = (torlavan.models.Procedure)new host::gartaro.mod.rsks.Module(m_db.ConnectionString, (p, t) => "", new Filter(), code => { }, null)
                .browser_external_ajax("GET", "ui.php?action=ama.procedure.select2", null);
            Assert.Equal(new[] { "a0000000-0000-0000-0000-000000000003", "a0000000-0000-0000-0000-000000000002", "a0000000-0000-0000-0000-000000000001" },
                all.results.Select(r => r.id).ToArray());
        }

        [Fact]
        public void Court_filing_page_gets_the_manager_from_the_program_and_counts_its_marks()
        {
            var resk = new host::valvinia.mod.welrinix.Module(m_db.ConnectionString, null, new valvinia.mod.welrinix.binded.AddressProvider(),
                new valvinia.mod.welrinix.binded.FunctionMarker(new Sender { Sent = m_sent }));

            var manager = (torlavan.models.manager.ManagerInfo)resk.browser_external_ajax("GET", "man-debtor-ui.php?action=manager.info&inn=770000000001", null);
            Assert.Equal("Петров", manager.LastName);
            Assert.Equal("12345", manager.efrsbNumber);
            Assert.Equal("09:00", manager.ExtraParams.ReceptionHours.Start);
            Assert.Equal("17:30", manager.ExtraParams.ReceptionHours.End);
            Assert.Equal("Союз арбитражных управляющих", manager.ExtraParams.SRO.FullName);
            Assert.Equal("iVBORw==", manager.ExtraParams.Facsimile);

            resk.browser_external_ajax("GET", "man-debtor-ui.php?action=signing.certs&ignore_validation=true", null);
            Assert.Equal(new[] { DMStatisticSections.ReskСertificatesList }, m_sent.ToArray());
        }

        [Fact]
        public void Unknown_manager_fails_the_page_call()
        {
            var resk = new host::valvinia.mod.welrinix.Module(m_db.ConnectionString, null, null, new valvinia.mod.welrinix.binded.FunctionMarker(new Sender { Sent = m_sent }));
            Assert.ThrowsAny<Exception>(() => resk.browser_external_ajax("GET", "man-debtor-ui.php?action=manager.info&inn=000000000000", null));
        }

        [Fact]
        public void Publication_expense_sent_twice_is_booked_once()
        {
            m_db.Execute("delete from AccountTransaction; delete from Account; insert into Account (account_id, manproc_id, account_group) values ('ac000000-0000-0000-0000-000000000001', 'a0000000-0000-0000-0000-000000000001', 0);");
            var expense = new torlavan.models.PublicationExpense { procedure_id = "a0000000-0000-0000-0000-000000000001", amount = 1500, newspaper_no = "12", advertisement_no = "345" };
            using (var connection = valvinia.db.Connection.Create(m_db.ConnectionString))
            {
                var bind = new host::valvinia.soldebex.test.bind.Tested_over_gartaro_db(connection, null, null, null, null);
                bind.AddPublicationExpense(expense);
                bind.AddPublicationExpense(expense);
            }
            Assert.Equal(1L, m_db.Scalar("select count(*) from AccountTransaction"));
        }

        [Fact]
        public void Procedure_info_is_found_for_a_case_without_a_begin_foundation()
        {
            m_db.Execute("delete from Contact where contact_id = 'c0000000-0000-0000-0000-000000000001'; insert into Contact (contact_id, lastname) values ('c0000000-0000-0000-0000-000000000001', 'Арбитражный суд города Москвы'); update ManagerProcedure set contact_id = 'c0000000-0000-0000-0000-000000000001' where manproc_id = 'a0000000-0000-0000-0000-000000000001';");
            using (var connection = valvinia.db.Connection.Create(m_db.ConnectionString))
            {
                var bind = new host::valvinia.welrinix.test.bind.Tested_over_gartaro_db(connection, null, new valvinia.mod.welrinix.binded.AddressProvider(), new valvinia.mod.welrinix.binded.FunctionMarker(new Sender { Sent = m_sent }));
                Assert.Equal("Арбитражный суд города Москвы", bind.GetProcedureInfo("500100732259", null, null).court.Name);
            }
        }

        sealed class Page : GARTARO.MonitoringProcedures.Seed.IWebScriptExecutor
        {
            public readonly System.Collections.Concurrent.BlockingCollection<string> Scripts = new System.Collections.Concurrent.BlockingCollection<string>();
            public void ExecuteVoidScriptAsync(string javascript) => Scripts.Add(javascript);
            public System.Threading.Tasks.Task<string> ExecuteScriptAsync(string javascript) { Scripts.Add(javascript); return System.Threading.Tasks.Task.FromResult(""); }
            public string Next() { Assert.True(Scripts.TryTake(out var s, 60000)); return s; }
        }

        sealed class TabSettings : GARTARO.MonitoringProcedures.Seed.IMonitoringProceduresSettings
        {
            public Guid? FilterByManagerId { get; set; }
            public Guid? FilterByProcedureTypeId { get; set; }
            public GARTARO.MonitoringProcedures.Seed.ProceduresCloseTypes LoadProceduresByClosed { get; set; }
            public GARTARO.MonitoringProcedures.Seed.GartaroEditions GartaroEdition { get; set; }
        }

        sealed class RetpBridge : GARTARO.MonitoringProcedures.RETP.IRetpManUiBridge
        {
            public Guid GetCurrentUserId() => Guid.Empty;
            public bool IsEnterprise() => false;
            public string GetToken() => "";
            public string GetProductVersion() => "";
            public string GetProductEdition() => "";
            public void PostEfrsbTradeDraft(Guid managerId, Guid procedureId, Guid debtorId, string publicationJson, System.Windows.Forms.IWin32Window owner) => throw new NotSupportedException();
        }

        [Fact]
        public void Bidding_tab_answers_the_page_with_the_manager_from_the_program_database()
        {
            var tab = new GARTARO.MonitoringProcedures.RETP.RetpManUiTabExternal("", "770000000001", "", new RetpBridge(), new Npgsql.NpgsqlConnection(m_db.ConnectionString));
            var page = new Page();
            tab.OnTabInit(page, null, new TabSettings());

            tab.ajax("k1", "GET", "ama-retp?action=manager.info&inn=770000000001", null, "cb");
            var script = page.Next();
            Assert.Contains("cb'](200, ", script);
            Assert.Contains("3a000000-0000-0000-0000-000000000001", script);
            Assert.Contains("112-233-445 95", script);

            tab.ajax("k2", "GET", "ama-retp?action=manager.info&inn=000000000000", null, "cb");
            Assert.Contains("cb'](400, ", page.Next());
        }

        sealed class KommersantHost : GARTARO.MonitoringProcedures.KommersantMessages.IKommersantMessagesBridge, GARTARO.MonitoringProcedures.RSKS.IKommersPubBridge, GARTARO.Documents.Core.IKommersantMessageProvider
        {
            public void ShowAlert(string message, System.Windows.Forms.IWin32Window owner) => throw new NotSupportedException();
            public bool ShowDialog(string message, System.Windows.Forms.IWin32Window owner) => throw new NotSupportedException();
            public GARTARO.MonitoringProcedures.KommersantMessages.Models.ApplicationKommersantModel GetApplicationInfo(Guid manProcId) => throw new NotSupportedException();
            public string GetProcedurePath(Guid manProcId) => throw new NotSupportedException();
            public string GetRootPath() => throw new NotSupportedException();
            public string OpenFolderDialog(string folderName, System.Windows.Forms.IWin32Window owner) => throw new NotSupportedException();
            public bool SaveDocuments(Dictionary<string, string> fileDocNameContentDictionary, GARTARO.MonitoringProcedures.KommersantMessages.Models.ApplicationGenerationSettings generationSettings, List<GARTARO.MonitoringProcedures.KommersantMessages.Models.ApplicationGenerationModel> documentList) => throw new NotSupportedException();
            public void CreateNewMailOut(OBVEVO.Domain.Mails.MailOutInfo newMailOut) => throw new NotSupportedException();
            public bool IsManagerHasSign(Guid manProcId) => false;
            public void SendStatisticToDatamart(int statisticSectionNumber) { }
            public Guid GetCurrentUserId() => Guid.Empty;
            public bool IsEnterprise() => false;
            public string GetToken() => "";
            public string FormulateDefaultMessage(Guid manProcId, Guid procedureTypeId) => "";
        }

        [Fact]
        public void Publisher_tab_lists_the_procedures_the_monitoring_filter_lets_through()
        {
            var host = new KommersantHost();
            var tab = new GARTARO.MonitoringProcedures.RSKS.KommersPubTabExternal("", "770000000001", "", host, host, host, new Npgsql.NpgsqlConnection(m_db.ConnectionString));
            var page = new Page();
            tab.OnTabInit(page, null, new TabSettings { LoadProceduresByClosed = GARTARO.MonitoringProcedures.Seed.ProceduresCloseTypes.OnlyClosed });

            tab.ajax("k1", "GET", "ui.php?action=ama.procedure.select2&q=ИВАН", null, "cb");
            var script = page.Next();
            Assert.StartsWith("cb(200, ", script);
            Assert.Contains("a0000000-0000-0000-0000-000000000002", script);
            Assert.DoesNotContain("a0000000-0000-0000-0000-000000000001", script);
        }
    }
}
