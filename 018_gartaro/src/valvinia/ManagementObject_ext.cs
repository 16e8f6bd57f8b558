/*
 * Reads hardware and OS descriptions from WMI into string-keyed dictionaries that serialize as
 * plain JSON objects. The ManagementObject_ext helpers run "SELECT * FROM Win32_<class>" queries
 * and create one info object per returned instance through its parameterless constructor. Each
 * object fills itself in read_from, mostly through Copy_property. Single-instance classes take the
 * first result, and multi-instance ones collect every result, optionally filtered. BIOSInfo nests
 * an SMBIOSInfo built from the same WMI object, and ExtraMachineInfo groups the results under one
 * object.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Web.Script.Serialization;
using System.Globalization;

namespace gartaro.valvinia
{
    using wmi;
    namespace wmi
    {
        /// <summary>
        /// Contract for types that fill themselves from one WMI object; Construct and both
        /// Describe_ methods rely on it together with the new() constraint.
        /// </summary>
        internal interface IReadable_from_ManagementObject { void read_from(ManagementObject bios); }

        internal static class ManagementObject_ext
        {
            /// <summary>
            /// Copies one WMI property into the dictionary as its string form, under key, or under
            /// the property name when key is null. Null properties are skipped, so an absent value
            /// leaves no key rather than a null entry. When a transform is given it runs on the
            /// string: DiskDriveInfo passes Trim, so a serial " X12 " is stored as "X12". The
            /// indexer is used, so a repeated key overwrites the earlier value.
            /// </summary>
            internal static void Copy_property(this ManagementObject source, Dictionary<string, Object> target, string property, string key = null, Func<string, string> transform = null)
            {
                object value = source[property];
                if (value != null)
                {
                    if (key == null) key = property;
                    string text = value.ToString();
                    target[key] = transform == null ? text : transform(text);
                }
            }

            internal static T Construct<T>(System.Management.ManagementObject source) where T : IReadable_from_ManagementObject, new()
            {
                T constructed = new T();
                constructed.read_from(source);
                return constructed;
            }
            /// <summary>
            /// Returns the first instance of Win32_&lt;wmi_class&gt;, or default(T), which is null
            /// for these classes, when the query yields none. The using block disposes the searcher
            /// even on the early return from inside the loop.
            /// </summary>
            internal static T Describe_first<T>(string wmi_class) where T : IReadable_from_ManagementObject, new()
            {
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM Win32_" + wmi_class))
                {
                    foreach (ManagementObject each in searcher.Get())
                    {
                        return Construct<T>(each);
                    }
                }
                return default(T);
            }

            /// <summary>
            /// Collects every instance that passes filter, or all of them when filter is null; no
            /// matches gives an empty array, not null.
            /// </summary>
            internal static T[] Describe_all<T>(string wmi_class, Func<ManagementObject, bool> filter = null) where T : IReadable_from_ManagementObject, new()
            {
                List<T> результаты = new List<T>();
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM Win32_" + wmi_class))
                {
                    foreach (ManagementObject each in searcher.Get())
                    {
                        if (filter == null || filter(each)) результаты.Add(Construct<T>(each));
                    }
                }
                return результаты.ToArray();
            }
        }
    }

    /// <summary>
    /// Stores the SMBIOS version fields under shorter keys (Version, MajorVersion, MinorVersion);
    /// BIOSInfo fills it from its own WMI object.
    /// </summary>
    public class SMBIOSInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject bios)
        {
            bios.Copy_property(this, "SMBIOSBIOSVersion", "Version");
            bios.Copy_property(this, "SMBIOSMajorVersion", "MajorVersion");
            bios.Copy_property(this, "SMBIOSMinorVersion", "MinorVersion");
        }
    }

    public class BaseBoardInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject bios) { bios.Copy_property(this, "SerialNumber"); }
        internal static BaseBoardInfo Describe_Me()
        {
            return ManagementObject_ext.Describe_first<BaseBoardInfo>("BaseBoard");
        }
    }

    public class BIOSInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject bios)
        {
            bios.Copy_property(this, "Manufacturer");
            bios.Copy_property(this, "Version");
            bios.Copy_property(this, "BuildNumber");
            bios.Copy_property(this, "SerialNumber");
            // Nests a second dictionary under the key SMBIOS, built from the same WMI object. Add
            // throws if the key already exists, so this relies on each instance being filled only
            // once.
            Add("SMBIOS", ManagementObject_ext.Construct<SMBIOSInfo>(bios));
        }
        internal static BIOSInfo Describe_Me()
        {
            return ManagementObject_ext.Describe_first<BIOSInfo>("BIOS");
        }
    }

    public class OSInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject os)
        {
            os.Copy_property(this, "Name");
            os.Copy_property(this, "CSDVersion");
            // WMI datetime text starts with yyyyMMddHHmmss. Taking the first 14 characters drops
            // the fractional seconds and the UTC offset before parsing. The value is then stored
            // as text in dd.MM.yyyy HH:mm:ss form with the invariant culture.
            var InstallDate = System.DateTime.ParseExact(os["InstallDate"].ToString().Substring(0, 14), "yyyyMMddHHmmss", null);
            Add("InstallDate", InstallDate.ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture));
            os.Copy_property(this, "RegisteredUser");
            os.Copy_property(this, "SerialNumber");
            os.Copy_property(this, "BootDevice");
            os.Copy_property(this, "SystemDirectory");
            os.Copy_property(this, "Organization");
            os.Copy_property(this, "TotalSwapSpaceSize");
            os.Copy_property(this, "TotalVirtualMemorySize");
            os.Copy_property(this, "TotalVisibleMemorySize");
            os.Copy_property(this, "NumberOfLicensedUsers");
            os.Copy_property(this, "NumberOfProcesses");
            os.Copy_property(this, "NumberOfUsers");
            os.Copy_property(this, "MaxNumberOfProcesses");
            os.Copy_property(this, "MaxProcessMemorySize");
        }
        internal static OSInfo Describe_Me()
        {
            return ManagementObject_ext.Describe_first<OSInfo>("OperatingSystem");
        }
    }

    public class DiskDriveInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject DiskDrive)
        {
            DiskDrive.Copy_property(this, "Model");
            DiskDrive.Copy_property(this, "NeedsCleaning");
            DiskDrive.Copy_property(this, "SerialNumber", transform: s => s.Trim());
            DiskDrive.Copy_property(this, "Size");
            DiskDrive.Copy_property(this, "Status");
        }
        internal static DiskDriveInfo[] Describe_Me()
        {
            return ManagementObject_ext.Describe_all<DiskDriveInfo>("DiskDrive");
        }
    }

    public class DesktopMonitorInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject DiskDrive)
        {
            DiskDrive.Copy_property(this, "Caption");
            DiskDrive.Copy_property(this, "ScreenHeight");
            DiskDrive.Copy_property(this, "ScreenWidth");
            DiskDrive.Copy_property(this, "PixelsPerXLogicalInch");
            DiskDrive.Copy_property(this, "PixelsPerYLogicalInch");
        }
        internal static DesktopMonitorInfo[] Describe_Me()
        {
            return ManagementObject_ext.Describe_all<DesktopMonitorInfo>("DesktopMonitor");
        }
    }

    public class NetworkAdapterInfo : Dictionary<String, Object>, IReadable_from_ManagementObject
    {
        public void read_from(ManagementObject NetworkAdapter)
        {
            NetworkAdapter.Copy_property(this, "Description");
            NetworkAdapter.Copy_property(this, "Speed");
            NetworkAdapter.Copy_property(this, "MaxSpeed");
            NetworkAdapter.Copy_property(this, "Status");
        }
        internal static NetworkAdapterInfo[] Describe_Me()
        {
            // Keeps only adapters whose PhysicalAdapter property reads exactly "True". A missing
            // property counts as not physical, so those adapters are left out.
            return ManagementObject_ext.Describe_all<NetworkAdapterInfo>("NetworkAdapter", adapter => { object physical = adapter["PhysicalAdapter"]; return physical != null && "True" == physical.ToString(); });
        }
    }

    /// <summary>
    /// Plain container grouping the WMI descriptions; its fields match the hardware fields of
    /// Информация_о_рабочем_месте_LORDATEC.
    /// </summary>
    public class ExtraMachineInfo
    {
        public BIOSInfo BIOS;
        public BaseBoardInfo BaseBoard;
        public OSInfo OperatingSystem;
        public DiskDriveInfo[] DiskDrives;
        public DesktopMonitorInfo[] DesktopMonitors;
        public NetworkAdapterInfo[] NetworkAdapters;
    }

}
