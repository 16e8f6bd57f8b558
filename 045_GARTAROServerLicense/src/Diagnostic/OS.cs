/*
 * Fills an OS model with the runtime's OS version string, its major and minor numbers, the WMI
 * Caption and the newest .NET Framework version. An exception stops at that field and leaves the
 * later fields null.
 */
using System;
using System.Management;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class OS
    {
        public static DiagnosticModel.OS GetInfo()
        {
            var os = new DiagnosticModel.OS();
            FrameworkVersion frameworkVersion = new FrameworkVersion();
            try
            {
                os.name = Environment.OSVersion.ToString();
                os.friendly_name = GetOsName();
                os.minor_version = Environment.OSVersion.Version.Minor.ToString();
                os.major_version = Environment.OSVersion.Version.Major.ToString();
                os.latest_version_framework = frameworkVersion.GetLatestInstalledVersion();
            }
            catch (Exception)
            {
            }
            return os;
        }

        /// <summary>
        /// Returns the Caption of the first Win32_OperatingSystem instance, or an empty string when
        /// the query returns none.
        /// </summary>
        private static string GetOsName()
        {
            var name = string.Empty;
            ManagementObjectSearcher mos = new ManagementObjectSearcher("SELECT Caption FROM Win32_OperatingSystem");
            foreach (ManagementObject os in mos.Get())
            {
                name= os["Caption"].ToString();
                break;
            }

            return name;
        }
    }
}
