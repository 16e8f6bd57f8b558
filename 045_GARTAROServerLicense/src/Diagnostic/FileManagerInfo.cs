/*
 * Reports a directory's creation time, the total size of all files below it and its drive's free
 * space as megabyte strings. An exception anywhere leaves the remaining fields null.
 */
using System.IO;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class FileManagerInfo
    {
        public static DiagnosticModel.fm_info GetInfo(string fm_path)
        {
            var fmInfo = new DiagnosticModel.fm_info();
            try
            {
                fmInfo.fm_create = Directory.GetCreationTime(fm_path).ToString();

                fmInfo.fm_size = (DirSize(new DirectoryInfo(fm_path)) / 1024 / 1024).ToString() + " Mb";

                fmInfo.free_size_disk = (new DriveInfo(new FileInfo(fm_path).Directory.Root.FullName).AvailableFreeSpace / 1024 / 1024).ToString() + " Mb";
            }
            catch
            { }
            return fmInfo;
        }

        /// <summary>
        /// Sums the file lengths in d and, recursively, in every subdirectory. It catches nothing,
        /// so an unreadable folder throws up to GetInfo.
        /// </summary>
        public static long DirSize(DirectoryInfo d)
        {
            long size = 0;
            FileInfo[] fis = d.GetFiles();
            foreach (FileInfo fi in fis)
            {
                size += fi.Length;
            }
            DirectoryInfo[] dis = d.GetDirectories();
            foreach (DirectoryInfo di in dis)
            {
                size += DirSize(di);
            }
            return size;
        }
    }
}
