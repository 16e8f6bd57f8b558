/*
 * Static helpers for file work in data exchange: saving a stream to a file, extracting zip
 * archives flat into a folder, creating and removing folders, copying files and writing a zip with
 * a single entry. UnZipFile(Stream) first saves the stream through SaveFile to a temporary file,
 * then extracts it with the path overload. That overload writes each entry through SaveFile as
 * well.
 */
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.IO;

namespace OBVEVO.DataExchange.Utility
{
    public static class FileService
    {
        /// <summary>
        /// Copies the stream to the file in chunks of 10000 bytes until Read returns 0, and returns
        /// the number of bytes written. FileMode.Create overwrites any existing file. On
        /// ThreadAbortException the partial file is closed and deleted and 0 is returned. Other
        /// exceptions propagate.
        /// </summary>
        public static long SaveFile(Stream stream_in, string filePath)
        {
            FileStream fs_out = null;
            try
            {
                int fileSize = 0;

                using (fs_out = new FileStream(filePath, FileMode.Create))
                {
                    byte[] bytes = new Byte[10000];
                    int numBytes = 0;
                    numBytes = stream_in.Read(bytes, 0, bytes.Length);

                    // Загрузка по кусочкам в -> bytes -> в файл
                    while (numBytes != 0)
                    {
                        fs_out.Write(bytes, 0, numBytes);
                        fileSize += numBytes;

                        numBytes = stream_in.Read(bytes, 0, bytes.Length);
                    }

                    // Проверка есть ли необработанные данные
                    if (numBytes != 0)
                    {
                        fs_out.Write(bytes, 0, numBytes);
                        fileSize += numBytes;
                    }

                    fs_out.Close();
                }
                return fileSize;
            }
            catch (System.Threading.ThreadAbortException)
            {
                fs_out.Close();

                // Удаление остаточных данных
                if (File.Exists(filePath))
                    File.Delete(filePath);
                return 0;
            }
        }
        /// <summary>
        /// Extracts a zip stream through a temporary file in a folder of its own under "tempZip" in
        /// the current working directory, which is deleted afterwards with everything in it.
        /// </summary>
        public static void UnZipFile(Stream downloadedZipStream, string extractDir)
        {
            string tempZipName = "tempZip.zip";
            // A new GUID folder in the "N" format is used for each call, so calls running at the
            // same time do not share a temporary zip.
            string directoryForTempZipFile = Path.Combine("tempZip", Guid.NewGuid().ToString("N"));
            string zipPath = Path.Combine(directoryForTempZipFile, tempZipName);

            CreateDirectoryIfNotExists(directoryForTempZipFile);

            SaveFile(downloadedZipStream, zipPath);

            UnZipFile(zipPath, extractDir);

            if (Directory.Exists(directoryForTempZipFile))
                Directory.Delete(directoryForTempZipFile, true);
        }
        /// <summary>
        /// UnZip File
        /// </summary>
        /// <param name="zipFilePath">Zip File path to extract</param>
        /// <param name="extractDir">Extract directory</param>
        public static void UnZipFile(string zipFilePath, string extractDir)
        {
            using (FileStream fs = File.OpenRead(zipFilePath))
            {
                ZipFile zf = new ZipFile(fs);

                foreach (ZipEntry file in zf)
                {
                    // Directory entries are skipped, because folders are created only from the
                    // paths of the files.
                    if (!file.IsFile)
                    {
                        continue; // Ignore directories
                    }

                    // Only the file name is kept, so the archive's folders are flattened. For
                    // example, "a/b/x.txt" goes to extractDir\x.txt. Because SaveFile overwrites,
                    // a later entry with the same name replaces an earlier one.
                    String fileName = Path.GetFileName(file.Name);

                    using (Stream entryStream = zf.GetInputStream(file))
                    {
                        // Get file path to extract
                        string fullFileOutPutPath = Path.Combine(extractDir, fileName);

                        // Save File
                        string extractDirectory = Path.GetDirectoryName(fullFileOutPutPath);

                        // Creates extractDir when it does not exist yet.
                        if (!string.IsNullOrEmpty(extractDirectory) && extractDirectory.Length > 0)
                            Directory.CreateDirectory(extractDirectory);

                        SaveFile(entryStream, fullFileOutPutPath);
                    }
                }
            }

        }
        public static void CreateDirectoryIfNotExists(string dirName)
        {
            //проверка существует ли директория
            if (Directory.Exists(dirName))
                return;
            Directory.CreateDirectory(dirName);
        }
        public static void RemoveDirectoryIfExists(string dirName)
        {
            //проверка существует ли директория
            if (Directory.Exists(dirName))
                Directory.Delete(dirName, true);
        }
        /// <summary>
        /// Copies only the top-level files of sourceDir, overwriting files with the same name.
        /// Subfolders are ignored, and destDir must already exist.
        /// </summary>
        public static void CopyFilesFromFolderToFolder(string sourceDir, string destDir)
        {
            string[] filePaths = Directory.GetFiles(sourceDir);
            foreach (var filePath in filePaths)
            {
                string newFileName = Path.GetFileName(filePath);
                File.Copy(filePath, Path.Combine(destDir, newFileName), true);
            }
        }

        /// <summary>
        /// Writes a new zip at zipPath, overwriting any existing file, with one entry called name
        /// that holds the rest of sr from its current position. Reading sr.Length needs a stream
        /// that supports it. CloseEntry runs in finally so the entry is closed even when copying
        /// fails.
        /// </summary>
        public static string CompressFile(string name, Stream sr, string zipPath)
        {
            using (FileStream fs = File.Create(zipPath))
            {
                using (ZipOutputStream os = new ZipOutputStream(fs))
                {
                    ZipEntry entry = new ZipEntry(name);

                    os.PutNextEntry(entry);

                    try
                    {
                        // The entry's timestamp is the default DateTime value, not the current
                        // time.
                        entry.DateTime = new DateTime();
                        entry.Size = sr.Length;

                        var buffer = new byte[16384];
                        int size = sr.Read(buffer, 0, buffer.Length);

                        while (size > 0)
                        {
                            os.Write(buffer, 0, size);
                            size = sr.Read(buffer, 0, buffer.Length);
                        }
                    }
                    finally
                    {
                        os.CloseEntry();
                    }
                }
            }
            return zipPath;
        }
    }
}
