/*
 * Collects processor-style board data, memory, operating-system, file, display and .NET Framework
 * details into the report section objects, with one static reader per section. Each reader creates
 * an empty section object and fills its string properties from ManagementObjectSearcher queries,
 * Environment, the file system, Windows Forms screen data or the registry. Most readers catch
 * exceptions around their assignments, so a failure leaves the remaining properties null instead
 * of ending the call. Query texts, property names, separators and unit suffixes all come from
 * StringTable. OperatingSystemReader is the only reader that uses another class here: it asks
 * FrameworkVersionDetector, which tries a release-number lookup first and falls back to walking
 * version subkeys.
 */
using App.Resources;
using log4net;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Management;

namespace DebtorProcedures
{
    /// <summary>
    /// Copies four properties of each result of one management query into a single BoardInfo.
    /// </summary>
    public class BoardReader
    {
        public static BoardInfo ReadBoardInfo()
        {
            BoardInfo cpuHdr = new BoardInfo();
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher(StringTable.BMn()))
            {
                foreach (ManagementObject mo in mos.Get())
                {
                    // All four reads happen before any assignment, so an object whose read throws
                    // changes nothing; with several results, the last object read in full wins.
                    try
                    {
                        string name = mo[StringTable.TY()].ToString();
                        // Category is not a copied value: it becomes BmP when the property's text
                        // equals BmO, and Bmo otherwise.
                        string arch = (mo[StringTable.Bmn()].ToString() == StringTable.BmO()) ? StringTable.BmP() : StringTable.Bmo();
                        string speed = mo[StringTable.Bmp()].ToString();
                        string cores = mo[StringTable.BmQ()].ToString();
                        cpuHdr.Name = name;
                        cpuHdr.Category = arch;
                        cpuHdr.Version = speed;
                        cpuHdr.SerialNumber = cores;
                    }
                    catch (Exception ex) { }
                }
            }
            return cpuHdr;
        }
    }

    public class MemoryReader
    {
        public static MemoryInfo ReadMemory()
        {
            MemoryInfo ram = new MemoryInfo();
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher(StringTable.Bmq()))
            {
                foreach (ManagementObject mo in mos.Get())
                {
                    try
                    {
                        // Integer division by 1048576 (1024 × 1024) turns bytes into whole
                        // megabytes, truncating: 8589934592 gives 8192 and 1073741823 gives 1023.
                        // A missing property or non-numeric text throws, and that object is
                        // skipped.
                        ulong mb = (ulong.Parse(mo[StringTable.BmR()].ToString())) / 1048576;
                        string summ = mb.ToString() + StringTable.Bmr();
                        // Capacity is replaced for each result rather than summed, so with several
                        // results only the last parsed value remains.
                        ram.Capacity = summ;
                    }
                    catch (Exception ex) { }
                }
            }
            return ram;
        }
    }

    public class DeviceReader
    {
        public static DeviceInfo ReadDevices()
        {
            DeviceInfo hdd = new DeviceInfo();
            using (ManagementObjectSearcher mos = new ManagementObjectSearcher(StringTable.aVS()))
            {
                foreach (ManagementObject mo in mos.Get())
                {
                }
            }
            return hdd;
        }
    }

    public class OperatingSystemReader
    {
        /// <summary>
        /// Fills OsInfo in a fixed order inside one try. If GetOSArchitecture's query throws,
        /// Version is already set while MinorVersion, MajorVersion and FrameworkVersion stay null.
        /// </summary>
        public static OsInfo ReadOperatingSystem()
        {
            OsInfo os = new OsInfo();
            FrameworkVersionDetector soft = new FrameworkVersionDetector();
            try
            {
                os.Version = Environment.OSVersion.ToString();
                os.Caption = GetOSArchitecture();
                os.MinorVersion = Environment.OSVersion.Version.Minor.ToString();
                os.MajorVersion = Environment.OSVersion.Version.Major.ToString();
                os.FrameworkVersion = soft.GetFrameworkVersion();
            }
            catch (Exception ex)
            {
            }
            return os;
        }

        /// <summary>
        /// Returns the named property of the first object the query yields, or an empty string when
        /// it yields none; the break stops after that first object.
        /// </summary>
        private static string GetOSArchitecture()
        {
            string pa = string.Empty;
            System.Management.ManagementObjectSearcher search = new System.Management.ManagementObjectSearcher(StringTable.BmS());
            foreach (ManagementObject info in search.Get())
            {
                pa = info[StringTable.aVO()].ToString();
                break;
            }
            return pa;
        }
    }

    public class FileReader
    {
        /// <summary>
        /// Path receives name, while filePath is only read from. A missing file leaves Created set
        /// to whatever File.GetCreationTime returns, then throws on Length, so Size, FreeSpace and
        /// Path stay null.
        /// </summary>
        public static FileDetails ReadFileDetails(string filePath, string name)
        {
            FileDetails file = new FileDetails();
            try
            {
                file.Created = File.GetCreationTime(filePath).ToString();
                // Two integer divisions by 1024 give truncated whole megabytes: a 1572864-byte
                // file gives 1, followed by the table suffix.
                file.Size = ((new FileInfo(filePath).Length / 1024) / 1024).ToString() + StringTable.Bms();
                // Free space is measured on the drive whose root holds the file, using the same
                // truncated megabyte conversion.
                file.FreeSpace = ((new DriveInfo(new FileInfo(filePath).Directory.Root.FullName).AvailableFreeSpace / 1024) / 1024).ToString() + StringTable.Bms();
                file.Path = name;
            }
            catch (Exception ex) { }
            return file;
        }
    }


    /// <summary>
    /// Расширенный класс. Работа с графикой
    /// </summary>
    public class DisplayReader
    {
        [DllImport("gdi32.dll")]
        static extern int GetDeviceCaps(IntPtr hDC, int nIndex);

        public enum DeviceCapIndex : int
        {
            VerticalResolution = 10,
            DesktopVerticalResolution = 117
        }

        public static DisplayInfo ReadDisplays()
        {
            DisplayInfo res = new DisplayInfo();
            // Monitors starts as an empty list and MonitorCount is set before the try, so both are
            // present even if enumerating screens throws. A throw partway through keeps the
            // monitors already added.
            res.Monitors = new List<Monitor2>();
            res.MonitorCount = SystemInformation.MonitorCount;
            try
            {
                foreach (Screen item in Screen.AllScreens)
                {
                    Monitor2 mon = new Monitor2();
                    mon.DeviceName = item.DeviceName;
                    mon.IsPrimary = item.Primary;
                    // Width and height joined by a separator string from the table.
                    mon.Bounds = item.Bounds.Width.ToString() + StringTable.BmT() + item.Bounds.Height.ToString();
                    // GetMonitorScaling takes no screen argument, so every monitor in one call
                    // gets the same desktop-wide value.
                    mon.Scale = GetMonitorScaling();
                    res.Monitors.Add(mon);
                }
            }
            catch (Exception ex) { }

            return res;
        }

        private static string GetMonitorScaling()
        {
            IntPtr desktop = System.Drawing.Graphics.FromHwnd(IntPtr.Zero).GetHdc();

            int DesktopPhysicalWidth = GetDeviceCaps(desktop, (int)DeviceCapIndex.VerticalResolution);
            int ScreenResolutionWidth = GetDeviceCaps(desktop, (int)DeviceCapIndex.DesktopVerticalResolution);
            // Divides the second capability by the first in floating point and truncates the
            // percentage: 1080 over 864 gives 1.25, so 125. Despite the variable names, both
            // indexes used are the vertical ones from DeviceCapIndex.
            int percent = (int)(((float)(ScreenResolutionWidth) / DesktopPhysicalWidth) * 100);

            return String.Format(StringTable.CachedString901(), percent.ToString());
        }
    }


    /// <summary>
    /// Продвинутая работа с реестром
    /// </summary>
    public class FrameworkVersionDetector
    {
        /// <summary>
        /// Used only by GetFrameworkVersion to log the exception message.
        /// </summary>
        private static ILog log4netLog = LogManager.GetLogger(typeof(FrameworkVersionDetector));

        /// <summary>
        /// An iterator, so its body runs only when enumerated. It reads the 32-bit view of
        /// LocalMachine, and a missing subkey leaves ndpKey null, which throws on the first
        /// enumeration step and is caught in GetFrameworkVersion.
        /// </summary>
        private IEnumerable<string> GetNetFromRegistry()
        {
            RegistryKey ndpKey = RegistryKey
                .OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                .OpenSubKey(StringTable.dJX());
            string[] frameworkVersionNames = ndpKey.GetSubKeyNames();
            foreach (string versionName in frameworkVersionNames)
            {
                if (versionName == StringTable.dJx())
                {
                    continue;
                }
                if (versionName.StartsWith(StringTable.aUJ()))
                {
                    RegistryKey versionKeyy = ndpKey.OpenSubKey(versionName);
                    string name = (string)versionKeyy.GetValue(StringTable.aVq(), StringTable.ao());
                    string sp = versionKeyy.GetValue(StringTable.dJY(), StringTable.ao()).ToString();
                    string install = versionKeyy.GetValue(StringTable.dJy(), StringTable.ao()).ToString();
                    // A version key whose install value equals aGo yields its name with leading
                    // 'v' characters removed, e.g. "v1.2" becomes "1.2".
                    if (install == StringTable.aGo())
                    {
                        string rev = versionName.TrimStart('v');
                        yield return rev;
                    }

                    // Child subkeys are inspected only when the name value is empty. Each matching
                    // child yields the parent's version name again, so one version can appear more
                    // than once; the caller keeps only the highest match, so duplicates do not
                    // change the result.
                    if (!string.IsNullOrEmpty(name)) continue;
                    foreach (string subKeyName in versionKeyy.GetSubKeyNames())
                    {
                        RegistryKey subKey = versionKeyy.OpenSubKey(subKeyName);
                        install = subKey.GetValue(StringTable.dJy(), StringTable.ao()).ToString();
                        if (install == StringTable.aGo())
                        {
                            string rev = versionName.TrimStart('v');
                            yield return rev;
                        }
                    }
                }
            }
        }

        //  https://docs.microsoft.com/en-us/dotnet/framework/migration-guide/how-to-determine-which-versions-are-installed
        //  https://docs.microsoft.com/en-us/dotnet/framework/migration-guide/versions-and-dependencies
        public string GetFrameworkVersion()
        {
            // Uses the release-number lookup and only walks version subkeys when it returns empty.
            // Any exception from either path is logged with its message and turned into an empty
            // string.
            try
            {
                string netframeworkVersion = GetNetFrameworkVersion45OtherMoreVersions();
                if (!string.IsNullOrEmpty(netframeworkVersion))
                {
                    return netframeworkVersion;
                }
                return GetNetFrameworkVersionFromRegistry();
            }
            catch (Exception ex)
            {
                log4netLog.ErrorFormat(StringTable.BmK(), ex.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Checks thresholds from highest to lowest and returns the first one vv reaches: 461814
        /// fails 528040 but passes 461808, giving Bmf. Anything below 378389 gives an empty string.
        /// The strings returned for 378389 up to 461808 are also KnownVersions values 6 to 14, so
        /// both lookup paths can yield the same text.
        /// </summary>
        private static string GetNetFrameworkVersion45OtherMoreVersions(int vv)
        {
            if (vv >= 528040) // 528040+ (Windows 10, other OS versions) .NET Framework 4.8 
                return StringTable.BmF();
            if (vv >= 461808) // 461808+ (Windows 10 November Update systems) .NET Framework 4.7.2 
                return StringTable.Bmf();
            if (vv >= 461308) // 461308+ (Windows 10, GSO) .NET Framework 4.7.1
                return StringTable.BmG();
            if (vv >= 460798)// 460798+ (All OS Versions, other) .NET Framework 4.7
                return StringTable.Bmg();
            if (vv >= 394802)// 394802+ (Windows 10 Anniversary Update systems) .NET Framework 4.6.2
                return StringTable.BmH();
            if (vv >= 394254)//394254+ (All OS versions, other) .NET Framework 4.6.1
                return StringTable.Bmh();
            if (vv >= 393295)//393295+ (Windows 10 systems) .NET Framework 4.6 
                return StringTable.BmI();
            if (vv >= 379893)//379893+ Windows 8.1, Windows 8.1 Embedded .NET Framework 4.5.2
                return StringTable.Bmi();
            if (vv >= 378675) //378675+ Windows 8.1, Windows 8.1 Embedded .NET Framework 4.5.1
                return StringTable.BmJ();
            if (vv >= 378389)// 378389+ (All OS Versions, other) .NET Framework 4.5
                return StringTable.Bmj();
            return string.Empty;
        }

        private string GetNetFrameworkVersion45OtherMoreVersions()
        {
            using (RegistryKey ndpKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                .OpenSubKey(StringTable.BmE()))
            {
                // A missing key or value returns empty and sends GetFrameworkVersion to the
                // fallback. The value is unboxed as int, so a value of another type throws
                // InvalidCastException and ends in GetFrameworkVersion's catch instead.
                if (ndpKey != null && ndpKey.GetValue(StringTable.Bme()) != null)
                {
                    return GetNetFrameworkVersion45OtherMoreVersions((int)ndpKey.GetValue(StringTable.Bme()));
                }
            }
            return string.Empty;
        }

        private string GetNetFrameworkVersionFromRegistry()
        {
            // ToArray runs the lazy registry walk here, so its exceptions surface inside
            // GetFrameworkVersion's try.
            string[] frameworkVersionNames = GetNetFromRegistry().ToArray();
            int returnVersionNameKey = 0;
            foreach (var frameworkVersion in frameworkVersionNames)
            {
                // When a name has no match, FirstOrDefault yields a default pair with Key 0, so
                // unknown names never raise the maximum; names matching keys 3 and 9 leave 9.
                int versionKey = KnownVersions.Where(x => x.Value == frameworkVersion).FirstOrDefault().Key;
                if (versionKey > returnVersionNameKey)
                    returnVersionNameKey = versionKey;
            }

            // Key 0 remains when nothing matched, including an empty list, and 0 is not a key, so
            // the result is an empty string.
            if (!KnownVersions.ContainsKey(returnVersionNameKey))
                return String.Empty;
            return KnownVersions[returnVersionNameKey];
        }

        private Dictionary<int, string> KnownVersions
        {
            get
            {
                // A new dictionary is built on every access: once per version name and twice at
                // the end. Because the largest matching key wins, key order is the ranking.
                return new Dictionary<int, string>
                {
                    { 1, StringTable.Bmk() },
                    { 2, StringTable.BmL() },
                    { 3, StringTable.Bml() },
                    { 4, StringTable.BmM() },
                    { 5, StringTable.Bmm() },
                    { 6, StringTable.Bmj() },
                    { 7, StringTable.BmJ() },
                    { 8, StringTable.Bmi() },
                    { 9, StringTable.BmI() },
                    { 10, StringTable.Bmh() },
                    { 11, StringTable.BmH() },
                    { 12, StringTable.Bmg() },
                    { 13, StringTable.BmG() },
                    { 14, StringTable.Bmf() },
                    { 15, StringTable.BmN() }
                };
            }
        }
    }
}
