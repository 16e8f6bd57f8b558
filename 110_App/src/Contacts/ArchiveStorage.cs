/*
 * Builds directory paths for archived documents under AppConfig.Current().ActiveFolder() from
 * values looked up through ArchiveQueries, and offers file system helpers for free space,
 * directory size, network detection and copying. BuildPathWithFlag and BuildCombinedPath first ask
 * whether a subfolder row exists, then resolve an outer folder name (primary query, then a
 * fallback folder-name query). Next they build an inner name from two looked-up strings, with the
 * first one trimmed to a length budget. CombinePath then joins the parts and inserts
 * FOLDER_NAME_IN_ID_DIRECTORY when the existence check was true. Each name segment built here
 * passes through SanitizeName.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using AmaCore;
using DataTransfer_Console.Infrastructure;

namespace Contacts
{
   internal class ArchiveStorage
    {
        /// <summary>
        /// The first name part may be at most 247 - 100 - active folder length characters. For
        /// example, a 40-character active folder leaves 107; a 145-character folder leaves 2, which
        /// is below MINIMUM_LENGTH_APPEND, so the build methods throw.
        /// </summary>
        private const int PATH_LENGTH_LIMIT = 247;
        private const int LIMIT_FOR_NAMES_TRIM = 100;
        private const int MINIMUM_LENGTH_APPEND = 3;
        private const string PREFIX_FOR_DOCS_GENERATOR = @"Архив";
        private IDbConnection _connection;
        /// <summary>
        /// Created from the same connection, so all lookups share it and the optional transaction
        /// passed in.
        /// </summary>
        private ArchiveQueries _finder;

        public ArchiveStorage(IDbConnection connection)
        {
            _connection = connection;
            _finder = new ArchiveQueries(_connection);
        }

        #region SSCITE METODS

        /// <summary>
        /// Метод первого уровня для получения пути транспортировки
        /// Вызываем метод для вложений, если его нет - то для заявлений
        /// </summary>
        public string ResolveFilePath(Guid id, IDbTransaction transaction = null)
        {
            // An empty or null result from the primary lookup falls through to the folder-name
            // query.
            string path = _finder.GetDisplayNameById(id, transaction);
            if (!(string.IsNullOrEmpty(path)))
            {
                // Returned through SanitizeName, like the fallback.
                return SanitizeName(path);
            }
            // The fallback never returns null, because ExecuteFolderNameCommand either builds a
            // string or throws, so SanitizeName always receives text here.
            path = _finder.GetLabelByIdFromQuery(id, transaction);
            return SanitizeName(path);
        }

        public string ResolveStoredPath(Guid id, IDbTransaction transaction = null)
        {
            // Same two-step pattern as ResolveFilePath, but over the table-based lookups
            // GetNameById and GetLabelById.
            string path = _finder.GetNameById(id, transaction);
            if (!(string.IsNullOrEmpty(path)))
            {
                return SanitizeName(path);
            }
            path = _finder.GetLabelById(id, transaction);
            return SanitizeName(path);
        }
        /// <summary>
        /// Метод второго уровня. 
        /// Номер имежет префикс, чтобы всегда была получена буква и можно было положить каталог.
        /// </summary>
        public string BuildFolderName(string idNumber, string letterIn, string letterOut)
        {
            // Composes the same shape as ExecuteFolderNameCommand but uses the local prefix
            // constant instead of Constants.ARCHIVE_PREFIX. letterIn and letterOut must not be
            // null, because their Length is read; empty strings are simply skipped.
            StringBuilder sb = new StringBuilder();
            sb.Append(PREFIX_FOR_DOCS_GENERATOR);
            sb.AppendFormat(Constants.DIRECTORY_NAME_FOR_SSCITE, idNumber);
            if (letterIn.Length >= 1 || letterOut.Length >= 1)
            {
                sb.Append(Constants.SEPARATOR);
                if (letterIn.Length >= 1)
                {
                    sb.Append(letterIn[0]);
                }
                if (letterOut.Length >= 1)
                {
                    sb.Append(letterOut[0]);
                }
            }

            return SanitizeName(sb.ToString());
        }
        #endregion

        #region Archive METODS

        /// <summary>
        /// Внешний метод начального генератора нумерации по заявлениям
        /// </summary>
        public string BuildTitledPath(Guid id, IDbTransaction transaction = null)
        {
            // The budget is checked before either query, so an active folder that is too long
            // throws without touching the database. BuildTruncatedPath repeats the same check.
            if (PATH_LENGTH_LIMIT - LIMIT_FOR_NAMES_TRIM - AppConfig.Current().ActiveFolder().Length < MINIMUM_LENGTH_APPEND)
            {
                throw new Exception(Constants.APP_NAME_TOO_BIG);
            }
            string archiveId = _finder.GetTitleById(id, transaction);
            string date = _finder.GetUrlById(id, transaction);
            // Only the first value is trimmed to the budget; the second is inserted at full
            // length.
            return BuildTruncatedPath(archiveId, date);
        }
        public string BuildPathFromCodes(Guid archiveId, Guid externalGuid, IDbTransaction transaction = null)
        {
            if (PATH_LENGTH_LIMIT - LIMIT_FOR_NAMES_TRIM - AppConfig.Current().ActiveFolder().Length < MINIMUM_LENGTH_APPEND)
            {
                throw new Exception(Constants.APP_NAME_TOO_BIG);
            }
            // myFileId from BuildCombinedPath arrives here as archiveId, so the code lookup is
            // keyed by that id.
            string archiveNumberTest = _finder.GetCodeById(archiveId, transaction);
            string date = _finder.GetSlugById(externalGuid, transaction);
            return BuildTruncatedPath(archiveNumberTest, date);
        }
        public string BuildTruncatedPath(string first, string second)
        {
            // Example: with a budget of 107 and a 120-character first value, only its first 107
            // characters are used.
            int maxLength = PATH_LENGTH_LIMIT - LIMIT_FOR_NAMES_TRIM - AppConfig.Current().ActiveFolder().Length;
            if (maxLength < MINIMUM_LENGTH_APPEND)
            {
                throw new Exception(Constants.APP_NAME_TOO_BIG);
            }
            // A null first value stays null through TrimName and formats as empty text. Sanitizing
            // runs after formatting, so characters in either argument and in the placeholder are
            // all filtered.
            return SanitizeName(string.Format(Constants.APP_NAME_PLACEHOLDER, TrimName(first, maxLength), second));
        }

        /// <summary>
        /// Внешний метод начального генератора нумерации по заявлениям
        /// </summary>
        public string BuildPathWithFlag(Guid id, IDbTransaction transaction = null)
        {
            // The existence check, the inner name and the outer name are queried in that order,
            // all under the same transaction.
            bool subCreate = _finder.ExistsById(id, transaction);
            string applixationPath = BuildTitledPath(id, transaction);
            string extrnalPath = ResolveFilePath(id, transaction);
            return CombinePath(extrnalPath, applixationPath, subCreate);
        }
        #endregion

        #region Архив генераторы
        /// <summary>
        /// Внешний метод генератора нумерации по вложениями Основного документа к заявлению
        /// </summary>
        public string BuildCombinedPath(Guid archiveId, Guid myFileId, Guid externalGuid, IDbTransaction transaction = null)
        {
            bool subCreate = _finder.ExistsByKeys(archiveId, myFileId, externalGuid, transaction);
            string archivePath = ResolveStoredPath(archiveId, transaction);
            string applixationPath = BuildPathFromCodes(myFileId, externalGuid, transaction);
            return CombinePath(archivePath, applixationPath, subCreate);
        }
        #endregion

        /// <summary>
        /// Segments coming from SanitizeName contain no slashes or colons, so none of them can
        /// reset Path.Combine to a new root. With subCreate set, the result is active folder, then
        /// inOut, then FOLDER_NAME_IN_ID_DIRECTORY, then folderName.
        /// </summary>
        public string CombinePath(string inOut, string folderName, bool subCreate)
        {
            if (subCreate)
            {
                return Path.Combine(AppConfig.Current().ActiveFolder(),
                                inOut,
                                Constants.FOLDER_NAME_IN_ID_DIRECTORY,
                                folderName);
            }
            else
            {
                return Path.Combine(AppConfig.Current().ActiveFolder(),
                                inOut,
                                folderName);
            }
        }

        private string TrimName(string name, int maxLength)
        {
            // Null or empty input is returned unchanged.
            if (string.IsNullOrEmpty(name)) return name;

            // A name exactly maxLength long goes to Substring, which returns the same characters.
            if (name.Length < maxLength)
            {
                return name;
            }

            return name.Substring(0, maxLength);
        }
        /// <summary>
        /// A null path throws on Trim. The fixed replacements run before the removal of
        /// platform-invalid path characters, so a slash becomes '-' rather than disappearing.
        /// </summary>
        public static string SanitizeName(string path)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(path.Trim());
            //фильтруем спецсимволы в имени файла
            char quote = '«';
            char unquote = '»';
            sb.Replace(quote.ToString(), Constants.QUOTE_REPLACE);
            sb.Replace(unquote.ToString(), Constants.QUOTE_REPLACE);
            sb.Replace('\\', '-');   //заменяем слэши на допустимые символы
            sb.Replace('/', '-');
            sb.Replace('<', ' ');
            sb.Replace('>', ' ');
            sb.Replace('?', '_');
            sb.Replace(Constants.BRAKET, Constants.QUOTE_REPLACE);
            sb.Replace('|', ' ');
            sb.Replace(':', ' ');
            sb.Replace('*', '-');
            //фильтруем недопустимые символы системы
            foreach (char ac in System.IO.Path.GetInvalidPathChars())
            {
                sb.Replace(ac.ToString(), string.Empty);
            }

            return sb.ToString();
        }
        /// <summary>
        /// Проверка наличия места на накопителе
        /// </summary>
        public bool HasFreeSpace(string path, long filesSize)
        {
            DriveInfo[] allDrives = DriveInfo.GetDrives();
            foreach (DriveInfo d in allDrives)
            {
                // The first drive whose name prefixes the path decides the answer, and the file
                // size must be strictly less than the free space. When no drive name matches, for
                // example with a UNC path, the method returns true.
                if (path.StartsWith(d.Name))
                {
                    long freeSpace = d.AvailableFreeSpace;
                    return filesSize < freeSpace;
                }
            }
            return true;
        }

        /// <summary>
        /// Вычисление объема для каталога
        /// </summary>
        public long GetDirectorySize(string path)
        {
            DirectoryInfo info = new DirectoryInfo(path);
            // Searches with the SUB_DIRECTORIES_TO_TAKE pattern through every subdirectory and
            // sums file lengths in bytes; a missing directory throws from GetFiles.
            FileInfo[] myFile = info.GetFiles(Constants.SUB_DIRECTORIES_TO_TAKE, SearchOption.AllDirectories);
            
            long size = 0;
            foreach (FileInfo file in myFile)
            {
                size += file.Length;
            }
            return size;
        }

        /// <summary>
        /// Проверка сетевой области
        /// </summary>
        public bool IsNetworkPath(string path)
        {
            // The prefix constants are checked first, so those paths never reach DriveInfo; any
            // other path is judged by the drive type of its root.
            if (path.StartsWith(Constants.NUT_SIGN) || path.StartsWith(Constants.TWO_SIGNS_BACK))
            {
                //Для сетевых папок
                return true;
            }
            DriveInfo info = new DriveInfo(Path.GetPathRoot(path));
            return info.DriveType == DriveType.Network;
        }

        /// <summary>
        /// Копирование каталога
        /// </summary>
        public void CopyDirectory(string sourceFolder, string destFolder)
        {
            // A missing source is a silent no-op and creates nothing at the destination.
            if (!Directory.Exists(sourceFolder))
                return;

            if (!Directory.Exists(destFolder))
            {
                Directory.CreateDirectory(destFolder);
            }
            DirectoryInfo info = new DirectoryInfo(sourceFolder);

            // All subdirectories are created before any file is copied, so every copy has an
            // existing target folder.
            DirectoryInfo[] dirs = info.GetDirectories(Constants.SUB_DIRECTORIES_TO_TAKE, SearchOption.AllDirectories);
            foreach (DirectoryInfo dir in dirs)
            {
                // Maps paths by replacing every occurrence of sourceFolder in the full name.
                // Example: source "C:\a", destination "D:\out", folder "C:\a\b" maps to
                // "D:\out\b".
                string sourceDir = dir.FullName.Replace(sourceFolder, destFolder);
                if (!Directory.Exists(sourceDir))
                    Directory.CreateDirectory(sourceDir);
            }
            FileInfo[] files = info.GetFiles(Constants.SUB_DIRECTORIES_TO_TAKE, SearchOption.AllDirectories);
            foreach (FileInfo file in files)
            {
                string destination = file.FullName.Replace(sourceFolder, destFolder);
                // Copies without overwrite, so an existing destination file makes File.Copy throw
                // and stops the remaining copies.
                File.Copy(file.FullName, destination);
            }
        }
    }
}
