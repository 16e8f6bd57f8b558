/*
 * Keeps the exchange root folder in static state and derives fixed subfolders under it: four abi_*
 * and four abo_* names, with dr, to, dn and err variants. SetRootDirectory must run before any
 * getter, because every getter combines _RootDirectory and Path.Combine throws on null; the
 * services call it at the start of each request. CheckFolders creates the root and all eight
 * subfolders. The other methods list files and folders, and move or copy a whole folder. During a
 * move or copy they record each copied file so that a failure can remove what was written before
 * the exception is rethrown.
 */
using valvinia.mod.evrono;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;


namespace valvinia.evrono.Classes
{
    static class Folder
    {
        static public string abi_dr { get; } = "abi_dr";
        static public string abi_to { get; } = "abi_to";
        static public string abi_dn { get; } = "abi_dn";
        static public string abi_err { get; } = "abi_err";

        static public string abo_dr { get; } = "abo_dr";
        static public string abo_to { get; } = "abo_to";
        static public string abo_dn { get; } = "abo_dn";
        static public string abo_err { get; } = "abo_err";

        static public string exchange { get; } = "exchange";
        static public string evronoRoot { get; } = "evrono";



        static ILog _log = LogManager.GetLogger(typeof(Folder));
        /// <summary>
        /// Built from the properties declared above. Static initialisers run in text order, so
        /// moving this line above them would fill the array with nulls.
        /// </summary>
        static public string[] MailFolders = { abi_dr, abi_to, abi_dn, abi_err, abo_dr, abo_to, abo_dn, abo_err };
        /// <summary>
        /// Set by SetRootDirectory and read by every getter. The public setter lets other code
        /// replace it without running CheckFolders.
        /// </summary>
        public static string _RootDirectory { get; set; }
        /// <summary>
        /// When set, it stands in for a missing BasePath and takes precedence over the registry
        /// value.
        /// </summary>
        internal static string FixedRootDirectory { get; set; }

