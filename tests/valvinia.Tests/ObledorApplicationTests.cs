using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using DocumentFormat.OpenXml.Packaging;
using qualavik.obledor.Core.Forms;
using qualavik.obledor.Forms;
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The rosa module's application to open special accounts: the page sends the application,
    /// the module builds the archive (register and documents) and the host stores it; reading the
    /// stored archive back gives the practitioners the host e-mails it for.
    /// </summary>
    public class ObledorApplicationTests : IDisposable
    {
        readonly string m_dir = Path.Combine(Path.GetTempPath(), "obledor_" + Guid.NewGuid().ToString("N"));

        public ObledorApplicationTests() { Directory.CreateDirectory(m_dir); }
        public void Dispose() { Directory.Delete(m_dir, true); }

        string File_(string name) { var p = Path.Combine(m_dir, name); File.WriteAllText(p, name); return p; }

        ProcedureAppModel Procedure(string id, string manager, string debtor, bool main)
        {
            return new ProcedureAppModel
            {
                ManprocId = id, ManagerId = manager, DebtorId = "d" + id, IsMain = main, IsDeposit = true,
                Manager = new ManagerInfoModel { FullName = manager, INN = "770000000001", PassportFileName = "Паспорт АУ", PassportPath = File_(manager + ".pdf") },
                DebtorProcedure = new DebtorInfoModel { FullName = debtor, INN = "500100732259", ProcedureTypeRaw = main ? "РД" : "РИ", ProcedureActFileName = "Судебный_акт", ProcedureActPath = File_(debtor + ".docx") }
            };
        }

        [Fact]
        public void Sent_application_is_an_archive_of_register_and_documents_that_names_its_practitioners()
        {
            var host = new ObledorHost { StoreDir = m_dir };
            var model = new SpecialAccoutAppModel();
            model.Procedures.Add(Procedure("1", "Петров Пётр Петрович", "Иванов Иван Иванович", true));
            model.Procedures.Add(Procedure("2", "Петров Пётр Петрович", "Сидоров Илья Ильич", false));
            model.Procedures.Add(Procedure("3", "Смирнова Анна Павловна", "Кузнецов Олег Олегович", false));
            var bridge = new SpecialAccountAppExternal(model, host) { View = new DirectView() };

            bridge.SendApplicationAsync(Newtonsoft.Json.JsonConvert.SerializeObject(model)).Wait();

            var stored = host.Stored.Single();
            Assert.True(bridge.View.DialogResult == DialogResult.OK);
            using (var zip = ZipFile.OpenRead(stored))
            {
                var names = zip.Entries.Select(e => e.FullName).ToList();
                Assert.Contains("Петров Пётр Петрович/Паспорт АУ.pdf", names);
                Assert.Contains("Петров Пётр Петрович/Сидоров Илья Ильич/Судебный_акт.docx", names);
                Assert.Single(names, n => n == "Петров Пётр Петрович/Паспорт АУ.pdf");
                using (var register = SpreadsheetDocument.Open(zip.GetEntry("Реестр.xlsx").Open().ToMemory(), false))
                {
                    var rows = register.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants<DocumentFormat.OpenXml.Spreadsheet.Row>()
                        .Select(r => r.Elements<DocumentFormat.OpenXml.Spreadsheet.Cell>().Select(c => c.InnerText).ToList()).ToList();
                    Assert.Equal(4, rows.Count);
                    var accounts = rows[0].IndexOf("Наименования типов счетов, необходимых для открытия");
                    Assert.Equal("Основной, Задатки", rows[1][accounts]);
                    Assert.Equal("2", rows[1][rows[0].IndexOf("Необходимое кол-во счетов для должника")]);
                    Assert.Equal(host.GetNow().ToString("dd.MM.yyyy"), rows[2][0]);
                }
            }

            var module = new valvinia.mod.obledor.Module { связь_с_LORDATEC = host };
            module.Прочитать_архив_и_отправить(stored);
            Assert.Equal(new[] { "Петров", "Смирнова" }, host.SentFor.OrderBy(n => n));
        }

        [Fact]
        public void Renaming_the_debtor_with_a_court_act_but_no_agreement_renames_the_act_path()
        {
            var model = new DebtorInfoModel { FullName = "Иванов Иван Иванович", ProcedureActPath = Path.Combine(m_dir, "Иванов Иван Иванович.docx") };
            var host = new ObledorHost { Debtor = new РеквизитыДолжника { Фамилия = "Петров", Имя = "Иван", Отчество = "Иванович" } };
            var bridge = new DebtorInfoExternal(model, host) { View = new DirectView() };

            var edited = Newtonsoft.Json.JsonConvert.DeserializeObject<DebtorInfoModel>(bridge.EditDebtorAsync(Newtonsoft.Json.JsonConvert.SerializeObject(model)).Result);

            Assert.Equal(Path.Combine(m_dir, "Петров Иван Иванович.docx"), edited.ProcedureActPath);
            Assert.Null(edited.AccountAgreementPath);
        }

        /// <summary>The dialog as the bridge uses it, running its calls at once.</summary>
        class DirectView : IWebForm
        {
            public DialogResult DialogResult { get; set; }
            public object Invoke(Delegate method) => method.DynamicInvoke();
            public void Close() { }
            public Task PrintPdfAsync(string path) => throw new NotSupportedException();
        }
    }

    static class StreamCopy
    {
        public static MemoryStream ToMemory(this Stream s) { var m = new MemoryStream(); s.CopyTo(m); m.Position = 0; return m; }
    }

    /// <summary>The host side as far as the application job reaches it: storing and sending.</summary>
    class ObledorHost : MarshalByRefObject, valvinia.mod.obledor.bind_gartaro.IМетоды
    {
        public string StoreDir;
        public readonly List<string> Stored = new List<string>();
        public string[] SentFor;
        public DateTime GetNow() => new DateTime(2024, 3, 1);
        public string Записать_заявку_в_СКБ_в_ФХ(string filePath)
        {
            var dest = Path.Combine(StoreDir, Path.GetFileName(filePath));
            File.Move(filePath, dest);
            Stored.Add(dest);
            return dest;
        }
        public void Отправить_заявку(string path, string[] managersLastName) => SentFor = managersLastName;
        public void Отправить_метку_статистики(МеткиСтатистики mark) { }
        public РеквизитыПроцедуры[] Получить_список_процедур() => throw new NotSupportedException();
        public РеквизитыПроцедуры[] Поиск_процедур(string query, int pageIndex, int pageSize) => throw new NotSupportedException();
        public IntPtr? GetMainOwner() => null;
        public string Записать_ПДН_в_СКБ_в_ФХ(string managerId, string filePath) => throw new NotSupportedException();
        public string Добавить_Копию_Паспорта_АУ(string managerId) => throw new NotSupportedException();
        public УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(string managerId) => throw new NotSupportedException();
        public РеквизитыАУ Редактировать_Реквизиты_АУ(string managerId) => throw new NotSupportedException();
        public string Добавить_Копию_Паспорта_Должника(string manprocId) => throw new NotSupportedException();
        public РеквизитыДолжника Debtor;
        public РеквизитыДолжника Редактировать_Реквизиты_Должника(string debtorId) => Debtor ?? throw new NotSupportedException();
        public РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(string manprocId) => throw new NotSupportedException();
        public РеквизитыПроцедуры Получить_актуальные_данные_процедуры(string manprocId) => throw new NotSupportedException();
        public РеквизитыПроцедуры Дополнить_процедуру(РеквизитыПроцедуры model) => throw new NotSupportedException();
        public РеквизитыАУ Получить_актуальные_данные_АУ(string managerId) => throw new NotSupportedException();
        public string Добавить_Копию_Суд_Акта(string manprocId) => throw new NotSupportedException();
        public void Открыть_счета_должника(string manprocId) { }
        public void Открыть_инструкцию() { }
        public void Dispose() { }
    }
}
