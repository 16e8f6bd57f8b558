/*
 * Reports a database file's creation time, size and drive free space as strings, plus a backup
 * time supplied by the caller.
 */
using System.IO;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class DatabaseInfo
    {
        public static DiagnosticModel.bd_info GetInfo(string bd_path, string backup_create)
        {
            var bdInfo = new DiagnosticModel.bd_info();
            try
            {
                bdInfo.bd_create = File.GetCreationTime(bd_path).ToString();
                // Integer division truncates, so 1572864 bytes gives "1 Mb" and any file under 1
                // MB gives "0 Mb".
                bdInfo.bd_size = (new FileInfo(bd_path).Length / 1024 / 1024).ToString() + " Mb";
                bdInfo.free_size_disk = (new DriveInfo(new FileInfo(bd_path).Directory.Root.FullName).AvailableFreeSpace / 1024 / 1024).ToString() + " Mb";
                bdInfo.backup_create = backup_create;
            }
            catch
            { }
            return bdInfo;
        }

    }
}
