using System;
using System.Collections.Generic;
using System.Linq;
using valvinia.db;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The bank statements page of amod.rmyf: its actions go through rmyf.ForScripting to the
    /// module backend over the program's database, where the module's own migrations add its tables.
    /// </summary>
    public class RmyfBankExtractsTests : IClassFixture<SchemaDatabase>
    {
        readonly SchemaDatabase m_db;
        readonly HostBind m_host = new HostBind();

        public RmyfBankExtractsTests(SchemaDatabase db)
        {
            m_db = db;
            // the module registers its jqgrid query builders when the host first creates it
            new valvinia.mod.rmyf.Module().Dispose();
            valvinia.mod.rmyf.Migration.актуализировать_схему_базы_данных(db.ConnectionString);
            // a second run finds migration 001 recorded and does nothing
            valvinia.mod.rmyf.Migration.актуализировать_схему_базы_данных(db.ConnectionString);
            db.Execute(@"
                delete from rmyf_bextract; delete from rmyf_debtor; delete from rmyf_manager;
                insert into rmyf_manager (id_Manager, INN, LastName) values (1, '770000000001', 'Петров');
                insert into rmyf_debtor (id_Debtor, INN, LastName, FirstName, MiddleName) values (1, '500100732259', 'Иванов', 'Иван', 'Иванович'), (2, '500100732260', 'Сидоров', 'Пётр', 'Ильич');
                insert into rmyf_bextract (id_BExtract, id_Debtor, id_Manager, AccountNumber, DateStart, DateFinish, TimeLastChange)
                values (1, 1, 1, '40817810000000000001', '2024-01-01', '2024-01-31', '2024-02-01 10:00'),
                       (2, 2, 1, '40817810000000000002', '2024-02-01', '2024-02-29', '2024-03-01 10:00'),
                       (3, 1, 1, '40817810000000000003', '2024-03-01', '2024-03-31', '2024-04-01 10:00');");
        }

        object Act(string action, Dictionary<string, string> url_args, object post_data = null)
        {
            var backend = new valvinia.rmyf.Backend { connection = Connection.Create(m_db.ConnectionString), связь_с_LORDATEC = m_host };
            return valvinia.rmyf.ForScripting.Actions(backend)("index.html", action, url_args, post_data);
        }

        [Fact]
        public void Jqgrid_lists_statements_newest_first_and_filters_by_debtor()
        {
            dynamic all = Act("bextract.jqgrid", new Dictionary<string, string> { { "rows", "2" }, { "page", "1" } });
            Assert.Equal(3, (int)all.records);
            Assert.Equal(2, (int)all.total);
            var ids = ((IEnumerable<dynamic>)all.rows).Select(r => (int)r.id_BExtract).ToList();
            Assert.Equal(new[] { 3, 2 }, ids);
            Assert.Equal("Иванов И.И.", (string)((IEnumerable<dynamic>)all.rows).First().Должник);
            Assert.Equal("01.03.2024", (string)((IEnumerable<dynamic>)all.rows).First().С_даты);

            dynamic filtered = Act("bextract.jqgrid", new Dictionary<string, string> {
                { "rows", "10" }, { "page", "1" },
                { "filters", "{\"groupOp\":\"AND\",\"rules\":[{\"field\":\"Должник\",\"op\":\"bw\",\"data\":\"Сид\"}]}" } });
            Assert.Equal(1, (int)filtered.records);
            Assert.Equal(2, (int)((IEnumerable<dynamic>)filtered.rows).Single().id_BExtract);
        }

        [Fact]
        public void Delete_record_removes_only_that_statement()
        {
            Act("bextract.delete-record", new Dictionary<string, string> { { "id_BExtract", "2" } });
            dynamic all = Act("bextract.jqgrid", new Dictionary<string, string> { { "rows", "10" } });
            Assert.Equal(new[] { 3, 1 }, ((IEnumerable<dynamic>)all.rows).Select(r => (int)r.id_BExtract).ToArray());
        }

        [Fact]
        public void Unknown_action_is_a_bad_request()
        {
            Assert.Throws<valvinia.wbi.ajax.BadRequestException>(() => Act("bextract.no-such-action", new Dictionary<string, string>()));
        }

        [Fact]
        public void An_ordered_statement_is_processed_and_its_document_stored_with_the_programs_ids()
        {
            // The program runs in ru-RU (Sub Main); the module sends dates as text in that culture, and
            // its connection reads them day first.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
            try
            {
                m_db.Execute("delete from rmyf_bextract; delete from rmyf_debtor; delete from rmyf_manager;");
                Guid debtor = Guid.NewGuid(), manager = Guid.NewGuid();
                m_host.Statements = new List<valvinia.mod.rmyf.Параметры_выписки> { new valvinia.mod.rmyf.Параметры_выписки {
                    Номер_расчётного_счёта = "40817810000000000009",
                    Должник = new valvinia.mod.Должник { ama_id = debtor.ToString("B"), ИНН = "500100732261", фамилия = "Орлов" },
                    АУ = new valvinia.mod.АУ { ama_id = manager.ToString("B"), ИНН = "770000000002", фамилия = "Петров" } } };
                new valvinia.rmyf.Backend { connection = Connection.Create(m_db.ConnectionString), связь_с_LORDATEC = m_host }.bextract_store_request(new valvinia.rmyf.bextract.store.Req {
                    В_процедуре = "текущей", По_счетам = "всем_основным", За_период = "выбранный",
                    выбранный_период = new valvinia.rmyf.bextract.store.Req.Период { с_даты = "2024-01-01", по_дату = "2024-01-31" } });
                dynamic all = Act("bextract.jqgrid", new Dictionary<string, string> { { "rows", "10" } });
                var id = new Dictionary<string, string> { { "id_BExtract", ((IEnumerable<dynamic>)all.rows).Single().id_BExtract.ToString() } };

                dynamic processed = Act("bextract.process-selected", id);
                Assert.True((bool)processed.Отметить_как_учтённую);
                Assert.Equal(debtor.ToString("B"), m_host.ProcessedAccount.должник.id);

                Act("document.store-open", id, "<html/>");
                Assert.Equal(manager, new Guid(m_host.DocumentProcedure.АУ.ama_id));
                Assert.Equal(debtor, new Guid(m_host.DocumentProcedure.должник.ama_id));
                Assert.Equal("Орлов", m_host.DocumentProcedure.должник.фамилия);
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }
    }
}
