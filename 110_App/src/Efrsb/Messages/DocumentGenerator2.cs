/*
 * Saves a generated document into the storage folder of the procedure it belongs to, and adds a
 * record to the action log. The document can arrive as base64 text, as archive text, or as raw
 * bytes. Both public entry points go through GenerateDocument, which opens a progress window, runs
 * the private save routine and, on request, launches the saved file. The save routine first
 * resolves the procedure id, either from the procedure object or by a database lookup. It then
 * gets the folder from DocumentStorage and asks UniqueFilePath for a target path according to
 * Options. UniqueFilePath picks a plain, numbered or timestamped name and rejects paths longer
 * than the configured limit.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using GARTARO.DBHelpers;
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
    public class DocumentGenerator2 : valvinia.mod.bind_ama.IГенератор_документов
    {
        /// <summary>
        /// Форма-владелец окна хода операции
        /// </summary>
        public Form f;

        /// <summary>
        /// Идентификатор модуля для журнала действий
        /// </summary>
        public Guid адрес_модуля = Guid.Empty;

        /// <summary>
        /// Настройки формирования имени сохраняемого файла
        /// </summary>
        public FileNamingOptions Options { get; set; } = new FileNamingOptions();

        private static readonly ILog log = LogManager.GetLogger(typeof (DocumentGenerator2));


        /// <summary>
        /// Сгенерировать документ, и сохранить выбранный вручную
        /// </summary>
        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура proc,
            string template_path,
            string as_file,
            bool run_document = false)
        {
            // Passing null bytes makes the save routine take the text branch, where the template
            // extension decides between base64 decoding and the archive path.
            GenerateDocument(proc, template_path, as_file, null, run_document);
        }

        /// <summary>
        /// Сохранить документ из массива байт
        /// </summary>
        public virtual void SaveDocumentBytes(valvinia.mod.IПроцедура proc,
            string template_path,
            byte[] as_file)
        {
            // Passing null text and run_document false means byte arrays are written as they are
            // and never launched.
            this.GenerateDocument(proc, template_path, null, as_file, false);
        }

        /// <summary>
        /// Returns the full path of the saved file. On any failure the exception is logged, shown
        /// in a dialog and rethrown with "throw;", so callers still see the original exception and
        /// stack trace.
        /// </summary>
        public virtual string GenerateDocument(
            valvinia.mod.IПроцедура proc,
            string template_path,
            string as_file,
            byte[] fileData,
            bool run_document = false)
        {
            var block = LogForm.Create();
            block.Open("Сохранить созданный документ - настройка", false, f);
            try
            {
                var fileName = this.сохранить_сгенерированный_документ(
                    block, proc, template_path, as_file, fileData);
                // The file is launched only when asked for and when it really exists on disk.
                // Process.Start with a file path opens it with the program associated with its
                // extension.
                if (run_document && !String.IsNullOrEmpty(fileName) && File.Exists(fileName))
                {
                    block.Save("Запуск документа: " +
                        fileName + "...");
                    Process.Start(fileName);
                }
                block.Close2();
                return fileName;
            }
            catch (Exception ex)
            {
                log.Error("ошибка при сохранении сгенерированного документа", ex);
                MessageDisplay.ShowExceptionDialog("Ошибка при сохранении сгенерированного документа",
                    ex, null);
                throw;
            }
        }

        /// <summary>
        /// Preconditions: template_path must not be blank, and at least one of as_file and fileData
        /// must be non-null. template_path is used as a path relative to the procedure folder, not
        /// as a file to read.
        /// </summary>
        private string сохранить_сгенерированный_документ(
            IDocumentSession block, 
            valvinia.mod.IПроцедура proc, 
            string template_path, 
            string as_file, 
            byte[] fileData)
        {
            if (String.IsNullOrWhiteSpace(template_path))
            {
                throw new ArgumentException("Путь до сохраняемого файла не должен быть пустым", nameof(template_path));
            }

            // When both are given, fileData wins, because it is the first branch checked when
            // writing.
            if ((as_file == null) && (fileData == null))
            {
                throw new ArgumentException("Один из параметров: либо данные, либо путь до расположения документа, должен быть указан");
            }

            // The procedure id is resolved through its own valvinia connection before this method
            // opens its config connection. A lookup failure therefore stops the save before any
            // folder or file is touched.
            var id_procedure = get_id_procedure(
                DbConnectionUtils.GetConnectionStringByConfig(), proc);
            block.Save("Получили id процедуры, через запрос по demand'у au и payer ");

            using (IDbConnection conn = DbConnectionUtils.GetConnectionByConfig())
            {
                conn.Open();
                block.Save("Создали коннект");

                var procedurePathChecker = new DocumentStorage(conn);
                var procudure_path = procedurePathChecker.GetDirectoryPath(id_procedure, null);

                var templatePath_isArchive = isArchive(template_path);

                // An archive template is saved under the extension held in Strings.СТГнЗ instead
                // of its own. For example, "Reports\act.tar" becomes "Reports\act" plus that
                // extension, while "Reports\act.docx" is kept as it is.
                var templateFilePath = templatePath_isArchive
                    ? Path.ChangeExtension(template_path, Strings.СТГнЗ)
                    : template_path;

                // The directory part of the template path becomes a subfolder of the procedure
                // folder. With the procedure folder D:\P and the template "Reports\act.docx", the
                // target is D:\P\Reports\act.docx, or a renamed variant of it if that file already
                // exists, depending on Options.NamingMode.
                var fullFileName = UniqueFilePath.CreateUniqueFileInFolder(procudure_path, templateFilePath, Options);
                block.Save("Будет сохранен файл: " + fullFileName + "...");

                if (fileData != null)
                {
                    File.WriteAllBytes(fullFileName, fileData);   
                }
                else if (templatePath_isArchive)
                {
                    // Archive text is not written to fullFileName directly. unpacking_archive
                    // writes it to a sibling .tar file and processes that file from there.
                    unpacking_archive(block, fullFileName, as_file);
                }
                else
                {
                    // as_file must be valid base64 here, otherwise Convert throws FormatException
                    // before any file is written.
                    var docData = Convert.FromBase64String(as_file);
                    File.WriteAllBytes(fullFileName, docData);
                }

                // The log record goes over the same connection and only after the file has been
                // written. A failed write therefore leaves no record.
                GARTARO.ActionLog.Controllers.ActionLogController.CreateNewRecordInDB(conn,
                    GARTARO.ActionLog.Controllers.ActionLogController.GetDbModel(
                        id_procedure,
                        адрес_модуля,
                        "Предоставление отчета и анализа сделок (confirmation)",
                        "Генерация документов",
                        string.Empty,
                        string.Empty,
                        Guid.Empty,
                        Guid.Empty,
                        DateTime.Now,
                        fullFileName));

                block.Save("Готово");
                return fullFileName;
            }
        }

        /// <summary>
        /// A name without an extension counts as an archive only when the whole string equals
        /// "Htmls" in any letter case. For example, "htmls" is true, but "Reports\Htmls" is false
        /// because the directory part is part of the compared string.
        /// </summary>
        private static bool isArchive(string fileName)
        {
            var fileNameExtension = System.IO.Path.GetExtension(fileName) ?? string.Empty;
            if (string.IsNullOrEmpty(fileNameExtension))
            {
                return string.Equals(fileName, "Htmls", StringComparison.OrdinalIgnoreCase);
            }

            // ".tar" and ".Htmls" are both compared with their dot, as GetExtension returns it.
            return string.Equals(fileNameExtension, ".tar", StringComparison.OrdinalIgnoreCase) ||
                   string.Equals(fileNameExtension, ".Htmls", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Writes data as UTF-8 text to a .tar file next to filePath, for example C:\P\act.x gives
        /// C:\P\act.tar. It then passes that file to WordDocumentHelper.ExportPdf and finally
        /// removes it.
        /// </summary>
        private static void unpacking_archive(IDocumentSession block, string filePath, string data)
        {
            var directory = Path.GetDirectoryName(filePath);

            var filename = Path.GetFileNameWithoutExtension(filePath);
            var filetarPath = Path.Combine(directory, filename + ".tar"); //имя tar-файла

            //тут идет сохранение tar-файла
            block.Save("исходный файл будет записан в каталог: " + filetarPath + "...");

            File.WriteAllText(filetarPath, data, Encoding.UTF8);

            block.Save("будет создан распакованный файл: " + filePath + "...");

            WordDocumentHelper.ExportPdf(filetarPath, true, false);

            // The .tar file is only a temporary input, so it is deleted once ExportPdf has
            // returned.
            block.Save("удаление: " + filetarPath + "...");

            if (File.Exists(filetarPath))
            {
                File.Delete(filetarPath);
            }
        }

        /// <summary>
        /// A non-empty ama_id is parsed and used directly, and throws FormatException if it is not
        /// a GUID. Otherwise the procedure is looked up by the АУ and должник ids. The query must
        /// return exactly one row, so a result of 0 or 2 rows throws with the count and both ids in
        /// the message.
        /// </summary>
        private Guid get_id_procedure(string connString, valvinia.mod.IПроцедура proc)
        {
            if (!string.IsNullOrEmpty(proc.ama_id))
            {
                return Guid.Parse(proc.ama_id);
            }
            using (valvinia.db.IConnection dc = valvinia.db.Connection.Create(connString))
            {
                var proc_list = dc.execute_query("SELECT p.id from dbo.procedures p " +
                    "WHERE p.id_au=@id_au AND id_payer=@id_payer"
                    , new Pair<Guid, Guid>(
                        Guid.Parse(proc.АУ.ama_id),
                        Guid.Parse(proc.должник.ama_id)));
                if (1 != proc_list.Count)
                {
                    throw new Exception(string.Format("Найдено {0} процедур, а должна быть всё 1! арбитр: {1}, должник: {2}",
                        proc_list.Count,
                        proc.АУ.ama_id,
                        proc.должник.ama_id));
                }
                // The single row is read as a dynamic object, and its id column is cast to Guid.
                return (Guid)((dynamic)proc_list[0]).id;
            }
        }
    }

    /// <summary>
    /// Настройки формирования имени сохраняемого файла
    /// </summary>
    public class FileNamingOptions
    {
        /// <summary>
        /// Способ формирования имени файла
        /// </summary>
        public AccessLevel NamingMode { get; set; }

        /// <summary>
        /// Начальный номер для нумерации одноимённых файлов
        /// </summary>
        public int StartNumber { get; set; } = 2;

        /// <summary>
        /// Наибольшая длина полного пути к файлу, 0 - без ограничения
        /// </summary>
        public int MaxPathLength { get; set; } = 254;
    }

    /// <summary>
    /// Формирование уникального пути к сохраняемому файлу
    /// </summary>
    public static class UniqueFilePath
    {
        /// <summary>
        /// Creates the directory if it is missing and returns a path without creating the file.
        /// NamingMode decides the name: Write gives a timestamped name, Admin always gives the
        /// plain name even if a file with that name exists, and for other modes the plain name is
        /// used while it is free.
        /// </summary>
        public static string CreateUniqueFile(string directory, string fileName, FileNamingOptions options = null)
        {
            if (string.IsNullOrWhiteSpace(directory))
            {
                throw new ArgumentException("Не указан каталог для сохранения файла", nameof(directory));
            }

            if (string.IsNullOrWhiteSpace(fileName))
            {
                throw new ArgumentException("Не указано имя файла", nameof(fileName));
            }

            options = options ?? new FileNamingOptions();

            if (!Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }

            var name = Path.GetFileNameWithoutExtension(fileName);
            var extension = Path.GetExtension(fileName);

            if (options.NamingMode == AccessLevel.Write)
            {
                return CreateTimestampedFile(directory, name, extension, options.MaxPathLength);
            }

            var filePath = Path.Combine(directory, name + extension);
            // In Admin mode an existing file with the plain name is returned as well, so the
            // caller's write replaces it.
            if (options.NamingMode == AccessLevel.Admin || !File.Exists(filePath))
            {
                return CheckPathLength(filePath, options.MaxPathLength);
            }

            // Numbering starts at StartNumber, 2 by default, and counts up without limit until a
            // name is free. For example, with "act.docx" and "act (2).docx" both present, the
            // result is "act (3).docx".
            var number = options.StartNumber;
            while (true)
            {
                // Read mode joins the name and number with an underscore, and every other mode
                // uses the parenthesised form.
                var candidateName = options.NamingMode == AccessLevel.Read
                    ? string.Format("{0}_{1}.{2}", name, number, extension)
                    : string.Format("{0} ({1}){2}", name, number, extension);

                filePath = Path.Combine(directory, candidateName);
                if (!File.Exists(filePath))
                {
                    return CheckPathLength(filePath, options.MaxPathLength);
                }

                number++;
            }
        }

        /// <summary>
        /// Splits the relative path into a subfolder and a file name. For example, root D:\P with
        /// "Reports\act.docx" gives folder D:\P\Reports and name act.docx. A rooted relativePath
        /// replaces the root, because Path.Combine keeps the last rooted part.
        /// </summary>
        public static string CreateUniqueFileInFolder(string rootDirectory, string relativePath, FileNamingOptions options = null)
        {
            if (string.IsNullOrWhiteSpace(rootDirectory))
            {
                throw new ArgumentException("Не указан корневой каталог", nameof(rootDirectory));
            }

            if (string.IsNullOrWhiteSpace(relativePath))
            {
                throw new ArgumentException("Не указан относительный путь к файлу", nameof(relativePath));
            }

            var subDirectory = Path.GetDirectoryName(relativePath) ?? string.Empty;
            var fileName = Path.GetFileName(relativePath);
            return CreateUniqueFile(Path.Combine(rootDirectory, subDirectory), fileName, options);
        }

        /// <summary>
        /// Builds the name from the current DateTime ticks (100-nanosecond units) and rebuilds it
        /// while a file with that name exists, so each try reads the clock again.
        /// </summary>
        private static string CreateTimestampedFile(string directory, string name, string extension, int maxPathLength)
        {
            string filePath;
            do
            {
                filePath = Path.Combine(directory, string.Format("{0}_{1}.{2}", name, DateTime.Now.Ticks, extension));
            }
            while (File.Exists(filePath));

            return CheckPathLength(filePath, maxPathLength);
        }

        /// <summary>
        /// A maxPathLength of zero or below turns the check off. With the default of 254, a path of
        /// 255 characters throws PathTooLongException before the caller writes anything.
        /// </summary>
        private static string CheckPathLength(string filePath, int maxPathLength)
        {
            if (maxPathLength > 0 && filePath.Length > maxPathLength)
            {
                throw new PathTooLongException("Слишком длинный путь к файлу: " + filePath);
            }

            return filePath;
        }
    }
}
