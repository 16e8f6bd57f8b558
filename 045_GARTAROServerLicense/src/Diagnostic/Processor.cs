/*
 * Reads the name, architecture, manufacturer and current clock speed from each Win32_Processor
 * instance. Every instance overwrites the model, so the last one read is the one returned.
 */
using System;
using System.Management;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class Processor
    {
        public static DiagnosticModel.processor GetInfo()
        {
            var processorIformation = new DiagnosticModel.processor();
            using (var searcher = new ManagementObjectSearcher("SELECT * FROM Win32_Processor"))
            {
                foreach (var managementObject in searcher.Get())
                {
                    try
                    {
                        var name = managementObject["Name"].ToString();
                        // WMI code 9 becomes "x64"; every other value becomes "x86".
                        var architecture = managementObject["Architecture"].ToString() == "9" ? "x64" : "x86";
                        var manufacturer = managementObject["Manufacturer"].ToString();
                        // CurrentClockSpeed is in megahertz and is stored unformatted.
                        var clockSpeed = managementObject["CurrentClockSpeed"].ToString();
                        // All four reads come before any assignment. An instance whose property is
                        // null therefore throws and leaves the model untouched.
                        processorIformation.name = name;
                        processorIformation.architecture = architecture;
                        processorIformation.manufacturer = manufacturer;
                        processorIformation.clock_speed = clockSpeed;
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            return processorIformation;
        }

    }
}
