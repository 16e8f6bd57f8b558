/*
 * Saves a generated document into a procedure's folder in the file storage under a name made
 * unique by an appended tick count, then records the save in the user action log. The text entry
 * point treats .html paths as HTML, which is turned into a .doc through a temporary .html file and
 * HtmlToWord; any other text is decoded from Base64 into a .doc, and the result can be opened
 * through the OS. The binary entry point writes the bytes under the source extension. Both resolve
 * the procedure id first, then open a connection, get the procedure folder from the storage and
 * create the subfolder taken from the relative path.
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
    public class Генератор_документов : valvinia.mod.bind_gartaro.IГенератор_документов
    {
        public Генератор_документов()
        {
        }

        private static readonly ILog _log = LogManager.GetLogger(typeof(Генератор_документов));

        /// <summary>
        /// Recorded as the acting user in each action log entry; it stays Guid.Empty unless the
        /// caller assigns it.
        /// </summary>
        public System.Guid m_current_user_id = System.Guid.Empty;
        /// <summary>
        /// Owner of the progress form; null until the caller assigns it.
        /// </summary>
        public Form m_owner_form;

        /// <summary>
        /// Shows a progress form around the save; on success it opens the file with its associated
        /// program when открыть_UI is set and the file exists, then closes the form.
        /// </summary>
        public virtual void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_content, bool открыть_UI = false)
        {
            IProgress2 lf = Progress2.Create();
            lf.ShowForm("Сохранение офисного документа", false, m_owner_form);

            try
            {
                string локальный_путь_в_файловом_хранилище_договора = учесть_сгенерированный_документ_получить_файл(lf, процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_content);

                if (открыть_UI && !string.IsNullOrEmpty(локальный_путь_в_файловом_хранилище_договора) && File.Exists(локальный_путь_в_файловом_хранилище_договора))
                {
                    lf.AddMessageToLog("Запускаем открытие документа '" + локальный_путь_в_файловом_хранилище_договора + "' ..");
                    Process.Start(локальный_путь_в_файловом_хранилище_договора);
                }

                lf.CloseForm();
            }
            catch (Exception ex)
            {
                // Errors are logged and shown to the user before being rethrown to the caller.
                _log.Error("Ошибка при сохранении документа из модуля.", ex);
                Alert.Error("Произошла ошибка при сохранении документа из модуля.", ex);

                throw ex;
            }
        }

        /// <summary>
        /// Uses the procedure's ama_id when present; otherwise it expects exactly one
        /// ManagerProcedure row for the manager's and debtor's ama_ids and throws on any other
        /// count.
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

                if (rows.Count != 1)
                    throw new Exception(string.Format("found {0} rows for manager_id={1} and deptor_id={2}", rows.Count, процедура.АУ.ama_id, процедура.должник.ama_id));

                dynamic r = rows[0];
                return r.manproc_id;
            }
        }

        /// <summary>
        /// The id lookup runs on its own connection before this method opens the one used for the
        /// storage folder and the action log.
        /// </summary>
        private string учесть_сгенерированный_документ_получить_файл(IProgress2 lf, valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_content)
        {
            System.Guid manProcId = SafeSelectManProcId(GARTARO.DBHelpers.DbConnectionUtils.GetConnectionStringByConfig(), процедура);

            lf.AddMessageToLog("Открываем базу данных..");
            using (IDbConnection connection = GARTARO.DBHelpers.DbConnectionUtils.GetConnectionByConfig())
            {
                connection.Open();

                lf.AddMessageToLog(".. открыли. Строим путь до папки процедуры..");
                string String_оперативного_хранилища = new GARTARO.Data.CS.FileStorage.BO.FileStorageBO(connection).GetProcedureFolder(manProcId, null);

                // подпапки
                lf.AddMessageToLog("..построили. Проверяем и создаём при необходимости папку для файла..");
                // Path.GetDirectoryName of a bare file name is empty, so such a file goes straight
                // into the procedure folder.
                string procedureFileDirectoryPath = Path.Combine(String_оперативного_хранилища, Path.GetDirectoryName(локальный_путь_к_файлу_в_файловом_хранилище_процедуры));
                if (!Directory.Exists(procedureFileDirectoryPath))
                    Directory.CreateDirectory(procedureFileDirectoryPath);

                string фname = Path.GetFileNameWithoutExtension(локальный_путь_к_файлу_в_файловом_хранилище_процедуры);
                long add_ticks = DateTime.Now.Ticks;
                // The output name always ends in .doc, whatever the source extension:
                // "Акты/Акт.html" and "Акты/Акт.bin" both become "Акты/Акт_<ticks>.doc".
                string file_name_for_ProcedureList = фname + "_" + add_ticks + ".doc";
                string fpath = Path.Combine(procedureFileDirectoryPath, фname + "_" + add_ticks + ".doc");

                string sourceExtension = Path.GetExtension(локальный_путь_к_файлу_в_файловом_хранилище_процедуры);
                // Only ".html" matches, in any case; Path.GetExtension includes the dot, so ".htm"
                // takes the Base64 branch.
                if (string.Equals(sourceExtension, ".html", StringComparison.InvariantCultureIgnoreCase)
                    || string.Equals(sourceExtension, "html", StringComparison.InvariantCultureIgnoreCase))
                {
                    // если создается временный файл, потом преобразуется в doc
                    ConvertHtmlToPdf(lf, procedureFileDirectoryPath, file_name_for_ProcedureList, file_content);
                }
                else
                {
                    // содержимое передано в base64
                    byte[] bytesFromFile = Convert.FromBase64String(file_content);
                    // Convert.FromBase64String throws FormatException on non-Base64 text before
                    // anything is written.
                    File.WriteAllBytes(fpath, bytesFromFile);
                }

                // The action log entry is written after the file exists, on the same connection,
                // and records the full path with the tick suffix.
                lf.AddMessageToLog(".. удалили. Сохраняем запись журнал действий пользователя..");

                // запись в журнал действий пользователя
                ActionLogController.CreateNewRecordInDB(connection, ActionLogController.GetDbModel(manProcId, m_current_user_id, "Генерация документа", "Документы", "", "", Guid.Empty, Guid.Empty, DateTime.Now, fpath));
                lf.AddMessageToLog(".. сохранили в журнал.");

                return fpath;
            }
        }

        /// <summary>
        /// Writes the HTML as UTF-8 to a temporary file named like the target .doc but ending in
        /// .html, passes that path to HtmlToWord, then deletes the temporary file. The .doc path
        /// appears only in progress messages; HtmlToWord receives the .html path alone, so the two
        /// share folder and base name.
        /// </summary>
        private static void ConvertHtmlToPdf(IProgress2 lf, string folder_fpath, string docFileName, string file_content)
        {
            string docFileNameWithoutExtension = Path.GetFileNameWithoutExtension(docFileName);
            string htmlTemporaryPath = Path.Combine(folder_fpath, docFileNameWithoutExtension + ".html");
            string docFilePath = Path.Combine(folder_fpath, docFileName);

            lf.AddMessageToLog(".. проверили. Сохраняем содержимое в '" + htmlTemporaryPath + "'..");
            File.WriteAllText(htmlTemporaryPath, file_content, Encoding.UTF8);

            lf.AddMessageToLog(".. сохранили. Преобразуем в " + docFilePath + " ..");
            OBVEVO.Reports.BO.ComBO.HtmlToWord(htmlTemporaryPath, true, false);

            lf.AddMessageToLog(".. преобразовали. Удаляем '" + htmlTemporaryPath + "' ..");
            File.Delete(htmlTemporaryPath);
        }

        #region Сохранение документа в папке процедуры
        /// <summary>
        /// Сохраняет документ в папке процедуры /Файловое хранилище/(Должник)/(Управляющий)/ГГГГ/(Тип процедуры)/(Номер &amp; Дата процедуры)/(Участие)/...
        /// Путь задаётся относительно папки процедуры; к имени файла добавляется _{ticks}, расширение сохраняется.
        /// </summary>
        /// <param name="процедура">Процедура; используется её ama_id, либо ama_id АУ и должника.</param>
        /// <param name="локальный_путь_к_файлу_в_файловом_хранилище_процедуры">Путь к файлу относительно папки процедуры.</param>
        /// <param name="file_content">массив байтов содержимого документа</param>
        public virtual void учесть_бинарный_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, byte[] file_content)
        {
            IProgress2 lf = Progress2.Create();
            lf.ShowForm("Сохранение офисного документа", false, m_owner_form);

            try
            {
                // The returned path is not used here, and the file is not opened afterwards.
                учесть_сгенерированный_бинарный_документ_получить_файл(lf, процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_content);

                lf.CloseForm();
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при сохранении документа из модуля.", ex);
                Alert.Error("Произошла ошибка при сохранении документа из модуля.", ex);

                throw ex;
            }
        }

        /// <summary>
        /// Follows the same steps as the text variant, but keeps the source extension and writes
        /// the bytes directly.
        /// </summary>
        private string учесть_сгенерированный_бинарный_документ_получить_файл(IProgress2 lf, valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, byte[] fileContent)
        {
            System.Guid manProcId = SafeSelectManProcId(GARTARO.DBHelpers.DbConnectionUtils.GetConnectionStringByConfig(), процедура);

            lf.AddMessageToLog("Открываем базу данных..");
            using (IDbConnection connection = GARTARO.DBHelpers.DbConnectionUtils.GetConnectionByConfig())
            {
                connection.Open();

                lf.AddMessageToLog(".. открыли. Строим путь до папки процедуры..");
                string String_оперативного_хранилища = new GARTARO.Data.CS.FileStorage.BO.FileStorageBO(connection).GetProcedureFolder(manProcId, null);

                // подпапки
                lf.AddMessageToLog("..построили. Проверяем и создаём при необходимости папку для файла..");
                string procedureFileDirectoryPath = Path.Combine(String_оперативного_хранилища, Path.GetDirectoryName(локальный_путь_к_файлу_в_файловом_хранилище_процедуры));
                if (!Directory.Exists(procedureFileDirectoryPath))
                    Directory.CreateDirectory(procedureFileDirectoryPath);

                string фname = Path.GetFileNameWithoutExtension(локальный_путь_к_файлу_в_файловом_хранилище_процедуры);
                string fileExtension = Path.GetExtension(локальный_путь_к_файлу_в_файловом_хранилище_процедуры);
                long add_ticks = DateTime.Now.Ticks;
                // E.g. "Сканы/Паспорт.pdf" becomes "Сканы/Паспорт_<ticks>.pdf" inside the
                // procedure folder.
                string file_name_for_ProcedureList = фname + "_" + add_ticks + fileExtension;
                string fpath = Path.Combine(procedureFileDirectoryPath, file_name_for_ProcedureList);

                lf.AddMessageToLog(".. проверили. Сохраняем содержимое в '" + fpath + "'..");
                // A null byte array goes straight to File.WriteAllBytes, which throws
                // ArgumentNullException after the folder was already created.
                File.WriteAllBytes(fpath, fileContent);

                // запись в журнал действий пользователя
                ActionLogController.CreateNewRecordInDB(connection, ActionLogController.GetDbModel(manProcId, m_current_user_id, "Генерация документа", "Документы", "", "", Guid.Empty, Guid.Empty, DateTime.Now, fpath));
                lf.AddMessageToLog(".. сохранили в журнал.");

                return fpath;
            }
        }
        #endregion
    }
}
