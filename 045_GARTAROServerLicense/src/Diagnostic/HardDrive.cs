/*
 * Enumerates Win32_DiskDrive through WMI, disposing the searcher, and returns a new hard_drive
 * object. Exceptions from the query are not caught here.
 */
using System.Management;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class HardDrive
    {
        public static DiagnosticModel.hard_drive GetInfo()
        {
            var hardDrive = new DiagnosticModel.hard_drive();
            using (var searcher = new ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive"))
            {
                foreach (ManagementObject managementObject in searcher.Get())
                {
                }
            }
            return hardDrive;
        }
    }
}
