using System;
using System.IO;
using GARTARO.Data.CS.FileStorage.BO;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// A module's HTML document saved as Word into the procedure's folder of the file storage.
    /// </summary>
    public class ProcedureStorageWriterTests : IClassFixture<SchemaDatabase>
    {
        readonly SchemaDatabase m_db;

        public ProcedureStorageWriterTests(SchemaDatabase db) { m_db = db; }

        [Fact]
        public void Html_document_saved_as_Word_leaves_the_users_html_file_of_the_same_name_as_it_was()
        {
            string root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), m_db.Name + "_fs")).FullName;
            m_db.WriteSettings();
            string config = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo", "AMA", "settings.config");
            File.WriteAllText(config, File.ReadAllText(config).Replace("</Settings>", "<FMPATH>" + root + "</FMPATH></Settings>"));
            OBVEVO.Common.Settings.Instance.Reload();

            var manager = Guid.NewGuid();
            m_db.Insert("Manager", ("manager_id", manager), ("lastname", "Сидоров"), ("firstname", "Пётр"), ("middlename", "Ильич"));
            var manproc = m_db.Procedure(manager, "ООО Ромашка", 10);
            string folder;
            using (var conn = m_db.Open())
                folder = Path.Combine(new FileStorageBO(conn).GetProcedureFolder(manproc, null), "Заседания");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "Протокол.html"), "заметки управляющего");

            new valvinia.mod.bind_ama.ProcedureStorageWriter().сохранить_в_процедуре(
                new valvinia.mod.Процедура { ama_id = manproc.ToString() }, "Заседания/Протокол.html", "<html><body><p>Протокол</p></body></html>", null);

            Assert.True(File.Exists(Path.Combine(folder, "Протокол.doc")));
            Assert.Equal("заметки управляющего", File.ReadAllText(Path.Combine(folder, "Протокол.html")));
        }
    }
}
