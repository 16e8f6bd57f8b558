/*
 * Writes streams to disk, extracts zip archives and builds one-entry archives with SharpZipLib.
 * SaveFile copies a stream into a file chunk by chunk and returns the byte count. The stream
 * overload of UnZipFile saves the archive into a unique temporary folder, then calls the path
 * overload, which writes every file entry into one flat folder through SaveFile. CompressFile
 * works in reverse, wrapping a single stream as a named entry. The directory helpers only add
 * existence checks around the Directory calls.
 */
using System;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using System.Threading;

namespace OBVEVO.CaseBook.Utility
{
    public static class FileService
    {
        /// <summary>
        /// Сохраняет файл из потока по заданному пути
        /// </summary>
        /// <param name="stream_in">Поток данных из версии</param>
        /// <param name="filePath">Путь, куда необходимо сохранить файл, включая имя</param>
        public static long SaveFile(Stream stream_in, string filePath)
        {
            // Declared outside the try so the catch block can close the same stream.
            FileStream fs = null;
            try
            {
                long fileSize = 0;
                // FileMode.Create truncates any existing file at this path.
                using (fs = new FileStream(filePath, FileMode.Create))
                {
                    var b = new Byte[10000];
                    int count = 0;
                    // The loop stops only when Read returns 0, meaning end of stream, and short
                    // reads are written as they are: a 25,000-byte stream gives 10,000, 10,000 and
                    // 5,000 bytes, and the method returns 25,000.
                    count = stream_in.Read(b, 0, b.Length);

                    while (count != 0)
                    {
                        fs.Write(b, 0, count);
                        fileSize += count;
                        count = stream_in.Read(b, 0, b.Length);
                    }
                    fs.Close();
                }
                return fileSize;
            }
            catch (ThreadAbortException)
            {
                fs.Close();
                if (File.Exists(filePath)) File.Delete(filePath);
                return 0;
            }    
        }

        /// <summary>
        /// Сохраняет архив из версии и разархивирует его
        /// </summary>
        /// <param name="downloadedZipStream">Архив в виде потока</param>
        /// <param name="extractDir">Папка для извлечения файлов из архива</param>
        public static void UnZipFile(Stream downloadedZipStream, string extractDir)
        {
            const string ZIPFILENAME = "tempZip.zip";
            const string TEMPDIR = "tempZip";

            // Format "N" gives 32 hex digits with no dashes, so concurrent calls use separate
            // folders; TEMPDIR is relative, so it resolves against the current working directory.
            string tempDir = Path.Combine(TEMPDIR, Guid.NewGuid().ToString("N"));
            string filePath = Path.Combine(tempDir, ZIPFILENAME);

            CreateDirectoryIfNotExists(tempDir);
            SaveFile(downloadedZipStream, filePath);
            UnZipFile(filePath, extractDir);

            // Runs only after extraction succeeds; an exception skips it and leaves the temporary
            // folder behind.
            if(Directory.Exists(tempDir)) Directory.Delete(tempDir, true);
        }

        /// <summary>
        /// Разархивирует архив из версии
        /// </summary>
        /// <param name="zipFilePath"> Путь к архиву</param>
        /// <param name="extractDir">Папка для разархивирования</param>
        public static void UnZipFile(string zipFilePath, string extractDir)
        {
            using (FileStream fileStreamIn = File.OpenRead(zipFilePath))
            {
                ICSharpCode.SharpZipLib.Zip.ZipFile zipFile = new ICSharpCode.SharpZipLib.Zip.ZipFile(fileStreamIn);
                foreach (ZipEntry entry in zipFile)
                {
                    // Directory entries are skipped, because folders are created only from each
                    // file's output path.
                    if (!entry.IsFile)
                    {
                        continue;
                    }
                    // Dropping the entry's folder path flattens the archive: "a/x.txt" and
                    // "b/x.txt" both land at extractDir/x.txt, and the later entry overwrites the
                    // earlier one.
                    string fileName = Path.GetFileName(entry.Name);
                    using (Stream zipStream = zipFile.GetInputStream(entry))
                    {
                        String outputFilePath = Path.Combine(extractDir, fileName);
                        String directoryName = Path.GetDirectoryName(outputFilePath);

                        // With fileName holding no separators, this directory is extractDir
                        // itself, so the extraction target is created if needed.
                        if (!string.IsNullOrEmpty(directoryName) && directoryName.Length > 0)
                            Directory.CreateDirectory(directoryName);

                        SaveFile(zipStream, outputFilePath);
                    }
                }
            }
        }

        /// <summary>
        /// Создает директорию если она не существует
        /// </summary>
        public static void CreateDirectoryIfNotExists(string dirName)
        {
            if (Directory.Exists(dirName))
                return;

            Directory.CreateDirectory(dirName);
        }

        /// <summary>
        /// Удаляет директорию если она СУЩЕСТВУЕТ
        /// </summary>
        public static void RemoveDirectoryIfExists(string dirName)
        {
            if(Directory.Exists(dirName))Directory.Delete(dirName,true);
        }

        /// <summary>
        /// Копирует все файлы из одной папки в другую
        /// </summary>
        public static void CopyFilesFromFolderToFolder(string sourceDir, string destDir)
        {
            // Only top-level files are copied, not subfolders; destDir must already exist, and
            // files of the same name are overwritten.
            var files = Directory.GetFiles(sourceDir);

            foreach (var file in files)
            {
                string fileName = Path.GetFileName(file);
                File.Copy(file, Path.Combine(destDir, fileName), true);
            }
        }

        public static string CompressFile(string name, Stream sr, string zipPath)
        {
            using (FileStream ms = File.Create(zipPath))
            {
                using (ZipOutputStream zipOut = new ZipOutputStream(ms))
                {
                    var zip_ent = new ZipEntry(name);
                    zipOut.PutNextEntry(zip_ent);
                    try
                    {
                        // A default DateTime is DateTime.MinValue.
                        zip_ent.DateTime = new DateTime();
                        // Reading Length requires a seekable stream, and copying starts from the
                        // stream's current position, not from its start.
                        zip_ent.Size = sr.Length;
                        var data = new byte[16384];
                        for (var c = sr.Read(data, 0, data.Length); c != 0; c = sr.Read(data, 0, data.Length))
                        {
                            zipOut.Write(data, 0, c);
                        }
                    }
                    finally
                    {
                        // CloseEntry runs in finally so the entry is closed even if reading the
                        // source fails.
                        zipOut.CloseEntry();
                    }
                }
            }
            return zipPath;
        }
    }
}
