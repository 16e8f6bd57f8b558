/*
 * Copies a list of subfolders from a source root to a target root, writing each folder's result to
 * the shared Logger and errors to log4net. Copying walks all subdirectories. A file missing from
 * the target is copied as it is. A file that exists in the target with different MD5 content is
 * copied beside it under a name with a random suffix, so target files are never overwritten.
 * Failures on a folder, file or directory are reported and the work goes on; IdenticalDirectories
 * is a separate recursive check of names only.
 */
namespace GALRIRIX.SyncData
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Security.Cryptography;
    
    
    public class FileSync
    {
        
        private readonly string sourceRoot;
        
        private readonly string targetRoot;
        
        private readonly string[] folders;
        
        private readonly Logger logger;
        
        protected static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(FileSync));
        
        public FileSync(string from, string to, string[] folders, Logger logger)
        {
            this.sourceRoot = from;
            this.targetRoot = to;
            this.folders = folders;
            this.logger = logger;
        }
        
        /// <summary>
        /// An exception in one folder is caught and reported, so the remaining folders are still
        /// copied. A missing source folder is reported as not found rather than raised.
        /// </summary>
        public void Copy()
        {
            foreach (string folder in this.folders)
            {
                try
                {
                    string source = System.IO.Path.Combine(this.sourceRoot, folder);
                    string target = System.IO.Path.Combine(this.targetRoot, folder);
                    if (this.CopyDirectory(source, target))
                    {
                        this.logger.WriteLine(string.Format(" - скопирована директория: {0}", folder));
                    }
                    else
                    {
                        this.logger.WriteLine(string.Format(" - не найдена директория: {0}.", folder));
                    }
                }
                catch (System.Exception ex)
                {
                    string message = string.Format(" - ошибка при копировании директории \'{0}\'", folder);
                    _log.Error(message, ex);
                    this.logger.WriteLine(message);
                }
            }
        }
        
        /// <summary>
        /// Returns false without copying when the two path strings are equal, when the source is
        /// missing, or when the target cannot be created. Otherwise it copies the files, then
        /// recurses into each subdirectory, ignoring what the recursion returns.
        /// </summary>
        private bool CopyDirectory(string source, string target)
        {
            if ((source == target))
            {
                return false;
            }
            if ((System.IO.Directory.Exists(source) == false))
            {
                return false;
            }
            if ((System.IO.Directory.Exists(target) == false))
            {
                if ((this.TryCreateDirectory(target) == false))
                {
                    return false;
                }
            }
            this.CopyFiles(source, target);
            string[] directories = System.IO.Directory.GetDirectories(source);
            foreach (string directory in directories)
            {
                // The target subpath replaces the source root text inside the subdirectory path.
                // For example, C:\a\x with source C:\a and target D:\b gives D:\b\x.
                string targetDirectory = directory.Replace(source, target);
                this.CopyDirectory(directory, targetDirectory);
            }
            return true;
        }
        
        private void CopyFiles(string source, string target)
        {
            string[] sourceFiles = System.IO.Directory.GetFiles(source);
            // The target listing is read once before copying, so files copied in this loop are not
            // checked against it.
            string[] targetFiles = System.IO.Directory.GetFiles(target);
            foreach (string file in sourceFiles)
            {
                string targetPath = file.Replace(source, target);
                if (targetFiles.Any(path => (path == targetPath)))
                {
                    if ((FilesEqual(file, targetPath) == false))
                    {
                        // A differing file such as report.txt is written as report_ plus a random
                        // name plus .txt in the same target folder. A file with equal content is
                        // skipped.
                        string fileName = string.Format("{0}_{1}{2}", System.IO.Path.GetFileNameWithoutExtension(targetPath), System.IO.Path.GetRandomFileName(), System.IO.Path.GetExtension(targetPath));
                        string newPath = string.Format("{0}\\{1}", System.IO.Path.GetDirectoryName(targetPath), fileName);
                        this.CopyFile(file, newPath);
                    }
                }
                else
                {
                    string newPath = file.Replace(source, target);
                    this.CopyFile(file, newPath);
                }
            }
        }
        
        /// <summary>
        /// File.Copy without overwrite; a failure is logged with the file name and the caller's
        /// loop continues.
        /// </summary>
        private void CopyFile(string source, string target)
        {
            try
            {
                System.IO.File.Copy(source, target);
            }
            catch (System.Exception ex)
            {
                _log.Error(ex);
                this.logger.WriteLine(string.Format(" - не удалось скопировать файл \"{0}\". Ошибка: {1}", System.IO.Path.GetFileName(source), ex.Message));
            }
        }
        
        /// <summary>
        /// The error message shows only the last backslash-separated segment of the path.
        /// </summary>
        private bool TryCreateDirectory(string path)
        {
            try
            {
                System.IO.Directory.CreateDirectory(path);
            }
            catch (System.Exception ex)
            {
                _log.Error(ex);
                this.logger.WriteLine(string.Format(" - не удалось создать папку \"{0}\". Ошибка: {1}", path.Split('\\').LastOrDefault(), ex.Message));
                return false;
            }
            return true;
        }
        
        /// <summary>
        /// If both files fail to open, both hashes are empty and the files count as equal, so
        /// nothing is copied for that file.
        /// </summary>
        private static bool FilesEqual(string first, string second)
        {
            return (ComputeFileHash(first) == ComputeFileHash(second));
        }
        
        /// <summary>
        /// Returns the MD5 digest as dash-separated hex text from BitConverter. Any error opening
        /// or reading the file gives an empty string instead of an exception.
        /// </summary>
        private static string ComputeFileHash(string path)
        {
            try
            {
                using (System.IO.FileStream stream = new System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read))
                {
                    return System.BitConverter.ToString(new System.Security.Cryptography.MD5CryptoServiceProvider().ComputeHash(stream));
                }
            }
            catch
            {
                return string.Empty;
            }
        }
        
        /// <summary>
        /// Compares the two directory names, then the file name lists and subdirectory name lists
        /// in the order the file system returns them, then recurses into each pair of
        /// subdirectories. File contents and sizes are not compared.
        /// </summary>
        public static bool IdenticalDirectories(string pathA, string pathB)
        {
            System.IO.DirectoryInfo first = new System.IO.DirectoryInfo(pathA);
            System.IO.DirectoryInfo second = new System.IO.DirectoryInfo(pathB);
            if ((first.Name != second.Name))
            {
                return false;
            }
            List<string> firstNames = first.GetFiles("*").Select(file => file.Name).ToList();
            List<string> secondNames = second.GetFiles("*").Select(file => file.Name).ToList();
            if ((firstNames.SequenceEqual(secondNames) == false))
            {
                return false;
            }
            firstNames = first.GetDirectories("*").Select(directory => directory.Name).ToList();
            secondNames = second.GetDirectories("*").Select(directory => directory.Name).ToList();
            if ((firstNames.SequenceEqual(secondNames) == false))
            {
                return false;
            }
            for (int i = 0; (i < firstNames.Count); i = (i + 1))
            {
                if ((IdenticalDirectories(System.IO.Path.Combine(pathA, firstNames[i]), System.IO.Path.Combine(pathB, secondNames[i])) == false))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
