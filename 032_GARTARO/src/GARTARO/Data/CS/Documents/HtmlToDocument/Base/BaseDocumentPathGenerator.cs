/*
 * Builds a unique file path for a generated document, either under a root directory chosen by a
 * subclass or under the system temp directory. Both public methods pass FolderName and FileName
 * through FileStorageBO.NormalizeFilePath and turn spaces in the file name into underscores. They
 * then apply the requested extension, create the target folder and return a name that no existing
 * file uses. Subclasses supply the root through GetStorageDirectoryPath and can reassign both
 * names through the protected setters.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Interface;
using GARTARO.Data.CS.FileStorage.BO;
using System;
using System.IO;
using System.Text.RegularExpressions;

namespace GARTARO.Data.CS.Documents.HtmlToDocument.Base
{
    public abstract class BaseDocumentPathGenerator : IDocumentPathGenerator
    {
        public abstract string GetStorageDirectoryPath();

        public BaseDocumentPathGenerator(string folderName, string fileName)
        {
            FolderName = folderName;
            FileName = fileName;
        }

        /// <summary>
        /// Формирует путь к документу из html шаблона.
        /// </summary>
        public string GetFileStoragePath(string extension)
        {
            return GetCustomStoragePath(GetStorageDirectoryPath(), FileStorageBO.NormalizeFilePath(FolderName), GetFileName(FileStorageBO.NormalizeFilePath(FileName)), extension);
        }

        /// <summary>
        /// Формирует путь файла во временной папке из html шаблона.
        /// </summary>
        public string GetTempStoragePath(string extension)
        {
            return GetCustomStoragePath(Path.GetTempPath(), FileStorageBO.NormalizeFilePath(FolderName), GetFileName(FileStorageBO.NormalizeFilePath(FileName)), extension);
        }

        public string FolderName { get; protected set; }
        public string FileName { get; protected set; }

        private string GetCustomStoragePath(string directoryPath, string folderName, string fileName, string extension)
        {
            // The name must come without an extension, because Path.HasExtension treats any dot
            // followed by characters as one, so a name like "act.v2" is rejected here.
            if (Path.HasExtension(fileName)) throw new ArgumentException("Параметр: \"fileName\" не должен иметь расширение файла или символа \".\"!");

            fileName = Path.ChangeExtension(fileName, extension);
            var path = Path.Combine(directoryPath, folderName, fileName);
            // The folder is created before the existence check, so the folder of the returned path
            // always exists even when no file is ever written.
            Directory.CreateDirectory(Path.Combine(directoryPath, folderName));

            return GetAvailableName(path);
        }

        private string GetFileName(string prefix)
        {
            return prefix.Replace(' ', '_');
        }

        /// <summary>
        /// If the path is free it is returned unchanged; otherwise a numeric suffix before the
        /// extension is raised until a free name appears.
        /// </summary>
        private string GetAvailableName(string path)
        {
            if (!File.Exists(path)) return path;

            int n = 0;
            var extension = Path.GetExtension(path);
            // Matches an underscore and digits that sit directly before the final extension, which
            // is how suffixes added by earlier passes are found and replaced.
            var userIncr = new Regex(@"_\d+(?=.\w+$)");

            do
            {
                n++;
                // Trace: if "report.html" exists, the else branch gives "report_1.html"; if that
                // also exists, the regex matches "_1" and gives "report_2.html". A name that
                // already ended in "_5" is restarted at "_1".
                if (userIncr.IsMatch(path))
                {
                    path = userIncr.Replace(path, $"_{n}");
                }
                else
                {
                    path = path.Replace(extension, $"_{n}{extension}");
                }
            }
            while (File.Exists(path));

            return path;
        }
    }
}
