/*
 * Manages the photos of an auction lot as files in a per-procedure folder, and also produces a
 * trading document and looks up procedure identifiers by taxpayer numbers. Every photo operation
 * first resolves the procedure id, then builds the lot folder path as lots folder, trading
 * subfolder, lot subfolder. Entries in that folder are either copied image files or .lnk shortcuts
 * pointing to photos attached to property objects. Shortcuts are resolved through the
 * WScript.Shell COM object whenever content or a real path is needed. When the trading date
 * changes, the trading subfolder is renamed or merged so the photos follow the lot.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using GARTARO.ActionLog.Controllers;
using GARTARO.Data.CS.AttachedFile;
using GARTARO.Data.CS.FileStorage.BO;
using GARTARO.DBHelpers;
using Newtonsoft.Json.Linq;
using OBVEVO.Reports.BO;
using valvinia.mod.alravio.lot;
using valvinia.mod.alravio.bind_ama;


namespace valvinia.mod.alravio.bind_gartaro
{
    public class Методы : Tested_over_gartaro_db
    {
        /// <summary>
        /// Fallback procedure id used when the lot carries none; Guid.Empty means there is no
        /// fallback.
        /// </summary>
        readonly Guid _currentManProcId;

        /// <summary>
        /// Creates an instance with no fallback procedure id, so photo calls must get the id from
        /// the lot itself or from the INN lookup.
        /// </summary>
        public Методы(valvinia.db.IConnection connection)
            : this(connection, Guid.Empty)
        {
        }

        public Методы(valvinia.db.IConnection connection, Guid currentManProcId)
            : base(connection)
        {
            _currentManProcId = currentManProcId;
        }

        /// <summary>
        /// Tries three sources in order: the lot's ama_id parsed as a Guid, then the id given to
        /// the constructor, then a database lookup by debtor and manager INN. If all three fail it
        /// throws, so every photo method that calls this fails for a lot without a procedure.
        /// </summary>
        private Guid GetManProcId(Контекст lot)
        {
            if (lot?.процедура != null
                && !string.IsNullOrWhiteSpace(lot.процедура.ama_id)
                && Guid.TryParse(lot.процедура.ama_id, out var parsedManProcId))
                return parsedManProcId;

            if (_currentManProcId != Guid.Empty)
                return _currentManProcId;

            var debtorInn = lot?.процедура?.должник?.ИНН;
            var managerInn = lot?.процедура?.АУ?.ИНН;
            if (!string.IsNullOrWhiteSpace(debtorInn)
                && !string.IsNullOrWhiteSpace(managerInn))
                return ResolveManProcIdByInn(debtorInn, managerInn);

            throw new InvalidOperationException(
                "Не удалось определить идентификатор процедуры для работы с фотографиями лота.");
        }

        /// <summary>
        /// Returns the newest matching procedure, because rows are sorted by procedure_start
        /// descending and the first row is taken. The WHERE filter on m.inn and d.inn drops rows
        /// with no matching manager or debtor, despite the LEFT JOINs. Throws when nothing matches.
        /// </summary>
        private Guid ResolveManProcIdByInn(string debtorInn, string managerInn)
        {
            const string sql = @"SELECT mp.manproc_id
            FROM ((ManagerProcedure AS mp
            LEFT JOIN Manager AS m ON mp.manager_id = m.manager_id)
            LEFT JOIN Deptor AS d ON mp.deptor_id = d.deptor_id)
            WHERE m.inn=@manager_inn AND d.inn=@deptor_inn
            ORDER BY mp.procedure_start DESC
            ;";

            var rows = m_connection.execute_query(sql, new { manager_inn = managerInn, deptor_inn = debtorInn });
            if (rows.Count == 0)
                throw new InvalidOperationException(
                    $"Не найдена процедура для должника с ИНН={debtorInn} и АУ с ИНН={managerInn}.");

            return (Guid)rows[0].manproc_id;
        }

        /// <summary>
        /// Builds the path only and creates no directories; callers that write or open the folder
        /// create it themselves. For lot number 7 the last segment is the normalized form of
        /// "лот_7". A separate connection from configuration is opened for FileStorageBO instead of
        /// m_connection.
        /// </summary>
        private string GetLotPhotosFolderPathForLot(Контекст lot)
        {
            var manProcId = GetManProcId(lot);
            using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var fileStorageBo = new FileStorageBO(connection);
                var lotsFolder = fileStorageBo.GetLotsFolder(manProcId);
                var tradingFolder = Path.Combine(lotsFolder, TradingFolderName(lot.дата_торгов, lot.id_Trading));
                var lotFolder = LotFolderName($"{lot.номер_лота}");
                return Path.Combine(tradingFolder, lotFolder);
            }
        }

        /// <summary>
        /// Locates the folder of a trading whose date is about to change. It first tries the
        /// normalized "&lt;date&gt;_&lt;tradingId&gt;" name, then the same name without
        /// normalization. If the date is empty or neither exists, it scans the lots folder for any
        /// subfolder ending in "_&lt;tradingId&gt;" or "_&lt;normalized tradingId&gt;",
        /// case-insensitively, and returns the first hit in enumeration order. Returns null when
        /// nothing is found.
        /// </summary>
        private static string FindExistingTradingFolder(string lotsFolder, string date, string tradingId)
        {
            if (string.IsNullOrEmpty(lotsFolder))
                return null;

            if (!string.IsNullOrEmpty(date))
            {
                var expectedPath = Path.Combine(lotsFolder, TradingFolderName(date, tradingId));
                if (Directory.Exists(expectedPath))
                    return expectedPath;

                var rawPath = Path.Combine(lotsFolder, date + "_" + tradingId);
                if (Directory.Exists(rawPath))
                    return rawPath;
            }

            if (!Directory.Exists(lotsFolder) || string.IsNullOrWhiteSpace(tradingId))
                return null;

            var normalized = FileStorageBO.NormalizeFilePath(tradingId);
            var suffixes = new[] { "_" + tradingId, "_" + normalized };
            foreach (var dir in Directory.GetDirectories(lotsFolder))
            {
                var name = Path.GetFileName(dir);
                foreach (var suffix in suffixes)
                {
                    // A suffix of length one is just "_", which would match any folder ending in
                    // an underscore, so it is skipped.
                    if (suffix.Length > 1
                        && name.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
                        return dir;
                }
            }

            return null;
        }

        /// <summary>
        /// Trading and lot folder names are passed through NormalizeFilePath, so the same inputs
        /// must always go through these helpers to land on the same folder.
        /// </summary>
        private static string TradingFolderName(string date, string tradingId)
        {
            return FileStorageBO.NormalizeFilePath($"{date}_{tradingId}");
        }

        private static string LotFolderName(string lotNumber)
        {
            return FileStorageBO.NormalizeFilePath($"лот_{lotNumber}");
        }

        /// <summary>
        /// Recursively moves every file from sourceDir into destDir and creates destDir when it is
        /// missing. A name clash gets a unique name instead of overwriting the existing file.
        /// Source folders are left behind empty; the caller deletes them afterwards.
        /// </summary>
        private static void MergeDirectoryContents(string sourceDir, string destDir)
        {
            Directory.CreateDirectory(destDir);
            foreach (var sourceFile in Directory.GetFiles(sourceDir))
            {
                var fileName = Path.GetFileName(sourceFile);
                var destFile = Path.Combine(destDir, fileName);
                if (File.Exists(destFile))
                    destFile = GetUniqueDestinationPath(destDir, fileName);

                File.Move(sourceFile, destFile);
            }

            foreach (var sourceSubDir in Directory.GetDirectories(sourceDir))
            {
                var destSubDir = Path.Combine(destDir, Path.GetFileName(sourceSubDir));
                MergeDirectoryContents(sourceSubDir, destSubDir);
            }
        }

        private static bool IsImageFileExtension(string extension)
        {
            return IsAllowedRetpPhotoExtension(extension);
        }

        /// <summary>
        /// Lists lot folder entries that count as photos: files with an allowed image extension
        /// plus .lnk shortcuts. Returns an empty array when the folder does not exist yet.
        /// </summary>
        private static string[] GetPhotoFilePaths(string folder_path)
        {
            if (!Directory.Exists(folder_path))
                return new string[0];

            return Directory.EnumerateFiles(folder_path)
                .Where(path =>
                {
                    var extension = Path.GetExtension(path);
                    return IsImageFileExtension(extension)
                        || extension.Equals(".lnk", StringComparison.OrdinalIgnoreCase);
                })
                .ToArray();
        }

        /// <summary>
        /// Yields the two attachment folders of a property object in turn, the Photo folder and the
        /// PersonalItem folder. Both are scanned for photos to link into the lot.
        /// </summary>
        private static IEnumerable<string> GetKmObjectPhotoFolderPaths(Guid manprocId, Guid object_id)
        {
            yield return AttachedFileHelper.GetCurrentFilesPath(
                manprocId,
                object_id,
                AttachedFilePath.Photo);//фотографии
            yield return AttachedFileHelper.GetCurrentFilesPath(
                manprocId,
                object_id,
                AttachedFilePath.PersonalItem);//фотографии с ЭДО
        }

        /// <summary>
        /// Unlike GetPhotoFilePaths, this accepts only image extensions, so shortcuts inside
        /// attachment folders are not picked up.
        /// </summary>
        private static string[] GetKmObjectPhotoFilePaths(string folder_path)
        {
            if (!Directory.Exists(folder_path))
                return new string[0];

            return Directory.EnumerateFiles(folder_path)
                .Where(path => IsAllowedRetpPhotoExtension(Path.GetExtension(path)))
                .ToArray();
        }

        /// <summary>
        /// Writes a Windows .lnk file through the late-bound WScript.Shell COM object;
        /// CreateShortcut returns a shortcut object and Save writes it to disk. Throws when the
        /// ProgID is not registered on the machine.
        /// </summary>
        private static void CreateFileShortcut(string shortcut_path, string target_path)
        {
            var shellType = Type.GetTypeFromProgID("WScript.Shell");
            if (shellType == null)
                throw new InvalidOperationException("Не удалось создать COM-объект WScript.Shell для ярлыка.");

            dynamic shell = Activator.CreateInstance(shellType);
            dynamic shortcut = shell.CreateShortcut(shortcut_path);
            shortcut.TargetPath = target_path;
            shortcut.Save();
        }

        /// <summary>
        /// False when the shortcut cannot be resolved, which includes a target that is not a valid
        /// photo. Otherwise both paths are compared as full paths, ignoring case.
        /// </summary>
        private static bool ShortcutPointsToTarget(string shortcut_path, string target_path)
        {
            var resolved = ResolvePhotoPath(shortcut_path);
            if (string.IsNullOrEmpty(resolved))
                return false;

            return string.Equals(
                Path.GetFullPath(resolved),
                Path.GetFullPath(target_path),
                StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Only top-level .lnk files are checked, and each one is resolved through COM. This keeps
        /// a photo that is already linked under any shortcut name from getting a second shortcut.
        /// </summary>
        private static bool LotFolderHasShortcutToTarget(string lot_folder_path, string target_path)
        {
            if (!Directory.Exists(lot_folder_path))
                return false;

            var fullTarget = Path.GetFullPath(target_path);
            foreach (var lnk in Directory.EnumerateFiles(lot_folder_path, "*.lnk"))
            {
                var resolved = ResolvePhotoPath(lnk);
                if (!string.IsNullOrEmpty(resolved)
                    && string.Equals(
                        Path.GetFullPath(resolved),
                        fullTarget,
                        StringComparison.OrdinalIgnoreCase))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Links photos of the lot's property objects into the lot folder as shortcuts named
        /// "&lt;objectId&gt;_&lt;fileName&gt;.lnk"; for photo a.jpg the name is
        /// "&lt;objectId&gt;_a.jpg.lnk". Ids that are blank or not Guids are skipped. Rejected
        /// photos are collected without duplicates, ignoring case, and passed to one warning call
        /// after all objects are processed.
        /// </summary>
        private void EnsureKmObjectPhotoShortcuts(Контекст lot, string lot_folder_path, Guid manprocId)
        {
            var objectIds = lot?.идентификаторы_объектов_КМ;
            if (objectIds == null || objectIds.Length == 0)
                return;

            Directory.CreateDirectory(lot_folder_path);
            var rejectedInvalidFiles = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            foreach (var idText in objectIds)
            {
                if (string.IsNullOrWhiteSpace(idText) || !Guid.TryParse(idText, out var objectId))
                    continue;

                foreach (var kmFolder in GetKmObjectPhotoFolderPaths(manprocId, objectId))
                {
                    foreach (var photoFile in GetKmObjectPhotoFilePaths(kmFolder))
                    {
                        // When this call returns false, the photo is not linked and its reported
                        // name goes to the rejection set.
                        if (!TryGetRetpPhotoRejectionReason(photoFile, out var rejectedFileName))
                        {
                            rejectedInvalidFiles.Add(rejectedFileName);
                            continue;
                        }

                        if (LotFolderHasShortcutToTarget(lot_folder_path, photoFile))
                            continue;

                        var fileName = Path.GetFileName(photoFile);
                        var shortcutName = $"{objectId}_{fileName}.lnk";
                        // The proposed name goes through GetUniqueDestinationPath, so an existing
                        // shortcut with the same name leads to a new name rather than being
                        // overwritten.
                        var shortcutPath = GetUniqueDestinationPath(lot_folder_path, shortcutName);
                        if (File.Exists(shortcutPath) && ShortcutPointsToTarget(shortcutPath, photoFile))
                            continue;

                        CreateFileShortcut(shortcutPath, photoFile);
                    }
                }
            }

            ShowRetpPhotoRejectionWarning(
                rejectedInvalidFiles.ToList(),
                "Фотография из КМ/ИГ не может быть добавлена",
                "Следующие фотографии из КМ/ИГ не могут быть добавлены:");
        }

        /// <summary>
        /// A plain file comes back unchanged if it is a valid photo. For a .lnk the COM target is
        /// read and returned only if it exists and is a valid photo. Null is returned on any
        /// failure, including COM exceptions, so callers only need a null check.
        /// </summary>
        private static string ResolvePhotoPath(string filePath)
        {
            if (!filePath.EndsWith(".lnk", StringComparison.OrdinalIgnoreCase))
                return IsValidRetpPhotoFile(filePath) ? filePath : null;

            try
            {
                var shellType = Type.GetTypeFromProgID("WScript.Shell");
                if (shellType == null)
                    return null;

                dynamic shell = Activator.CreateInstance(shellType);
                dynamic shortcut = shell.CreateShortcut(filePath);
                var targetPath = (string)shortcut.TargetPath;
                if (string.IsNullOrWhiteSpace(targetPath) || !File.Exists(targetPath))
                    return null;

                return IsValidRetpPhotoFile(targetPath) ? targetPath : null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Convenience overload: passes offset and limit of zero to the paged version and discards
        /// the total.
        /// </summary>
        public override Фотография[] фотографии_для_превью(Контекст lot, int max_width, int max_height)
        {
            return фотографии_для_превью(lot, max_width, max_height, 0, 0, out _);
        }

        /// <summary>
        /// Pages the raw folder listing first, then resolves and resizes each entry on the page.
        /// Entries that cannot be resolved or resized are skipped, so a page can hold fewer photos
        /// than limit. The total comes from the listing before that filtering. The returned name is
        /// the folder entry's name, which for a shortcut ends in .lnk.
        /// </summary>
        public override Фотография[] фотографии_для_превью(Контекст lot, int max_width, int max_height, int offset, int limit, out int total)
        {
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            var allFiles = GetPhotoFilePaths(folder_path);
            var files = TakePhotoPage(allFiles, offset, limit, out total);
            var photos = new List<Фотография>(files.Length);
            foreach (var file in files)
            {
                var resolvedPath = ResolvePhotoPath(file);
                if (string.IsNullOrEmpty(resolvedPath) || !File.Exists(resolvedPath))
                    continue;

                var content = TryResizeToBytes(resolvedPath, max_width, max_height);
                if (content == null)
                    continue;

                photos.Add(new Фотография
                {
                    filename = Path.GetFileName(file),
                    content = content
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Refreshes shortcuts to property-object photos, then returns the names of all folder
        /// entries without content. The procedure id is resolved here and again while building the
        /// folder path.
        /// </summary>
        public override Фотография[] прикрепить_фотографии_объектов_КМ(Контекст lot)
        {
            var manProcId = GetManProcId(lot);
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            EnsureKmObjectPhotoShortcuts(lot, folder_path, manProcId);

            var files = GetPhotoFilePaths(folder_path);
            var photos = new List<Фотография>(files.Length);
            foreach (var file in files)
            {
                photos.Add(new Фотография
                {
                    filename = Path.GetFileName(file)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Creates the folder even when nothing is chosen. Each selected file is copied under a
        /// unique name, so a clashing name never overwrites, and the returned names are the names
        /// actually written.
        /// </summary>
        public override Фотография[] добавить_фотографии(Контекст lot)
        {
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            Directory.CreateDirectory(folder_path);
            var photoFiles = FilterManualPhotoFilesBySize(SelectPhotoFilesToAdd());
            if (photoFiles.Length == 0)
                return new Фотография[0];

            var photos = new List<Фотография>(photoFiles.Length);
            foreach (var sourcePath in photoFiles)
            {
                var fileName = Path.GetFileName(sourcePath);
                var destPath = GetUniqueDestinationPath(folder_path, fileName);
                File.Copy(sourcePath, destPath);
                photos.Add(new Фотография
                {
                    filename = Path.GetFileName(destPath)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Only the last segment of each name is used, so "..\x.jpg" is looked up as x.jpg inside
        /// the lot folder. Missing files are ignored. Deleting a .lnk removes the shortcut, not its
        /// target. Always returns an empty array.
        /// </summary>
        public override Фотография[] удалить_фотографии(Контекст lot, string[] filenames)
        {
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            foreach (var rawName in filenames)
            {
                var fileName = Path.GetFileName(rawName);
                var fullPath = Path.Combine(folder_path, fileName);
                if (File.Exists(fullPath))
                    File.Delete(fullPath);
            }

            return new Фотография[0];
        }

        /// <summary>
        /// The folder is created first so the shell has an existing path to open.
        /// </summary>
        public override void открыть_папку_фотографий(Контекст лот)
        {
            var folder_path = GetLotPhotosFolderPathForLot(лот);
            Directory.CreateDirectory(folder_path);
            Process.Start(folder_path);
        }

        /// <summary>
        /// Opens the shortcut's target when it resolves to a valid photo; otherwise the raw folder
        /// entry is passed to the shell.
        /// </summary>
        public override void открыть_фотографию(Контекст лот, string filename)
        {
            var folder_path = GetLotPhotosFolderPathForLot(лот);
            var fileName = Path.GetFileName(filename);
            var fullPath = Path.Combine(folder_path, fileName);
            Process.Start(ResolvePhotoPath(fullPath) ?? fullPath);
        }

        /// <summary>
        /// Lists only entries whose shortcut or file resolves to an existing valid photo, under
        /// their folder entry names; content is not loaded here.
        /// </summary>
        public override Фотография[] подготовить_фотографии_для_этп(Контекст lot)
        {
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            var files = GetPhotoFilePaths(folder_path);
            var photos = new List<Фотография>(files.Length);
            foreach (var file in files)
            {
                var resolvedPath = ResolvePhotoPath(file);
                if (string.IsNullOrEmpty(resolvedPath) || !File.Exists(resolvedPath))
                    continue;

                photos.Add(new Фотография
                {
                    filename = Path.GetFileName(file)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Reads the resolved target's bytes but returns them under the requested entry name, so a
        /// shortcut's content comes back named "&lt;...&gt;.lnk". Returns an empty array when the
        /// entry does not resolve.
        /// </summary>
        public override Фотография[] получить_фотографию_для_этп(Контекст lot, string filename)
        {
            var folder_path = GetLotPhotosFolderPathForLot(lot);
            var fileName = Path.GetFileName(filename);
            var fullPath = ResolvePhotoPath(Path.Combine(folder_path, fileName));
            if (string.IsNullOrEmpty(fullPath) || !File.Exists(fullPath))
                return new Фотография[0];

            return new[]
            {
                new Фотография
                {
                    filename = fileName,
                    content = File.ReadAllBytes(fullPath)
                }
            };
        }

        /// <summary>
        /// An empty new date returns nothing and changes nothing. An unchanged date only updates
        /// the lot and returns previews. Otherwise the old trading folder is located and moved to
        /// the new date's name. If a folder with that name already exists, the contents are merged
        /// into it and the old folder is deleted recursively.
        /// </summary>
        public override Фотография[] сообщить_LORDATEC_о_изменении_даты(Контекст lot, string old_date, string new_date)
        {
            if (string.IsNullOrEmpty(new_date))
                return new Фотография[0];

            if (!string.IsNullOrEmpty(old_date) && old_date == new_date)
            {
                lot.дата_торгов = new_date;
                // Previews are returned at a 125 by 125 limit, the same as after a real date
                // change.
                return фотографии_для_превью(lot, 125, 125);
            }

            var manProcId = GetManProcId(lot);
            using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var fileStorageBo = new FileStorageBO(connection);
                var lotsFolder = fileStorageBo.GetLotsFolder(manProcId);

                // With an empty old_date this falls through to the suffix scan by trading id.
                var existingFolder = FindExistingTradingFolder(lotsFolder, old_date, lot.id_Trading);
                var targetTradingFolder = Path.Combine(lotsFolder, TradingFolderName(new_date, lot.id_Trading));

                // The case-insensitive equality check skips the move when the located folder
                // already has the target name.
                if (!string.IsNullOrEmpty(existingFolder)
                    && !string.Equals(existingFolder, targetTradingFolder, StringComparison.OrdinalIgnoreCase))
                {
                    if (!Directory.Exists(targetTradingFolder))
                    {
                        Directory.Move(existingFolder, targetTradingFolder);
                    }
                    else
                    {
                        MergeDirectoryContents(existingFolder, targetTradingFolder);
                        Directory.Delete(existingFolder, true);
                    }
                }
            }

            // The lot gets the new date only after the folders are moved, so the preview call
            // below builds its path under the new date.
            lot.дата_торгов = new_date;
            return фотографии_для_превью(lot, 125, 125);
        }

        /// <summary>
        /// Сгенерировать встраиваемый HTML в .doc и открыть (Word).
        /// </summary>
        public void сгенерировать_документ_торгов(string documentInfoJson, Guid userId)
        {
            // Expects JSON with filename, file_body_html and the debtor and manager INN under
            // процедура. An empty HTML body is accepted, but a null one is not.
            var root = ParseDocumentJson(documentInfoJson);
            var fileName = (string)root["filename"];
            var fileBody = (string)root["file_body_html"];
            var debtorInn = (string)root["процедура"]?["должник"]?["ИНН"];
            var managerInn = (string)root["процедура"]?["АУ"]?["ИНН"];
            if (string.IsNullOrWhiteSpace(fileName) || fileBody == null)
                throw new InvalidOperationException("Не переданы имя или тело шаблона документа.");
            if (string.IsNullOrWhiteSpace(debtorInn) || string.IsNullOrWhiteSpace(managerInn))
                throw new InvalidOperationException("Не удалось определить процедуру: в документе нет ИНН должника или АУ.");

            var manProcId = ResolveManProcIdByInn(debtorInn, managerInn);
            string htmlPath = null;
            string wordPath = null;

            using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var fileStorageBo = new FileStorageBO(connection);
                var auctionFolder = fileStorageBo.GetAuctionFolder(manProcId);
                Directory.CreateDirectory(auctionFolder);

                // Adding the tick count makes each call write a new file; "act.docx" becomes
                // "act_<ticks>.html".
                var baseName = $"{Path.GetFileNameWithoutExtension(fileName)}_{DateTime.Now.Ticks}.html";
                htmlPath = Path.Combine(auctionFolder, baseName);
                File.WriteAllText(htmlPath, fileBody, Encoding.UTF8);

                // The converted document is then looked for beside the HTML under the same base
                // name with a .doc extension.
                ComBO.HtmlToWord(htmlPath, true, false);

                wordPath = Path.Combine(Path.GetDirectoryName(htmlPath), Path.GetFileNameWithoutExtension(htmlPath) + ".doc");

                // The HTML is removed only once the .doc exists. A failed delete is ignored, and
                // the HTML file stays on disk.
                if (File.Exists(wordPath) && File.Exists(htmlPath))
                {
                    try
                    {
                        File.Delete(htmlPath);
                        htmlPath = null;
                    }
                    catch (Exception)
                    {
                    }
                }

                // Logging the generation is best-effort: any exception while building or saving
                // the log record is swallowed, so the document still opens.
                if (!string.IsNullOrEmpty(wordPath) && File.Exists(wordPath))
                {
                    try
                    {
                        var info = new StringBuilder();
                        info.AppendLine($"Был сгенерирован документ «{Path.GetFileName(wordPath)}»")
                            .AppendLine();
                        info.AppendLine($"Расположение документа «{wordPath}».");

                        var model = ActionLogController.GetDbModel(
                            manProcId,
                            userId,
                            "Генерация документа",
                            "Документы",
                            info.ToString(),
                            "",
                            Guid.Empty,
                            Guid.Empty,
                            DateTime.Now,
                            wordPath);

                        ActionLogController.CreateNewRecordInDB(connection, model);
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // The document is opened after the connection is disposed, and only if the .doc was
            // actually produced.
            if (!string.IsNullOrEmpty(wordPath) && File.Exists(wordPath))
                Process.Start(wordPath);
        }

        /// <summary>
        /// Accepts either a JSON object or that object encoded as a JSON string. A value beginning
        /// with a quote is first deserialized to a string, then parsed, so "\"{...}\"" yields the
        /// inner object. Throws on blank input.
        /// </summary>
        private static JObject ParseDocumentJson(string documentInfoJson)
        {
            if (string.IsNullOrWhiteSpace(documentInfoJson))
                throw new InvalidOperationException("Не переданы данные документа.");

            var json = documentInfoJson.Trim();
            if (json.Length >= 2 && json[0] == '"')
                json = Newtonsoft.Json.JsonConvert.DeserializeObject<string>(json);

            return JObject.Parse(json);
        }

        /// <summary>
        /// Uses the same lookup as ResolveManProcIdByInn, including newest-first ordering, but
        /// returns the manager, procedure and debtor ids of the first row. Note the parameter
        /// order: manager INN comes first.
        /// </summary>
        public ИдентификаторыПроцедуры найти_процедуру_по_инн(string managerInn, string debtorInn)
        {
            if (string.IsNullOrWhiteSpace(managerInn) || string.IsNullOrWhiteSpace(debtorInn))
                throw new InvalidOperationException(
                    "Не переданы ИНН должника или арбитражного управляющего для подачи сообщения на ЕФРСБ.");

            const string sql = @"SELECT mp.manager_id, mp.procedure_id, mp.deptor_id
            FROM ((ManagerProcedure AS mp
            LEFT JOIN Manager AS m ON mp.manager_id = m.manager_id)
            LEFT JOIN Deptor AS d ON mp.deptor_id = d.deptor_id)
            WHERE m.inn=@manager_inn AND d.inn=@deptor_inn
            ORDER BY mp.procedure_start DESC
            ;";

            var rows = m_connection.execute_query(sql, new { manager_inn = managerInn, deptor_inn = debtorInn });
            if (rows.Count == 0)
                throw new InvalidOperationException(
                    $"Не найдена процедура для должника с ИНН={debtorInn} и АУ с ИНН={managerInn}.");

            var row = rows[0];
            return new ИдентификаторыПроцедуры
            {
                manager_id = (Guid)row.manager_id,
                procedure_id = (Guid)row.procedure_id,
                deptor_id = (Guid)row.deptor_id
            };
        }
    }
}
