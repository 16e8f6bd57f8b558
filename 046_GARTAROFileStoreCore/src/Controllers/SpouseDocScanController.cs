using GARTARO.FileStore.Core.Interfaces;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core.Controllers
{
    /// <summary>
    /// Контроллер ответственный за документы супругов (новые/старые)
    /// </summary>
    public class SpouseDocScanController : IDisposable
    {
        /// <summary>
        /// Тип документа: "Свидетельство о заключении брака"
        /// </summary>
        public const string TYPE_MARRIAGE_CERT = "свидетельство_о_заключении_брака";

        /// <summary>
        /// Тип документа: "Свидетельство о расторжении брака"
        /// </summary>
        public const string TYPE_DIVORCE_CERT = "свидетельство_о_расторжении_брака";

        /// <summary>
        /// Тип документа: "Свидетельство о смерти супруга"
        /// </summary>
        public const string TYPE_DEATH_CERT = "свидетельство_о_смерти_супруга";

        /// <summary>
        /// Тип документа: "Брачный договор"
        /// </summary>
        public const string TYPE_MARRIAGE_CONTRACT = "брачный_договор";

        /// <summary>
        /// Лог
        /// </summary>
        private readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(SpouseDocScanController));

        /// <summary>
        /// Контроллер выбора файла документа
        /// </summary>
        private readonly SelectDocumentController _selectDocController = new SelectDocumentController();

        /// <summary>
        /// Контроллер вывода предупреждающих сообщений, уведомлений и т.д.
        /// </summary>
        private readonly IDocScanControllerAlert _alert = new DocScanControllerAlert();

        /// <summary>
        /// Путь до файлового хранилища документов по супругу
        /// </summary>
        private string _spouseFolder;

        /// <summary>
        /// Список доступных типов документов
        /// Пример: { 'тип документа', 'информация о типе документа' }
        /// </summary>
        private Dictionary<string, DocumentTypeInfo> _availableDocTypes;

        /// <summary>
        /// Словарь старых файлов по типам документов
        /// Пример: { 'тип документа', 'название файла' }
        /// </summary>
        private Dictionary<string, string> _oldFiles;

        /// <summary>
        /// Словарь текущих файлов по типам документов
        /// Пример: { 'тип документа', 'название файла' }
        /// </summary>
        private Dictionary<string, string> _currentFiles;

        /// <summary>
        /// Full paths of old scans whose backup copy to the temp folder failed; replacing or
        /// deleting such a file is allowed only after a retried backup succeeds.
        /// </summary>
        private HashSet<string> _failedToBackupFiles = new HashSet<string>();

        /// <summary>
        /// Set when a restore in CancelChanges fails, so Dispose keeps the temp folder with the
        /// backups.
        /// </summary>
        private bool _restoreFailed;

        /// <summary>
        /// Путь до временного хранилища
        /// </summary>
        private string _tempFolder;

        /// <summary>
        /// Путь до временного хранилища АМА
        /// </summary>
        private string _amaTemp;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="spouseFolder">путь до папки супруга в файловом хранилище</param>
        /// <param name="spouse">супруг/супруга</param>
        public SpouseDocScanController(string spouseFolder, Spouse spouse)
        {
            // Must be assigned first, because GetOldFilesDictionary below resolves relative file
            // names against this folder through GetFullPath.
            _spouseFolder = spouseFolder;
            _availableDocTypes = GetAvailableDocumentTypes();
            // Only documents whose file actually exists on disk get in here, so a type with a
            // stored path but a missing file counts as having no old scan.
            _oldFiles = GetOldFilesDictionary(spouse);
            // Starts as a copy of the old files; from here on only this dictionary changes, while
            // _oldFiles keeps the state to restore in CancelChanges.
            _currentFiles = GetCurrentFilesDictionary();

            _amaTemp = Path.Combine(Path.GetTempPath(), "ama_temp");
            // A new GUID per instance keeps several open forms from sharing or overwriting each
            // other's backups under the common ama_temp folder.
            _tempFolder = Path.Combine(_amaTemp, "spouse_" + Guid.NewGuid().ToString());
            // Backups are taken at once, before any add or delete can touch the originals; files
            // that fail to copy are remembered in _failedToBackupFiles and retried later.
            CopyOldFilesToTemp();
        }

        /// <summary>
        /// Открыть файл
        /// </summary>
        /// <param name="filename">путь до файла</param>
        /// <param name="owner">окно для предупреждения</param>
        public void OpenDocument(string filename, IWin32Window owner = null)
        {
            var path = GetFullPath(filename);

            if (path != null && File.Exists(path))
            {
                // Opens the file in the program associated with its extension.
                Process.Start(path);
            }
            else
            {
                // path is null here when filename was empty, so the message then shows an empty
                // path.
                _alert.Warning(owner, "Документ '" + path + "' не найден по указанному пути.");
            }
        }

        /// <summary>
        /// Открыть диалог выбора файла документа
        /// </summary>
        /// <returns>Путь выбранного файла, null - в случае отмены</returns>
        public string SelectDocument(IWin32Window owner = null)
        {
            return _selectDocController.SelectDocument(owner);
        }

        /// <summary>
        /// Можно ли добавить новый документ по супругу заданного типа с выбранного пути
        /// </summary>
        /// <param name="selectedPath">Выбранный путь</param>
        /// <param name="docType">Тип документа</param>
        /// <param name="owner">Окно для предупреждения</param>
        /// <returns>Можно ли добавить</returns>
        public bool CanAddDocument(string selectedPath, string docType, IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(selectedPath))
            {
                return false;
            }

            DocumentTypeInfo docTypeInfo = null;
            // An unknown document type gives null and makes the add impossible.
            _availableDocTypes.TryGetValue(docType, out docTypeInfo);
            if (docTypeInfo == null)
            {
                return false;
            }

            string ext = Path.GetExtension(selectedPath);
            // The stored name comes from the document type, with the chosen file's extension kept,
            // e.g. "scan.pdf" for a marriage certificate becomes "о_заключении_брака.pdf".
            string docFilename = docTypeInfo.DocumentFileName + ext;
            string destFilePath = Path.Combine(_spouseFolder, docFilename);

            if (_currentFiles.ContainsKey(docType))
            {
                var message = "Документ с типом " + docTypeInfo.Text + " уже есть в файловом хранилище. При сохранении нового документа старый будет удален.\r\n\r\nПродолжить сохранение документа?";
                // Choosing "No" cancels the add and leaves the existing file untouched.
                if (_alert.YesNo(owner, message))
                {
                    var fullpath = GetFullPath(_currentFiles[docType]);
                    // An old scan without a backup must not be overwritten, since CancelChanges
                    // could not bring it back; the backup is retried here, and the add is refused
                    // if it fails again.
                    if(_failedToBackupFiles.Contains(fullpath))
                    {
                        try
                        {
                            CopyFileToDir(fullpath, _tempFolder);
                            _failedToBackupFiles.Remove(fullpath);
                        }
                        catch
                        {
                            _alert.Warning(owner, "Не удалось создать резервную копию старого скана документа по супругу '" + fullpath + "', поэтому добавление нового документа невозможно.\r\n\r\nПопробуйте переоткрыть форму свойств супруга.");
                            return false;
                        }
                    }
                }
                else
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Добавить документ на задний план с пометкой "новый"
        /// (не сохраняется подтверждение родителю).
        /// </summary>
        /// <param name="selectedPath">путь до источника</param>
        /// <param name="docType">тип документа</param>
        /// <param name="owner">Окно для предупреждения</param>
        /// <returns>Название файла в случае успешного завершения, null в случае ошибки</returns>
        public string AddDocument(string selectedPath, string docType, IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(selectedPath))
            {
                return null;
            }

            try
            {
                // получаем полное имя файла, который будем использовать в файловом хранилище
                DocumentTypeInfo docTypeInfo = null;
                _availableDocTypes.TryGetValue(docType, out docTypeInfo);
                if (docTypeInfo == null)
                {
                    return null;
                }
                string ext = Path.GetExtension(selectedPath);
                string docFilename = docTypeInfo.DocumentFileName + ext;
                string destFilePath = Path.Combine(_spouseFolder, docFilename);

                // The previous file for this type is removed before the copy, because a new scan
                // with another extension would otherwise leave two files for one type; the
                // original is expected to sit in the temp backup already.
                if (_currentFiles.ContainsKey(docType))
                {
                    // current dict
                    var path = GetFullPath(_currentFiles[docType]);
                    if (File.Exists(path))
                    {
                        File.Delete(path);
                    }
                    _currentFiles.Remove(docType);
                }

                // Overwrites any file of the same name and creates the spouse folder if it does
                // not exist yet.
                FileCopy(selectedPath, destFilePath);
                // Recorded only after the copy succeeded, so a failed copy leaves no entry
                // pointing at a missing file.
                _currentFiles.Add(docType, docFilename);
                return docFilename;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при добавлении документа супруга в файловое хранилище.", ex);
                _alert.Warning(owner, "Произошла ошибка при добавлении документа супруга в файловое хранилище.\r\n\r\n" + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Попытаться удалить файл скана документа по данному супругу. Старый скан будет
        /// в истории (временная папка), по которой в БД залиты данные.
        /// </summary>
        /// <param name="filename">путь до файла</param>
        /// <param name="docType">тип документа</param>
        /// <param name="owner">Окно для предупреждения</param>
        /// <returns>Можно ли удалить</returns>
        public bool CanDeleteDocument(string filename, string docType, IWin32Window owner = null)
        {
            try
            {
                // The file being deleted is not the one currently registered for this type, so no
                // backed-up original is at stake.
                if (_currentFiles.ContainsKey(docType) && _currentFiles[docType] != filename)
                {
                    return true;
                }

                // если это старый скан - то защита не сработает, т.к. словарь текущих файлов хранит только заменённые/добавленные файлы
                if (!_currentFiles.ContainsKey(docType))
                {
                    return true;
                }

                var p = GetFullPath(filename);
                // Deleting an old scan that has no backup would make it unrecoverable on cancel,
                // so the backup is retried first and the delete is refused if it fails.
                if (!string.IsNullOrEmpty(docType) && File.Exists(p) && _failedToBackupFiles.Contains(p))
                {
                    try
                    {
                        CopyFileToDir(p, _tempFolder);
                        _failedToBackupFiles.Remove(p); // теперь файл успешно сохранён в истории
                    }
                    catch
                    {
                        _alert.Warning(owner, "Не удалось создать резервную копию старого скана документа по супругу '" + p + "', поэтому удаление документа невозможно.\r\n\r\nПопробуйте переоткрыть форму свойств супруга.");
                        return false;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                _alert.Warning(owner, "Произошла ошибка при проверке возможности удаления документа супруга: \"" + ex.Message + "\"");
                _log.Error("Произошла ошибка при проверке возможности удаления документа супруга.", ex);
                return false;
            }
        }

        /// <summary>
        /// Попытаться удалить файл скана документа по данному супругу. Старый скан будет
        /// в истории (временная папка), по которой в БД залиты данные.
        /// </summary>
        /// <param name="docType">тип документа</param>
        /// <param name="owner">Окно для предупреждения</param>
        /// <returns>Удалось ли удалить</returns>
        public bool DeleteDocument(string docType, IWin32Window owner = null)
        {
            try
            {
                // A type with no current file is treated as already deleted, and true is returned.
                if (!_currentFiles.ContainsKey(docType))
                {
                    return true;
                }

                var path = GetFullPath(_currentFiles[docType]);

                if (File.Exists(path))
                {
                    // Only the file in the store is removed; the backup in the temp folder stays
                    // for CancelChanges.
                    File.Delete(path);
                }

                if (!string.IsNullOrEmpty(docType) && _currentFiles.ContainsKey(docType)) // удаляем и из списка текущих документов
                {
                    _currentFiles.Remove(docType);
                }

                return true;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при удалении скана документа супруга из файлового хранилища.", ex);
                _alert.Warning(owner, "Произошла ошибка при удалении скана документа супруга из файлового хранилища.\r\n\r\n" + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Получить путь к документу супруга
        /// </summary>
        /// <param name="filename">имя файла</param>
        /// <returns>путь до файла</returns>
        public string GetSpouseDocumentPath(string filename)
        {
            return GetFullPath(filename);
        }

        /// <summary>
        /// Вернуть файловые сканы документов по супругу к начальному состоянию.
        /// </summary>
        public void CancelChanges()
        {
            // удаляем добавленные файлы, которые не прошли подтверждение
            foreach (var tdocType in _availableDocTypes.Keys)
            {
                // First pass: scans added for types that had no old file are deleted, since
                // nothing needs to be restored in their place.
                string docOldFilename = null;
                string docCurrentFilename = null;
                _oldFiles.TryGetValue(tdocType, out docOldFilename);
                _currentFiles.TryGetValue(tdocType, out docCurrentFilename);

                // When an old file exists it is handled by the restore pass below instead.
                if (docOldFilename == null && docCurrentFilename != null)
                {
                    var filepath = GetFullPath(docCurrentFilename);
                    if (File.Exists(filepath))
                    {
                        try
                        {
                            File.Delete(filepath);
                        }
                        catch (Exception ex)
                        {
                            var errMsg = "Произошла ошибка при удалении файла нового скана документа по супругам, который не прошёл подтверждение. Путь до файла: '{0}'. Ошибка: '{1}'.";
                            // A failed delete is only logged, so cancelling continues for the
                            // remaining types.
                            _log.ErrorFormat(errMsg, filepath, ex.Message);
                        }
                    }
                }
            }


            // No temp folder means no backup was ever written, so there is nothing to restore.
            if (!Directory.Exists(_tempFolder))
            {
                return;
            }

            // если все копии прошли без исключений - удаляем временную папку
            // если каких-либо ошибок возникло - не удаляем временную папку, дабы не потерять ссылки на файлы истории
            bool isCopied = true;

            foreach (var kvp in _oldFiles)
            {
                var docType = kvp.Key;
                var docFilename = kvp.Value;

                // Second pass: every old scan is restored from its backup to its original name in
                // the spouse folder.
                var destFilePath = Path.Combine(_spouseFolder, docFilename); // файл в файловом хранилище
                var sourceFilePath = Path.Combine(_tempFolder, Path.GetFileName(docFilename)); // оригинальный файл в временной папке

                if (File.Exists(sourceFilePath))
                {
                    string currentFilename = null;
                    _currentFiles.TryGetValue(docType, out currentFilename);
                    string currentFilepath = null;

                    if (currentFilename != null)
                    {
                        currentFilepath = GetFullPath(currentFilename); // файл в файловом хранилище

                        // если файл не был заменён - нет необходимости заменять файл по одинаковыми хэшами: смысла не имеет, а время занимает
                        if (currentFilepath == destFilePath)
                        {
                            var hash1 = GetHashSum(sourceFilePath);
                            var hash2 = GetHashSum(currentFilepath);
                            // A null hash means one file could not be read, and the file is then
                            // restored anyway.
                            if (hash1 != null && hash2 != null && hash1 == hash2)
                            {
                                continue;
                            }
                        }
                    }

                    // Removes a replacement scan, which may have a different extension than the
                    // original and would be left behind by the copy alone.
                    if (currentFilepath != null && File.Exists(currentFilepath))
                    {
                        try
                        {
                            File.Delete(currentFilepath);
                        }
                        catch (Exception ex)
                        {
                            var errMsg = "Произошла ошибка при удалении файла заменённого скана документа по супругам, который не прошёл подтверждение. Путь до файла: '{0}'. Ошибка: '{1}'.";
                            _log.ErrorFormat(errMsg, currentFilepath, ex.Message);
                        }
                    }

                    // Checked again because the backup may have disappeared between the first
                    // check and the copy.
                    if (File.Exists(sourceFilePath))
                    {
                        try
                        {
                            FileCopy(sourceFilePath, destFilePath);
                        }
                        catch (Exception ex)
                        {
                            var errMsg = "Произошла ошибка при копировании файла скана документа по супругам, из временной папки в файловое хранилище. Путь до файла: '{0}'. Ошибка: '{1}'.";
                            _log.ErrorFormat(errMsg, destFilePath, ex.Message);
                            // A failed restore keeps the temp folder, so the backup of that scan
                            // is not lost.
                            isCopied = false;
                            _restoreFailed = true;
                        }
                    }
                }
            }

            // The temp folder is deleted only when every restore succeeded.
            if (isCopied)
            {
                try
                {
                    Directory.Delete(_tempFolder, true);
                }
                catch (Exception ex)
                {
                    var errMsg = "Произошла ошибка при удалении временной папки со сканами документов по супругам. Путь до папки: '{0}'. Ошибка: '{1}'.";
                    _log.ErrorFormat(errMsg, _tempFolder, ex.Message);
                }
            }
        }

        /// <summary>
        /// Получить абсолютный путь к файлу
        /// </summary>
        /// <param name="filename">путь к файлу (относительный/абсолютный)</param>
        /// <returns>абсолютный путь к файлу</returns>
        private string GetFullPath(string filename)
        {
            // Empty or null names give null, which callers treat as "no file".
            if (string.IsNullOrEmpty(filename))
            {
                return null;
            }

            // Relative names, as stored for the spouse, are resolved against the spouse folder;
            // rooted paths are used unchanged.
            if (!Path.IsPathRooted(filename))
            {
                return Path.Combine(_spouseFolder, filename);
            }
            else
            {
                return filename;
            }
        }

        /// <summary>
        /// Получить хэш-сумму файла
        /// </summary>
        /// <param name="filePath">путь к файлу</param>
        /// <returns>хэш сумма</returns>
        private string GetHashSum(string filePath)
        {
            // Returns null for a missing file so callers can tell "cannot compare" apart from a
            // real hash.
            if (File.Exists(filePath))
            {
                using (var md5 = MD5.Create())
                {
                    using (var stream = File.OpenRead(filePath))
                    {
                        var hashBytes = md5.ComputeHash(stream);
                        StringBuilder sb = new StringBuilder();
                        for (int i = 0; i < hashBytes.Length; i++)
                        {
                            // Upper-case hex, two characters per byte, so an MD5 hash gives a
                            // 32-character string.
                            sb.Append(hashBytes[i].ToString("X2"));
                        }
                        return sb.ToString();
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Получить список доступных типов документов
        /// </summary>
        /// <returns>список доступных типов</returns>
        private Dictionary<string, DocumentTypeInfo> GetAvailableDocumentTypes()
        {
            // The key, the Type field and the file name base are tied together; the marriage
            // contract reuses its type constant as its file name.
            return new Dictionary<string, DocumentTypeInfo>() {
                {
                    TYPE_MARRIAGE_CERT, new DocumentTypeInfo() { Text = "Свидетельство о заключении брака", Type = TYPE_MARRIAGE_CERT, DocumentFileName = "о_заключении_брака"}
                },
                {
                    TYPE_DIVORCE_CERT, new DocumentTypeInfo() { Text = "Свидетельство о расторжении брака", Type = TYPE_DIVORCE_CERT, DocumentFileName = "о_расторжении_брака"}
                },
                {
                    TYPE_DEATH_CERT, new DocumentTypeInfo() { Text = "Свидетельство о смерти супруга", Type = TYPE_DEATH_CERT, DocumentFileName = "о_смерти_супруга"}
                },
                {
                    TYPE_MARRIAGE_CONTRACT, new DocumentTypeInfo() { Text = "Брачный договор", Type = TYPE_MARRIAGE_CONTRACT, DocumentFileName = TYPE_MARRIAGE_CONTRACT}
                }
            };
        }

        /// <summary>
        /// Получить список старых файлов по типам
        /// </summary>
        /// <param name="spouse">супруг</param>
        /// <returns>список старых файлов по типам</returns>
        private Dictionary<string, string> GetOldFilesDictionary(Spouse spouse)
        {
            var dict = new Dictionary<string, string>();
            // The "?." chain gives a null path when the spouse or the document is missing, and
            // such a type is then skipped.
            AddOldFileToDictionaryIfExists(dict, spouse?.MarriageCert?.DocFilePath, TYPE_MARRIAGE_CERT);
            AddOldFileToDictionaryIfExists(dict, spouse?.DivorceCert?.DocFilePath, TYPE_DIVORCE_CERT);
            AddOldFileToDictionaryIfExists(dict, spouse?.DeathDataEntry?.DocFilePath, TYPE_DEATH_CERT);
            AddOldFileToDictionaryIfExists(dict, spouse?.MarriageContract?.DocFilePath, TYPE_MARRIAGE_CONTRACT);
            return dict;
        }

        /// <summary>
        /// Если файл существует по данному пути - добавить его в словарь старых файлов (до изменений в файловом хранилище)
        /// </summary>
        /// <param name="oldFiles">Словарь старых файлов</param>
        /// <param name="filename">путь до файла</param>
        /// <param name="docType">тип документа</param>
        private void AddOldFileToDictionaryIfExists(Dictionary<string, string> oldFiles, string filename, string docType)
        {
            // Only files present on disk are taken, and the first entry for a type wins over any
            // later duplicate.
            if(!string.IsNullOrEmpty(filename) && File.Exists(GetFullPath(filename)) && !oldFiles.ContainsKey(docType))
            {
                oldFiles.Add(docType, filename);
            }
        }

        /// <summary>
        /// Получить список всех текущих файлов по типам
        /// </summary>
        /// <returns>список всех текущих файлов по типам</returns>
        private Dictionary<string, string> GetCurrentFilesDictionary()
        {
            var dict = new Dictionary<string, string>();

            // A separate dictionary is built so that changes to the current files never alter the
            // old ones.
            foreach (var kv in _oldFiles)
            {
                dict.Add(kv.Key, kv.Value);
            }

            return dict;
        }

        /// <summary>
        /// Копировать все старые файлы в директорию назначения
        /// </summary>
        private void CopyOldFilesToTemp()
        {
            // копируем все сканы
            foreach (var docFilename in _oldFiles.Values)
            {
                // Relative names are resolved so the backup source is a full path; a missing file
                // is skipped inside CopyFileToDir.
                var docPath = GetFullPath(docFilename);

                try
                {
                    CopyFileToDir(docPath, _tempFolder);
                }
                catch (Exception ex)
                {
                    _log.ErrorFormat("Ошибка при создании резервной копии скана документа супруга. Путь до файла: '{0}'. Ошибка: '{1}'.", docPath, ex.Message);
                    // The full path is stored, matching the lookups by GetFullPath in
                    // CanAddDocument and CanDeleteDocument.
                    _failedToBackupFiles.Add(docPath);
                }
            }
        }

        /// <summary>
        /// Скопировать файл в директорию
        /// </summary>
        /// <param name="filepath">путь до файла</param>
        /// <param name="dirTo">путь до директории</param>
        private void CopyFileToDir(string filepath, string dirTo)
        {
            // A missing source is silently ignored rather than treated as a failure.
            if (!File.Exists(filepath))
            {
                return;
            }

            // Backups are stored flat by file name only, which is the same name CancelChanges
            // later looks up in the temp folder.
            string filename = Path.GetFileName(filepath);
            string destFilePath = Path.Combine(dirTo, filename);

            FileCopy(filepath, destFilePath);
        }

        /// <summary>
        /// Скопировать файл по путям (включая создание родительской папки)
        /// </summary>
        /// <param name="filepath">путь до исходного файла</param>
        /// <param name="destFilePath">путь назначения</param>
        private void FileCopy(string filepath, string destFilePath)
        {
            // Creates the target folder first, since File.Copy does not create it; the existing
            // target is overwritten.
            Directory.CreateDirectory(Path.GetDirectoryName(destFilePath));
            // Overwrite is on, so restoring a backup or replacing a scan never fails because the
            // target already exists.
            File.Copy(filepath, destFilePath, true);
        }

        /// <summary>
        /// Очистить ресурсы пользовательского контрола
        /// (директории из %temp%)
        /// </summary>
        public void Dispose()
        {
            // очищаем temp от временной папки
            if (!string.IsNullOrEmpty(_tempFolder))
            {
                try
                {
                    // Runs whether or not the changes were saved or cancelled, so after disposal
                    // CancelChanges can no longer restore anything. A folder kept by a failed
                    // restore stays.
                    if (!_restoreFailed && Directory.Exists(_tempFolder))
                    {
                        // временная папка со всеми документами по супругу
                        Directory.Delete(_tempFolder, true);

                        // _amaTemp (ama_temp/) - удалит, если нет других файлов/папок
                        if (Directory.Exists(_amaTemp) && !Directory.GetFiles(_amaTemp).Any() && !Directory.GetDirectories(_amaTemp).Any())
                        {
                            Directory.Delete(_amaTemp); // удалит, только если папка пустая
                        }
                    }
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении временной папки с файлами документов супругов (Путь: '" + _tempFolder + "').", ex);
                }
            }

            // удаляем пустую папку по супругу (если ни один документ не добавили и не заменяли)
            if (!string.IsNullOrEmpty(_spouseFolder))
            {
                try
                {
                    // The spouse folder is removed only when it is completely empty, leaving no
                    // empty folder in the file store.
                    if (Directory.Exists(_spouseFolder) && !Directory.GetFiles(_spouseFolder).Any() && !Directory.GetDirectories(_spouseFolder).Any())
                    {
                        Directory.Delete(_spouseFolder);
                    }
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении пустой папки супруга (Путь: '" + _spouseFolder + "').", ex);
                }
            }
        }
    }
}
