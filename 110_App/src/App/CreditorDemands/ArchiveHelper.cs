/*
 * Moves bytes between streams, files and zip archives on disk using SharpZipLib. WriteStreamToFile
 * is the shared copy loop. StageStreamToFolder writes an incoming stream to a temporary file, and
 * ExtractZipArchive then unpacks it, calling WriteStreamToFile again for each entry.
 * CreateZipFromStream goes the other way, wrapping one stream as a single-entry archive. The
 * remaining helpers create, delete or copy folders for callers.
 */
using System;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using System.Threading;
using App.Resources;

namespace App.CreditorDemands
{
    public static class ArchiveHelper
    {
        /// <summary>
        /// Copies the stream from its current position to the end in 10,000-byte chunks and returns
        /// the number of bytes written. FileMode.Create truncates any existing file. The loop ends
        /// only when Read returns 0, so short reads are still copied in full; for example, 25,000
        /// bytes take reads of 10,000, 10,000 and 5,000, then a final 0.
        /// </summary>
        public static long WriteStreamToFile(Stream stream, string filePath)
        {
            int ln = 0;
            FileStream file = null;
            try
            {
                using (file = new FileStream(filePath, FileMode.Create))
                {
                    byte[] bytes = new byte[10000];

                    var readBytes = stream.Read(bytes, 0, bytes.Length);
                    while (readBytes != 0)
                    {
                        file.Write(bytes, 0, readBytes);
                        ln += readBytes;
                        readBytes = stream.Read(bytes, 0, bytes.Length);
                    }
                    file.Close();
                }
            }
            catch (ThreadAbortException)
            {
                // If the thread is aborted mid-copy, the partly written file is deleted so no
                // truncated output is left behind, and 0 is returned as the length.
                file.Close();
                if (File.Exists(filePath))
                {
                    File.Delete(filePath);
                }
                return 0;
            }
            return ln;
        }

        public static void StageStreamToFolder(Stream stream, string outDirectory)
        {
            //Create temp directory
            var tempFileName = StringTable.LocalText564();
            var tempDir = StringTable.LocalText565();
            var tempDirGuidPath = Path.Combine(tempDir, tempFileName);
            // The temporary folder must exist before the write, because FileMode.Create in
            // WriteStreamToFile does not create missing directories.
            ArchiveHelper.EnsureDirectory(tempDir);
            //Write stream to temp file
            ArchiveHelper.WriteStreamToFile(stream, tempDirGuidPath);
            //Extract temp file to output directory
            ArchiveHelper.ExtractZipArchive(tempDirGuidPath, outDirectory);
            // The recursive delete removes the staged archive together with anything else placed
            // in the temporary folder.
            if (Directory.Exists(StringTable.LocalText565()))
                Directory.Delete(tempDir, true);
        }

        /// <summary>
        /// Only file entries are written, and directory entries are skipped. Path.GetFileName drops
        /// each entry's folder path, so every file lands directly in outDirectory. Two entries with
        /// the same name in different folders end up as one file, with the later entry overwriting
        /// the earlier.
        /// </summary>
        public static void ExtractZipArchive(string path, string outDirectory)
        {

            using (FileStream fs = File.OpenRead(path))
            {
                ZipFile zip = new ZipFile(fs);
                foreach (ZipEntry ze in zip)
                {
                    if (ze.IsFile)
                    {
                        string entry = Path.GetFileName(ze.Name);
                        using (Stream entryStream = zip.GetInputStream(ze))
                        {
                            string destFilePath = Path.Combine(outDirectory, entry);
                            string destFileDir = Path.GetDirectoryName(destFilePath);

                            // The destination folder may not exist yet, so it is created before
                            // the write; CreateDirectory does nothing if the folder is already
                            // there.
                            if (!(string.IsNullOrEmpty(destFileDir) || destFileDir.Length == 0))
                                Directory.CreateDirectory(destFileDir);

                            ArchiveHelper.WriteStreamToFile(entryStream, destFilePath);
                        }
                    }
                }
            }
        }

        public static void EnsureDirectory(String folder)
        {
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
        }

        public static void DeleteDirectory(String folder)
        {
            if (Directory.Exists(folder))
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// Copies only the top-level files of sourceFolder, not its subfolders, and overwrites
        /// files of the same name; destFolder must already exist.
        /// </summary>
        public static void CopyFiles(string sourceFolder, string destFolder)
        {
            foreach (string file in Directory.GetFiles(sourceFolder))
            {
                string fileName = Path.GetFileName(file);
                File.Copy(file, Path.Combine(destFolder, fileName), true);
            }
        }

        /// <summary>
        /// Writes the stream, from its current position to the end, as a single entry named
        /// entryName into a new zip at zipPath. Any existing file at that path is overwritten, and
        /// zipPath is returned unchanged. The stream must support Length, which means it must be
        /// seekable.
        /// </summary>
        public static string CreateZipFromStream(string entryName, Stream stream, string zipPath) 
        {
            using (FileStream outputStream = File.Create(zipPath))
            {
                using (ZipOutputStream zipStream = new ZipOutputStream(outputStream))
                {
                    ZipEntry entry = new ZipEntry(entryName);
                    zipStream.PutNextEntry(entry);

                    try
                    {
                        entry.DateTime = new DateTime();
                        entry.Size = stream.Length;

                        byte[] buffer = new byte[1024 * 16]; // 16K
                        int nbytes = stream.Read(buffer, 0, buffer.Length);

                        while (nbytes != 0)
                        {
                            zipStream.Write(buffer, 0, nbytes);
                            nbytes = stream.Read(buffer, 0, buffer.Length);
                        }
                    }
                    finally
                    {
                        // CloseEntry runs even when reading fails, so the entry is finished before
                        // the zip and file streams are disposed.
                        zipStream.CloseEntry();
                    }
                }
            }

            return zipPath;
        }
    }
}
