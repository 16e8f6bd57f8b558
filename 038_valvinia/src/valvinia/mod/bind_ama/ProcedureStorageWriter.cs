/*
 * Saves a generated document, given as Base64 text, HTML text or raw bytes, into a procedure's
 * folder in the file storage and records the save in the user action log. Both interface methods
 * funnel into сохранить_в_процедуре, which wraps the work in a progress form and can open the
 * result through the OS. SaveToProcedure resolves the procedure id, asks the storage for the
 * procedure folder, and lets FilePathHelper pick a free file name under the FileNameOptions
 * policy. HTML content is saved as .doc through a temporary .html file handed to HtmlToWord; other
 * content is written as bytes.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using valvinia.mod;
using valvinia.db;
using log4net;
using GARTARO.ActionLog.Controllers;
using System.Data;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using GARTARO.Data.CS;

namespace valvinia.mod.bind_ama
{
    /// <summary>
    /// Пишет в папку источника отдельными файлами Файловое хранилище/&lt;Должник&gt;/&lt;Управляющий&gt;/&lt;&gt;/.../...
    /// &lt;относительный_путь&gt; – путь котрый уже есть в файловом хранилище относительно папки Файловое хранилище/&lt;Должник&gt;/&lt;Управляющий&gt;/&lt;&gt;/&lt;&gt;/
    /// </summary>
    public class ProcedureStorageWriter : valvinia.mod.bind_gartaro.IГенератор_документов
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(ProcedureStorageWriter));

        /// <summary>
        /// Параметры разрешения конфликта имён файлов.
        /// По умолчанию: " (2)", " (3)", ...
        /// </summary>
        public FileNameOptions FileNameOptions { get; set; } = new FileNameOptions();

        public ProcedureStorageWriter()
        {
        }

        /// <summary>
        /// Written into each action log record as the acting user; it stays Guid.Empty unless the
        /// caller assigns it.
        /// </summary>
        public System.Guid m_current_user_id = System.Guid.Empty;
        /// <summary>
        /// Owner window passed to the progress form; the constructor does not set it, so it is null
        /// until the caller assigns it.
        /// </summary>
        public Form m_owner_form;

        #region IГенератор_документов

        /// <summary>
        /// Text variant: the content is treated as HTML when the path ends in .html and as Base64
        /// otherwise; null is passed for the bytes, so the text is the only content.
        /// </summary>
        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_content, bool открыть_UI = false)
        {
            сохранить_в_процедуре(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_content, null, открыть_UI);
        }

        /// <summary>
        /// Binary variant: the bytes are written as they are, and the file is not opened afterwards
        /// because открыть_UI keeps its default false.
        /// </summary>
        public virtual void учесть_бинарный_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, byte[] file_content)
        {
            сохранить_в_процедуре(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, null, file_content);
        }

        #endregion

        #region Публичный API сохранения в папку процедуры

        /// <summary>
        /// Сохраняет документ в папку источника процедуры
        /// Файловое хранилище/&lt;Должник&gt;/&lt;Управляющий&gt;/&lt;ГГГГ&gt;/&lt;Тип процедуры&gt;/&lt;Номер &amp; Дата процедуры&gt;/&lt;Участие&gt;/&lt;файл&gt;.
        /// Конфликты имён разрешаются в соответствии с <see cref="FileNameOptions"/>.
        /// </summary>
        /// <param name="процедура">Процедура; используется её ama_id, либо ama_id АУ и должника.</param>
        /// <param name="относительный_путь">Путь к файлу относительно папки Файловое хранилище/&lt;Должник&gt;/&lt;Управляющий&gt;/&lt;ГГГГ&gt;/&lt;Тип процедуры&gt;/&lt;Номер &amp; Дата процедуры&gt;/&lt;Участие&gt;/&lt;&gt;/ ; напр."Ул.Процесса/2 Предварительное судебное заседание - 0000"</param>
        /// <param name="textContent">Содержимое html/xml/json/..</param>
        /// <param name="binaryContent">Содержимое docx/DOC/..</param>
        /// <param name="открыть_UI">Нужно запустить открытие файла средствами ОС.</param>
        public virtual string сохранить_в_процедуре(valvinia.mod.IПроцедура процедура, string относительный_путь, string textContent, byte[] binaryContent, bool открыть_UI = false)
        {
            // The progress form is shown before any work. On success it is closed before
            // returning. On an exception the catch closes it too, and the exception is
            // still rethrown.
            IProgress2 lf = Progress2.Create();
            lf.ShowForm("Сохранение офисного документа", false, m_owner_form);

            try
            {
                // Throws on an empty path or missing content, so the open step below runs only
                // after a file was written.
                string локальный_путь_в_файловом_хранилище_договора = SaveToProcedure(lf, процедура, относительный_путь, textContent, binaryContent);

                // File.Exists guards the OS launch; Process.Start on a document path opens it with
                // the program associated with its extension.
                if (открыть_UI && !string.IsNullOrEmpty(локальный_путь_в_файловом_хранилище_договора)
                    && File.Exists(локальный_путь_в_файловом_хранилище_договора))
                {
                    lf.AddMessageToLog("Запускаем открытие документа '" + локальный_путь_в_файловом_хранилище_договора + "' ..");
                    Process.Start(локальный_путь_в_файловом_хранилище_договора);
                }

                lf.CloseForm();
                return локальный_путь_в_файловом_хранилище_договора;
            }
            catch (Exception ex)
            {
                // The error is logged and shown to the user here; the plain throw below keeps the
                // original stack trace for callers.
                _log.Error("Ошибка при сохранении документа из модуля.", ex);
                Alert.Error("Произошла ошибка при сохранении документа из модуля.", ex);
                lf.CloseForm();

                throw;
            }
        }

        #endregion

        #region Реализация записи в папку процедуры

        /// <summary>
        /// Does the actual save and returns the absolute path written. SafeSelectManProcId runs on
        /// its own connection built from the connection string before this method opens the second
        /// one, which is used for the storage folder and the action log.
        /// </summary>
        private string SaveToProcedure(IProgress2 lf, valvinia.mod.IПроцедура процедура, string относительный_путь, string textContent, byte[] binaryContent)
        {
            // Both checks run before any database access, so bad input fails without touching the
            // storage.
            if (string.IsNullOrWhiteSpace(относительный_путь))
                throw new ArgumentException("относительный_путь is empty", nameof(относительный_путь));

            // Either content may be null but not both; if both are given, the bytes win and the
            // text is ignored.
            if (textContent == null && binaryContent == null)
                throw new ArgumentException("Не передано содержимое документа");

            System.Guid manProcId = SafeSelectManProcId(GARTARO.DBHelpers.DbConnectionUtils.GetConnectionStringByConfig(), процедура);

            lf.AddMessageToLog("Открываем базу данных..");
            using (IDbConnection connection = GARTARO.DBHelpers.DbConnectionUtils.GetConnectionByConfig())
            {
                connection.Open();

                lf.AddMessageToLog(".. открыли. Строим путь до папки процедуры..");
                // Root folder of the procedure; the relative path's own subfolders are appended
                // and created by FilePathHelper.ResolveInProcedure.
                string procedureFolder = new GARTARO.Data.CS.FileStorage.BO.FileStorageBO(connection)
                    .GetProcedureFolder(manProcId, null);

                // The extension is swapped before name resolution, so conflicts are checked
                // against existing .doc files: "Акты/Акт.html" is resolved as "Акты/Акт.doc" and
                // becomes "Акты/Акт (2).doc" if that file exists under the default policy.
                bool isHtml = IsHtmlPath(относительный_путь);
                string relativeResolved = isHtml
                    ? Path.ChangeExtension(относительный_путь, ".doc")
                    : относительный_путь;

                string fpath = FilePathHelper.ResolveInProcedure(
                    procedureFolder, relativeResolved, FileNameOptions);

                lf.AddMessageToLog(".. путь: '" + fpath + "'. Сохраняем..");

                // Bytes take priority; only text content is interpreted, either as HTML or as
                // Base64.
                if (binaryContent != null)
                {
                    File.WriteAllBytes(fpath, binaryContent);
                }
                else if (isHtml)
                {
                    ConvertHtmlToDoc(lf, fpath, textContent);
                }
                else
                {
                    // Non-HTML text must be Base64; Convert.FromBase64String throws
                    // FormatException otherwise, and the catch in сохранить_в_процедуре reports
                    // it.
                    File.WriteAllBytes(fpath, Convert.FromBase64String(textContent));
                }

                // The log entry is written only after the file is on disk, on the same open
                // connection, and it stores the final path including any conflict suffix.
                ActionLogController.CreateNewRecordInDB(connection,
                    ActionLogController.GetDbModel(manProcId, m_current_user_id,
                        "Генерация документа", "Документы", "", "", Guid.Empty, Guid.Empty,
                        DateTime.Now, fpath));

                lf.AddMessageToLog(".. сохранили в журнал.");
                return fpath;
            }
        }

        /// <summary>
        /// Detects HTML by extension, ignoring case: "a.HTML" and "a.html" match, "a.htm" does not;
        /// a path with no extension matches only when the whole path is "html".
        /// </summary>
        private static bool IsHtmlPath(string path)
        {
            var ext = Path.GetExtension(path) ?? "";
            if (string.IsNullOrEmpty(ext))
                return string.Equals(path, "html", StringComparison.OrdinalIgnoreCase);
            return string.Equals(ext, ".html", StringComparison.OrdinalIgnoreCase)
                || string.Equals(ext, "html", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Writes a temporary .html next to docPath with the same base name, has HtmlToWord convert
        /// it, then deletes it. The temporary file would collide with an existing .html of that
        /// name, whose content is restored afterwards.
        /// </summary>
        private static void ConvertHtmlToDoc(IProgress2 lf, string docPath, string htmlContent)
        {
            // The temporary .html shares the .doc's folder and base name, e.g. "Акт (2).doc" gives
            // "Акт (2).html"; HtmlToWord receives only this .html path.
            string directory = Path.GetDirectoryName(docPath);
            string baseName = Path.GetFileNameWithoutExtension(docPath);
            string htmlPath = Path.Combine(directory, baseName + ".html");

            lf.AddMessageToLog("Сохраняем HTML в '" + htmlPath + "'..");
            byte[] existingHtml = File.Exists(htmlPath) ? File.ReadAllBytes(htmlPath) : null;
            File.WriteAllText(htmlPath, htmlContent, Encoding.UTF8);

            try
            {
                lf.AddMessageToLog("Преобразуем в '" + docPath + "'..");
                OBVEVO.Reports.BO.ComBO.HtmlToWord(htmlPath, true, false);
            }
            finally
            {
                if (existingHtml != null)
                    File.WriteAllBytes(htmlPath, existingHtml);
            }

            lf.AddMessageToLog("Удаляем '" + htmlPath + "'..");
            // Deleted only when no .html existed before; otherwise the restored original stays in
            // place.
            if (existingHtml == null && File.Exists(htmlPath))
                File.Delete(htmlPath);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Returns the procedure's own ama_id when present; otherwise it looks up ManagerProcedure
        /// by the manager's and debtor's ama_id and requires exactly one row. Guid.Parse throws
        /// FormatException on a malformed id.
        /// </summary>
        private System.Guid SafeSelectManProcId(string connection_string, valvinia.mod.IПроцедура процедура)
        {
            if (!string.IsNullOrEmpty(процедура.ama_id))
                return System.Guid.Parse(процедура.ama_id);

            using (var db = valvinia.db.Connection.Create(connection_string))
            {
                valvinia.db.Rows rows = db.execute_query(@"select manproc_id
                      from ManagerProcedure
                      where manager_id=@manager_id and deptor_id=@deptor_id;",
                      new { manager_id = System.Guid.Parse(процедура.АУ.ama_id), deptor_id = System.Guid.Parse(процедура.должник.ama_id) });

                // E.g. two procedures for the same manager and debtor give "found 2 rows ..."
                // instead of picking one of them.
                if (rows.Count != 1)
                    throw new Exception(string.Format("found {0} rows for manager_id={1} and deptor_id={2}", rows.Count, процедура.АУ.ama_id, процедура.должник.ama_id));

                dynamic r = rows[0];
                return r.manproc_id;
            }
        }

        #endregion
    }

    #region FileNameOptions / FilePathHelper

    /// <summary>
    /// Что делать, если файл с таким именем уже существует.
    /// </summary>
    public enum FileConflictPolicy
    {
        NumberInParens,      // " (2)", " (3)", ...
        UnderscoreNumber,    // "_2", "_3", ...
        Ticks,               // "_{ticks}"
        Overwrite            // перезаписать существующий
    }

    /// <summary>
    /// Опции разрешения конфликтов имён файлов.
    /// </summary>
    public class FileNameOptions
    {
        /// <summary>
        /// Ticks and Overwrite ignore NumberStart; only the two numbering policies read it.
        /// </summary>
        public FileConflictPolicy Conflict { get; set; } = FileConflictPolicy.NumberInParens;

        /// <summary>Число, с которого начинается нумерация (если выбранный Conflict — NumberInParens/UnderscoreNumber).</summary>
        public int NumberStart { get; set; } = 2;

        /// <summary>Необходимый максимальный путь файла. 0 — проверка отключена.</summary>
        public int MaxPathLength { get; set; } = 254;
    }

    /// <summary>
    /// Creates missing directories but writes no files; the caller writes to the returned path.
    /// </summary>
    public static class FilePathHelper
    {
        /// <summary>
        /// Возвращает путь для записи файла в папку <paramref name="directory"/>.
        /// Если файл с таким именем уже существует — разрешает конфликт по <paramref name="options"/>.
        /// </summary>
        public static string Resolve(string directory, string fileName, FileNameOptions options = null)
        {
            if (string.IsNullOrWhiteSpace(directory))
                throw new ArgumentException("directory is empty", nameof(directory));
            if (string.IsNullOrWhiteSpace(fileName))
                throw new ArgumentException("fileName is empty", nameof(fileName));

            // Null options mean the defaults: NumberInParens starting from 2, with a 254-character
            // limit.
            options = options ?? new FileNameOptions();

            // не создаём папку существующую
            if (!Directory.Exists(directory))
                Directory.CreateDirectory(directory);

            // Split so that suffixes go before the extension: "Акт.doc" becomes "Акт (2).doc", not
            // "Акт.doc (2)".
            string name = Path.GetFileNameWithoutExtension(fileName);
            string ext = Path.GetExtension(fileName);

            // Политика Ticks — сразу уникальное имя
            if (options.Conflict == FileConflictPolicy.Ticks)
            {
                return ResolveWithTicks(directory, name, ext, options.MaxPathLength);
            }

            string candidate = Path.Combine(directory, name + ext);
            // Overwrite returns the original name even when the file exists; for the other
            // policies the name is returned unchanged when it is free.
            if (options.Conflict == FileConflictPolicy.Overwrite || !File.Exists(candidate))
                return EnsurePathLength(candidate, options.MaxPathLength);

            // Counts up from NumberStart until a free name is found: with "Акт.doc" and "Акт
            // (2).doc" present, the loop tries (2), then returns "Акт (3).doc".
            int counter = options.NumberStart;
            while (true)
            {
                string newName;
                switch (options.Conflict)
                {
                    case FileConflictPolicy.UnderscoreNumber:
                        newName = $"{name}_{counter}{ext}";
                        break;
                    case FileConflictPolicy.NumberInParens:
                    // Any other value, including an undefined one, falls back to parentheses;
                    // Ticks and Overwrite never reach this switch.
                    default:
                        newName = $"{name} ({counter}){ext}";
                        break;
                }

                candidate = Path.Combine(directory, newName);
                if (!File.Exists(candidate))
                    return EnsurePathLength(candidate, options.MaxPathLength);

                counter++;
            }
        }

        /// <summary>
        /// Удобный метод: объединяет <paramref name="procedureFolder"/> с <paramref name="relativePath"/>
        /// и разрешает конфликт имён.
        /// </summary>
        public static string ResolveInProcedure(string procedureFolder, string relativePath, FileNameOptions options = null)
        {
            if (string.IsNullOrWhiteSpace(procedureFolder))
                throw new ArgumentException("procedureFolder is empty", nameof(procedureFolder));
            if (string.IsNullOrWhiteSpace(relativePath))
                throw new ArgumentException("relativePath is empty", nameof(relativePath));

            // Splits the relative path: "Акты/Акт.doc" gives directory "Акты" and file "Акт.doc";
            // a bare name gives an empty directory, so the file lands in the procedure folder
            // itself.
            string directory = Path.GetDirectoryName(relativePath) ?? "";
            string fileName = Path.GetFileName(relativePath);
            return Resolve(Path.Combine(procedureFolder, directory), fileName, options);
        }

        private static string ResolveWithTicks(string directory, string name, string ext, int maxPathLength)
        {
            string candidate;
            do
            {
                // The name is rebuilt from the current tick count each time an existing file is
                // hit, giving names like "Акт_<ticks>.doc".
                candidate = Path.Combine(directory, $"{name}_{DateTime.Now.Ticks}{ext}");
            } while (File.Exists(candidate));

            return EnsurePathLength(candidate, maxPathLength);
        }

        private static string EnsurePathLength(string path, int maxLength)
        {
            // A limit of 0 or below disables the check; with the default 254, a path of 255
            // characters throws.
            if (maxLength > 0 && path.Length > maxLength)
                throw new PathTooLongException("Слишком длинный путь: " + path);

            return path;
        }
    }

    #endregion
}
