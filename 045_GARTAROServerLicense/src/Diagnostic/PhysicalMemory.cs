/*
 * Reads the Capacity of each Win32_PhysicalMemory instance in megabytes. Each parsed instance
 * overwrites the field, so the last one wins, and an instance that fails to parse is skipped.
 */
using System;
using System.Management;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class PhysicalMemory
    {
        public static DiagnosticModel.physical_memory GetInfo()
        {
            var physicalMemory = new DiagnosticModel.physical_memory();
            using (var searcher = new ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMemory"))
            {
                foreach (var managementObject in searcher.Get())
                {
                    try
                    {
                        // 1048576 is 1024 squared, so 8589934592 bytes gives "8192MB".
                        var capacity = ulong.Parse(managementObject["Capacity"].ToString()) / 1048576;
                        physicalMemory.capacity = capacity.ToString() + "MB";
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            return physicalMemory;
        }
    }
}
