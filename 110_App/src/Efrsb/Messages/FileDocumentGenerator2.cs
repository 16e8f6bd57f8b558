/*
 * Saves a generated document, given as base64 text, as .Htmls archive text or as raw bytes, into
 * its procedure's storage folder, and records the save in the action log. Each public entry point
 * opens a progress window owned by f and runs the matching private save overload. On success it
 * closes the window, and on failure it logs the error, shows a dialog and rethrows. Both overloads
 * resolve the procedure id, create the template's subfolder under the procedure folder, and name
 * the file after the template plus the current DateTime ticks.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using App.CreditorDemands;
using App.Views3;
using AmaCore;
using Persistence;
using Reporting2;
using Reports;
using log4net;

namespace Efrsb.Messages
{
    /// <summary>
    /// Для учёта документов
    /// </summary>
    public class FileDocumentGenerator2 :
        valvinia.mod.bind_ama.IГенератор_документов
    {
        /// <summary>
        /// Форма-владелец окна хода операции
        /// </summary>
        public Form f;
        /// <summary>
        /// Сгенерировать документ, и сохранить выбранный вручную
        /// </summary>
        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура proc,
            string template_path,
            string as_file,
            bool run_document = false)
        {
            // The progress window is opened before any work, so every save step can report to it
            // through block.Save.
            var block = LogForm.Create();
            block.Open("Сохранить созданный документ - настройка", false, f);
            try
            {
                // The returned path carries the template's extension, so Process.Start opens the
                // file by its type.
                var fileName = сохранить_сгенерированный_документ(block, proc, template_path, as_file);
                if (run_document && !string.IsNullOrEmpty(fileName) && File.Exists(fileName))
                {
                    block.Save("Запуск документа: " +
                        fileName + "...");
                    Process.Start(fileName);
                }
                block.Close2();
            }
            catch (Exception ex)
            {
                log.Error("ошибка при сохранении сгенерированного документа", ex);
                MessageDisplay.ShowExceptionDialog("Ошибка при сохранении сгенерированного документа",
                    ex, null);
                throw ex;
            }
        }

        /// <summary>
        /// Uses ama_id directly when it is set, otherwise looks the procedure up by the АУ and
        /// должник ids. Any result other than exactly one row throws, with the count and both ids
        /// in the message.
        /// </summary>
        private Guid get_id_procedure(string connString, valvinia.mod.IПроцедура proc)
        {
            if (!string.IsNullOrEmpty(proc.ama_id))
            {
                return Guid.Parse(proc.ama_id);
            }
            using (valvinia.db.IConnection dc = valvinia.db.Connection.Create(connString))
            {
                var proc_list = dc.execute_query("SELECT id from dbo.procedures " +
                    "WHERE id_au=@id_au AND id_payer=@id_payer",
                    new Pair<Guid, Guid>(
                        Guid.Parse(proc.АУ.ama_id),
                        Guid.Parse(proc.должник.ama_id)));
                if (1 != proc_list.Count)
                {
                    throw new Exception(string.Format("Найдено {0} процедур, а должна быть всё 1! арбитр: {1}, должник: {2}",
                        proc_list.Count,
                        proc.АУ.ama_id,
                        proc.должник.ama_id));
                }
                return (Guid)((dynamic)proc_list[0]).id;
            }
        }

        /// <summary>
        /// Text overload: .Htmls templates go through the archive path, and any other extension is
        /// treated as base64 content. Returns the full path that is also written to the action log.
        /// </summary>
        private string сохранить_сгенерированный_документ(
            IDocumentSession block, valvinia.mod.IПроцедура proc,
            string template_path, string as_file)
        {
            var id_procedure = get_id_procedure(GARTARO.DBHelpers.DbConnectionUtils.GetConnectionStringByConfig(), proc);
            block.Save("Получили id процедуры, через запрос по demand'у au и payer ");
            using (IDbConnection conn = GARTARO.DBHelpers.DbConnectionUtils.GetConnectionByConfig())
            {
                conn.Open();
                block.Save(
                    "Создали коннект");
                var procudure_path = new DocumentStorage(conn).GetDirectoryPath(id_procedure, null);
                block.Save(
                    "Нашли путь в процедуру.");
                // A template path without a directory part yields an empty directory name, so the
                // file lands directly in the procedure folder.
                var directory = System.IO.Path.Combine(procudure_path,
                    System.IO.Path.GetDirectoryName(template_path));
                if (!Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }
                // For the template "Reports\act.docx" this gives filename_all "act_<ticks>" and
                // fullfilename "<procedure folder>\Reports\act_<ticks>.docx".
                var template_path_filename = Path.GetFileNameWithoutExtension(template_path);
                var date_now = DateTime.Now;
                var date_ticks = date_now.Ticks;
                var filename_all = String.Format("{0}_{1}",
                    template_path_filename,
                    date_ticks);
                // Same name as filename_all but joined to the directory, with the template's
                // extension appended.
                var fullfilename = Path.Combine(directory, String.Format("{0}_{1}{2}",
                    template_path_filename,
                    date_ticks, Path.GetExtension(template_path)));
                // Compared against ".Htmls" with the leading dot that Path.GetExtension returns.
                if (string.Equals(Path.GetExtension(template_path), ".Htmls",
                    StringComparison.InvariantCultureIgnoreCase))
                {
                // as_file goes in as unpacking_archive's third argument, which is the text it
                // writes to the .tar file. The action log still records fullfilename, which ends
                // in .Htmls.
                unpacking_archive(block
                    , directory, filename_all, as_file);
                }
                else
                {
                    // Invalid base64 throws FormatException here, before anything is written.
                    byte[] data = Convert.FromBase64String(as_file);
                    File.WriteAllBytes(fullfilename, data);
                }
                block.Save("Записываем в БД");
                // The record is added only after the file has been written, on the same connection
                // used to find the folder.
                GARTARO.ActionLog.Controllers.ActionLogController.CreateNewRecordInDB(conn,
                        GARTARO.ActionLog.Controllers.ActionLogController.GetDbModel(id_procedure,
                        адрес_модуля,
                        "Предоставление отчета и анализа сделок (confirmation)",
                        "Генерация документов",
                        string.Empty,
                        string.Empty,
                        Guid.Empty,
                        Guid.Empty,
                        DateTime.Now,
                        fullfilename));
                block.Save("Готово");
                return fullfilename;
            }
        }

        /// <summary>
        /// The .tar name comes from filename_all with anything after its last dot removed. For
        /// example, the template "act.v2.Htmls" gives filename_all "act.v2_&lt;ticks&gt;" and then
        /// "act.tar". filegz_path is only used in a progress message.
        /// </summary>
        private static void unpacking_archive(IDocumentSession block
            , string directory, string filename_all
            ,  string template_path)
        {
            var filename = Path.GetFileNameWithoutExtension(filename_all);
            var filetar_path = System.IO.Path.Combine(directory,
                filename + ".tar");
            var filegz_path = System.IO.Path.Combine(directory,
                filename_all);

            block.Save(
                "готовый файл будет сохранен в каталог: " + filetar_path + "...");
            System.IO.File.WriteAllText(filetar_path,
                template_path, System.Text.Encoding.UTF8);

            block.Save(
                "распаковка файла: " + filegz_path + "...");
            WordDocumentHelper.ExportPdf(filetar_path, true, false);
            block.Save(
                "удаление: " + filetar_path + "...");
            File.Delete(filetar_path);
        }

        /// <summary>
        /// Сохранить документ из массива байт
        /// </summary>
        public virtual void SaveDocumentBytes(valvinia.mod.IПроцедура proc,
            string template_path,
            byte[] as_file)
        {
            // Byte entry point: the saved path is not returned and the file is never launched.
            var block = LogForm.Create();
            block.Open("Сохранить созданный документ - настройка", false, f);
            try
            {
                // The byte[] argument selects the byte overload of the save routine.
                сохранить_сгенерированный_документ(block, proc, template_path, as_file);
                block.Close2();
            }
            catch (Exception ex)
            {
                log.Error("ошибка при сохранении сгенерированного документа", ex);
                MessageDisplay.ShowExceptionDialog("Ошибка при сохранении сгенерированного документа",
                    ex, null);
                throw ex;
            }
        }

        /// <summary>
        /// Byte overload: always writes the bytes as they are, whatever the template extension,
        /// with no archive handling.
        /// </summary>
        private string сохранить_сгенерированный_документ(
            IDocumentSession block, valvinia.mod.IПроцедура proc,
            string template_path, byte[] as_file)
        {
            var id_procedure = get_id_procedure(GARTARO.DBHelpers.DbConnectionUtils.GetConnectionStringByConfig(), proc);
            block.Save("Получили id процедуры, через запрос по demand'у au и payer ");
            using (IDbConnection conn = GARTARO.DBHelpers.DbConnectionUtils.GetConnectionByConfig())
            {
                conn.Open();
                block.Save(
                    "Создали коннект");
                var procudure_path = new DocumentStorage(conn)
                    .GetDirectoryPath(id_procedure, null);
                block.Save(
                    "Нашли путь в процедуру.");
                var directory = System.IO.Path.Combine(procudure_path,
                    System.IO.Path.GetDirectoryName(template_path));
                if (!Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }
                var template_path_filename = Path.GetFileNameWithoutExtension(template_path);
                var template_path_extension = Path.GetExtension(template_path);
                var date_now = DateTime.Now;
                var date_ticks = date_now.Ticks;
                var fullfilename = Path.Combine(directory, String.Format("{0}_{1}.{2}",
                    template_path_filename,
                    date_ticks, template_path_extension));
                block.Save(
                    "готовый файл будет сохранен в каталог: " + fullfilename + "...");
                // A null as_file makes File.WriteAllBytes throw ArgumentNullException, after the
                // directory may already have been created.
                System.IO.File.WriteAllBytes(fullfilename, as_file);
                GARTARO.ActionLog.Controllers.ActionLogController.CreateNewRecordInDB(conn,
                        GARTARO.ActionLog.Controllers.ActionLogController.GetDbModel(id_procedure,
                        адрес_модуля,
                        "Предоставление отчета и анализа сделок (confirmation)",
                        "Генерация документов",
                        string.Empty,
                        string.Empty,
                        Guid.Empty,
                        Guid.Empty,
                        DateTime.Now,
                        fullfilename));
                block.Save("Готово");
                return fullfilename;
            }
        }

        /// <summary>
        /// Идентификатор модуля для журнала действий
        /// </summary>
        public Guid адрес_модуля = Guid.Empty;
        private static ILog log = LogManager.GetLogger(typeof(FileDocumentGenerator2));
    }

}
