/*
 * Stages changes to a spouse's document files (marriage, divorce and death certificates, marriage
 * contract) in a document folder until CommitChanges runs. The constructor records which of the
 * spouse's files exist, copies them as backups into a unique temp folder, and starts the
 * destination map as a copy of the source map. PrepareReplacement or CanReplaceDocument,
 * SaveDocument and RemoveDocument then change files in _docPath and update the destination map.
 * CommitChanges deletes files for types that had no original and restores each original from its
 * backup unless an identical file already sits at the same path. Dispose removes the backup folder
 * unless a restore failed, and removes folders left empty.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Text;
using log4net;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System.Linq;
using GARTARO.Common.Forms.Localize;
using App.Browser;
using App.DocumentScanning;


namespace App.Bridge
{
    public class SpouseDocumentStore : IDisposable
    {
        /// <summary>
        /// Keys of docTypes and of both path maps; each key is also the saved file name without its
        /// extension.
        /// </summary>
        public const string MarriageCertificateKey = "свидетельство_о_заключении_брака";
        public const string DivorceCertificateKey = "свидетельство_о_расторжении_брака";
        public const string SpouseDeathCertificateKey = "свидетельство_о_смерти_супруга";
        public const string MarriageContractKey = "брачный_договор";
        /// <summary>
        /// Folder holding the documents; GetAbsoluteFilePath resolves relative paths against it.
        /// </summary>
        private string _docPath;
        private Dictionary<string, DocumentEntry> docTypes;
        /// <summary>
        /// Maps each type to the path, relative or rooted, of the original file that existed at
        /// construction; it is filled only in the constructor.
        /// </summary>
        private Dictionary<string, string> _docsSourceFilePaths;
        /// <summary>
        /// Maps each type to the file name currently attached; it starts as a copy of the source
        /// map and is updated by SaveDocument and RemoveDocument.
        /// </summary>
        private Dictionary<string, string> _docsDestinationFilePaths;
        /// <summary>
        /// The Guid makes the folder unique per instance under _baseTempPath, so separate instances
        /// keep separate backups.
        /// </summary>
        private string _tempDir;
        private string _baseTempPath;
        private ILog _logger = LogManager.GetLogger(typeof(SpouseDocumentStore));
        private FilePicker _openFileDialogHelper = new FilePicker();
        private IConfirmDialog _modalService = new MessageDialogAdapter();
        /// <summary>
        /// Absolute paths of originals whose backup copy failed in the constructor;
        /// PrepareReplacement and CanReplaceDocument retry the copy before a replacement.
        /// </summary>
        private HashSet<string> _failedDestinationFiles = new HashSet<string>();
        /// <summary>
        /// Set when a restore in CommitChanges fails, so Dispose keeps the temporary folder with the
        /// backups.
        /// </summary>
        private bool _restoreFailed;

        /// <summary>
        /// The order of these assignments matters: getDocsSourceFilePaths needs _docPath,
        /// getDocsDestinationFilePaths reads _docsSourceFilePaths, and MoveSourceDocsToTempDir
        /// needs _tempDir.
        /// </summary>
        public SpouseDocumentStore(string docPath, Spouse spouse)
        {
            _docPath = docPath;
            docTypes = getDocTypes();
            _docsSourceFilePaths = getDocsSourceFilePaths(spouse);
            _docsDestinationFilePaths = getDocsDestinationFilePaths();

            _baseTempPath = Path.Combine(Path.GetTempPath(), nameof(SpouseDocumentStore));
            _tempDir = Path.Combine(_baseTempPath, "temp_" + Guid.NewGuid().ToString());
            MoveSourceDocsToTempDir();
        }

        /// <summary>
        /// filePath may be relative to _docPath; Process.Start with a file path opens it in its
        /// associated application.
        /// </summary>
        public void OpenDocument(string filePath, IWin32Window owner = null)
        {
            var path = GetAbsoluteFilePath(filePath);
            if (path != null && File.Exists(path))
            {
                Process.Start(path);
            }
            else
            {
                _modalService.ShowMessage(owner, $"Файл по пути '{path}' не найден");
            }
        }

        /// <summary>
        /// Delegates to FilePicker.
        /// </summary>
        public string PickFile(IWin32Window owner = null)
        {
            return _openFileDialogHelper.PickFile(owner);
        }

        /// <summary>
        /// Checks whether a new file may replace the current one for docType, asking the user to
        /// confirm when one is already attached. Returns false for an empty path, an unknown type,
        /// a refused confirmation, or a pending backup that still cannot be copied; otherwise
        /// returns true. It neither copies nor deletes anything except the retried backup.
        /// </summary>
        public bool PrepareReplacement(string filePath, string docType, IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                return false;
            }
            // Идентифицируем тип документа
            DocumentEntry docPathData = null;
            docTypes.TryGetValue(docType, out docPathData);
            if (docPathData == null)
            {
                return false;
            }
            // Получаем все необходмые для работы данные для параметра
            var filePathExtension = Path.GetExtension(filePath);
            var destinationFileName = docPathData.DocumentName + filePathExtension;

            Path.Combine(_docPath, destinationFileName);
            // Проверяет был ли уже выбран для этого типа файл, если да то спрашивает, хочет ли пользователь его заменить.
            if (_docsDestinationFilePaths.ContainsKey(docType))
            {
                var message = "Будет удален ранее прикрепленный файл по документу: " + docPathData.Text + ".";
                var isProceedWithDelete = _modalService.Confirm(owner, message);
                if (isProceedWithDelete == true)
                {
                    var pathToDelete = GetAbsoluteFilePath(_docsDestinationFilePaths[docType]);
                    // If the constructor failed to back this file up, the copy is tried again now,
                    // because SaveDocument will delete it; the path leaves the set only after the
                    // copy succeeds.
                    if (_failedDestinationFiles.Contains(pathToDelete))
                    {
                        try
                        {
                            MoveFileToTemplatesDirectory(pathToDelete, _tempDir);
                            _failedDestinationFiles.Remove(pathToDelete);
                        }
                        catch
                        {
                            _modalService.ShowMessage(owner, $"Файл по пути {pathToDelete} осажден процессом операционной системы!");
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
        /// Сохраняет выбранный файл документа в папку документов
        /// </summary>
        /// <returns>
        /// Имя сохраненного файла.
        /// Возвращает null если filePath пустая строка, если не удалось определить тип документа docType или если произошла ошибка
        /// </returns>
        public string SaveDocument(string filePath, string docType, IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                return null;
            }
            DocumentEntry docPathData = null;
            string fileName;
            try
            {
                // Идентифицируем тип документа
                docPathData = null;
                docTypes.TryGetValue(docType, out docPathData);
                if (docPathData == null)
                {
                    return null;
                }
                // Получаем все необходмые для работы данные для параметра
                var filePathExtension = Path.GetExtension(filePath);
                var destinationFileName = docPathData.DocumentName + filePathExtension;

                // For example, MarriageContractKey with "C:\in\c.pdf" targets
                // "брачный_договор.pdf" inside _docPath.
                var destinationFilePath = Path.Combine(_docPath, destinationFileName);

                // Удаляет старый файл, если он присутствует
                if (_docsDestinationFilePaths.ContainsKey(docType))
                {
                    // The file being deleted may be the original; its backup in _tempDir is what
                    // CommitChanges later copies back.
                    var docFileToDelete = docType;
                    var pathToDelete = GetAbsoluteFilePath(_docsDestinationFilePaths[docFileToDelete]);

                    if (File.Exists(pathToDelete))
                    {
                        File.Delete(pathToDelete);
                    }

                    _docsDestinationFilePaths.Remove(docFileToDelete);
                }

                // The copy overwrites a file with the same name; the map entry is added only after
                // the copy succeeds, so a failed copy leaves the type with no entry, because the
                // old one was removed above.
                CopyFileToPath(filePath, destinationFilePath);
                _docsDestinationFilePaths.Add(docType, destinationFileName);
                fileName = destinationFileName;
            }
            catch (Exception e)
            {
                _logger.Error("Произошла ошибка при сохранении документа", e);
                _modalService.ShowMessage(owner, "Произошла ошибка при сохранении документа: " + e.Message);
                return null;
            }

            return fileName;
        }

        /// <summary>
        /// Returns true when no file is attached for docType or the attached one differs from
        /// prevDocPath. When prevDocPath is the attached file, still exists and its backup had
        /// failed, the backup is retried and false is returned if it fails again. Exceptions, such
        /// as ContainsKey throwing on a null docType, give false with a message.
        /// </summary>
        public bool CanReplaceDocument(string prevDocPath, string docType, IWin32Window owner = null)
        {
            try
            {
                if (_docsDestinationFilePaths.ContainsKey(docType) && _docsDestinationFilePaths[docType] != prevDocPath)
                {
                    return true;
                }

                if (!_docsDestinationFilePaths.ContainsKey(docType))
                {
                    return true;
                }

                var absolutePath = GetAbsoluteFilePath(prevDocPath);
                if (!string.IsNullOrEmpty(docType) && File.Exists(absolutePath))
                {
                    if (_failedDestinationFiles.Contains(absolutePath))
                    {
                        try
                        {
                            MoveFileToTemplatesDirectory(absolutePath, _tempDir);
                            _failedDestinationFiles.Remove(absolutePath);
                        }
                        catch
                        {
                            _modalService.ShowMessage(owner, $"Файл по пути {absolutePath} осажден процессом операционной системы! Операция прервана");
                            return false;
                        }
                    }
                }

                return true;
            }
            catch (Exception e)
            {
                _modalService.ShowMessage(owner, "Произошла ошибка: " + e.Message);
                _logger.Error("Ошибка при сохранении пути", e);
                return false;
            }
        }

        /// <summary>
        /// Deletes the attached file for docType and forgets it; a type with nothing attached
        /// counts as success. A null docType throws inside ContainsKey, so the catch returns false.
        /// </summary>
        public bool RemoveDocument(string docType, IWin32Window owner = null)
        {
            try
            {
                if (!_docsDestinationFilePaths.ContainsKey(docType))
                {
                    return true;
                }
                var pathToDelete = GetAbsoluteFilePath(_docsDestinationFilePaths[docType]);
                if (File.Exists(pathToDelete))
                {
                    File.Delete(pathToDelete);
                }

                if (!string.IsNullOrEmpty(docType) && _docsDestinationFilePaths.ContainsKey(docType))
                {
                    _docsDestinationFilePaths.Remove(docType);
                }
                return true;
            }
            catch (Exception e)
            {
                _logger.Error("Ошибка при удалении документа", e);
                _modalService.ShowMessage(owner, "Произошла ошибка: " + e.Message);
                return false;
            }
        }

        /// <summary>
        /// Relative paths are resolved against _docPath, rooted paths are returned as they are, and
        /// an empty path gives null.
        /// </summary>
        public string GetDocumentPath(string path)
        {
            return GetAbsoluteFilePath(path);
        }

        /// <summary>
        /// First, every type that had no original but now has an attached file gets that file
        /// deleted. Then, for each original with a backup in _tempDir, the file now attached for
        /// that type is deleted and the backup is copied back to the original path. This is skipped
        /// when the attached path equals the original path and the MD5 hashes match. The temp
        /// folder is removed only if every copy back succeeded.
        /// </summary>
        public void CommitChanges()
        {
            foreach (var docType in docTypes.Keys)
            {
                string sourceFilePath = null;
                string destinationFileName = null;
                _docsSourceFilePaths.TryGetValue(docType, out sourceFilePath);
                _docsDestinationFilePaths.TryGetValue(docType, out destinationFileName);
                // Delete failures are only logged, and the loop continues with the other types.
                if (sourceFilePath == null && destinationFileName != null)
                {
                    var destinationFilePath = GetAbsoluteFilePath(destinationFileName);
                    if (File.Exists(destinationFilePath))
                    {
                        try
                        {
                            File.Delete(destinationFilePath);
                        }
                        catch (Exception e)
                        {
                            _logger.ErrorFormat("Не удалось удалить файл по пути {0}: {1}", destinationFilePath, e.Message);
                        }
                    }
                }
            }

            // With no temp folder no backup was made (no originals, or every copy failed), so
            // there is nothing to restore.
            if (!(Directory.Exists(_tempDir)))
            {
                return;
            }

            bool allFilesMoved = true;

            // Возвращаем файлы, перемещенные ранее во временную директорию, обратно в директорию документов
            foreach (var docEntry in _docsSourceFilePaths)
            {
                var docType = docEntry.Key;
                var filePath = docEntry.Value;

                var fileName = Path.Combine(_docPath, filePath);
                // The backup was stored under the original's file name by
                // MoveFileToTemplatesDirectory.
                var tempFilePath = Path.Combine(_tempDir, Path.GetFileName(filePath));

                if (File.Exists(tempFilePath))
                {
                    string destinationFileName = null;
                    _docsDestinationFilePaths.TryGetValue(docType, out destinationFileName);
                    string destinationFilePath = null;
                    if (destinationFileName != null)
                    {
                        destinationFilePath = GetAbsoluteFilePath(destinationFileName);
                        // The same path with the same content means the original is still in
                        // place, so neither a delete nor a restore is needed.
                        if (destinationFilePath == fileName)
                        {
                            var currentSourceFileHash = GetHashOfFile(fileName);
                            var tempFileHash = GetHashOfFile(tempFilePath);

                            if (currentSourceFileHash != null
                                && tempFileHash != null
                                && currentSourceFileHash == tempFileHash)
                            {
                                continue;
                            }
                        }
                    }

                    // Removes whatever file is attached now, possibly with another extension; for
                    // example, if original "x.jpg" was replaced by "x.pdf", the pdf is deleted and
                    // the jpg is restored.
                    if (destinationFilePath != null && File.Exists(destinationFilePath))
                    {
                        try
                        {
                            File.Delete(destinationFilePath);
                        }
                        catch (Exception e)
                        {
                            _logger.ErrorFormat("Не удалось удалить файл из директории шаблонов по пути {0}: {1}", destinationFilePath, e.Message);
                        }
                    }

                    if (File.Exists(tempFilePath))
                    {
                        try
                        {
                            CopyFileToPath(tempFilePath, fileName);
                        }
                        catch (Exception e)
                        {
                            _logger.ErrorFormat("Не удалось удалить файл по пути {0}: {1}", fileName, e.Message);
                            // A failed restore keeps _tempDir on disk: the delete below is
                            // skipped, and Dispose skips it too through _restoreFailed.
                            allFilesMoved = false;
                            _restoreFailed = true;
                        }
                    }
                }
            }

            // Полностью удаляем директорию
            if (allFilesMoved)
            {
                try
                {
                    Directory.Delete(_tempDir, true);
                }
                catch (Exception e)
                {
                    _logger.ErrorFormat("Не удалось удалить временную папку по пути {0}: {1}", _tempDir, e.Message);
                }

            }
        }

        /// <summary>
        /// Returns null for a null or empty path; for example "a.pdf" becomes
        /// Path.Combine(_docPath, "a.pdf"), while "C:\d\a.pdf" is returned unchanged.
        /// </summary>
        private string GetAbsoluteFilePath(string path)
        {
            if (!(string.IsNullOrEmpty(path)))
            {
                if (!(Path.IsPathRooted(path)))
                {
                    return Path.Combine(_docPath, path);
                }
                else
                {
                    return path;
                }
            }

            return null;
        }

        /// <summary>
        /// Gives MD5 as 32 upper-case hex characters, used only to compare file contents; returns
        /// null when the file is missing.
        /// </summary>
        private string GetHashOfFile(string filePath)
        {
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
                            sb.Append(hashBytes[i].ToString("X2"));
                        }
                        return sb.ToString();
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Each type's DocumentName equals its key, so saved files are named after the key; Text is
        /// the localized label shown in confirmations.
        /// </summary>
        private Dictionary<string, DocumentEntry> getDocTypes()
        {
            return new Dictionary<string, DocumentEntry>
            {
                { SpouseDocumentStore.MarriageCertificateKey, new DocumentEntry
                                                       {
                                                        Text = ResourceTransfer.SelectMarriageCertificate,
                                                        Type = SpouseDocumentStore.MarriageCertificateKey,
                                                        DocumentName = SpouseDocumentStore.MarriageCertificateKey
                                                       }
                },
                { SpouseDocumentStore.DivorceCertificateKey, new DocumentEntry
                                                      {
                                                          Text = ResourceTransfer.SelectDivorceCertificate,
                                                          Type = SpouseDocumentStore.DivorceCertificateKey,
                                                          DocumentName = SpouseDocumentStore.DivorceCertificateKey
                                                      }
                },
                { SpouseDocumentStore.SpouseDeathCertificateKey, new DocumentEntry
                                                          {
                                                              Text = ResourceTransfer.SelectDeathCertificate,
                                                              Type = SpouseDocumentStore.SpouseDeathCertificateKey,
                                                              DocumentName = SpouseDocumentStore.SpouseDeathCertificateKey
                                                          }
                },
                { SpouseDocumentStore.MarriageContractKey, new DocumentEntry
                                                        {
                                                            Text = ResourceTransfer.SelectMarriageContract,
                                                            Type = SpouseDocumentStore.MarriageContractKey,
                                                            DocumentName =SpouseDocumentStore.MarriageContractKey
                                                        }
                },
            };
        }


        /// <summary>
        /// spouse and each nested part may be null; only paths to files that exist at this moment
        /// are kept.
        /// </summary>
        private Dictionary<string, string> getDocsSourceFilePaths(Spouse spouse)
        {
            var docPaths = new Dictionary<string, string>();
            AddPathToDict(docPaths, spouse?.MarriageCert?.DocFilePath, SpouseDocumentStore.MarriageCertificateKey);
            AddPathToDict(docPaths, spouse?.DivorceCert?.DocFilePath, SpouseDocumentStore.DivorceCertificateKey);
            AddPathToDict(docPaths, spouse?.DeathDataEntry?.DocFilePath, SpouseDocumentStore.SpouseDeathCertificateKey);
            AddPathToDict(docPaths, spouse?.MarriageContract?.DocFilePath, SpouseDocumentStore.MarriageContractKey);
            return docPaths;
        }

        /// <summary>Добавляет в словарь путь</summary>
        private void AddPathToDict(Dictionary<string, string> docPaths, string doc, string docType)
        {
            // For a duplicate type the first path wins; each call in getDocsSourceFilePaths uses a
            // different key.
            if (!(string.IsNullOrEmpty(doc)) && File.Exists(GetAbsoluteFilePath(doc)))
            {
                if (!(docPaths.ContainsKey(docType)))
                {
                    docPaths.Add(docType, doc);
                }
            }
        }

        /// <summary>
        /// A separate copy, so later changes to the destination map leave the source map intact for
        /// CommitChanges to restore from.
        /// </summary>
        private Dictionary<string, string> getDocsDestinationFilePaths()
        {
            var docPaths = new Dictionary<string, string>();
            foreach (var docEntry in _docsSourceFilePaths)
            {
                docPaths.Add(docEntry.Key, docEntry.Value);
            }
            return docPaths;
        }

        /// <summary>
        /// Copies each original into _tempDir; the originals stay in _docPath. Failures are logged
        /// and recorded in _failedDestinationFiles instead of being thrown, so construction still
        /// succeeds.
        /// </summary>
        private void MoveSourceDocsToTempDir()
        {
            foreach (var sourcePath in _docsSourceFilePaths.Values)
            {
                var FullPath = GetAbsoluteFilePath(sourcePath);
                try
                {
                    MoveFileToTemplatesDirectory(FullPath, _tempDir);
                }
                catch (Exception e)
                {
                    _logger.ErrorFormat("Не удалось перенести файл по пути {0} в временную директорию: {1}", FullPath, e.Message);
                    _failedDestinationFiles.Add(FullPath);
                }
            }
        }

        /// <summary>
        /// A missing source file is skipped silently; the copy overwrites a file with the same name
        /// in destDirectory.
        /// </summary>
        private void MoveFileToTemplatesDirectory(string filePath, string destDirectory)
        {
            if (!File.Exists(filePath))
            {
                return;
            }

            var fileName = Path.GetFileName(filePath);
            var destFilePath = Path.Combine(destDirectory, fileName);
            CopyFileToPath(filePath, destFilePath);
        }

        private void CopyFileToPath(string sourceFile, string destFile)
        {
            // Creates the target folder first, which the first backup into _tempDir needs.
            Directory.CreateDirectory(Path.GetDirectoryName(destFile));
            File.Copy(sourceFile, destFile, true);
        }

        /// <summary>
        /// Удаляет временную папку, открывающую доступ к файлам, которые перемещаются перед началом операции
        /// </summary>
        public void Dispose()
        {
            if (!(string.IsNullOrEmpty(_tempDir)))
            {
                try
                {
                    // When a restore has failed, the backups are kept; _baseTempPath is removed
                    // only when no file or folder of another instance remains in it.
                    if (!_restoreFailed && Directory.Exists(_tempDir))
                    {
                        Directory.Delete(_tempDir, true);
                        if (
                            Directory.Exists(_baseTempPath)
                            && !(Directory.GetFiles(_baseTempPath).Any())
                            && !(Directory.GetDirectories(_baseTempPath).Any())
                        )
                        {
                            Directory.Delete(_baseTempPath);
                        }
                    }
                }
                catch (Exception e)
                {
                    _logger.Error("Ошибка при очистке папки с временными данными: " + _tempDir + ".", e);
                }
            }

            if (!(string.IsNullOrEmpty(_docPath)))
            {
                try
                {
                    // _docPath is removed only when it is empty, for example after all documents
                    // were removed; a folder with content is left in place.
                    if (Directory.Exists(_docPath) && !(Directory.GetFiles(_docPath).Any()) && !(Directory.GetDirectories(_docPath).Any()))
                    {
                        Directory.Delete(_docPath);
                    }
                }
                catch (Exception e)
                {
                    _logger.Error("Ошибка при очистке папки с временными данными: " + _docPath + ".", e);
                }
            }
        }
    }
}
