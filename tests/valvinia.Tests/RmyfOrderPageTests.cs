using System;
using System.Collections.Generic;
using System.IO;
using valvinia.db;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The bank statements page (143 phtml/index.html) run with its window.external.ajax requests handed, as the form's
    /// bridge (BankExtractsForm_ObjectForScripting) hands them, to the module's actions over the program's database.
    /// </summary>
    public class RmyfOrderPageTests : IClassFixture<SchemaDatabase>
    {
        readonly SchemaDatabase m_db;

        public RmyfOrderPageTests(SchemaDatabase db)
        {
            m_db = db;
            valvinia.mod.rmyf.Migration.актуализировать_схему_базы_данных(db.ConnectionString);
        }

        /// <summary>The bridge's ajax: the url's arguments and a POST's body go to the module's actions; the page gets no answer.</summary>
        public sealed class Bridge
        {
            public Func<string, string, Dictionary<string, string>, object, object> Actions;
            public void ajax(string key, dynamic options)
            {
                var url = ((string)options.url).Split('?');
                var args = valvinia.wbi.ObjectForScripting.ParseUrlArguments(url[1]);
                Actions(url[0], args["action"], args, (string)options.type == "POST" ? options.data : null);
            }
        }

        [Fact]
        public void Order_button_places_an_order_for_each_account_the_program_names()
        {
            var host = new HostBind();
            host.Statements = new List<valvinia.mod.rmyf.Параметры_выписки> { new valvinia.mod.rmyf.Параметры_выписки {
                Номер_расчётного_счёта = "40817810000000000007",
                Должник = new valvinia.mod.Должник { ama_id = Guid.NewGuid().ToString("B"), ИНН = "500100732262", фамилия = "Орлов" },
                АУ = new valvinia.mod.АУ { ama_id = Guid.NewGuid().ToString("B"), ИНН = "770000000003", фамилия = "Петров" } } };
            var backend = new valvinia.rmyf.Backend { connection = Connection.Create(m_db.ConnectionString), связь_с_LORDATEC = host };
            var page = Path.Combine(AppContext.BaseDirectory, "phtml", "index.html");
            // the program runs in ru-RU (Sub Main), the culture in which the module writes the dates its connection reads
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("ru-RU");
            try
            {
                using (var script = new PageScript(page, new Bridge { Actions = valvinia.rmyf.ForScripting.Actions(backend) }))
                    script.Run("order()"); // «Заказать выписки»
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
            // the account had no statement before: a month up to now, not yet asked of the bank
            Assert.Equal(1L, m_db.Scalar("select count(*) from rmyf_bextract where AccountNumber = @p0 and DateStart = DateFinish - interval '1 month' and TimeRequested is null",
                "40817810000000000007"));
        }
    }
}