        /// <summary>
        /// Установка корневого каталога обработки таможенной информации
        /// </summary>
        public static void SetRootDirectory(string BasePath=null)
        {

            // Sources in order: the argument, then FixedRootDirectory, then
            // EvronoRegistry.ExchangePath(), then a fixed path under CommonApplicationData. Only
            // the first two pass through Utils.NormalizePath.
            if (string.IsNullOrEmpty(BasePath))
            {
                BasePath = FixedRootDirectory;
            }
            if (!string.IsNullOrEmpty(BasePath))
            {
                _RootDirectory = Utils.NormalizePath(BasePath);
                CheckFolders();
                return;
            }
            _RootDirectory = EvronoRegistry.ExchangePath();
            if (String.IsNullOrEmpty(_RootDirectory))
            {
                _RootDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                    "EvvoTo",
                    evronoRoot,
                    exchange
                   );
                // The warning is logged when the default folder is missing, and CheckFolders below
                // then creates it.
                if (!Directory.Exists(_RootDirectory))
                {
                    _log.Warn("Каталог обмена не задан в реестре и не существовал, создан '" + _RootDirectory + "'");
                }
            }
            CheckFolders();

        }
        public static string GetRootDirectory()
        {
            return _RootDirectory;
        }
        public static string GetInDoneDirectory()
        {
            return Path.Combine(_RootDirectory, abi_dn);
        }
        public static string GetInErrDirectory()
        {
            return Path.Combine(_RootDirectory, abi_err);
        }
        public static string GetInDirectory()
        {
            return Path.Combine(_RootDirectory, abi_to);
        }
        /// <summary>
        /// With a suffix the result is one level deeper, e.g. suffix "abc" gives
        /// &lt;root&gt;\abi_dr\abc. The folder is not created here. The services pass a GUID with
        /// its dashes removed as the suffix to GetOutTmpDirectory.
        /// </summary>
        public static string GetInTmpDirectory(string suffix = null)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                return Path.Combine(_RootDirectory, abi_dr);
            }
            return Path.Combine(_RootDirectory, abi_dr, suffix);
        }

        public static string GetOutTmpDirectory(string suffix = null)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                return Path.Combine(_RootDirectory, abo_dr);
            }
            return Path.Combine(_RootDirectory, abo_dr, suffix);
        }
        public static string GetOutDirectory(string suffix = null)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                return Path.Combine(_RootDirectory, abo_to);
            }
            return Path.Combine(_RootDirectory, abo_to, suffix);
        }

        public static string GetOutErrDirectory(string suffix = null)
        {
            if (string.IsNullOrEmpty(suffix))
            {
                return Path.Combine(_RootDirectory, abo_err);
            }
            return Path.Combine(_RootDirectory, abo_err, suffix);
        }


        /// <summary>
        /// Removes every dash and appends _rs, so "12-34-ab" gives "1234ab_rs". A null argument
        /// throws NullReferenceException.
        /// </summary>
        public static string SignRequestPackage(string guid_ticket)
        {
            return guid_ticket.Replace("-", "")+"_rs";
        }

        public static string GetOutDoneDirectory()
        {
            return Path.Combine(_RootDirectory, abo_dn);
        }
        public static void CheckFolders()
        {
            try
            {
                // Creates only what is missing, and Directory.CreateDirectory also builds missing
                // parents. Any failure is rethrown as IOException with the original message but
                // without the inner exception.
                if (!Directory.Exists(_RootDirectory))
                {
                    Directory.CreateDirectory(_RootDirectory);
                }
                for (int i = 0; i < MailFolders.Length; i++)
                {
                    string folderPath = Path.Combine(_RootDirectory, MailFolders[i]);
                    if (!Directory.Exists(folderPath))
                    {
                        Directory.CreateDirectory(folderPath);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new IOException($"Ошибка проверки каталогов EVRONO: '{ex.Message}'.");
            }
        }
        /// <summary>
        /// Returns normalised full subfolder paths, including every nested level when recursive is
        /// true. Errors are rewrapped by type with the path added to the message, keeping the inner
        /// exception.
        /// </summary>
        public static List<string> GetAllDirectories(string path, bool recursive = false)
        {
            // The path is normalised before the blank check, so the check sees NormalizePath's
            // result rather than the raw argument.
            path = Utils.NormalizePath(path);
            List<string> FullPathDirectory = new List<string>();

            if (string.IsNullOrWhiteSpace(path))
                throw new ArgumentException("Путь к папке не может быть пустым или null.");

            if (!Directory.Exists(path))
                throw new DirectoryNotFoundException($"Папка '{path}' не существует.");

            try
            {
                // 🔹 Получаем подкаталоги (без файлов)
                string[] directories = Directory.GetDirectories(path, "*",
                    recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly);

                FullPathDirectory.AddRange(directories);

                // Нормализуем пути
                for (int i = 0; i < FullPathDirectory.Count; i++)
                    FullPathDirectory[i] = Utils.NormalizePath(FullPathDirectory[i]);

                return FullPathDirectory;
            }
            catch (UnauthorizedAccessException ex)
            {
                throw new UnauthorizedAccessException($"Ошибка доступа к папке '{path}': {ex.Message}", ex);
            }
            catch (IOException ex)
            {
                throw new IOException($"Ошибка при получении каталогов из '{path}': {ex.Message}", ex);
            }
            catch (Exception ex)
            {
                throw new Exception($"Неизвестная ошибка: {ex.Message}", ex);
            }
        }

        /// <summary>
        /// Same flow as GetAllDirectories, but it lists files and can filter them by extension.
        /// </summary>
        public static List<string> GetAllFiles(string path, bool recursive = false, string fileExtension = null)
        {
            path = Utils.NormalizePath(path);
            List<string> FullPathFile = new List<string>();

            if (string.IsNullOrWhiteSpace(path))
                throw new ArgumentException("Путь к папке не может быть пустым или null.");

            if (!Directory.Exists(path))
                throw new DirectoryNotFoundException($"Папка '{path}' не существует.");

            try
            {
                // 🔹 Шаблон поиска: все файлы или только с указанным расширением
                string searchPattern = string.IsNullOrEmpty(fileExtension) ? "*.*" : $"*{fileExtension}";
                // fileExtension ".xml" gives the pattern "*.xml", while "xml" without a dot gives
                // "*xml", which also matches a name such as "dataxml". A null or empty extension
                // uses "*.*", which on Windows matches every file.
                string[] files = Directory.GetFiles(path, searchPattern,
                    recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly);

                FullPathFile.AddRange(files);

                // Нормализуем пути
                for (int i = 0; i < FullPathFile.Count; i++)
                    FullPathFile[i] = Utils.NormalizePath(FullPathFile[i]);

                return FullPathFile;
            }
            catch (UnauthorizedAccessException ex)
            {
                throw new UnauthorizedAccessException($"Ошибка доступа к папке '{path}': {ex.Message}", ex);
            }
            catch (IOException ex)
            {
                throw new IOException($"Ошибка при получении файлов из '{path}': {ex.Message}", ex);
            }
            catch (Exception ex)
            {
                throw new Exception($"Неизвестная ошибка: {ex.Message}", ex);
            }
        }
        /// <summary>
        /// Безопасный перенос папки (с поддержкой разных дисков)
        /// </summary>
        /// <param name="srcDir">Исходная папка</param>
        /// <param name="destDir">Целевая папка</param>
        public static void SafeMoveFolder(string srcDir, string destDir)
        {
            // Deletes an existing destination first, then tries Directory.Move, which fails across
            // volumes. On any failure it copies the tree and deletes the source only after every
            // copy succeeded.
            srcDir = Utils.NormalizePath(srcDir);
            destDir = Utils.NormalizePath(destDir);

            if (!Directory.Exists(srcDir))
                throw new DirectoryNotFoundException("source directory not found: " + srcDir);

            // Если есть папка назначения — убираем её, чтобы избежать конфликтов
            if (Directory.Exists(destDir))
                Directory.Delete(destDir, true);

            // Попытка мгновенного перемещения
            try
            {
                Directory.Move(srcDir, destDir);
                return;
            }
            catch
            {
                // Не получилось — продолжаем через безопасное копирование
            }

            // --- Безопасное копирование (рекурсивное) ---
            Directory.CreateDirectory(destDir);
            // Every copied path is recorded here, including those from CopyDirectoryRecursive, so
            // the catch block can delete them.
            var copiedFiles = new List<string>();

            try
            {
                foreach (var file in Directory.GetFiles(srcDir))
                {
                    var destFile = Path.Combine(destDir, Path.GetFileName(file));

                    // Копируем без перезаписи
                    File.Copy(file, destFile, overwrite: false);
                    copiedFiles.Add(destFile);

                    // Проверка целостности по размеру и хешу
                    if (new FileInfo(file).Length != new FileInfo(destFile).Length)
                        throw new IOException("size mismatch after copy: " + Path.GetFileName(file));

                    // The size and SHA-256 comparisons apply to files in the top folder;
                    // CopyDirectoryRecursive, called below for subfolders, only copies.
                    if (jalrotra.ext.crypto.hash_sha256(file) != jalrotra.ext.crypto.hash_sha256(destFile))
                        throw new IOException("hash mismatch after copy: " + Path.GetFileName(file));
                    
                }

                // Подкаталоги
                foreach (var dir in Directory.GetDirectories(srcDir))
                    CopyDirectoryRecursive(dir, Path.Combine(destDir, Path.GetFileName(dir)), copiedFiles);

                // Удаляем исходную папку только после успешного копирования
                Directory.Delete(srcDir, true);
            }
            catch
            {
                // Чистим всё, что скопировали, в случае ошибки
                foreach (var f in copiedFiles)
                {
                    // Cleanup removes the recorded files, then tries a non-recursive delete of
                    // destDir, which succeeds only if nothing is left in it. Errors are ignored so
                    // the original exception is rethrown.
                    try { File.Delete(f); } catch { }
                }
                try { Directory.Delete(destDir); } catch { }

                throw;
            }
        }


        /// <summary>
        /// Копирует папку полностью с проверкой, включая все подкаталоги.
        /// </summary>
        public static void SafeCopyFolder(string srcDir, string destDir)
        {
            // Replaces any existing destDir and copies the whole tree. It then checks every source
            // file against its copy by presence, length and SHA-256, and leaves the source in
            // place.
            srcDir = Utils.NormalizePath(srcDir);
            destDir = Utils.NormalizePath(destDir);

            if (!Directory.Exists(srcDir))
                throw new DirectoryNotFoundException("source directory not found: " + srcDir);

            // Если есть папка назначения — удалим её, чтобы избежать конфликтов
            if (Directory.Exists(destDir))
                Directory.Delete(destDir, true);

            Directory.CreateDirectory(destDir);
            var copiedFiles = new List<string>();
            // The trailing separator makes Substring yield a relative path. srcDir C:\a and file
            // C:\a\sub\f.xml give srcRoot C:\a\ (5 characters) and relative sub\f.xml.
            var srcRoot = srcDir.EndsWith(Path.DirectorySeparatorChar.ToString()) ? srcDir : srcDir + Path.DirectorySeparatorChar;

            try
            {
                CopyDirectoryRecursive(srcDir, destDir, copiedFiles);

                // проверка целостности всех файлов
                foreach (var srcFile in Directory.GetFiles(srcDir, "*", SearchOption.AllDirectories))
                {
                    var relative = srcFile.Substring(srcRoot.Length);
                    var destFile = Path.Combine(destDir, relative);

                    if (!File.Exists(destFile))
                        throw new IOException("missing file after copy: " + relative);

                    if (new FileInfo(srcFile).Length != new FileInfo(destFile).Length)
                        throw new IOException("size mismatch after copy: " + relative);

                    if (jalrotra.ext.crypto.hash_sha256(srcFile) != jalrotra.ext.crypto.hash_sha256(destFile))
                        throw new IOException("hash mismatch after copy: " + relative);
                }
            }
            catch
            {
                // удаляем только то, что сами скопировали
                foreach (var f in copiedFiles)
                {
                    try
                    {
                        if (File.Exists(f))
                            File.Delete(f);
                    }
                    catch { }
                }

                // destDir was emptied and recreated by this call, so a recursive delete removes
                // only the copy. The per-file loop above runs first, and its failures are ignored.
                try
                {
                    if (Directory.Exists(destDir))
                        Directory.Delete(destDir, true);
                }
                catch { }

                throw;
            }
        }


        /// <summary>
        /// Creates destDir if needed and copies each file with overwrite false, so an existing file
        /// raises IOException. Each copied path goes into the caller's list before the method
        /// recurses into subfolders with that same list.
        /// </summary>
        private static void CopyDirectoryRecursive(string srcDir, string destDir, List<string> copiedFiles)
        {
            if (!Directory.Exists(destDir))
                Directory.CreateDirectory(destDir);

            // файлы в текущей папке
            foreach (var file in Directory.GetFiles(srcDir))
            {
                var destFile = Path.Combine(destDir, Path.GetFileName(file));
                File.Copy(file, destFile, overwrite: false);
                copiedFiles.Add(destFile);
            }

            // подкаталоги
            foreach (var dir in Directory.GetDirectories(srcDir))
            {
                var destSub = Path.Combine(destDir, Path.GetFileName(dir));
                CopyDirectoryRecursive(dir, destSub, copiedFiles);
            }
        }
    }
}
